' Drives a purchase order screen on the "Main" form, with a header grid of orders (Table1) and a
' detail grid of the current order's lines (Table2), shown in the list and edit panels of a split
' container. Each handler first writes the shared variables Pcode and Pgrid, then finds its
' controls by joining Pcode to a control name, so those writes must come before any lookup.
' Posting raises product stock for each line and appends a payable ledger row that carries forward
' the supplier's last balance. It then marks the order posted and reruns APP005Cb3, which reloads
' the details and locks editing of posted orders. The other handlers delete, create, export,
' print, and return to the list after discarding unsaved edits.
Option Compare Text
Imports Foxtable.GlobalProperties

Partial Public Module UserCode

#Region "采购单列表模块"

    ''' <summary>
    ''' 记账
    ''' </summary>
    Public Function AAPP005CB10(ByVal Args() As Object) As Object
        ' With Pcode set to "APP005", the lookups below resolve names such as "APP005Table1" and
        ' "APP005Table2".
        Vars.Var("Pcode") = "APP005"
        Vars.Var("Pgrid") = "原料采购"
        Dim Sc As Foxtable.SQLCommand
        Dim WinForm As Foxtable.WinForm.Form = Forms("Main")
        Dim Table1 As Foxtable.Table = WinForm.Controls(Vars.Var("Pcode") & "Table1").Table
        Dim Table2 As Foxtable.Table = WinForm.Controls(Vars.Var("Pcode") & "Table2").Table
        ' Posting is refused while the header row or any detail row has unsaved changes, so the
        ' stock and ledger figures come from saved values only.
        If Table1.Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged OrElse Table2.DataTable.HasChanges Then
            MessageBox.Show("单据未保存,请先保存单据!")
            Return Nothing
        End If
        Sc = New Foxtable.SQLCommand
        Sc.ConnectionName = "erp"
        ' One UPDATE is issued per detail line; the quantity goes into the SQL unquoted, while the
        ' name and spec have each single quote doubled.
        For Each Row As Foxtable.Row In Table2.Rows
            ' Raises the stock of the product rows with this name and spec; a line whose product
            ' is not in 产品表 changes nothing.
            Sc.CommandText = "update {产品表} set [当前库存] = [当前库存] + " & Row("数量") & " where 产品名称 = '" & Replace(Row("品名") & "", "'", "''") & "' And 规格型号 = '" & Replace(Row("规格") & "", "'", "''") & "'"
            Sc.ExecuteNonQuery()
        Next
        Dim Total As Double = Table2.DataTable.Compute("sum(金额)")
        ' The previous balance is the most recently inserted ledger row (highest _Identify) for
        ' this supplier with type '2'.
        Sc.CommandText = "select top 1 [结余] from {应收应付} where 一级单位 = '" & Replace(Table1.Current("一级单位") & "", "'", "''") & "' And 类型 = '2' order by [_Identify] desc"
        Dim YuE As Double = Sc.ExecuteScalar()
        Dim InsertSql As String
        InsertSql = "Insert Into {应收应付} ([日期],[一级单位],[科目],[期初],[贷方],[借方],[结余],[类型],[备注])"
        ' Worked case: previous balance 500 and detail total 1200 give opening 500, credit 1200,
        ' debit 0 and balance 1700, with the order number stored as the remark.
        InsertSql &= " values(#" & Table1.Current("单据日期") & "#,'" & Replace(Table1.Current("一级单位") & "", "'", "''") & "','采购应付'," & YuE & "," & Total & ",0," & YuE + Total & ",'2','" & Replace(Table1.Current("单据编号") & "", "'", "''") & "')"

        ' The same insert is re-run until ExecuteNonQuery reports at least one affected row.
        Do
            Sc.CommandText = InsertSql
        Loop While Sc.ExecuteNonQuery <= 0

        '标记已记账,保存单据
        Table1.Current("记账标志") = True
        ' The header is saved with its posted flag before the details, then APP005Cb3 reloads the
        ' edit view and disables the editing controls for this now-posted order.
        Table1.Current.Save()
        Table2.DataTable.Save()
        Functions.Execute("APP005Cb3")
        MessageBox.Show("记账完毕!")
    End Function

    ''' <summary>
    ''' 删除当前行
    ''' </summary>
    Public Function AAPP005CB11(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP005"
        Vars.Var("Pgrid") = "原料采购"

        Dim WinForm As Foxtable.WinForm.Form = Forms("Main")
        Dim Table1 As Foxtable.Table = WinForm.Controls(Vars.Var("Pcode") & "Table1").Table
        Dim Table2 As Foxtable.Table = WinForm.Controls(Vars.Var("Pcode") & "Table2").Table
        If Table1.Current Is Nothing Then Return Nothing
        ' Posted orders cannot be deleted, because their stock and ledger entries already exist.
        If Table1.Current("记账标志") Then
            MessageBox.Show("单据已记账,无法删除!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If
        If MessageBox.Show("您确定要删除这条单据吗?", "询问", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The loaded detail lines are cleared before the header row is deleted, and the
            ' details are saved before the header.
            Table2.DataTable.DataRows.Clear(True)
            Table1.Current.Delete()
            Table2.DataTable.Save()
            Table1.DataTable.Save()
        End If
    End Function

    ''' <summary>
    ''' 新建单据,由单据列表进入
    ''' </summary>
    Public Function AAPP005CB2(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP005"
        Vars.Var("Pgrid") = "原料采购"
        Dim WinForm As Foxtable.WinForm.Form = Forms("Main")
        Dim Table1 As Foxtable.Table = WinForm.Controls(Vars.Var("Pcode") & "Table1").Table
        ' AddNew makes the new order the current row, so APP005Cb3 then loads its details and
        ' switches to the edit panel without intermediate repaints.
        Table1.StopRedraw()
        Table1.AddNew()
        Functions.Execute("APP005Cb3")
        Table1.ResumeRedraw()
    End Function

    ''' <summary>
    ''' 切换到单据编辑Tab页
    ''' </summary>
    Public Function AAPP005CB3(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP005"
        Vars.Var("Pgrid") = "原料采购"
        Dim WinForm As Foxtable.WinForm.Form = Forms("Main")
        Dim SC1 = CType(WinForm.Controls(Vars.Var("Pcode") & "SplitContainer1"), Foxtable.WinForm.SplitContainer)
        Dim Table1 As Foxtable.Table = WinForm.Controls(Vars.Var("Pcode") & "Table1").Table
        Dim T2 = CType(WinForm.Controls(Vars.Var("Pcode") & "Table2"), Foxtable.WinForm.Table)
        ' Returning here, before StopRedraw, keeps StopRedraw and ResumeRedraw paired.
        If Table1.Current Is Nothing Then Return Nothing
        WinForm.StopRedraw()

        '根据当前采购单单号,重新加载采购单明细表
        T2.Table.DataTable.LoadFilter = "单据编号 = '" & Replace(Table1.Current("单据编号") & "", "'", "''") & "' And 单据类型 = '2'"
        T2.Table.DataTable.Load(True)

        '记账标志为True时,设置明细表为只读
        T2.Enabled = (Table1.Current("记账标志") = False)

        '记账标志为False时,设置单据编辑使能
        WinForm.Controls(Vars.Var("Pcode") & "Cb7").Enabled = (Table1.Current("记账标志") = False)
        WinForm.Controls(Vars.Var("Pcode") & "Cb8").Enabled = (Table1.Current("记账标志") = False)
        WinForm.Controls(Vars.Var("Pcode") & "Cb9").Enabled = (Table1.Current("记账标志") = False)
        WinForm.Controls(Vars.Var("Pcode") & "Cb10").Enabled = (Table1.Current("记账标志") = False)
        ' Collapsing the list panel and expanding the edit panel switches the view; AAPP005CB6
        ' does the reverse.
        SC1.Panel1.Collapsed = True
        SC1.Panel2.Collapsed = False
        WinForm.Controls("TabControl1").basecontrol.VisualStyle = 5
        WinForm.ResumeRedraw()
    End Function

    ''' <summary>
    ''' 导出Excel
    ''' </summary>
    Public Function AAPP005CB4(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP005"
        Vars.Var("Pgrid") = "原料采购"
        Dim WinForm As Foxtable.WinForm.Form = Forms("Main")
        Dim Table1 As Foxtable.Table = WinForm.Controls(Vars.Var("Pcode") & "Table1").Table

        ' The path is fixed, so every export targets the same workbook, which is then opened
        ' through its associated program.
        Dim FileName As String = Foxtable.GlobalProperties.ProjectPath & "Reports\采购单据.xls"


        '下面开始导出EXCEL
        Dim Flags As New Foxtable.SaveExcelFlags
        Flags.RowNumber = True
        Flags.CellStyle = True
        ' Hidden columns are exported too, not just the visible ones.
        Flags.VisibleOnly = False
        Table1.SaveExcel(FileName, "采购单据", Flags)
        Dim P As New Foxtable.Process
        P.File = FileName
        P.Start()
    End Function

    ''' <summary>
    ''' 打印
    ''' </summary>
    Public Function AAPP005CB5(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP005"
        Vars.Var("Pgrid") = "原料采购"
        Dim WinForm As Foxtable.WinForm.Form = Forms("Main")
        Dim Table1 As Foxtable.Table = WinForm.Controls(Vars.Var("Pcode") & "Table1").Table
        Dim pd As New Foxtable.PrintDoc
        Dim renderTable As New C1.C1Preview.RenderTable
        Dim renderText As New C1.C1Preview.RenderText

        ' 页边距设置
        pd.PageSetting.LeftMargin = 10
        pd.PageSetting.RightMargin = 10
        pd.PageSetting.TopMargin = 20
        pd.PageSetting.BottomMargin = 20

        ' 在报表开始处增加标题内容
        renderTable.Style.Spacing.Top = 4
        ' The title prefix is the 值 column of the second row (index 1) of 配置表.
        renderText.Text = Foxtable.GlobalProperties.DataTables("配置表").DataRows(1).Item("值") & "采购单列表"
        renderText.Style.Font = New Font("微软雅黑", 16)
        renderText.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        pd.Body.Children.Add(renderText)

        ' 设置样式（表格边框等）
        renderTable.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, Color.LightGray) ' 线的粗细，颜色
        renderTable.CellStyle.Spacing.All = 1 ' 单元格内补白
        renderTable.Style.Font = Table1.Font

        ' 设置表头样式
        renderTable.Rows(0).Style.BackColor = Color.Beige
        renderTable.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        renderTable.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        ' There are six columns; row 0 holds the headers, and order i is written to row i + 1.
        renderTable.Cols.Count = 6
        renderTable.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        renderTable.Cols(3).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        renderTable.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        renderTable.Cols(5).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center

        renderTable.Cells(0, 0).Text = "序号"
        renderTable.Cells(0, 1).Text = "单据日期"
        renderTable.Cells(0, 2).Text = "单据编号"
        renderTable.Cells(0, 3).Text = "供应商"
        renderTable.Cells(0, 4).Text = "分厂"
        renderTable.Cells(0, 5).Text = "备注"
        Dim icount As Integer
        With Table1
            For i As Integer = 0 To .Rows.Count - 1
                ' For example, three orders fill rows 1 to 3, with row numbers 1 to 3.
                renderTable.Cells(i + 1, 0).Text = i + 1
                renderTable.Cells(i + 1, 1).Text = .Rows(i).Item("单据日期")
                renderTable.Cells(i + 1, 2).Text = .Rows(i).Item("单据编号")
                renderTable.Cells(i + 1, 3).Text = .Rows(i).Item("一级单位")
                renderTable.Cells(i + 1, 4).Text = .Rows(i).Item("分厂")
                renderTable.Cells(i + 1, 5).Text = .Rows(i).Item("备注")
            Next
        End With
        ' Column 5 (备注) gets no explicit width.
        renderTable.Cols(0).Width = 10
        renderTable.Cols(1).Width = 20
        renderTable.Cols(2).Width = 40
        renderTable.Cols(3).Width = 60
        renderTable.Cols(4).Width = 20

        ' With three orders, Rows.Count is 4 here, so the summary goes to row index 5 and spans
        ' the first three columns.
        icount = renderTable.Rows.Count + 1
        renderTable.Cells(icount, 0).SpanCols = 3
        renderTable.Cells(icount, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        renderTable.Cells(icount, 0).Text = "当前合计:  " & Table1.Rows.Count & "张采购单."

        pd.Body.Children.Add(renderTable)

        ' 增加制单行
        renderText = New C1.C1Preview.RenderText
        ' 样式和表一致
        renderText.Style.Spacing.Top = 4
        renderText.Style.Spacing.Right = 50

        renderText.Style.Font = Table1.Font

        ' 文本靠左
        renderText.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        renderText.Text = "制单:"
        pd.Body.Children.Add(renderText)

        Dim renderTable1 As New C1.C1Preview.RenderTable()
        renderTable1.Cells(0, 0).Text = "打印日期:" & Now
        ' [PageNo] and [PageCount] are page-number tags that the preview engine fills in on each
        ' page.
        renderTable1.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"

        renderTable1.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        renderTable1.Cols(1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        renderTable1.Style.Borders.Top = New C1.C1Preview.LineDef()
        renderTable1.CellStyle.Spacing.Bottom = 0.5
        renderTable1.Style.FontSize = 8
        ' As the page footer, this table repeats on every printed page.
        pd.PageFooter = renderTable1

        ' 预览
        pd.Preview()
    End Function

    ''' <summary>
    ''' 返回
    ''' </summary>
    Public Function AAPP005CB6(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP005"
        Vars.Var("Pgrid") = "原料采购"
        Dim WinForm As Foxtable.WinForm.Form = Forms("Main")
        Dim SC1 = CType(WinForm.Controls(Vars.Var("Pcode") & "SplitContainer1"), Foxtable.WinForm.SplitContainer)
        Dim T1 As Foxtable.DataTable = WinForm.Controls(Vars.Var("Pcode") & "Table1").Table.DataTable
        Dim T2 As Foxtable.DataTable = WinForm.Controls(Vars.Var("Pcode") & "Table2").Table.DataTable
        WinForm.StopRedraw()
        ' Unsaved edits are discarded without a prompt, details first and then the header, before
        ' the list panel is shown again.
        T2.RejectChanges()
        T1.RejectChanges()
        SC1.Panel2.Collapsed = True
        SC1.Panel1.Collapsed = False
        WinForm.Controls("TabControl1").basecontrol.VisualStyle = 5
        WinForm.ResumeRedraw()
    End Function

#End Region

End Module
