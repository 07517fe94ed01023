' Provides the button actions for the payables and receipts screens on the "Main" form. Each
' function first writes the shared variables "Pcode" and "Pgrid", then finds its controls by
' joining Pcode with a control suffix, so the Pcode assignment must come before any control
' lookup. The payables action builds a printable preview of the grid. The receipt actions reload
' the grid from a filter, export it to Excel and open it, print a receipt list, or add a
' grand-total row. Option Compare Text makes the string comparisons below, such as Filter > "",
' ignore case.
Option Compare Text
Imports Foxtable
Imports Foxtable.Public
Imports Foxtable.Lib
Imports C1.Win.C1FlexGrid
Imports C1.C1Preview

Partial Public Module UserCode

#Region "基础菜单"

#Region "应付账款查询"

    ''' <summary>
    ''' Builds a C1Preview document from whatever rows the payables grid currently shows, and does
    ''' not query the data again.
    ''' </summary>
    Function AAPP023CB3(ByVal ParamArray Args() As Object)

        Vars.Var("Pcode") = "APP023"
        Vars.Var("Pgrid") = "应付账款"

        Dim Frm As Foxtable.WinForm.Form = Forms("Main")
        ' The grid is found by name as Pcode & "Table1", which here gives "APP023Table1"; that is
        ' why Pcode is set just above.
        Dim T As Table = Frm.Controls(Vars.Var("Pcode") & "Table1").Table

        '创建各项打印控件
        Dim doc As New PrintDoc
        Dim LabelTable As New C1.C1Preview.RenderTable

        Dim DepartTitle As New RenderText

        doc.PageSetting.LeftMargin = 10
        doc.PageSetting.RightMargin = 10
        doc.PageSetting.TopMargin = 20
        doc.PageSetting.BottomMargin = 20

        LabelTable.Style.Spacing.Top = 4

        ' The report title is the 值 column of the row at index 1 of 配置表, followed by the report
        ' name.
        DepartTitle.Text = DataTables("配置表").DataRows(1).Item("值") & "应付账款"

        DepartTitle.Style.Font = New Font("微软雅黑", 16)
        DepartTitle.Style.TextAlignHorz = AlignHorzEnum.Center

        doc.Body.Children.Add(DepartTitle)


        ' When the grid has no 供应商 column, it holds one supplier's rows, so that supplier's name
        ' is printed as a subheading from Combobox110 instead of as a column.
        If T.Cols.Contains("供应商") = False Then
            DepartTitle = New RenderText

            DepartTitle.Text = "供应商名称: " & Frm.Controls(Vars.Var("Pcode") & "Combobox110").value

            DepartTitle.Style.Font = New Font("微软雅黑", 10, FontStyle.Bold)
            DepartTitle.Style.TextAlignHorz = AlignHorzEnum.Left

            doc.Body.Children.Add(DepartTitle)

        End If


        LabelTable.Style.GridLines.All = New LineDef(0.3, Color.LightGray)
        LabelTable.CellStyle.Spacing.All = 1
        LabelTable.Style.Font = T.Font

        LabelTable.Rows(0).Style.BackColor = Color.Beige
        LabelTable.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' Marks row 0 as a table header that C1Preview repeats at the top of every page the table
        ' spans.
        LabelTable.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        ' Seven columns match the seven header cells set below. Columns 0 and 3–5 are centered;
        ' the balance column 6 keeps the default alignment.
        LabelTable.Cols.Count = 7
        LabelTable.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        LabelTable.Cols(3).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        LabelTable.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        LabelTable.Cols(5).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center

        If T.Cols.Contains("供应商") Then
            LabelTable.Cells(0, 0).Text = "供应商"
        Else
            LabelTable.Cells(0, 0).Text = "序号"
        End If

        LabelTable.Cells(0, 1).Text = "日期"
        LabelTable.Cells(0, 2).Text = "科目"
        LabelTable.Cells(0, 3).Text = "期初应付"
        LabelTable.Cells(0, 4).Text = "增加应付"
        LabelTable.Cells(0, 5).Text = "减少应付"
        LabelTable.Cells(0, 6).Text = "结余应付"

        Dim Item As Integer


        With T
            ' Grid row Item goes to table row Item + 1 because row 0 is the header. For example,
            ' the third grid row (Item 2) lands in table row 3, and without a supplier column its
            ' column 0 shows 3.
            For Item = 0 To .Rows.Count - 1

                If T.Cols.Contains("供应商") Then
                    LabelTable.Cells(Item + 1, 0).Text = .Rows(Item)("供应商")
                Else
                    LabelTable.Cells(Item + 1, 0).Text = Item + 1
                End If
                LabelTable.Cells(Item + 1, 1).Text = .Rows(Item)("日期")
                LabelTable.Cells(Item + 1, 2).Text = .Rows(Item)("科目")
                LabelTable.Cells(Item + 1, 3).Text = .Rows(Item)("期初应付")
                LabelTable.Cells(Item + 1, 4).Text = .Rows(Item)("增加应付")
                LabelTable.Cells(Item + 1, 5).Text = .Rows(Item)("减少应付")
                LabelTable.Cells(Item + 1, 6).Text = .Rows(Item)("结余应付")
            Next
        End With

        ' The supplier column gets width 50 to fit names; the serial-number column needs only 10.
        If T.Cols.Contains("供应商") Then
            LabelTable.Cols(0).Width = 50
        Else
            LabelTable.Cols(0).Width = 10
        End If

        LabelTable.Cols(1).Width = 30
        LabelTable.Cols(2).Width = 30

        doc.Body.Children.Add(LabelTable)

        ' The query-period line is added only when rows exist. It reads the two date pickers'
        ' values as the start and end.
        If T.Rows.Count > 0 Then
            DepartTitle = New RenderText
            DepartTitle.Style.Spacing.Top = 4
            DepartTitle.Style.Spacing.Right = 50
            DepartTitle.Style.Font = T.Font
            DepartTitle.Style.TextAlignHorz = AlignHorzEnum.Left
            DepartTitle.Text = "查询期间: " & Frm.Controls(Vars.Var("Pcode") & "DateTimePicker110").value & " 至 " & Frm.Controls(Vars.Var("Pcode") & "DateTimePicker111").value
            doc.Body.Children.Add(DepartTitle)
        End If

        '页脚:打印日期与页码
        Dim Ftable As New RenderTable
        ' [PageNo] and [PageCount] are tags that C1Preview fills in on each rendered page.
        Ftable.Cells(0, 0).Text = "打印日期:" & Date.Now
        Ftable.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        Ftable.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
        Ftable.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
        Ftable.Style.Borders.Top = New C1.C1Preview.LineDef

        Ftable.CellStyle.Spacing.Bottom = 0.5
        Ftable.Style.FontSize = 8

        doc.PageFooter = Ftable

        '预览
        doc.Preview()

    End Function

