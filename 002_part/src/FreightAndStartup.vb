' Drives a freight-payable screen on the Main form, plus a few startup and reset routines. The
' 运费管理 buttons find their controls through the global Var("Pcode") prefix "APP029". Cb1 or Cb2
' opens the entry panel with a mode flag, and Cb6 validates the entry and writes ledger rows. Cb6
' then calls Cb7 to close the panel and Cb5 to reload per-owner balances. Each ledger write reads
' the newest 结余 row by _Identify and stores the new running balance, so the SQL calls rely on the
' "erp" connection that AS_CONN adds.
Option Compare Text
Imports System.IO
Imports Foxtable
Imports System.Text
Imports Foxtable.FP
Imports Foxtable.Web
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Partial Public Module UserCode

#Region "运费管理"
    ''' <summary>
    ''' Locks the four toolbar buttons while the entry panel is open, until Cb7 re-enables them. The
    ''' flag falls back to "N" (a charge) when no argument is passed, and Cb6 reads it to choose the
    ''' record type.
    ''' </summary>
    Public Function AAPP029CB1(ByVal Args() As Object)
        Var("Pcode") = "APP029"
        Var("Pgrid") = "运费管理"
        With Forms("Main")
            Dim sp As WinForm.SplitContainer = .Controls(Var("Pcode") & "SplitContainer1")
            ' A charge: 分厂 in ComboBox1, 车牌号 in ComboBox2; APP029Cb2 opens a payment (flag Y).
            For i As Integer = 1 To 4
                .Controls(Var("Pcode") & "Cb" & i).Enabled = False
            Next
            .Controls(Var("Pcode") & "flag").Value = If(Args IsNot Nothing AndAlso Args.Length > 0, Args(0), "N")
            sp.Panel1.Collapsed = False
        End With
    End Function

    Public Function AAPP029CB2(ByVal Args() As Object)
        Functions.Execute("APP029Cb1", "Y")
    End Function

    Public Function AAPP029CB3(ByVal Args() As Object)
        Var("Pcode") = "APP029"
        Var("Pgrid") = "运费管理"
        Dim pth As String
        With Forms("Main")
            Dim tb As Table = .Controls(Var("Pcode") & "Table1").Table
            ' Exports the grid's visible rows, with row numbers and cell styles, to a fixed file
            ' under Reports, then opens that file with its associated program.
            pth = ProjectPath & "Reports\运费明细.xls"
            Dim sef As New SaveExcelFlags

            sef.RowNumber = True
            sef.CellStyle = True
            sef.VisibleOnly = True
            tb.SaveExcel(pth, "运费明细", sef)
            Dim pcs As New Process
            pcs.File = pth
            pcs.Start()
        End With
    End Function

    Public Function AAPP029CB4(ByVal Args() As Object)
        Forms("Cx_yf").Show(Int32.MaxValue, Int32.MaxValue)
    End Function

    Public Function AAPP029CB5(ByVal Args() As Object)
        Var("Pcode") = "APP029"
        Var("Pgrid") = "运费管理"
        With Forms("Main")
            Dim tb As Table = .Controls(Var("Pcode") & "Table1").Table
            Dim str As String

            ' The derived table b takes the highest _Identify for each 车主, and the join keeps only
            ' that row, so each owner appears once with the balance of its newest ledger entry.
            ' Example: rows 5 (结余 300) and 9 (结余 120) for one owner give a single line with 应付运费
            ' 120.
            str = "select a.车主,a.结余 as 应付运费 from {运费登记} a,(select 车主,max([_Identify]) as identify from {运费登记} group by 车主) b where a.[_Identify] = b.identify and a.车主 = b.车主"
            tb.Fill(str, "erp", True)

            ' Clearing first stops totals from stacking up on each refresh. GroupOn "*" builds one
            ' grand-total row, captioned 总计, that sums 应付运费 and sits above the data.
            tb.SubtotalGroups.Clear()
            Dim sg1 As New SubtotalGroup
            sg1.Aggregate = AggregateEnum.Sum
            sg1.GroupOn = "*"
            sg1.TotalOn = "应付运费"
            sg1.Caption = "总计"
            tb.GroupAboveData = True
            tb.SubtotalGroups.Add(sg1)
            tb.Subtotal()
        End With
    End Function

    ''' <summary>
    ''' Makes a value fit inside a single-quoted SQL literal. Nothing and DBNull become an empty
    ''' string, and each quote is doubled, so a'b becomes a''b.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
        Return CStr(value).Replace("'", "''")
    End Function

    Public Function AAPP029CB6(ByVal Args() As Object)
        Var("Pcode") = "APP029"
        Var("Pgrid") = "运费管理"
        With Forms("Main")
            Dim cmd As New SQLCommand
            cmd.ConnectionName = "erp"
            Dim yue, df As Double
            Dim it As Integer
            Dim code, mins As String
            Dim chezhu As String

            ' Flag "N" records a charge against the truck owner. The loop checks the four fields
            ' in order, stops at the first empty one, names it in a prompt and focuses its
            ' control. Option Compare Text makes this comparison ignore case.
            If .Controls(Var("Pcode") & "flag").value = "N" Then
                code = "DateTimePicker1,ComboBox1,ComboBox2,NumericComboBox1"
                mins = "日期,分厂,车牌号,运费金额"
                Dim arr1() As String = code.Split(",")
                Dim arr2() As String = mins.Split(",")
                For it = 0 To arr1.Length - 1
                    If .Controls(Var("Pcode") & arr1(it)).value = Nothing Then
                        MessageBox.Show("请填写" & arr2(it) & "!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        .Controls(Var("Pcode") & arr1(it)).Select()
                        Return Nothing
                    End If
                Next
                df = .Controls(Var("Pcode") & "NumericComboBox1").value
                ' The previous balance comes from the owner's newest 运费登记 row, found through the
                ' plate in 车辆表, so all trucks of one owner share a single running balance.
                cmd.CommandText = "select top 1 [结余] from {运费登记} where 车主 in (select 车主 from {车辆表} where 车牌号 = '" & SqlText(.Controls(Var("Pcode") & "ComboBox2").value) & "') order by [_Identify] desc"
                yue = cmd.ExecuteScalar
                cmd.CommandText = "select top 1 车主 from {车辆表} where 车牌号 = '" & SqlText(.Controls(Var("Pcode") & "ComboBox2").value) & "'"
                chezhu = cmd.ExecuteScalar
                code = "insert into {运费登记} ([日期],[分厂],[车牌号],[车主],[期初],[增加应付],[减少应付],[结余],[备注],[类型])"
                code &= " values(#" & .Controls(Var("Pcode") & "DateTimePicker1").value & "#,'" & SqlText(.Controls(Var("Pcode") & "ComboBox1").value) & "','" & SqlText(.Controls(Var("Pcode") & "ComboBox2").value) & "'"
                ' Type 8 raises the payable: 期初 is the old balance and 结余 adds the amount, e.g.
                ' 500 + 200 = 700.
                code &= ",'" & SqlText(chezhu) & "'," & yue & "," & df & ",0," & yue + df & ",'" & SqlText(.Controls(Var("Pcode") & "TextBox1").value) & "','8')"
                ' The insert is sent again until the command reports at least one affected row.
                Do
                    cmd.CommandText = code
                Loop Until cmd.ExecuteNonQuery > 0
            ' Flag "Y" records a payment. Here ComboBox1 holds the paying account and ComboBox2
            ' holds the owner name directly, so no 车辆表 lookup is needed.
            ElseIf .Controls(Var("Pcode") & "flag").value = "Y" Then
                code = "DateTimePicker1,ComboBox1,ComboBox2,NumericComboBox1"
                mins = "付款日期,账户,车主姓名,付款金额"
                Dim arr1() As String = code.Split(",")
                Dim arr2() As String = mins.Split(",")
                For it = 0 To arr1.Length - 1
                    If .Controls(Var("Pcode") & arr1(it)).value = Nothing Then
                        MessageBox.Show("请填写" & arr2(it) & "!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        .Controls(Var("Pcode") & arr1(it)).Select()
                        Return Nothing
                    End If
                Next
                df = .Controls(Var("Pcode") & "NumericComboBox1").value
                cmd.CommandText = "select top 1 [结余] from {运费登记} where 车主 = '" & SqlText(.Controls(Var("Pcode") & "ComboBox2").value) & "' order by [_Identify] desc"
                yue = cmd.ExecuteScalar
                code = "insert into {运费登记} ([日期],[账户],[车主],[期初],[增加应付],[减少应付],[结余],[备注],[类型])"
                code &= " values(#" & .Controls(Var("Pcode") & "DateTimePicker1").value & "#,'" & SqlText(.Controls(Var("Pcode") & "ComboBox1").value) & "','" & SqlText(.Controls(Var("Pcode") & "ComboBox2").value) & "'"
                ' Type 9 lowers the payable: 减少应付 holds the amount and 结余 is the old balance minus
                ' it, e.g. 700 − 300 = 400.
                code &= "," & yue & ",0," & df & "," & yue - df & ",'" & SqlText(.Controls(Var("Pcode") & "TextBox1").value) & "','9')"
                Do
                    cmd.CommandText = code
                Loop Until cmd.ExecuteNonQuery > 0

                ' The same payment is posted to the fund ledger as an expense from the chosen
                ' account. It carries its own running balance, taken from that account's newest
                ' 资金表 row, and records the owner as 往来单位.
                cmd.CommandText = "select top 1 [结余] from {资金表} where 账户 = '" & SqlText(.Controls(Var("Pcode") & "ComboBox1").value) & "' order by [_Identify] desc"
                yue = cmd.ExecuteScalar
                code = "insert into {资金表} ([日期],[科目],[账户],[支出],[备注],[单据类别],[期初],[结余],[往来单位])"
                code &= " values(#" & .Controls(Var("Pcode") & "DateTimePicker1").value & "#,'支付运费','" & SqlText(.Controls(Var("Pcode") & "ComboBox1").value) & "'"
                code &= "," & df & ",'" & SqlText(.Controls(Var("Pcode") & "TextBox1").value) & "','9'," & yue & "," & yue - df & ",'" & SqlText(.Controls(Var("Pcode") & "ComboBox2").value) & "')"
                Do
                    cmd.CommandText = code
                Loop Until cmd.ExecuteNonQuery > 0

                ' The account's current balance drops by the same amount, so both balances reflect
                ' the payment. An account name with no row in 账户表 changes nothing.
                cmd.CommandText = "update {账户表} set 当前余额 = 当前余额 - " & df & " where 账户名称 = '" & SqlText(.Controls(Var("Pcode") & "ComboBox1").value) & "'"
                cmd.ExecuteNonQuery()
            End If
            ' Runs after either branch, and also when the flag holds neither value. The panel is
            ' cleared and closed, then the summary grid is reloaded to show the new balance.
            Functions.Execute("APP029Cb7")
            Functions.Execute("APP029Cb5")
        End With
    End Function

    ''' <summary>
    ''' Undoes Cb1: it clears the entry controls so the next entry starts from scratch, re-enables
    ''' the buttons and collapses the panel.
    ''' </summary>
    Public Function AAPP029CB7(ByVal Args() As Object)
        Var("Pcode") = "APP029"
        Var("Pgrid") = "运费管理"
        With Forms("Main")
            Dim sp As WinForm.SplitContainer = .Controls(Var("Pcode") & "SplitContainer1")
            Dim pl As WinForm.Panel = .Controls(Var("Pcode") & "Panel1")
            pl.ClearControl()

            For i As Integer = 1 To 4
                .Controls(Var("Pcode") & "Cb" & i).Enabled = True
            Next

            sp.Panel1.Collapsed = True

        End With
    End Function

#End Region

    ''' <summary>
    ''' Declares the typed global variables used across the program; the freight functions assign
    ''' Pcode and Pgrid on every call.
    ''' </summary>
    Public Function ADYBL(ByVal Args() As Object)
        Var.Add("Pgrid", GetType(String))
        Var.Add("Cgrid", GetType(String))
        Var.Add("Pcode", GetType(String))
        Var.Add("flt1", GetType(String))
        Var.Add("flt2", GetType(String))
        Var.Add("Message", GetType(String))
        Var.Add("yon", GetType(Boolean))
    End Function

    ''' <summary>
    ''' Adds the "erp" connection only once, so later calls do nothing. The config.ini text is read
    ''' with the system default encoding, and every "ZZZ" in it is replaced with the project path. A
    ''' string that fails TryConnect shows an error and exits the project instead of being added.
    ''' </summary>
    Function AS_CONN(ByVal Args() As Object)
        If Not Connections.Contains("erp") Then
            Dim str As String
            Dim fp As String = ProjectPath + "\bin\config.ini"
            str = FileSys.ReadAllText(fp, Encoding.Default)
            str = str.Replace("ZZZ", ProjectPath)

            If Not Connections.TryConnect(str) Then
                MessageBox.Show("数据配置字符串错误,请重新设置!", "错误", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Syscmd.Project.Exit(True)
            Else
                Connections.Add("erp", str)
            End If
        End If
    End Function

    ''' <summary>
    ''' Empties every listed business table on "erp", including the freight ledger, vehicles,
    ''' accounts, documents and customers, while keeping the tables themselves. In 配置表 only rows
    ''' with 系统 = 0 are deleted, and Save writes that change to the database; rows with any other 系统
    ''' value are kept. The function always returns True.
    ''' </summary>
    Function ASJCS(ByVal Args() As Object)
        Dim cmd As New SQLCommand
        cmd.ConnectionName = "erp"

        cmd.CommandText = "delete from {产品表}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {单据主表}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {单据子表}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {客户表}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {日程表}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {收付款}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {应收应付}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {账户表}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {资金表}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {车辆表}"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "delete from {运费登记}"
        cmd.ExecuteNonQuery()

        DataTables("配置表").DeleteFor("系统 = 0")
        DataTables("配置表").Save()

        Return True
    End Function
End Module
