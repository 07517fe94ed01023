' Holds the button and event handlers for two screens on the form "Main": raw-material purchasing
' (prefix APP005) and payments (prefix APP006). Every handler first sets Vars("Pcode") and
' Vars("Pgrid"), then finds its controls by joining the Pcode prefix to a control name, so the
' prefix must be set before any lookup. The purchase handlers check the four header fields, then
' add a detail line, delete the current line, or save; a save checks the order number against the
' erp database, writes line sums into the header, saves the lines and then the header, and runs
' APP005Cb2. The payment handlers reload the header list through a filter, export it to Excel,
' print it, and add a grand total. Option Compare Text makes string comparisons in this module,
' such as filter > "", ignore case.
Option Compare Text

Imports Foxtable
Imports C1.C1Preview

Partial Public Module UserCode

#Region "原料采购"

#Region "按钮\CB1 增加单头"
    ''' <summary>
    ''' Adds a detail line under the current header. The header fields are checked in a fixed order:
    ''' date, number, supplier, branch. Only the first empty one is reported, and that control gets
    ''' the focus. The new row copies the header's 单据编号 and gets 单据类型 "2", the same type the save
    ''' check and the payment filter use.
    ''' </summary>
    Function AAPP005CB7(ByVal Args() As Object)

        '此处可以放置您自己添加的代码
        Vars("Pcode") = "APP005"
        Vars("Pgrid") = "原料采购"

        Dim form As WinForm.Form = Forms("Main")
        Dim Table1 As Table = form.Controls(Vars("Pcode") & "Table1").Table
        Dim Table2 As Table = form.Controls(Vars("Pcode") & "Table2").Table
        Dim Order_Date As Object = form.Controls(Vars("Pcode") & "DateTimePicker210")
        Dim Order_Code As Object = form.Controls(Vars("Pcode") & "TextBox210")
        Dim Suppliers As Object = form.Controls(Vars("Pcode") & "ComboBox210")
        Dim Subsidiary As Object = form.Controls(Vars("Pcode") & "ComboBox211")

        If Order_Date.Value Is Nothing Then
            MessageBox.Show("请填写采购单日期!")
            form.Controls(Vars("Pcode") & "DateTimePicker210").Select()
            Return Nothing
        End If
        ' Clearing the local variable only drops this reference; the control keeps its value, and
        ' later code finds it again through form.Controls.
        Order_Date = Nothing

        If Order_Code.Value Is Nothing Then
            MessageBox.Show("请填写采购单编号!")
            form.Controls(Vars("Pcode") & "TextBox210").Select()
            Return Nothing
        End If
        Order_Code = Nothing

        If Suppliers.Value Is Nothing Then
            MessageBox.Show("请填写供应商!")
            form.Controls(Vars("Pcode") & "ComboBox210").Select()
            Return Nothing
        End If
        Suppliers = Nothing

        If Subsidiary.Value Is Nothing Then
            MessageBox.Show("请选择分厂!")
            form.Controls(Vars("Pcode") & "ComboBox211").Select()
            Return Nothing
        End If
        Subsidiary = Nothing

        ' With no current header there is no 单据编号 to copy, so the function returns without a
        ' message and adds no line.
        If Table1.Current Is Nothing Then Return Nothing
        Dim newrow As Row = Table2.AddNew
        newrow("单据编号") = Table1.Current.Item("单据编号")
        newrow("单据类型") = "2"

    End Function
#End Region

#Region "按钮\CB2 取消单头"
    ''' <summary>
    ''' Deletes the current detail line if there is one, and does nothing when Table2 has no current
    ''' row. No save call follows here.
    ''' </summary>
    Function AAPP005CB8(ByVal Args() As Object)
        '此处可以放置您自己添加的代码
        Vars("Pcode") = "APP005"
        Vars("Pgrid") = "原料采购"

        Dim form As WinForm.Form = Forms("Main")
        Dim Table2 As Table = form.Controls(Vars("Pcode") & "Table2").Table

        If Not Table2.Current Is Nothing Then Table2.Current.Delete()

    End Function
#End Region

