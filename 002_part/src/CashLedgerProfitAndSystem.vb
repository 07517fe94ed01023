' Handlers for the Main form's 收支登记 (APP011) and 盈利分析 (APP015) pages, plus three entries that open
' system forms. Each handler first writes Vars("Pcode") and Vars("Pgrid"). Every control is then
' found by Pcode plus a suffix, so the prefix must match the page whose controls are used. On
' APP011, CB2 opens the hidden entry panel, CB6 checks the fields, writes one 资金表 row and moves
' the 账户表 balance, CB7 collapses the panel and re-enables the buttons, and CB8 previews the grid;
' on APP015, CB1 fills the grid with per-分厂 totals, which CB2 exports to Excel and CB3 previews.
' Option Compare Text makes the = and > string comparisons here ignore case.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties

Partial Public Module UserCode

#Region "审核/反审核"

#Region "权限设置"

#End Region

#End Region

#Region "序时簿"
#Region "窗体"
    ''' <summary>
    ''' Cancel path for the entry panel: turns Cb1–Cb5 and Cb8 back on, clears the hidden panel's
    ''' controls and collapses it, then discards pending edits in the grid's DataTable.
    ''' </summary>
    Public Function AAPP011CB7(ByVal Args() As Object) As Object
        Vars("Pcode") = "APP011"
        Vars("Pgrid") = "收支登记"

        Dim Form As Foxtable.WinForm.Form = Forms("Main")
        Dim MainSplitContainer As Foxtable.WinForm.SplitContainer = Form.Controls(Vars("Pcode") & "SplitContainer1")
        Dim HiddenPanel As Foxtable.WinForm.Panel = Form.Controls(Vars("Pcode") & "Panel1") '隐藏部份Panel
        HiddenPanel.ClearControl() '清空隐藏部份的工作区

        For i As Integer = 1 To 5
            Form.Controls(Vars("Pcode") & "Cb" & i).Enabled = True
        Next
        Form.Controls(Vars("Pcode") & "Cb8").Enabled = True
        MainSplitContainer.Panel1.Collapsed = True '隐藏区域关闭
        Form.Controls(Vars("Pcode") & "Table1").Table.DataTable.RejectChanges() '放弃数据修改
        Return Nothing
    End Function
    ''' <summary>
    ''' Mirror of AAPP011CB7: disables the same buttons it re-enables, sets flag to N and expands
    ''' the entry panel.
    ''' </summary>
    Public Function AAPP011CB2(ByVal Args() As Object) As Object
        Vars("Pcode") = "APP011"
        Vars("Pgrid") = "收支登记"

        Dim Form As Foxtable.WinForm.Form = Forms("Main")
        Dim MainSplitContainer As Foxtable.WinForm.SplitContainer = Form.Controls(Vars("Pcode") & "SplitContainer1")
        For i As Integer = 1 To 5
            Form.Controls(Vars("Pcode") & "Cb" & i).Enabled = False
        Next
        Form.Controls(Vars("Pcode") & "Cb8").Enabled = False
        Form.Controls(Vars("Pcode") & "flag").Value = "N"
        MainSplitContainer.Panel1.Collapsed = False '打开隐藏区域
        Return Nothing
    End Function
    ''' <summary>
    ''' Saves one income or expense entry. Date, account and amount are checked in that order; the
    ''' first blank one shows a prompt and gets focus, and the call ends with nothing written.
    ''' </summary>
    Public Function AAPP011CB6(ByVal Args() As Object) As Object
        Vars("Pcode") = "APP011"
        Vars("Pgrid") = "收支登记"

        Dim Form As Foxtable.WinForm.Form = Forms("Main")
        Dim P As String = Vars("Pcode")
        ' Names and Texts are parallel arrays: index i pairs a control suffix with the label shown
        ' in its prompt, so both lists must keep the same order and length.
        Dim Names() As String = "DateTimePicker1,ComboBox1,NumericComboBox1".Split(","), Texts() As String = "日期,账户,金额".Split(",")
        For i As Integer = 0 To Names.Length - 1
            If Form.Controls(P & Names(i)).Value = Nothing Then
                MessageBox.Show("请填写" & Texts(i) & "!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Form.Controls(P & Names(i)).Select()
                Return Nothing
            End If
        Next
        ' A 收入类型 makes an income (单据类别 '4'); else the 费用类型 makes an expense ('5', counted by APP015).
        Dim Income As Boolean = Form.Controls(P & "DropDownBox1").Value IsNot Nothing
        ' When 收入类型 is set it becomes the subject even if 费用类型 is also set; the call stops only
        ' when both are empty.
        Dim Subject As Object = Form.Controls(P & If(Income, "DropDownBox1", "DropDownBox2")).Value
        If Subject Is Nothing Then
            MessageBox.Show("请填写收入类型或费用类型!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End If
        Dim Account As String = Form.Controls(P & "ComboBox1").Value
        Dim Amount As Double = Form.Controls(P & "NumericComboBox1").Value
        ' Change is the signed effect on the account: an Amount of 200 gives +200 for income and
        ' -200 for an expense.
        Dim Change As Double = If(Income, Amount, -Amount)
        Dim Cmd As New Foxtable.SQLCommand
        Cmd.ConnectionName = "erp"
        ' The account's last 结余 is the new row's 期初, as in APP006Cb6.
        Cmd.CommandText = "select top 1 [结余] from {资金表} where 账户 = ? order by [_Identify] desc"
        Cmd.Parameters.Add("@账户", Account)
        Dim Balance As Double = Cmd.ExecuteScalar
        Cmd.CommandText = "Insert Into {资金表} ([日期],[科目],[账户],[往来单位],[分厂],[期初],[收入],[支出],[结余],[单据类别],[备注]) values(?,?,?,?,?,?,?,?,?,?,?)"
        Cmd.Parameters.Clear()
        ' Values are bound positionally to the "?" placeholders, so this array must follow the
        ' column list above exactly. Example: with Balance 1000 and an income of 200 the row gets
        ' 期初 1000, 收入 200, 支出 0, 结余 1200 and 单据类别 '4'; the same amount as an expense gives 收入 0,
        ' 支出 200, 结余 800 and '5'.
        For Each v As Object In New Object() {Form.Controls(P & "DateTimePicker1").Value, Subject, Account, Form.Controls(P & "TextBox1").Value, Form.Controls(P & "DropDownBox3").Value, Balance, If(Income, Amount, 0), If(Income, 0, Amount), Balance + Change, If(Income, "4", "5"), Form.Controls(P & "TextBox2").Value}
            Cmd.Parameters.Add("?", v)
        Next
        Cmd.ExecuteNonQuery()
        ' 当前余额 moves by the same signed Change that was added to 结余 in the new row.
        Cmd.CommandText = "update {账户表} set 当前余额 = 当前余额 + ? where 账户名称 = ?"
        Cmd.Parameters.Clear()
        Cmd.Parameters.Add("@变动", Change)
        Cmd.Parameters.Add("@账户", Account)
        Cmd.ExecuteNonQuery()
        ' After both writes, resets the page by running APP011Cb7 through Functions.Execute.
        Functions.Execute("APP011Cb7")
        Return Nothing
    End Function
    ''' <summary>
    ''' Landscape print preview of the APP011 grid: a title, the selected account, every grid column
    ''' with all rows, the query period when rows exist, and a signer line.
    ''' </summary>
    Public Function AAPP011CB8(ByVal Args() As Object) As Object
        Vars("Pcode") = "APP011"
        Vars("Pgrid") = "收支登记"

        Dim Form As Foxtable.WinForm.Form = Forms("Main")
        Dim Table As Table = Form.Controls(Vars("Pcode") & "Table1").Table
        '获取列标题
        Dim ColHead As New List(Of String)
        ' ColHead keeps column names in grid order; the loop below uses position j for the printed
        ' table and the name to read the grid.
        For Each Col As Foxtable.Col In Table.Cols
            ColHead.Add(Col.Name)
        Next
        '创建PrintDoc对象
        Dim PrintDoc As New Foxtable.PrintDoc
        Dim Table1 As New C1.C1Preview.RenderTable, Text As New C1.C1Preview.RenderText
        PrintDoc.PageSetting.Landscape = True '设为横向打印
        '设置页边距
        PrintDoc.PageSetting.LeftMargin = 10
        PrintDoc.PageSetting.RightMargin = 10
        PrintDoc.PageSetting.TopMargin = 20
        PrintDoc.PageSetting.BottomMargin = 20
        Table1.Style.Spacing.Top = 4 '设置与上面的内容的间距
        '添加报表标题
        Text.Text = Foxtable.GlobalProperties.DataTables("配置表").DataRows(1).Item("值") & "资金流水帐"
        Text.Style.Font = New Font("微软雅黑", 16)
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center '水平对齐
        PrintDoc.Body.Children.Add(Text) '添加对象到打印文件
        '添加查询条件
        Text = New C1.C1Preview.RenderText
        Text.Text = "账户名称: " & Form.Controls(Vars("Pcode") & "Combobox110").value
        Text.Style.Font = New Font("微软雅黑", 10, FontStyle.Bold)
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        PrintDoc.Body.Children.Add(Text)
        '设置报表表格样式
        Table1.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, Color.LightGray)
        Table1.CellStyle.Spacing.All = 1
        Table1.Style.Font = Table.Font '设置字体
        Table1.Rows(0).Style.BackColor = Color.Beige '设置第一行的背景色
        ' Row 0 is the header group and repeats at the top of every page; data starts at printed
        ' row 1, which is why cells use i + 1.
        Table1.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All '页眉重复
        For j As Integer = 0 To Table.Cols.Count - 1 Step 1
            Table1.Cells(0, j).Text = ColHead(j) '填入列标题
            Table1.Cells(0, j).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center '第一行水平居中对齐
            If Table.Cols(ColHead(j)).IsNumeric OrElse Table.Cols(ColHead(j)).IsDate Then
                Table1.Cols(j).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right '数值或日期的列设为靠右对齐
            End If
            '填入数据
            For i As Integer = 0 To Table.Rows.Count - 1 Step 1
                ' Null cells print as an empty string. IIf evaluates both arguments, so Item is
                ' read even for a null cell.
                Table1.Cells(i + 1, j).Text = IIf(Table.Rows(i).IsNull(ColHead(j)), "", Table.Rows(i).Item(ColHead(j)))
            Next
        Next
        '设置各列的宽度
        Table1.Cols(0).Width = 24
        Table1.Cols(1).Width = 25
        Table1.Cols(2).Width = 25
        Table1.Cols(3).Width = 50
        Table1.Cols(4).Width = 25
        Table1.Cols(5).Width = 25
        Table1.Cols(6).Width = 25
        Table1.Cols(7).Width = 25

        PrintDoc.Body.Children.Add(Table1) '添加对象到打印文件
        '写入合计
        If Table.Rows.Count > 0 Then
            Text = New C1.C1Preview.RenderText
            Text.Style.Spacing.Top = 4 '设置与上面的内容的间距
            Text.Style.Spacing.Right = 50 '设置与右边的间距
            Text.Style.Font = Table.Font
            Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left

            Text.Text = "查询期间: " & Form.Controls(Vars("Pcode") & "DateTimePicker110").value & " 至 " & Form.Controls(Vars("Pcode") & "DateTimePicker111").value
            PrintDoc.Body.Children.Add(Text) '添加对象到打印文件
        End If
        '添加制表人等信息
        Text = New C1.C1Preview.RenderText
        Text.Style.Spacing.Top = 4 '设置与上面的内容的间距
        Text.Style.Spacing.Right = 50 '设置与右边的间距
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right '文本右对齐
        Text.Text = "制单人:"

        PrintDoc.Body.Children.Add(Text)
        '设置页眉与页脚
        Dim header As New C1.C1Preview.RenderTable
        header.Cells(0, 0).Text = "打印日期:" & Date.Now
        ' [PageNo] and [PageCount] are placeholders the preview fills in on each page.
        header.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        header.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        header.Cols(1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        header.Style.Borders.Bottom = New C1.C1Preview.LineDef
        header.CellStyle.Spacing.Bottom = 0.5
        header.Style.FontSize = 8

        ' The date and page table is used as a page header here, with a bottom border; AAPP015CB3
        ' places the same table in the footer with a top border.
        PrintDoc.PageHeader = header
        '预览
        PrintDoc.Preview()
        Return Nothing
    End Function
#End Region

#End Region

#Region "盈利分析"
#Region "窗体"
    ''' <summary>
    ''' Fills the 盈利分析 grid with one row per 分厂 from four grouped queries. filter is built from up
    ''' to three optional conditions joined by And; if all three are empty, the grid is left as it
    ''' was.
    ''' </summary>
    Public Function AAPP015CB1(ByVal Args() As Object) As Object
        Vars("Pcode") = "APP015"
        Vars("Pgrid") = "盈利分析"

        Dim Form As Foxtable.WinForm.Form = Forms("Main")
        Dim Table As Foxtable.Table = Form.Controls(Vars("Pcode") & "Table1").Table

        Dim filter As String
        Dim Control As Object = Form.Controls(Vars("Pcode") & "Combobox110")
#Region "设置查询条件"
        If Control.value IsNot Nothing Then
            ' Single quotes in the 分厂 name are doubled so the value stays inside the string
            ' literal.
            filter = "分厂 = '" & CStr(Control.value).Replace("'", "''") & "'"
        End If
        Control = Nothing

        Control = Form.Controls(Vars("Pcode") & "DateTimePicker110")
        If Control.Value IsNot Nothing Then
            ' filter starts as Nothing, which compares equal to "", so the first condition added
            ' gets no leading And.
            If filter > "" Then
                filter &= " And "
            End If
            ' The two pickers give an inclusive range, 单据日期 >= start And 单据日期 <= end, with dates
            ' written between # delimiters.
            filter &= "单据日期 >= #" & Control.Value & "#"
        End If
        Control = Nothing

        Control = Form.Controls(Vars("Pcode") & "DateTimePicker111")
        If Control.Value IsNot Nothing Then
            If filter > "" Then
                filter &= " And "
            End If
            filter &= "单据日期 <= #" & Control.Value & "#"
        End If
        Control = Nothing
#End Region
        If filter > "" Then
            ' Sales: sums 单据子表.金额 as 金额1 for 单据主表 rows with 单据类型 '3', joining the two tables on
            ' 单据编号 and 单据类型.
            Dim SQLGroupTableBuilder1 As New Foxtable.SQLGroupTableBuilder("统计表1", "单据子表")
            SQLGroupTableBuilder1.ConnectionName = "erp"
            Dim JoinColumns1() As String = New String() {"单据编号", "单据类型"}
            Dim JoinColumns2() As String = New String() {"单据编号", "单据类型"}
            SQLGroupTableBuilder1.AddTable("单据子表", JoinColumns1, "单据主表", JoinColumns2, Foxtable.JoinModeEnum.InnerJoin)
            SQLGroupTableBuilder1.Groups.AddDef("分厂")
            SQLGroupTableBuilder1.Totals.AddDef("金额", "金额1", "销售总额", False)
            SQLGroupTableBuilder1.Filter = "{单据主表}.单据类型 = '3' and " & filter

            Dim ds1 As Foxtable.fxDataSource = SQLGroupTableBuilder1.BuildDataSource()

            ' Purchases: the same join restricted to 单据类型 '2', summed as 金额2.
            Dim SQLGroupTableBuilder2 As New Foxtable.SQLGroupTableBuilder("统计表2", "单据子表")
            SQLGroupTableBuilder2.ConnectionName = "erp"
            SQLGroupTableBuilder2.AddTable("单据子表", JoinColumns1, "单据主表", JoinColumns2, Foxtable.JoinModeEnum.InnerJoin)
            SQLGroupTableBuilder2.Groups.AddDef("分厂")
            SQLGroupTableBuilder2.Totals.AddDef("金额", "金额2", "进货总额", False)
            SQLGroupTableBuilder2.Filter = "{单据主表}.单据类型 = '2' and " & filter

            Dim ds2 As Foxtable.fxDataSource = SQLGroupTableBuilder2.BuildDataSource()

            Dim SQLGroupTableBuilder3 As New Foxtable.SQLGroupTableBuilder("统计表3", "资金表")
            SQLGroupTableBuilder3.ConnectionName = "erp"

            ' 资金表 and 运费登记 call their date column 日期, so the condition is rewritten before these
            ' builders use it.
            If filter.Contains("单据日期") Then
                filter = filter.Replace("单据日期", "日期")
            End If

            ' Expenses: 资金表 rows with 单据类别 '5', summed from 支出 as 金额3.
            SQLGroupTableBuilder3.Filter = "单据类别 = '5' and " & filter

            SQLGroupTableBuilder3.Groups.AddDef("分厂")
            SQLGroupTableBuilder3.Totals.AddDef("支出", "金额3", "费用总额", False)

            Dim ds3 As Foxtable.fxDataSource = SQLGroupTableBuilder3.BuildDataSource()

            Dim SQLGroupTableBuilder4 As New Foxtable.SQLGroupTableBuilder("统计表3", "运费登记")
            SQLGroupTableBuilder4.ConnectionName = "erp"

            If filter.Contains("单据日期") Then
                filter = filter.Replace("单据日期", "日期")
            End If

            ' Freight: 运费登记 rows of 类型 '8', summing 增加应付 as 金额4.
            SQLGroupTableBuilder4.Filter = "类型 = '8' and " & filter

            SQLGroupTableBuilder4.Groups.AddDef("分厂")
            SQLGroupTableBuilder4.Totals.AddDef("增加应付", "金额4", "运输费用", False)

            Dim ds4 As Foxtable.fxDataSource = SQLGroupTableBuilder4.BuildDataSource()
            ' The other three sources are merged into ds1 on 分厂, so each 分厂 row carries 金额1 to
            ' 金额4.
            ds1.Combine("分厂", ds2, "分厂")
            ds1.Combine("分厂", ds3, "分厂")
            ds1.Combine("分厂", ds4, "分厂")

            Table.DataSource = ds1
            ' Missing totals count as 0. Example: 金额1 10000, 金额2 6000, 金额3 1500 and no freight row
            ' (金额4 null) give 10000 - 6000 - 1500 - 0 = 2500.
            Table.DataTable.DataCols.Add("利润总额", GetType(Double), "IsNull([金额1],0) - IsNull([金额2],0) - IsNull([金额3],0) - IsNull([金额4],0)")

            ' A grand-total row is added only when no 分厂 was chosen; GroupOn "*" sums the five
            ' columns over all rows under the caption 利润总计.
            If filter.Contains("分厂") = False Then
                Table.SubtotalGroups.Clear()

                Dim SubtotalGroup As New Foxtable.SubtotalGroup
                SubtotalGroup.Aggregate = Foxtable.AggregateEnum.Sum
                SubtotalGroup.GroupOn = "*"
                SubtotalGroup.TotalOn = "金额1,金额2,金额3,金额4,利润总额"
                SubtotalGroup.Caption = "利润总计"
                Table.SubtotalGroups.Add(SubtotalGroup)

                Table.Subtotal(False)
            End If
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Exports the grid's visible rows, with row numbers and cell styles, to Reports\盈利分析.xls under
    ''' the project path, then opens that file through Process.
    ''' </summary>
    Public Function AAPP015CB2(ByVal Args() As Object) As Object
        Vars("Pcode") = "APP015"
        Vars("Pgrid") = "盈利分析"

        Dim Form As Foxtable.WinForm.Form = Forms("Main")
        Dim Table As Foxtable.Table = Form.Controls(Vars("Pcode") & "Table1").Table
        Dim filePath As String = ProjectPath & "Reports\盈利分析.xls"
        Dim sef As New Foxtable.SaveExcelFlags
        sef.RowNumber = True
        sef.CellStyle = True
        sef.VisibleOnly = True '只导出显示的部分
        Table.SaveExcel(filePath, "盈利分析", sef)
        Dim process As New Foxtable.Process
        process.File = filePath
        process.Start()
        Return Nothing
    End Function
    ''' <summary>
    ''' Portrait preview of the profit grid with a fixed five-column layout; the 分厂 line appears
    ''' only when one is selected.
    ''' </summary>
    Public Function AAPP015CB3(ByVal Args() As Object) As Object
        Vars("Pcode") = "APP015"
        Vars("Pgrid") = "盈利分析"

        Dim Form As Foxtable.WinForm.Form = Forms("Main")
        Dim Table As Table = Form.Controls(Vars("Pcode") & "Table1").Table
        '创建PrintDoc对象
        Dim PrintDoc As New Foxtable.PrintDoc
        Dim Table1 As New C1.C1Preview.RenderTable, Text As New C1.C1Preview.RenderText
        '设置页边距
        PrintDoc.PageSetting.LeftMargin = 10
        PrintDoc.PageSetting.RightMargin = 10
        PrintDoc.PageSetting.TopMargin = 20
        PrintDoc.PageSetting.BottomMargin = 20
        Table1.Style.Spacing.Top = 4 '设置与上面的内容的间距
        '添加报表标题
        Text.Text = Foxtable.GlobalProperties.DataTables("配置表").DataRows(1).Item("值") & "经营利润分析表"
        Text.Style.Font = New Font("微软雅黑", 16)
        Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center '水平对齐
        PrintDoc.Body.Children.Add(Text) '添加对象到打印文件
        '添加查询条件
        If Form.Controls(Vars("Pcode") & "Combobox110").value IsNot Nothing Then
            Text = New C1.C1Preview.RenderText
            Text.Text = "分厂: " & Form.Controls(Vars("Pcode") & "Combobox110").value
            Text.Style.Font = New Font("微软雅黑", 10, FontStyle.Bold)
            Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
            PrintDoc.Body.Children.Add(Text)
        End If
        '设置报表表格样式
        Table1.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, Color.LightGray)
        Table1.CellStyle.Spacing.All = 1
        Table1.Style.Font = Table.Font '设置字体
        Table1.Rows(0).Style.BackColor = Color.Beige '设置第一行的背景色
        Table1.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center '第一行水平居中对齐
        Table1.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All '页眉重复
        ' Only 分厂, 金额1, 金额2, 金额3 and 利润总额 are printed; freight (金额4) shows up only within 利润总额.
        Table1.Cols.Count = 5

        For i As Integer = 0 To 4
            Table1.Cols(i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        Next

        Table1.Cells(0, 0).Text = "分厂"
        Table1.Cells(0, 1).Text = "销售总额"
        Table1.Cells(0, 2).Text = "进货总额"
        Table1.Cells(0, 3).Text = "费用总额"
        Table1.Cells(0, 4).Text = "利润总额"

        '填入数据
        With Table
            ' Rows are read by column name, so this relies on the columns AAPP015CB1 creates.
            For i As Integer = 0 To .Rows.Count - 1
                Table1.Cells(i + 1, 0).Text = .Rows(i).Item("分厂")
                Table1.Cells(i + 1, 1).Text = .Rows(i).Item("金额1")
                Table1.Cells(i + 1, 2).Text = .Rows(i).Item("金额2")
                Table1.Cells(i + 1, 3).Text = .Rows(i).Item("金额3")
                Table1.Cells(i + 1, 4).Text = .Rows(i).Item("利润总额")
            Next
        End With
        PrintDoc.Body.Children.Add(Table1) '添加对象到打印文件

        '写入合计
        If Table.Rows.Count > 0 Then
            Text = New C1.C1Preview.RenderText
            Text.Style.Spacing.Top = 4 '设置与上面的内容的间距
            Text.Style.Spacing.Right = 50 '设置与右边的间距
            Text.Style.Font = Table.Font
            Text.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left

            Text.Text = "查询期间: " & Form.Controls(Vars("Pcode") & "DateTimePicker110").value & " 至 " & Form.Controls(Vars("Pcode") & "DateTimePicker111").value
            PrintDoc.Body.Children.Add(Text) '添加对象到打印文件
        End If
        '设置页眉与页脚
        Dim Footer As New C1.C1Preview.RenderTable
        Footer.Cells(0, 0).Text = "打印日期:" & Date.Now
        Footer.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"

        Footer.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        Footer.Cols(1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        Footer.Style.Borders.Top = New C1.C1Preview.LineDef
        Footer.CellStyle.Spacing.Bottom = 0.5
        Footer.Style.FontSize = 8

        PrintDoc.PageFooter = Footer
        '预览
        PrintDoc.Preview()
        Return Nothing
    End Function
#End Region
#End Region

#Region "系统管理"

#Region "配置信息"
    ''' <summary>
    ''' Opens the Xtxx form; AAPP017 and AAPP018 do the same for Xtbf and Xtcs with identical Show
    ''' arguments.
    ''' </summary>
    Public Function AAPP016(ByVal Args() As Object) As Object
        Dim Form As Foxtable.WinForm.Form = Forms("Xtxx")
        Form.Show(Int32.MaxValue, Int32.MaxValue)
        Return Nothing
    End Function
#End Region

#Region "系统备份"
    Public Function AAPP017(ByVal Args() As Object) As Object
        Dim Form As Foxtable.WinForm.Form = Forms("Xtbf")
        Form.Show(Int32.MaxValue, Int32.MaxValue)
        Return Nothing
    End Function
#End Region

#Region "系统初始化"
    Public Function AAPP018(ByVal Args() As Object) As Object
        Dim Form As Foxtable.WinForm.Form = Forms("Xtcs")
        Form.Show(Int32.MaxValue, Int32.MaxValue)
        Return Nothing
    End Function
#End Region
#End Region

End Module
