' Saves goods-receipt slips, exports and prints the receipt ledger, and queries and exports
' payables, all on grids of the "Main" form. Each function first writes a page code into the
' shared Vars("Pcode") and then finds its controls by that code plus a suffix, so the code must be
' set before any control lookup. Saving checks the header controls, checks the slip number against
' the erp database and checks the lines. It then rolls line totals into the header, saves lines
' and header, and runs APP021Cb2. The payables query builds a filter from optional controls and
' changes the grid only when at least one condition is given.
Option Compare Text
Imports Foxtable.GlobalProperties

Partial Module UserCode

    Public Function AAPP021CB9(ByVal ParamArray Args()) '保存入库单

        ' Pcode decides which controls the lookups below find, e.g. "APP021" & "Table1" resolves
        ' the control APP021Table1.
        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP021"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "成品入库"

        Dim form As Foxtable.WinForm.Form = Forms("Main")

        Dim Table1 As Foxtable.Table = form.Controls(Vars.Var("Pcode") & "Table1").Table  '主表
        Dim Table2 As Foxtable.Table = form.Controls(Vars.Var("Pcode") & "Table2").Table  '明细表

        Dim DateTimePicker210 As Object = form.Controls(Vars.Var("Pcode") & "DateTimePicker210") '入库日期
        Dim TextBox210 As Object = form.Controls(Vars.Var("Pcode") & "TextBox210") ' 入库单编号
        Dim ComboBox210 As Object = form.Controls(Vars.Var("Pcode") & "ComboBox210") ' 入库分厂

        ' Date, number and plant are checked in this order; the first missing one shows a message,
        ' focuses its control and returns Nothing, so nothing is written.
        If DateTimePicker210.Value Is Nothing Then
            MessageBox.Show("请填写入库单日期!")
            form.Controls(Vars.Var("Pcode") & "DateTimePicker210").Select()
            Return Nothing
        End If

        If TextBox210.Value Is Nothing Then
            MessageBox.Show("请填写入库单编号!")
            form.Controls(Vars.Var("Pcode") & "TextBox210").Select()
            Return Nothing
        End If

        If ComboBox210.Value Is Nothing Then
            MessageBox.Show("请填写入库分厂!")
            form.Controls(Vars.Var("Pcode") & "ComboBox210").Select()
            Return Nothing
        End If

        '检查单据编号
        Dim cmd = New Foxtable.SQLCommand
        cmd.ConnectionName = "erp"
        ' Single quotes are doubled so a slip number containing ' stays inside the string literal.
        ' Only slip type '1' is counted, so the same number under another type is not rejected.
        ' The slip itself is left out, so an opened slip saves again.
        cmd.CommandText = "select count(*) from {单据主表} where 单据编号 = '" & Replace(form.Controls(Vars.Var("Pcode") & "TextBox210").value & "", "'", "''") & "'" & " And 单据类型 = '1' And _Identify <> ?"
        ' The single ? placeholder receives the current header's _Identify; Val turns an empty
        ' value into 0.
        cmd.Parameters.Add("@_Identify", Val(Table1.Current("_Identify") & ""))
        ' A count above zero means another type-1 slip already uses this number.
        Dim number As Integer = cmd.ExecuteScalar()

        If number > 0 Then
            MessageBox.Show("入库单编号重复,请仔细核对!")
            form.Controls(Vars.Var("Pcode") & "TextBox210").Select()
            Return Nothing
        End If

        '判断明细表有效性
        If Table2.Rows.count = 0 Then
            MessageBox.Show("无效单据,请填写单据明细!")
            Return Nothing
        End If

        '检查明细表数量和品名
        For Each Trow As Foxtable.Row In Table2.Rows
            ' One line without a name or quantity aborts the whole save, before the totals are
            ' computed or anything is saved.
            If Trow.IsNull("品名") OrElse Trow.IsNull("数量") Then
                MessageBox.Show("请检查品名或数量是否有未填写情况!")
                Return Nothing
            End If
        Next

        ' The header holds the sums of its lines.
        Table1.Current("总数量") = Table2.DataTable.Compute("Sum(数量)")
        Table1.Current("总金额") = Table2.DataTable.Compute("Sum(金额)")
        ' Lines are saved before the header; if the first save throws, the header save is never
        ' reached.
        Table2.DataTable.Save()
        Table1.DataTable.Save()

        ' Runs only after both saves have returned.
        Functions.Execute("APP021Cb2")

    End Function

    Public Function AAPP022CB1(ByVal ParamArray Args()) '导出入库明细帐

        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP022"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "入库明细账"

        Dim form As Foxtable.WinForm.Form = Forms("Main")
        Dim Table1 As Foxtable.Table = form.Controls(Vars.Var("Pcode") & "Table1").Table  '数据表

        ' The same path is used on every export, so the file lands in the project's Reports
        ' folder.
        Dim xls As String = Foxtable.GlobalProperties.ProjectPath & "Reports\入库明细账.xls"

        '按格式导出到Excel文件
        Dim Flags As New Foxtable.SaveExcelFlags
        ' The export adds row numbers, keeps cell styles and writes only visible rows and columns.
        Flags.RowNumber = True
        Flags.CellStyle = True
        Flags.VisibleOnly = True
        Table1.SaveExcel(xls, "入库明细账", Flags)

        Dim ps As New Foxtable.Process

        ' Starting the file path opens it with whatever program the system associates with .xls.
        ps.File = xls
        ps.Start()

    End Function

    Public Function AAPP022CB2(ByVal ParamArray Args()) '入库单查询

        Foxtable.GlobalProperties.Forms("Cx_rk").Show(Integer.MaxValue, Integer.MaxValue)

    End Function

    Public Function AAPP022CB3(ByVal ParamArray Args()) ' 打印所有入库单

        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP022"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "入库明细账"

        Dim form As Foxtable.WinForm.Form = Forms("Main")
        Dim Table1 As Foxtable.Table = form.Controls(Vars.Var("Pcode") & "Table1").Table

        '创建打印文件
        Dim Doc As New Foxtable.PrintDoc

        Doc.PageSetting.LeftMargin = 10
        Doc.PageSetting.RightMargin = 10
        Doc.PageSetting.TopMargin = 20
        Doc.PageSetting.BottomMargin = 20

        '创建一个表格输出到打印文件
        Dim rt As New C1.C1Preview.RenderTable
        rt.Style.Spacing.Top = 4

        '创建文本输出到文件
        Dim rtxt3 As New C1.C1Preview.RenderText()
        ' DataRows(1) is the second row of 配置表, since indexes start at 0; its 值 prefixes the
        ' title.
        rtxt3.Text = Foxtable.GlobalProperties.DataTables("配置表").DataRows(1)("值") & "入库单列表"
        rtxt3.Style.Font = New Font("微软雅黑", 16)
        rtxt3.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        Doc.Body.Children.Add(rtxt3)
        '设置表格的一些属性
        rt.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, Color.LightGray)
        rt.CellStyle.Spacing.All = 1
        rt.Style.Font = Table1.Font

        '设置第1行的背景色、对齐方式
        rt.Rows(0).Style.BackColor = Color.Beige
        rt.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' Row 0 is marked as the table header, so it repeats on every printed page.
        rt.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        ' Eight columns, one per header cell set below.
        rt.Cols.Count = 8
        '设置列的对齐方式
        rt.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        rt.Cols(3).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        rt.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        rt.Cols(5).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        '设置表头
        rt.Cells(0, 0).Text = "序号"
        rt.Cells(0, 1).Text = "单据日期"
        rt.Cells(0, 2).Text = "单据编号"
        rt.Cells(0, 3).Text = "分厂"
        rt.Cells(0, 4).Text = "品名"
        rt.Cells(0, 5).Text = "规格"
        rt.Cells(0, 6).Text = "单位"
        rt.Cells(0, 7).Text = "数量"
        '循环输出数据到表格的各个行
        Dim i As Integer
        With Table1
            ' Data row i goes to table row i+1 because row 0 holds the headers; with 3 rows, table
            ' rows 1 to 3 are filled and numbered 1 to 3.
            For i = 0 To .Rows.Count - 1
                rt.Cells(i + 1, 0).Text = i + 1
                rt.Cells(i + 1, 1).Text = .Rows(i).Item("单据日期")
                rt.Cells(i + 1, 2).Text = .Rows(i).Item("单据编号")
                rt.Cells(i + 1, 3).Text = .Rows(i).Item("分厂")
                rt.Cells(i + 1, 4).Text = .Rows(i).Item("品名")
                rt.Cells(i + 1, 5).Text = .Rows(i).Item("规格")
                rt.Cells(i + 1, 6).Text = .Rows(i).Item("单位")
                rt.Cells(i + 1, 7).Text = .Rows(i).Item("数量")
            Next
        End With

        ' 设置列宽
        rt.Cols(0).Width = 10
        rt.Cols(1).Width = 20
        rt.Cols(2).Width = 20
        rt.Cols(3).Width = 20
        rt.Cols(4).Width = 40
        rt.Cols(5).Width = 20

        '合并并设置注释行
        Dim Index As Integer = rt.Rows.Count + 1
        rt.Cells(Index, 0).SpanCols = 3
        rt.Cells(Index, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        rt.Cells(Index, 0).Text = "当前合计:  " & Table1.Rows.Count & "张入库单."

        '将表格添加到打印对象。如果有多个表格，也可以都添加进去
        Doc.Body.Children.Add(rt)

        Dim rtxt4 As New C1.C1Preview.RenderText()
        rtxt4.Style.Spacing.Top = 4
        rtxt4.Style.Spacing.Right = 50
        rtxt4.Style.Font = Table1.Font
        rtxt4.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rtxt4.Text = "制单:"
        Doc.Body.Children.Add(rtxt4)
        '创建一个表格渲染对象
        Dim rt2 As New C1.C1Preview.RenderTable

        rt2.Cells(0, 0).Text = "打印日期:" & Date.Now
        ' [PageNo] and [PageCount] are filled in by the preview engine for each page.
        rt2.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        '水平向左对齐
        rt2.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        '第2列向右对齐
        rt2.Cols(1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        '添加一个线条
        rt2.Style.Borders.Top = New C1.C1Preview.LineDef
        '设置单元格之间的间距.
        rt2.CellStyle.Spacing.Bottom = 0.5
        '这样内容能完整显示
        rt2.Style.FontSize = 8
        ' The footer table is drawn on every page, below the body.
        Doc.PageFooter = rt2

        '直接预览当前文件
        Doc.Preview()

    End Function

    Public Function AAPP023CB1(ByVal ParamArray Args())

        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP023"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "应付账款"

        Dim form As Foxtable.WinForm.Form = Forms("Main")

        ' sqlWhere starts as Nothing, which VB compares as an empty string, so the first condition
        ' gets no leading " And ".
        Dim sqlWhere As String

        Dim Table1 As Foxtable.Table = form.Controls(Vars.Var("Pcode") & "Table1").Table

        Dim Combobox110 As Object = form.Controls(Vars.Var("Pcode") & "Combobox110")
        If Combobox110.value IsNot Nothing Then
            ' Single quotes in the unit name are doubled so it stays inside the string literal.
            sqlWhere = "一级单位 = '" & Replace(Combobox110.value & "", "'", "''") & "'"
        End If

        Dim DateTimePicker110 As Object = form.Controls(Vars.Var("Pcode") & "DateTimePicker110")
        If DateTimePicker110.Value IsNot Nothing Then
            If sqlWhere > "" Then
                sqlWhere = sqlWhere & " And "
            End If
            ' The picker value is joined as text between # delimiters as a date literal.
            sqlWhere = sqlWhere & "日期 >= #" & DateTimePicker110.Value & "#"
        End If

        Dim DateTimePicker111 As Object = form.Controls(Vars.Var("Pcode") & "DateTimePicker111")
        If DateTimePicker111.Value IsNot Nothing Then
            If sqlWhere > "" Then
                sqlWhere = sqlWhere & " And "
            End If
            sqlWhere = sqlWhere & "日期 <= #" & DateTimePicker111.Value & "#"
        End If

        ' Without any condition the function ends here and the grid keeps its data; type '2' is
        ' only added when a condition exists.
        If sqlWhere > "" Then '如果有查询条件
            sqlWhere += " And "
            sqlWhere += "类型 = '2'"

            ' 定义SQL表,   查询数据
            Dim tb As New Foxtable.SQLJoinTableBuilder("查询表1", "应收应付")

            tb.ConnectionName = "erp"

            ' When one unit is filtered, every row would show the same unit, so the supplier
            ' column is left out and rows are ordered by _Identify alone.
            If sqlWhere.Contains("一级单位") = False Then
                tb.AddExp("供应商", "一级单位")
            End If

            tb.AddCols("日期", "科目")

            ' Each source column is shown under a payables name, e.g. 贷方 appears as 增加应付.
            tb.AddExp("期初应付", "期初")
            tb.AddExp("增加应付", "贷方")
            tb.AddExp("减少应付", "借方")
            tb.AddExp("结余应付", "结余")

            If sqlWhere.Contains("一级单位") = False Then
                tb.Order = "一级单位,[_Identify]"
            Else
                tb.Order = "[_Identify]"
            End If

            tb.Filter = sqlWhere

            ' Building the data source runs the query and replaces what the grid showed.
            Table1.DataSource = tb.BuildDataSource

        End If

    End Function

    Public Function AAPP023CB2(ByVal ParamArray Args())

        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP023"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "应付账款"

        Dim form As Foxtable.WinForm.Form = Forms("Main")
        Dim Table1 As Foxtable.Table = form.Controls(Vars.Var("Pcode") & "Table1").Table

        ' Same export and open steps as the receipt ledger, with its own file and sheet name.
        Dim xls As String = Foxtable.GlobalProperties.ProjectPath & "Reports\应付账款.xls"
        '按格式导出到Excel文件
        Dim Flags As New Foxtable.SaveExcelFlags
        Flags.RowNumber = True
        Flags.CellStyle = True
        Flags.VisibleOnly = True

        Table1.SaveExcel(xls, "应付账款", Flags)

        Dim ps As New Foxtable.Process

        ps.File = xls
        ps.Start()

    End Function
End Module