#Region "按钮\CB3 保存"
    ''' <summary>
    ''' Save runs its checks in this order: the four header fields, a unique order number, at least
    ''' one line, then 品名 and 数量 on each line. Any failed check returns before anything is written.
    ''' </summary>
    Function AAPP005CB9(ByVal Args() As Object)
        '此处可以放置您自己添加的代码
        Vars("Pcode") = "APP005"
        Vars("Pgrid") = "原料采购"

        Dim Cmd As SQLCommand
        Dim form As WinForm.Form = Forms("Main")

        Dim Table1 As Table = form.Controls(Vars("Pcode") & "Table1").Table
        Dim Table2 As Table = form.Controls(Vars("Pcode") & "Table2").Table
        Dim Order_Date As Object = form.Controls(Vars("Pcode") & "DateTimePicker210")
        Dim Order_Code As Object = form.Controls(Vars("Pcode") & "TextBox210")
        Dim Suppliers As Object = form.Controls(Vars("Pcode") & "ComboBox210")
        Dim Subsidiary As Object = form.Controls(Vars("Pcode") & "ComboBox211")
        If Order_Date.Value Is Nothing Then
            MessageBox.Show("请填写采购单日期!")
            form.Controls(Vars("Pcode") & "DateTimePicker210").Select()
            Return Nothing
        End If
        Order_Date = Nothing
        If Order_Code.Value Is Nothing Then
            MessageBox.Show("请填写采购单编号!")
            form.Controls(Vars("Pcode") & "TextBox210").Select()
            Return Nothing
        End If
        Order_Code = Nothing
        If Suppliers.Value Is Nothing Then
            MessageBox.Show("请填写供应商名称!")
            form.Controls(Vars("Pcode") & "ComboBox210").Select()
            Return Nothing
        End If
        Suppliers = Nothing
        If Subsidiary.Value Is Nothing Then
            MessageBox.Show("请填写所属分厂!")
            form.Controls(Vars("Pcode") & "ComboBox211").Select()
            Return Nothing
        End If
        Subsidiary = Nothing
        Cmd = New SQLCommand()          '检查单头单号是否有重复情况
        Cmd.ConnectionName = "erp"
        ' Single quotes in the typed number are doubled so the value stays inside the SQL string
        ' literal. Only rows of type '2' are counted, so the same number under another document
        ' type is not a duplicate. The order itself is left out, so an opened order saves again.
        Cmd.CommandText = "select count(*) from {单据主表} where 单据编号 = '" & Replace(form.Controls(Vars("Pcode") & "TextBox210").value, "'", "''") & "' And 单据类型 = '2' And _Identify <> ?"
        ' The current header's _Identify is the parameter. A null becomes "" through & "", and Val
        ' turns that into 0, so only a row whose identity is 0 is left out of the count.
        Cmd.Parameters.Add("@_Identify", Val(Table1.Current("_Identify") & ""))
        ' ExecuteScalar's count is stored as an Integer, and any count above zero blocks the save.
        Dim len As Integer = Cmd.ExecuteScalar
        If len > 0 Then
            MessageBox.Show("采购单编号重复,请仔细核对!")
            form.Controls(Vars("Pcode") & "TextBox210").Select()
            Return Nothing
        End If

        ' A header with no lines is refused, so a saved purchase order always has at least one
        ' line.
        If Table2.Rows.Count = 0 Then
            MessageBox.Show("无效单据,请填写单据明细!")
            Return Nothing
        End If

        Dim row As Row
        ' The first line missing 品名 or 数量 stops the whole save; lines checked before it are not
        ' saved either.
        For Each row In Table2.Rows
            If row.IsNull("品名") OrElse row.IsNull("数量") Then
                MessageBox.Show("请检查品名或数量是否有未填写情况!")
                Return Nothing
            End If
        Next

        ' The header holds the sums of its lines.
        Table1.Current("总数量") = Table2.DataTable.Compute("Sum(数量)")
        ' For two lines with 金额 100 and 250, 总金额 becomes 350; 总数量 is worked out the same way from
        ' 数量.
        Table1.Current("总金额") = Table2.DataTable.Compute("Sum(金额)")
        ' Lines are written before the header, and APP005Cb2 runs only after both saves.
        Table2.DataTable.Save()
        Table1.DataTable.Save()
        Functions.Execute("APP005Cb2")
    End Function
#End Region

#End Region

#Region "付款业务"

