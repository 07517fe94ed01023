' Option Compare Text makes every string "=" in this module case-insensitive, so the flag tests
' below accept "n" or "y" as well. The module handles button clicks on the Main form for two
' screens: a supplier payment screen (APP006) and a customer archive screen (APP007). Each handler
' first sets Var("Pcode") and Var("Pgrid"), then finds controls by joining Pcode with a suffix, so
' every control must be named with that prefix. The save handlers write the grid row, then append
' running-balance rows to ledger tables, taking the last 结余 and adding or subtracting the new
' amount. A hidden "flag" control records whether the panel is adding ("N") or editing ("Y"); the
' "new" handler sets it, and the closing routine run after each save resets the panel.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties
Imports Foxtable.WinForm
Imports Foxtable.Windows
Imports Foxtable.Lib
Imports System.Drawing.Drawing2D
Imports C1.C1Report
Imports C1.C1Preview
Imports C1.Win.C1FlexGrid


Partial Public Module UserCode


    ''' <summary>
    ''' APP006 的“付款”按钮
    ''' </summary>
    Function AAPP006CB6(ByVal ParamArray Args() As System.Object) As System.Object
        Var("Pcode") = "APP006"
        Var("Pgrid") = "付款业务"
        Dim f = Forms("Main")
        Dim t = f.Controls(Var("Pcode") & "Table1").Table
        '验证必填项
        Dim s = "DateTimePicker1,ComboBox1,ComboBox2,NumericComboBox1", s2 = "付款日期,结算账户,供应商,付款金额"
        ' Control suffixes and display labels are paired by index, so both lists must keep the
        ' same length and order.
        Dim ss() As String = s.Split(","), ss2() As String = s2.Split(",")
        For i As Integer = 0 To ss.Length - 1
            ' A late-bound "= Nothing" treats an empty string and a numeric 0 as missing, so a
            ' payment amount of 0 is rejected along with blank fields.
            If f.Controls(Var("Pcode") & ss(i)).value = Nothing Then
                MessageBox.Show("请填写" & ss2(i) & "!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                f.Controls(Var("Pcode") & ss(i)).Select()
                Return Nothing
            End If
        Next
        '保存付款单据到付款业务表
        s = "DateTimePicker1,ComboBox1,ComboBox2,NumericComboBox1,TextBox1" : s2 = "日期,账户,一级单位,金额,备注"
        ss = s.Split(",") : ss2 = s2.Split(",")
        ' 单据类型 "2" marks the row as a payment, and the next loop copies the five inputs into the
        ' matching columns by position.
        Dim r = t.AddNew
        r("单据类型") = "2"
        For i As Integer = 0 To ss.Length - 1
            r(ss2(i)) = f.Controls(Var("Pcode") & ss(i)).value
        Next
        r.Save()

        '更新账户表当前余额
        Dim sql = New Foxtable.SQLCommand()
        sql.ConnectionName = "erp"
        ' An account name with no row in 账户表 changes nothing.
        sql.CommandText = "update {账户表} set 当前余额 = 当前余额 - " & r("金额") & " where 账户名称 = '" & Replace(r("账户") & "", "'", "''") & "'"
        sql.ExecuteNonQuery()

        '保存到应收应付表
        Dim out As Double = r("金额"), YuE As Double
        ' The newest 类型 '2' row for this supplier, found by highest _Identify, supplies the
        ' carried-forward balance.
        sql.CommandText = "select top 1 [结余] from {应收应付} where 一级单位 = '" & Replace(r("一级单位") & "", "'", "''") & "'" & " And 类型 = '2' order by [_Identify] desc"
        YuE = sql.ExecuteScalar
        Dim s3 As String = "Insert Into {应收应付} ([日期],[一级单位],[科目],[期初],[贷方],[借方],[结余],[类型],[备注])"
        ' Worked example: last 结余 5000 and payment 1200 give 期初 5000, 借方 1200 and 结余 3800; text
        ' values have single quotes doubled, and the date is placed between # delimiters.
        s3 = s3 & " values(#" & r("日期") & "#,'" & Replace(r("一级单位") & "", "'", "''") & "','采购付款'," & YuE & ",0," & out & "," & (YuE - out) & ",'2','" & Replace(r("备注") & "", "'", "''") & "')"
        ' The insert is re-sent until ExecuteNonQuery reports at least one affected row; that is
        ' the only exit from the loop.
        Do
            sql.CommandText = s3
            If sql.ExecuteNonQuery > 0 Then
                Exit Do
            End If
        Loop
        '保存到资金表
        sql.CommandText = "select top 1 [结余] from {资金表} where 账户 = '" & Replace(r("账户") & "", "'", "''") & "' order by [_Identify] desc"
        YuE = sql.ExecuteScalar
        s3 = "Insert Into {资金表} ([日期],[科目],[账户],[往来单位],[期初],[收入],[支出],[结余],[单据类别],[备注])"
        ' The cash ledger gets the same subtraction, keyed by account instead of supplier: 收入 0,
        ' 支出 equal to the payment, and 结余 equal to the previous balance minus the payment.
        s3 = s3 & " values(#" & r("日期") & "#,'采购付款','" & Replace(r("账户") & "", "'", "''") & "','" & Replace(r("一级单位") & "", "'", "''") & "'," & YuE & ",0," & out & "," & (YuE - out) & ",'2','" & Replace(r("备注") & "", "'", "''") & "')"
        Do
            sql.CommandText = s3
            If sql.ExecuteNonQuery > 0 Then
                Exit Do
            End If
        Loop
        ' After the three writes, control passes to APP006Cb7 to collapse the panel and restore
        ' the buttons.
        Execute("APP006Cb7")
    End Function
    ''' <summary>
    ''' APP006 的“新增”按钮
    ''' </summary>

    Function AAPP006CB2(ByVal ParamArray Args() As System.Object) As System.Object
        Var("Pcode") = "APP006"
        Var("Pgrid") = "付款业务"
        Dim f = Forms("Main")
        Dim sc As Foxtable.WinForm.SplitContainer = f.Controls(Var("Pcode") & "SplitContainer1")
        ' The entry panel is cleared and buttons Cb1 to Cb4 are disabled while it is open; CB7
        ' reverses both steps.
        CType(f.Controls(Var("Pcode") & "Panel1"), Foxtable.WinForm.Panel).ClearControl()
        For i As Integer = 1 To 4
            f.Controls(Var("Pcode") & "Cb" & i).Enabled = False
        Next
        f.Controls(Var("Pcode") & "flag").value = "N"
        ' Expanding Panel1 of the split container shows the entry panel.
        sc.Panel1.Collapsed = False
    End Function
    ''' <summary>
    ''' Closes the entry panel: clears it, re-enables Cb1 to Cb4, collapses Panel1 and calls
    ''' RejectChanges to discard unsaved edits in the grid's DataTable.
    ''' </summary>
    Function AAPP006CB7(ByVal ParamArray Args() As System.Object) As System.Object
        Var("Pcode") = "APP006"
        Var("Pgrid") = "付款业务"
        Dim f = Forms("Main")
        Dim sc As Foxtable.WinForm.SplitContainer = f.Controls(Var("Pcode") & "SplitContainer1")
        Dim p = CType(f.Controls(Var("Pcode") & "Panel1"), Foxtable.WinForm.Panel)
        p.ClearControl()
        For i As Integer = 1 To 4
            f.Controls(Var("Pcode") & "Cb" & i).Enabled = True
        Next
        sc.Panel1.Collapsed = True
        f.Controls(Var("Pcode") & "Table1").Table.DataTable.RejectChanges()


    End Function
    ''' <summary>
    ''' APP007 的“筛选”按钮
    ''' </summary>


    Function AAPP007CB1(ByVal ParamArray Args() As System.Object) As System.Object
        Var("Pcode") = "APP007"
        Var("Pgrid") = "客户档案"
        Dim f = Forms("Main")
        Dim tb As Foxtable.Table = f.Controls(Var("Pcode") & "Table1").Table
        Dim t = CType(f.Controls(Var("Pcode") & "TextBox110"), Foxtable.WinForm.TextBox)
        Dim filters As String
        With t
            ' With an empty search box, every type '1' customer is loaded; otherwise a name
            ' substring match is added, with quotes doubled so that A'B becomes 'A''B'.
            If .Value Is Nothing Then
                filters = "客户类型 = '1'"
            Else
                filters = "客户名称 Like '%" & Replace(.Value & "", "'", "''") & "%' and 客户类型 = '1'"
            End If
        End With
        tb.DataTable.LoadFilter = filters
        ' Load(True) reloads rows from the data source using the LoadFilter set above.
        tb.DataTable.Load(True)


    End Function
    ''' <summary>
    ''' APP007 的“输出EXCEL”按钮
    ''' </summary>

    Function AAPP007CB3(ByVal ParamArray Args() As System.Object) As System.Object
        Var("Pcode") = "APP007"
        Var("Pgrid") = "客户档案"
        Dim f = Forms("Main")
        Dim t = f.Controls(Var("Pcode") & "Table1").Table
        ' The export always writes the same file under the project's Reports folder, then opens it
        ' with Process.Start.
        Dim file As String = ProjectPath & "Reports\客户资料.xls"
        Dim op As New Foxtable.SaveExcelFlags
        op.RowNumber = True
        op.CellStyle = True
        op.VisibleOnly = True
        t.SaveExcel(file, "客户资料", op)
        Dim p As New Foxtable.Process
        p.File = file
        p.Start()


    End Function
    ''' <summary>
    ''' APP007 的“打印”按钮
    ''' </summary>

    Function AAPP007CB4(ByVal ParamArray Args() As System.Object) As System.Object
        Var("Pcode") = "APP007"
        Var("Pgrid") = "客户档案"
        Dim f = Forms("Main")
        Dim Tb As Foxtable.Table = f.Controls(Var("Pcode") & "Table1").Table
        Dim Rpt As New Foxtable.PrintDoc
        Dim tbl As New RenderTable()
        Dim text As New RenderText()

        Rpt.PageSetting.LeftMargin = 10
        Rpt.PageSetting.RightMargin = 10
        Rpt.PageSetting.TopMargin = 20
        Rpt.PageSetting.BottomMargin = 20
        tbl.Style.Spacing.Top = 4
        ' The report title is prefixed with the 值 column of row index 1, the second row, of 配置表.
        text.Text = DataTables("配置表").DataRows(1)("值") & "客户档案列表"
        text.Style.Font = New System.Drawing.Font("微软雅黑", 16)
        text.Style.TextAlignHorz = AlignHorzEnum.Center
        Rpt.Body.Children.Add(text)
        tbl.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, System.Drawing.Color.LightGray)
        tbl.CellStyle.Spacing.All = 1
        tbl.Style.Font = Tb.Font
        tbl.Rows(0).Style.BackColor = System.Drawing.Color.Beige
        tbl.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center
        ' Marking row 0 as a header group repeats the column titles on every printed page.
        tbl.RowGroups(0, 1).Header = TableHeaderEnum.All
        tbl.Cols.Count = 8
        tbl.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
        tbl.Cols(3).Style.TextAlignHorz = AlignHorzEnum.Center
        tbl.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
        tbl.Cols(5).Style.TextAlignHorz = AlignHorzEnum.Center
        tbl.Cells(0, 0).Text = "序号"
        tbl.Cells(0, 1).Text = "客户名称"
        tbl.Cells(0, 2).Text = "客户地址"
        tbl.Cells(0, 3).Text = "业务员"
        tbl.Cells(0, 4).Text = "老板"
        tbl.Cells(0, 5).Text = "电话"
        tbl.Cells(0, 6).Text = "手机"
        tbl.Cells(0, 7).Text = "备注"
        With Tb
            For i As Integer = 0 To .Rows.Count - 1
                ' Grid row i lands in table row i + 1 because row 0 holds the headers.
                tbl.Cells(i + 1, 0).Text = i + 1
                tbl.Cells(i + 1, 1).Text = .Rows(i)("客户名称")
                tbl.Cells(i + 1, 2).Text = .Rows(i)("客户地址")
                tbl.Cells(i + 1, 3).Text = .Rows(i)("业务员")
                tbl.Cells(i + 1, 4).Text = .Rows(i)("老板")
                tbl.Cells(i + 1, 5).Text = .Rows(i)("电话")
                tbl.Cells(i + 1, 6).Text = .Rows(i)("手机")
                tbl.Cells(i + 1, 7).Text = .Rows(i)("备注")

            Next
        End With

        tbl.Cols(0).Width = 10
        tbl.Cols(1).Width = 40
        tbl.Cols(2).Width = 40
        tbl.Cols(3).Width = 20
        tbl.Cols(4).Width = 20
        tbl.Cols(5).Width = 20
        tbl.Cols(6).Width = 20
        Dim NewRow As Integer
        ' With n customers, Rows.Count is n + 1, so the total goes in row n + 2, leaving one blank
        ' row; for example, 3 customers use rows 1 to 3 and the total goes in row 5.
        NewRow = tbl.Rows.Count + 1

        tbl.Cells(NewRow, 0).SpanCols = 3
        tbl.Cells(NewRow, 0).Style.TextAlignHorz = AlignHorzEnum.Center

        tbl.Cells(NewRow, 0).Text = "当前合计:  " & Tb.Rows.Count & "家客户."
        Rpt.Body.Children.Add(tbl)

        Dim text2 As New RenderText()
        text2.Style.Spacing.Top = 4
        text2.Style.Spacing.Right = 50
        text2.Style.Font = Tb.Font
        text2.Style.TextAlignHorz = AlignHorzEnum.Left
        text2.Text = "制单:"
        Rpt.Body.Children.Add(text2)

        Dim t = New RenderTable()
        t.Cells(0, 0).Text = "打印日期:" & Now
        ' [PageNo] and [PageCount] are replaced with the page numbers when the document is
        ' rendered; this table is the footer on every page.
        t.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        t.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
        t.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
        t.Style.Borders.Top = New LineDef
        t.CellStyle.Spacing.Bottom = 0.5
        t.Style.FontSize = 8
        Rpt.PageFooter = t
        Rpt.Preview()
    End Function
    ''' <summary>
    ''' APP007 的“新客户录入”按钮
    ''' </summary>

    Function AAPP007CB5(ByVal ParamArray Args() As System.Object) As System.Object
        Forms("Jcsj11").Show(Integer.MaxValue, Integer.MaxValue)
    End Function
    ''' <summary>
    ''' APP007 的“保存”按钮
    ''' </summary>

    Function AAPP007CB6(ByVal ParamArray Args() As System.Object) As System.Object
        Var("Pcode") = "APP007"
        Var("Pgrid") = "客户档案"
        Dim f = Forms("Main")
        Dim t = f.Controls(Var("Pcode") & "Table1").Table
        Dim s = "TextBox1,ComboBox1,NumericComboBox1", s2 = "客户名称,业务员,工地期初欠款"
        Dim ss() As String = s.Split(","), ss2() As String = s2.Split(",")
        For i As Integer = 0 To ss.Length - 1
            ' Unlike the payment check, "Is Nothing" only catches a missing value, so an empty
            ' string or 0 passes.
            If f.Controls(Var("Pcode") & ss(i)).value Is Nothing Then
                MessageBox.Show("请填写" & ss2(i) & "!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                f.Controls(Var("Pcode") & ss(i)).Select()
                Return Nothing
            End If
        Next
        Dim r As Foxtable.Row, sql As Foxtable.SQLCommand, c As Double, YuE As Double, s3 As String

        ' Flag "N" inserts a new customer; "Y" saves grid edits; any other value saves nothing but
        ' still runs APP007Cb7.
        If f.Controls(Var("Pcode") & "flag").value = "N" Then
            s = "TextBox1,TextBox2,ComboBox1,TextBox3,TextBox4,TextBox5,TextBox6,NumericComboBox1" : s2 = "客户名称,客户地址,业务员,老板,电话,手机,备注,期初金额"
            ss = s.Split(",") : ss2 = s2.Split(",")
            r = t.AddNew
            ' 客户类型 "1" matches the filter used by the search handler, so the new customer shows up
            ' in later searches.
            r("客户类型") = "1"
            For i As Integer = 0 To ss.Length - 1
                r(ss2(i)) = f.Controls(Var("Pcode") & ss(i)).value
            Next
            r("启用") = f.Controls(Var("Pcode") & "CheckBox1").checked
            r.Save()
            sql = New Foxtable.SQLCommand()
            sql.ConnectionName = "erp"
            c = r("期初金额")
            ' The salesperson is used as 一级单位, and the salesperson's last 类型 '3' 一级结余 is the
            ' running total that the new customer's opening balance is added to.
            sql.CommandText = "select top 1 [一级结余] from {应收应付} where 一级单位 = '" & Replace(r("业务员") & "", "'", "''") & "'" & " And 类型 = '3' order by [_Identify] desc"
            YuE = sql.ExecuteScalar
            s3 = "Insert Into {应收应付} ([日期],[一级单位],[二级单位],[科目],[期初],[贷方],[借方],[结余],[类型],[备注],[一级期初],[一级结余])"
            ' Worked example: a salesperson total of 8000 and an opening balance of 2000 give 一级期初
            ' 8000 and 一级结余 10000, while the customer's own 期初 and 结余 are both 2000.
            s3 = s3 & " values(#" & Today & "#,'" & Replace(r("业务员") & "", "'", "''") & "','" & Replace(r("客户名称") & "", "'", "''") & "','期初应收'," & c & ",0,0," & c & ",'3','期初建账'," & YuE & "," & (YuE + c) & ")"
            Do
                sql.CommandText = s3
                If sql.ExecuteNonQuery > 0 Then
                    Exit Do
                End If
            Loop

        ElseIf f.Controls(Var("Pcode") & "flag").value = "Y" Then
            ' Edit mode writes every pending change in the grid's DataTable and adds no ledger
            ' row.
            t.DataTable.Save()
        End If
        Execute("APP007Cb7")
    End Function
End Module
