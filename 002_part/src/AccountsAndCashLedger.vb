' Handles the button actions for two screens on the Main form: account management (APP010) and
' income and expense registration (APP011). Each function first sets Vars("Pcode") and
' Vars("Pgrid"), and every control is looked up by its name prefixed with Pcode, so these must be
' set before any lookup. In APP010, CB1 expands the entry panel and disables four buttons. CB6
' validates the inputs, saves a new account row, writes an opening-balance record to the funds
' table through SQL, and then executes the function named APP010Cb7. CB7 clears and collapses the
' panel, re-enables the buttons and rejects unsaved table changes. In APP011, CB1 reloads the grid
' filtered by account and date range, and CB5 exports the grid to Excel and opens the file.
Option Compare Text

Imports System.IO
Imports System.Math


Imports Foxtable
Imports Foxtable.Commands
Imports Foxtable.Util
Imports Foxtable.Sys


Partial Public Module UserCode

#Region "客户端自定义代码"


    Function AAPP010CB1(ByVal Args() As Object)
        Vars("Pcode") = "APP010"
        Vars("Pgrid") = "账户管理"
        Dim Form As Foxtable.WinForm.Form
        Dim T As Integer
        Dim SplitContainer1 As Foxtable.WinForm.SplitContainer
        Form = Forms("Main")
        SplitContainer1 = Form.Controls(Vars("Pcode") & "SplitContainer1")
        ' Covers controls Cb1 to Cb4 under the current prefix, which are the same four buttons
        ' that AAPP010CB7 enables again.
        For T = 1 To 4
            Form.Controls(Vars("Pcode") & "Cb" & T).Enabled = False
        Next
        Form.Controls(Vars("Pcode") & "flag").Value = "N"
        SplitContainer1.Panel1.Collapsed = False
    End Function

    Function AAPP010CB6(ByVal Args() As Object)
        Vars("Pcode") = "APP010"
        Vars("Pgrid") = "账户管理"
        Dim Table1 As Foxtable.Table = Forms("Main").Controls(Vars("Pcode") & "Table1").Table
        Dim FormCmd As String
        Dim Cmd As Foxtable.SQLCommand
        Dim Controlnamelist, Namelist As String
        Dim Controllist() As String
        Dim namelist1() As String
        ' The two lists are matched by position: the control at index i is named in the prompt by
        ' the label at index i, so a new field needs an entry in both lists at the same index.
        Controlnamelist = "TextBox1,NumericComboBox1,TextBox2"
        Namelist = "账户名称,当前余额,账户描述"
        Controllist = Controlnamelist.Split(",")
        namelist1 = Namelist.Split(",")
        For index As Integer = 0 To Controllist.Length - 1
            ' Stops at the first empty control, focuses it and returns before any row is added.
            If Forms("Main").Controls(Vars("Pcode") & Controllist(index)).value Is Nothing Then
                MessageBox.Show("请填写" & namelist1(index) & "!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Forms("Main").Controls(Vars("Pcode") & Controllist(index)).Select()
                Return Nothing
            End If
        Next
        Dim Row As Foxtable.Row = Table1.AddNew
        Row("账户名称") = Forms("Main").Controls(Vars("Pcode") & "TextBox1").value
        ' The entered amount becomes both the initial balance and the current balance of the new
        ' account.
        Row("初始余额") = Forms("Main").Controls(Vars("Pcode") & "NumericComboBox1").value
        Row("当前余额") = Forms("Main").Controls(Vars("Pcode") & "NumericComboBox1").value
        Row("账户描述") = Forms("Main").Controls(Vars("Pcode") & "TextBox2").value
        Row.Save()
        Cmd = New Foxtable.SQLCommand
        Cmd.ConnectionName = "erp"
        Dim 金额 As Double = Row("当前余额")
        FormCmd = "Insert Into {资金表} ([日期],[科目],[账户],[期初],[结余],[单据类别])"
        ' Single quotes in the account name are doubled so it fits inside the SQL literal, for
        ' example O'Neil becomes O''Neil. The same amount fills both the opening and closing
        ' columns.
        FormCmd = FormCmd & " values(#" & Date.Today & "#,'期初建账','" & Replace(Row("账户名称") & "", "'", "''") & "'," & 金额 & "," & 金额 & ",'0')"
        ' The insert runs again until ExecuteNonQuery reports at least one affected row.
        Do
            Cmd.CommandText = FormCmd
        Loop Until Cmd.ExecuteNonQuery > 0
        Foxtable.GlobalProperties.Functions.Execute("APP010Cb7")
    End Function


    Function AAPP010CB7(ByVal Args() As Object)
        Vars("Pcode") = "APP010"
        Vars("Pgrid") = "账户管理"
        Dim Form As Foxtable.WinForm.Form
        Dim T As Integer
        Dim SplitContainer1 As Foxtable.WinForm.SplitContainer
        Dim Panel1 As Foxtable.WinForm.Panel
        Form = Forms("Main")
        SplitContainer1 = Form.Controls(Vars("Pcode") & "SplitContainer1")
        Panel1 = Form.Controls(Vars("Pcode") & "Panel1")
        Panel1.ClearControl()
        For T = 1 To 4
            Form.Controls(Vars("Pcode") & "Cb" & T).Enabled = True
        Next
        SplitContainer1.Panel1.Collapsed = True
        ' Discards edits that were not saved, while rows already saved by Row.Save in CB6 stay.
        Form.Controls(Vars("Pcode") & "Table1").Table.DataTable.RejectChanges()

    End Function

    Function AAPP011CB1(ByVal Args() As Object)
        Vars("Pcode") = "APP011"
        Vars("Pgrid") = "收支登记"
        Dim Table1 As Foxtable.Table = Forms("Main").Controls(Vars("Pcode") & "Table1").Table
        Dim Com110 As Object = Forms("Main").Controls(Vars("Pcode") & "Combobox110")
        Dim filter As String '定义过滤选项变量,供过滤选项时用
        ' The account is mandatory, so without it nothing is loaded.
        If Com110.value IsNot Nothing Then
            filter = "账户 = '" & Replace(Com110.value & "", "'", "''") & "'" '将控件的值添加到查询
        Else '如果没选择账户，弹出提示框
            MessageBox.Show("账户为必选项!")
            Com110.Select()
            Return Nothing
        End If
        Com110 = Nothing
        '加载开始时间
        Dim DP110 As Object = Forms("Main").Controls(Vars("Pcode") & "DateTimePicker110")
        If DP110.Value IsNot Nothing Then
            ' The account clause always comes first, so each date clause is joined with And. For
            ' example, with account A and both dates set, the filter reads 账户 = 'A' And 日期 >=
            ' #start# And 日期 <= #end#.
            If filter > "" Then
                filter = filter & " And "
            End If
            filter = filter & "日期 >= #" & DP110.Value & "#" '将控件的值添加到查询
        End If
        DP110 = Nothing
        '加载截至时间
        Dim DP111 As Object = Forms("Main").Controls(Vars("Pcode") & "DateTimePicker111")
        If DP111.Value IsNot Nothing Then
            If filter > "" Then
                filter = filter & " And "
            End If
            filter = filter & "日期 <= #" & DP111.Value & "#" '将控件的值添加到查询
        End If
        DP111 = Nothing
        '过滤数据
        With Table1.DataTable
            .LoadFilter = filter '将筛选条件加入表格
            ' Orders the loaded rows by the _Identify column.
            .LoadOrder = "[_Identify]"
            .Load(True)
        End With

    End Function

    Function AAPP011CB5(ByVal Args() As Object)
        Vars("Pcode") = "APP011"
        Vars("Pgrid") = "收支登记"
        Dim Table1 As Foxtable.Table = Forms("Main").Controls(Vars("Pcode") & "Table1").Table
        ' Always writes to the same fixed path under the project's Reports folder.
        Dim filename As String = Foxtable.GlobalProperties.ProjectPath & "Reports\资金表.xls"
        Dim Flags As Foxtable.SaveExcelFlags
        Flags = New Foxtable.SaveExcelFlags
        Flags.RowNumber = True
        Flags.CellStyle = True
        Flags.VisibleOnly = True
        Table1.SaveExcel(filename, "资金表", Flags)
        ' Opens the exported workbook through the system's file association.
        Dim Process1 As Foxtable.Process = New Foxtable.Process
        Process1.File = filename
        Process1.Start()
    End Function

#End Region

End Module