#Region "单头列表变动自动加载"
    ''' <summary>
    ''' Builds a load filter for the header list. The account combo gives an exact match, the
    ''' supplier text gives a substring match, and the parts are joined with " And ". For example,
    ''' account A and text 钢 give "账户 = 'A' And 一级单位 like '%钢%' And 单据类型 = '2'". With both empty,
    ''' nothing is reloaded and the list stays as it was.
    ''' </summary>
    Function AAPP006CB1(ByVal Args() As Object)
        '此处可以放置您自己添加的代码
        Vars("Pcode") = "APP006"
        Vars("Pgrid") = "付款业务"
        Dim form As WinForm.Form = Forms("Main")
        Dim Table1 As Table = form.Controls(Vars("Pcode") & "Table1").Table
        Dim filter As String
        Dim combobox_filter As Object = form.Controls(Vars("Pcode") & "Combobox110")
        If combobox_filter.value IsNot Nothing Then
            filter = "账户 = '" & Replace(combobox_filter.value, "'", "''") & "'"
        End If
        combobox_filter = Nothing
        Dim Supplier_filter As Object = form.Controls(Vars("Pcode") & "TextBox110")
        If Supplier_filter.Value IsNot Nothing Then
            ' A filter that is still Nothing compares equal to "", so " And " is added only after
            ' the account part has been set.
            If filter > "" Then filter &= " And "

            filter &= "一级单位 like '%" & Replace(Supplier_filter.value, "'", "''") & "%'"
        End If
        Supplier_filter = Nothing
        If filter > "" Then
            filter &= " And "
            filter &= "单据类型 = '2'"

            Table1.DataTable.LoadFilter = filter
            ' The reloaded rows come sorted by _Identify from highest to lowest.
            Table1.DataTable.LoadOrder = "[_Identify] desc"
            Table1.DataTable.Load(True)
        End If
    End Function
#End Region