#End Region

#Region "收款业务"

    ''' <summary>
    ''' Reloads the receipts grid from the database with a filter built from the account box and the
    ''' text box. Single quotes are doubled so a value like O'Neil becomes O''Neil inside the SQL
    ''' literal.
    ''' </summary>
    Function AAPP024CB1(ByVal ParamArray Args() As Object)

        Vars.Var("Pcode") = "APP024"
        Vars.Var("Pgrid") = "收款业务"

        Dim Frm As Foxtable.WinForm.Form = Forms("Main")

        Dim T As Foxtable.Table = Frm.Controls(Vars.Var("Pcode") & "Table1").Table

        Dim Filter As String
        With Frm.Controls(Vars.Var("Pcode") & "Combobox110")
            If .value Is Nothing = False Then Filter = "账户 = '" & CStr(.value).Replace("'", "''") & "'"
        End With

        With Frm.Controls(Vars.Var("Pcode") & "TextBox110")
            If .Value Is Nothing = False Then
                ' Filter starts as Nothing, which compares equal to "", so " And " is added only
                ' after the account condition exists.
                If Filter > "" Then Filter &= " And "
                Filter &= "一级单位 like '%" & CStr(.value).Replace("'", "''") & "%'"
            End If
        End With

        ' If neither box has a value, nothing is reloaded and the grid keeps its current rows.
        ' Otherwise the document-type condition 单据类型 = '3' is added, and rows load newest first by
        ' _Identify.
        If Filter > "" Then
            Filter &= " And "
            Filter &= "单据类型 = '3'"
            T.DataTable.LoadFilter = Filter
            T.DataTable.LoadOrder = "[_Identify] desc"
            T.DataTable.Load(True)
        End If


    End Function

    Function AAPP024CB3(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP024"
        Vars.Var("Pgrid") = "收款业务"

        Dim Frm As Foxtable.WinForm.Form = Forms("Main")
        Dim T As Foxtable.Table = Frm.Controls(Vars.Var("Pcode") & "Table1").Table

        ' Uses a fixed file under the project's Reports folder, so each export writes to the same
        ' path.
        Dim Path As String = ProjectPath & "Reports\收款单据.xls"

        Dim Flags As New SaveExcelFlags

        '保存行号
        Flags.RowNumber = True
        '保存单元格格式
        Flags.CellStyle = True
        '只保存可见列
        Flags.VisibleOnly = True

        ' Exports the grid's visible columns with row numbers and cell formats into a sheet named
        ' 收款信息.
        T.SaveExcel(Path, "收款信息", Flags)

        Dim P As New Foxtable.Process

        ' Starts the saved file through a Foxtable Process, so it opens after the export finishes.
        P.File = Path
        P.Start()

    End Function

    ''' <summary>
    ''' Prints the receipts grid with the same layout rules as the payables report, but with fixed
    ''' columns and a summary row.
    ''' </summary>
    Function AAPP024CB4(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP024"
        Vars.Var("Pgrid") = "收款业务"

        Dim Frm As Foxtable.WinForm.Form = Forms("Main")
        Dim T As Table = Frm.Controls(Vars.Var("Pcode") & "Table1").Table

        '创建各项打印控件
        Dim doc As New PrintDoc
        Dim LabelTable As New C1.C1Preview.RenderTable

        Dim DepartTitle As New RenderText

        doc.PageSetting.LeftMargin = 10
        doc.PageSetting.RightMargin = 10
        doc.PageSetting.TopMargin = 20
        doc.PageSetting.BottomMargin = 20

        LabelTable.Style.Spacing.Top = 4

        DepartTitle.Text = DataTables("配置表").DataRows(1).Item("值") & "收款单列表"


        DepartTitle.Style.Font = New Font("微软雅黑", 16)
        DepartTitle.Style.TextAlignHorz = AlignHorzEnum.Center

        doc.Body.Children.Add(DepartTitle)

        LabelTable.Style.GridLines.All = New LineDef(0.3, Color.LightGray)
        LabelTable.CellStyle.Spacing.All = 1
        LabelTable.Style.Font = T.Font

        LabelTable.Rows(0).Style.BackColor = Color.Beige
        LabelTable.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        LabelTable.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        LabelTable.Cols.Count = 7
        LabelTable.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        LabelTable.Cols(3).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        LabelTable.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        LabelTable.Cols(5).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center

        LabelTable.Cells(0, 0).Text = "序号"
        LabelTable.Cells(0, 1).Text = "日期"
        LabelTable.Cells(0, 2).Text = "结算账户"
        LabelTable.Cells(0, 3).Text = "业务员"
        LabelTable.Cells(0, 4).Text = "工地名称"
        LabelTable.Cells(0, 5).Text = "金额"
        LabelTable.Cells(0, 6).Text = "备注"

        Dim Item As Integer


        With T
            For Item = 0 To .Rows.Count - 1

                LabelTable.Cells(Item + 1, 0).Text = Item + 1
                LabelTable.Cells(Item + 1, 1).Text = .Rows(Item)("日期")
                ' The header labels differ from the source columns: 结算账户 shows 账户, 业务员 shows 一级单位
                ' and 工地名称 shows 二级单位.
                LabelTable.Cells(Item + 1, 2).Text = .Rows(Item)("账户")
                LabelTable.Cells(Item + 1, 3).Text = .Rows(Item)("一级单位")
                LabelTable.Cells(Item + 1, 4).Text = .Rows(Item)("二级单位")
                LabelTable.Cells(Item + 1, 5).Text = .Rows(Item)("金额")
                LabelTable.Cells(Item + 1, 6).Text = .Rows(Item)("备注")
            Next
        End With


        ' Widths are set for columns 0–5 only; column 6 (备注) keeps the table's default width.
        LabelTable.Cols(0).Width = 10
        LabelTable.Cols(1).Width = 20
        LabelTable.Cols(2).Width = 30
        LabelTable.Cols(3).Width = 20
        LabelTable.Cols(4).Width = 40
        LabelTable.Cols(5).Width = 30

        ' Rows.Count already includes the header and data rows, so with 4 receipts the count is 5
        ' and the summary goes to row 6, one row below the next free row 5.
        Dim SumRowIndex As Integer = LabelTable.Rows.Count + 1

        ' The summary cell spans columns 0–2 and states how many receipts there are, not their
        ' total amount.
        LabelTable.Cells(SumRowIndex, 0).SpanCols = 3
        LabelTable.Cells(SumRowIndex, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center

        LabelTable.Cells(SumRowIndex, 0).Text = "当前合计:  " & T.Rows.Count & "笔收款业务."

        doc.Body.Children.Add(LabelTable)

        DepartTitle = New RenderText
        DepartTitle.Style.Spacing.Top = 4
        DepartTitle.Style.Spacing.Right = 50
        DepartTitle.Style.Font = T.Font
        DepartTitle.Style.TextAlignHorz = AlignHorzEnum.Left
        ' Adds a "制单:" line under the table, left blank to be filled in by hand.
        DepartTitle.Text = "制单:"
        doc.Body.Children.Add(DepartTitle)

        '页脚:打印日期与页码
        Dim Ftable As New RenderTable
        Ftable.Cells(0, 0).Text = "打印日期:" & Date.Now
        Ftable.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        Ftable.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
        Ftable.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
        Ftable.Style.Borders.Top = New C1.C1Preview.LineDef

        Ftable.CellStyle.Spacing.Bottom = 0.5
        Ftable.Style.FontSize = 8

        doc.PageFooter = Ftable

        '预览
        doc.Preview()
    End Function

    ''' <summary>
    ''' Adds a single grand-total row for 金额 to the receipts grid.
    ''' </summary>
    Function AAPP024CB5(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP024"
        Vars.Var("Pgrid") = "收款业务"
        With Forms("Main")
            Dim tb As Table = .Controls(Vars.Var("Pcode") & "Table1").Table

            ' Clears existing subtotal groups first, so repeated clicks replace the total row
            ' rather than adding another one.
            tb.SubtotalGroups.Clear()
            Dim sg1 As New Foxtable.SubtotalGroup
            sg1.Aggregate = Foxtable.AggregateEnum.Sum
            ' GroupOn "*" makes one group over all rows, so 总计 is the sum of 金额 over every
            ' receipt shown, placed above the data.
            sg1.GroupOn = "*"
            sg1.TotalOn = "金额"
            sg1.Caption = "总计"
            ' GroupAboveData puts the 总计 row above the receipts instead of below them.
            tb.GroupAboveData = True
            tb.SubtotalGroups.Add(sg1)
            tb.Subtotal()
        End With

    End Function

#End Region


#End Region

End Module