#Region "单头+单头明细合并导出"
    ''' <summary>
    ''' Writes Table1 to a fixed file, Reports\付款单据.xls under ProjectPath, on sheet 付款信息. Only
    ''' visible rows and columns are written, with row numbers and cell styles. The file is then
    ''' opened with the program linked to it.
    ''' </summary>
    Function AAPP006CB3(ByVal Args() As Object)
        '此处可以放置您自己添加的代码
        Vars("Pcode") = "APP006"
        Vars("Pgrid") = "付款业务"

        Dim form As WinForm.Form = Forms("Main")
        Dim Table1 As Table = form.Controls(Vars("Pcode") & "Table1").Table
        Dim file = ProjectPath & "Reports\付款单据.xls"


        '导出设置
        Dim settings As New SaveExcelFlags
        settings.RowNumber = True
        settings.CellStyle = True
        settings.VisibleOnly = True

        '导出表格内容
        Table1.SaveExcel(file, "付款信息", settings)

        '打开文件,如果不想打开文件可以不用这两句语句
        Dim pro As New Foxtable.Process
        pro.File = file
        pro.Start()
    End Function

#End Region

#Region "打印付款单"
    ''' <summary>
    ''' Builds a print preview of every row in Table1. It has a title, a six-column table whose
    ''' heading row repeats on each page, one render row per data row, a count row, a signing line,
    ''' and a footer with the print time and page numbers.
    ''' </summary>
    Function AAPP006CB4(ByVal Args() As Object)
        '此处可以放置您自己添加的代码
        Vars("Pcode") = "APP006"
        Vars("Pgrid") = "付款业务"

        Dim form As WinForm.Form = Forms("Main")
        Dim Table1 As Table = form.Controls(Vars("Pcode") & "Table1").Table

        '创建PrintDoc实例,用于生成报表
        Dim doc As New PrintDoc

        Dim renderTable As New RenderTable        '创建一个RenderTable实例用于打印表格
        Dim renderText As New RenderText          '创建一个Rendertext实例用于生成文本
        '页面设置
        doc.PageSetting.LeftMargin = 10
        doc.PageSetting.RightMargin = 10
        doc.PageSetting.TopMargin = 20
        doc.PageSetting.BottomMargin = 20

        renderTable.Style.Spacing.Top = 4

        '标题
        renderText.Text = DataTables("配置表").DataRows(1).Item("值") & "付款单列表"      '标题文本
        renderText.Style.Font = New Font("微软雅黑", 16)                                              '标题字号
        renderText.Style.TextAlignHorz = AlignHorzEnum.Center                                        '标体对齐方式
        doc.Body.Children.Add(renderText)                                                            '把文本框添加到doc

        '创建表格
        renderTable.Style.GridLines.All = New LineDef(0.3, Color.LightGray)
        renderTable.CellStyle.Spacing.All = 1                                               '设置表格空白为1mm
        renderTable.Style.Font = Table1.Font                                                      '设置打印表的文字与窗体上表格一致

        renderTable.Rows(0).Style.BackColor = Color.Beige
        renderTable.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center                        '设置第一行标题栏的表头对齐方式

        ' RowGroups(0, 1) covers only row 0, the heading row, so that row is the one repeated on
        ' later pages.
        renderTable.RowGroups(0, 1).Header = TableHeaderEnum.All   '表头在打印多页时自动重复打印

        renderTable.Cols.Count = 6                                                                      '设置列数
        renderTable.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center                           '指定每列文字的对齐方式
        renderTable.Cols(3).Style.TextAlignHorz = AlignHorzEnum.Center
        renderTable.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
        renderTable.Cols(5).Style.TextAlignHorz = AlignHorzEnum.Center

        renderTable.Cells(0, 0).Text = "序号"
        renderTable.Cells(0, 1).Text = "日期"
        renderTable.Cells(0, 2).Text = "结算账户"
        renderTable.Cells(0, 3).Text = "供应商"
        renderTable.Cells(0, 4).Text = "金额"
        renderTable.Cells(0, 5).Text = "备注"


        '取表中数据
        With Table1
            ' Data row i goes to render row i + 1 because row 0 holds the headings, so 序号 counts
            ' from 1.
            For i As Integer = 0 To .Rows.Count - 1
                renderTable.Cells(i + 1, 0).Text = i + 1
                renderTable.Cells(i + 1, 1).Text = .Rows(i).Item("日期")
                renderTable.Cells(i + 1, 2).Text = .Rows(i).Item("账户")
                renderTable.Cells(i + 1, 3).Text = .Rows(i).Item("一级单位")
                renderTable.Cells(i + 1, 4).Text = .Rows(i).Item("金额")
                renderTable.Cells(i + 1, 5).Text = .Rows(i).Item("备注")
            Next
        End With
        '调整列宽
        renderTable.Cols(0).Width = 10
        renderTable.Cols(1).Width = 20
        renderTable.Cols(2).Width = 40
        renderTable.Cols(3).Width = 60
        renderTable.Cols(4).Width = 20

        '合计行
        Dim n As Integer = renderTable.Rows.Count + 1
        renderTable.Cells(n, 0).SpanCols = 3
        renderTable.Cells(n, 0).Style.TextAlignHorz = AlignHorzEnum.Center
        renderTable.Cells(n, 0).Text = "当前合计:  " & Table1.Rows.Count & "笔付款业务."
        doc.Body.Children.Add(renderTable)                  '将renderTable加入到doc

        '制单:
        Dim righttext As New RenderText
        righttext.Style.Spacing.Top = 4
        righttext.Style.Spacing.Right = 50
        righttext.Style.Font = Table1.Font
        righttext.Style.TextAlignHorz = AlignHorzEnum.Left
        righttext.Text = "制单:"
        doc.Body.Children.Add(righttext)

        '创建一个RenderTable实例，用于生成页脚
        Dim renderTable2 As New RenderTable

        '设置第一个单元格的文本，包含日期信息
        renderTable2.Cells(0, 0).Text = "打印日期:" & Date.Now
        '设置第二个单元格的文本，包含页码信息
        renderTable2.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        '设置第一列靠左对齐
        renderTable2.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
        '设置第二列居右对齐
        renderTable2.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
        '设置顶部边线
        renderTable2.Style.Borders.Top = New LineDef
        '设置底部空白为0.5毫米
        renderTable2.CellStyle.Spacing.Bottom = 0.5
        '设置文本字号为8
        renderTable2.Style.FontSize = 8

        ' Set as the page footer, this table prints at the bottom of every page.
        doc.PageFooter = renderTable2

        '呈现报表
        doc.Preview()
    End Function

#End Region

#Region "合计"
    Function AAPP006CB5(ByVal Args() As Object)
        '此处可以放置您自己添加的代码
        Vars("Pcode") = "APP006"
        Vars("Pgrid") = "付款业务"
        With Forms("Main")
            Dim tb As Table = .Controls(Vars("Pcode") & "Table1").Table

            ' Clearing the old subtotal groups first means a repeated click rebuilds the one total
            ' instead of adding a second one.
            tb.SubtotalGroups.Clear()
            Dim sg1 As New Foxtable.SubtotalGroup
            sg1.Aggregate = Foxtable.AggregateEnum.Sum
            ' GroupOn "*" makes one group over all rows, so 总计 is the sum of 金额 over every
            ' payment shown, placed above the data.
            sg1.GroupOn = "*"
            sg1.TotalOn = "金额"
            sg1.Caption = "总计"
            tb.GroupAboveData = True
            tb.SubtotalGroups.Add(sg1)
            tb.Subtotal()
        End With

    End Function
#End Region

#End Region
End Module
