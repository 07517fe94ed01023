' Handles the receipt-entry screen (APP024) and the export, print and query buttons of the
' receivables (APP025) and sales-ledger (APP026) screens on the Main form. Each function finds its
' controls by prefixing names with Vars("Pcode"), so it sets that variable and Vars("Pgrid")
' before touching any control. AAPP024CB2 opens the entry panel with the Cb buttons disabled,
' AAPP024CB6 validates and posts a receipt, and AAPP024CB7 closes the panel and re-enables the
' buttons. Posting a receipt saves the receipt row, raises the account's current balance, and
' appends running-balance rows to 应收应付 and 资金表, each opening from the closing value of the latest
' matching row.
Option Compare Text

Imports Foxtable

Partial Public Module UserCode

    ''' <summary>
    ''' Posts one receipt from the entry panel. The four required controls are checked in order, and
    ''' the first empty one gets a prompt and focus, so nothing is written unless all four hold
    ''' values.
    ''' </summary>
    Function AAPP024CB6(ByVal Args() As Object)
        Vars("Pcode") = "APP024"
        Vars("Pgrid") = "收款业务"

        Dim fm = Forms("Main")
        Dim Tb As Table = fm.Controls(Vars("Pcode") & "Table1").Table
        Dim con As SQLCommand
        Dim i As Integer
        Dim Str, Str0, Str1 As String
        Dim Names(), Cname() As String
        Str0 = "DateTimePicker1,ComboBox1,ComboBox2,NumericComboBox1"
        Str1 = "收款日期,结算账户,业务员,收款金额"
        ' Names and Cname are parallel arrays where index i pairs a control suffix with its label,
        ' so both strings must keep the same count and order.
        Names = Str0.Split(",") : Cname = Str1.Split(",")
        For i = 0 To Names.Length - 1
            If fm.Controls(Vars("Pcode") & Names(i)).value = Nothing Then
                MessageBox.Show("请填写" & Cname(i) & "!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                fm.Controls(Vars("Pcode") & Names(i)).Select()
                Exit Function
            End If
        Next
        Str0 = "DateTimePicker1,ComboBox1,ComboBox2,ComboBox3,NumericComboBox1,TextBox1"
        Str1 = "日期,账户,一级单位,二级单位,金额,备注"
        ' The second pair maps control values onto receipt-row columns; ComboBox2, checked above
        ' as the salesperson, is stored as 一级单位.
        Names = Str0.Split(",") : Cname = Str1.Split(",")
        Dim Rw = Tb.AddNew()
        ' The same code '3' is written to 类型 and 单据类别 below and filters every balance query in
        ' this function.
        Rw("单据类型") = "3"
        For i = 0 To Names.Length - 1
            Rw(Cname(i)) = fm.Controls(Vars("Pcode") & Names(i)).value
        Next
        ' The row is saved before any SQL runs, so if a later statement fails the receipt row
        ' stays while the balances may be only partly updated.
        Rw.Save()
        con = New SQLCommand
        con.ConnectionName = "erp"
        con.Parameters.Add("@金额", Rw("金额"))
        con.Parameters.Add("@账户", Rw("账户"))
        ' The ? placeholders are filled in the order the parameters were added, so the amount must
        ' come before the account name. An account name with no row in 账户表 changes nothing.
        con.CommandText = "update {账户表} set 当前余额 = 当前余额 + ? where 账户名称 = ?" '更新相应账户的当前余额
        con.ExecuteNonQuery()

        Dim zje1, jje1, yje As Double
        jje1 = Rw("金额")
        '更新往来单位应收应付
        If Rw.IsNull("二级单位") Then
            con.Parameters.Clear()
            con.CommandText = "select top 1 [一级结余] from {应收应付} where 一级单位 = ? And 类型 = '3' order by [_Identify] desc" '查询最近一个一级结余
            con.Parameters.Add("@一级单位", Rw("一级单位"))
            ' A Nothing result becomes 0 when stored in the Double.
            zje1 = con.ExecuteScalar
            con.Parameters.Clear()
            Str = "Insert Into {应收应付} ([日期],[一级单位],[二级单位],[科目],[一级期初],[贷方],[借方],[一级结余],[类型],[备注])"
            Str &= " values(?,?,'业务员回款','销售收款',?,0,?,?,'3',?)"
            con.Parameters.Add("@日期", Rw("日期"))
            con.Parameters.Add("@一级单位", Rw("一级单位"))
            con.Parameters.Add("@一级期初", zje1)
            con.Parameters.Add("@借方", jje1)
            con.Parameters.Add("@一级结余", zje1 - jje1)
            con.Parameters.Add("@备注", Rw("备注"))
        Else
            con.Parameters.Clear()
            con.CommandText = "select top 1 [结余] from {应收应付} where 一级单位 = ? And 二级单位 = ? And 类型 = '3' order by [_Identify] desc"
            con.Parameters.Add("@一级单位", Rw("一级单位"))
            con.Parameters.Add("@二级单位", Rw("二级单位"))
            zje1 = con.ExecuteScalar
            con.Parameters.Clear()
            con.CommandText = "select top 1 [一级结余] from {应收应付} where 一级单位 = ? And 类型 = '3' order by [_Identify] desc"
            con.Parameters.Add("@一级单位", Rw("一级单位"))
            yje = con.ExecuteScalar
            con.Parameters.Clear()
            Str = "Insert Into {应收应付} ([日期],[一级单位],[二级单位],[科目],[期初],[贷方],[借方],[结余],[类型],[备注],[一级期初],[一级结余])"
            Str &= " values(?,?,?,'销售收款',?,0,?,?,'3',?,?,?)"
            con.Parameters.Add("@日期", Rw("日期"))
            con.Parameters.Add("@一级单位", Rw("一级单位"))
            con.Parameters.Add("@二级单位", Rw("二级单位"))
            con.Parameters.Add("@期初", zje1)
            con.Parameters.Add("@借方", jje1)
            con.Parameters.Add("@结余", zje1 - jje1)
            con.Parameters.Add("@备注", Rw("备注"))
            con.Parameters.Add("@一级期初", yje)
            con.Parameters.Add("@一级结余", yje - jje1)
        End If
        ' Str is reassigned here because the last CommandText was a balance query; the insert is
        ' re-run until ExecuteNonQuery reports at least one affected row.
        Do
            con.CommandText = Str
        Loop Until con.ExecuteNonQuery > 0
        '更新资金表
        con.Parameters.Clear()
        ' The fund ledger moves the other way: the account's latest 结余 plus the receipt becomes
        ' the new 结余, e.g. 2000 + 1200 = 3200.
        con.CommandText = "select top 1 [结余] from {资金表} where 账户 = ? order by [_Identify] desc" '查询最近一个结余
        con.Parameters.Add("@账户", Rw("账户"))
        zje1 = con.ExecuteScalar
        con.Parameters.Clear()
        Str = "Insert Into {资金表} ([日期],[科目],[账户],[往来单位],[期初],[收入],[支出],[结余],[单据类别],[备注])"
        Str &= " values(?,'销售回款',?,?,?,?,0,?,'3',?)"
        con.Parameters.Add("@日期", Rw("日期"))
        con.Parameters.Add("@账户", Rw("账户"))
        ' 往来单位 is the two unit names joined with no separator.
        con.Parameters.Add("@往来单位", Rw("一级单位") & Rw("二级单位"))
        con.Parameters.Add("@期初", zje1)
        con.Parameters.Add("@收入", jje1)
        con.Parameters.Add("@结余", zje1 + jje1)
        con.Parameters.Add("@备注", Rw("备注"))
        Do
            con.CommandText = Str
        Loop Until con.ExecuteNonQuery > 0
        ' Runs the function named APP024Cb7 once both ledgers have their new rows.
        Functions.Execute("APP024Cb7")
    End Function

    ''' <summary>
    ''' Switches to entry mode: clears the panel's inputs, disables buttons Cb1 to Cb4, sets the
    ''' flag control to "N" and expands Panel1 of the split container.
    ''' </summary>
    Function AAPP024CB2(ByVal Args() As Object)
        Vars("Pcode") = "APP024"
        Vars("Pgrid") = "收款业务"
        Dim fm = Forms("Main")
        Dim sp = fm.Controls(Vars("Pcode") & "SplitContainer1")
        Dim pl = fm.Controls(Vars("Pcode") & "Panel1")
        pl.ClearControl()
        For i As Integer = 1 To 4
            fm.Controls(Vars("Pcode") & "Cb" & i).Enabled = False
        Next
        fm.Controls(Vars("Pcode") & "flag").Value = "N"
        sp.Panel1.Collapsed = False
    End Function

    ''' <summary>
    ''' Undoes the layout set by AAPP024CB2 apart from the flag value, then RejectChanges drops any
    ''' pending edits in the grid's DataTable.
    ''' </summary>
    Function AAPP024CB7(ByVal Args() As Object)
        Vars("Pcode") = "APP024"
        Vars("Pgrid") = "收款业务"
        Dim fm = Forms("Main")
        Dim sp = fm.Controls(Vars("Pcode") & "SplitContainer1")
        Dim pl = fm.Controls(Vars("Pcode") & "Panel1")
        pl.ClearControl()
        For i As Integer = 1 To 4
            fm.Controls(Vars("Pcode") & "Cb" & i).Enabled = True
        Next
        sp.Panel1.Collapsed = True
        fm.Controls(Vars("Pcode") & "Table1").Table.DataTable.RejectChanges()
    End Function

    Function AAPP025CB1(ByVal Args() As Object)
        Forms("Cx_ys").Show(Integer.MaxValue, Integer.MaxValue)
    End Function

    ''' <summary>
    ''' Exports the receivables grid to a fixed file under Reports, then opens that file through
    ''' Process; each run writes to the same path.
    ''' </summary>
    Function AAPP025CB2(ByVal Args() As Object)
        Vars("Pcode") = "APP025"
        Vars("Pgrid") = "应收账款"

        Dim fm = Forms("Main")
        Dim Tb As Table = fm.Controls(Vars("Pcode") & "Table1").Table
        Dim FilePath As String = ProjectPath & "Reports\应收账款.xls"

        Dim Sf As New SaveExcelFlags '导出excel的设置
        Sf.RowNumber = True '输出序号列
        Sf.CellStyle = True '输出单元格样式，包括字体样式、底色样式和对齐样式
        Sf.VisibleOnly = True '只输出界面上显示的列
        Tb.SaveExcel(FilePath, "应收账款", Sf)

        Dim Prc As New Foxtable.Process
        Prc.File = FilePath
        Prc.Start()
    End Function

    ''' <summary>
    ''' Builds a print preview of the receivables grid: a title, an optional site line, a table
    ''' whose header row repeats on each page, an optional query-period line and a footer.
    ''' </summary>
    Function AAPP025CB3(ByVal Args() As Object)
        Vars("Pcode") = "APP025"
        Vars("Pgrid") = "应收账款"
        Dim fm = Forms("Main")
        Dim Tb As Table = fm.Controls(Vars("Pcode") & "Table1").Table
        Dim doc As New PrintDoc
        Dim tb0 As New C1.C1Preview.RenderTable
        Dim Rd As New C1.C1Preview.RenderText

        doc.PageSetting.LeftMargin = 10
        doc.PageSetting.RightMargin = 10
        doc.PageSetting.TopMargin = 20
        doc.PageSetting.BottomMargin = 20

        tb0.Style.Spacing.Top = 4
        ' The title prefix is read from the 值 column of the second row (index 1) of 配置表.
        Rd.Text = DataTables("配置表").DataRows(1)("值") & "应收账款"
        Rd.Style.Font = New Font("微软雅黑", 16)
        Rd.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        doc.Body.Children.Add(Rd)

        ' When the grid has no 工地名称 column, the site name is printed once above the table from
        ' Combobox110, and column 0 of the table holds a running number instead.
        If tb.Cols.Contains("工地名称") = False Then
            Rd = New C1.C1Preview.RenderText
            Rd.Text = "工地名称: " & fm.Controls(Vars("Pcode") & "Combobox110").value
            Rd.Style.Font = New Font("微软雅黑", 10, FontStyle.Bold)
            Rd.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
            doc.Body.Children.Add(Rd)
        End If


        '表头
        tb0.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, Color.LightGray)
        tb0.CellStyle.Spacing.All = 1
        tb0.Style.Font = tb.Font
        tb0.Rows(0).Style.BackColor = Color.Beige
        tb0.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        ' Marks row 0 as the header group so it is repeated at the top of each printed page.
        tb0.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        tb0.Cols.Count = 7
        tb0.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        tb0.Cols(3).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        tb0.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        tb0.Cols(5).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center

        If tb.Cols.Contains("工地名称") Then
            tb0.Cells(0, 0).Text = "工地名称"
        Else
            tb0.Cells(0, 0).Text = "序号"
        End If
        tb0.Cells(0, 1).Text = "日期"
        tb0.Cells(0, 2).Text = "科目"
        tb0.Cells(0, 3).Text = "期初应收"
        tb0.Cells(0, 4).Text = "增加应收"
        tb0.Cells(0, 5).Text = "减少应收"
        tb0.Cells(0, 6).Text = "结余应收"

        '表的内容
        Dim i As Integer
        ' Grid row i goes to render row i + 1, below the header; e.g. grid row 0 fills row 1 and
        ' gets number 1 when there is no 工地名称 column. The grid's 收回应收 column fills the 减少应收
        ' heading.
        With tb
            For i = 0 To .Rows.Count - 1 '循环行
                If tb.Cols.Contains("工地名称") Then
                    tb0.Cells(i + 1, 0).Text = .Rows(i).Item("工地名称")
                Else
                    tb0.Cells(i + 1, 0).Text = i + 1
                End If
                tb0.Cells(i + 1, 1).Text = .Rows(i).Item("日期")
                tb0.Cells(i + 1, 2).Text = .Rows(i).Item("科目")
                tb0.Cells(i + 1, 3).Text = .Rows(i).Item("期初")
                tb0.Cells(i + 1, 4).Text = .Rows(i).Item("增加应收")
                tb0.Cells(i + 1, 5).Text = .Rows(i).Item("收回应收")
                tb0.Cells(i + 1, 6).Text = .Rows(i).Item("结余")
            Next
        End With
        ' Column 0 is wide for site names and narrow for a serial number; columns 3 to 6 get no
        ' width here.
        If tb.Cols.Contains("工地名称") Then
            tb0.Cols(0).Width = 50
        Else
            tb0.Cols(0).Width = 10
        End If
        tb0.Cols(1).Width = 30
        tb0.Cols(2).Width = 30
        doc.Body.Children.Add(tb0)

        ' The query-period line, built from the two date pickers, is added after the table only
        ' when the grid has rows.
        If tb.Rows.Count > 0 Then
            Rd = New C1.C1Preview.RenderText
            Rd.Style.Spacing.Top = 4
            Rd.Style.Spacing.Right = 50
            Rd.Style.Font = tb.Font
            Rd.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
            Rd.Text = "查询期间: " & fm.Controls(Vars("Pcode") & "DateTimePicker110").value & " 至 " & fm.Controls(Vars("Pcode") & "DateTimePicker111").value
            doc.Body.Children.Add(Rd)
        End If


        '页脚
        Dim tb1 As New C1.C1Preview.RenderTable
        ' The C1 preview fills [PageNo] and [PageCount] per page, while the print time is fixed
        ' when the footer is built.
        tb1.Cells(0, 0).Text = "打印日期:" & DateTime.Now
        tb1.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        tb1.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        tb1.Cols(1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        tb1.Style.Borders.Top = New C1.C1Preview.LineDef
        tb1.CellStyle.Spacing.Bottom = 0.5
        tb1.Style.FontSize = 8
        doc.PageFooter = tb1

        doc.Preview()

    End Function

    ''' <summary>
    ''' Same export as AAPP025CB2, applied to the sales-ledger grid with its own file name and sheet
    ''' name.
    ''' </summary>
    Function AAPP026CB1(ByVal Args() As Object)
        Vars("Pcode") = "APP026"
        Vars("Pgrid") = "销售明细账"

        Dim fm = Forms("Main")
        Dim Tb As Table = fm.Controls(Vars("Pcode") & "Table1").Table
        Dim FilePath As String = ProjectPath & "Reports\销售明细账.xls"

        Dim Sf As New SaveExcelFlags '导出excel的设置
        Sf.RowNumber = True '输出序号列
        Sf.CellStyle = True '输出单元格样式，包括字体样式、底色样式和对齐样式
        Sf.VisibleOnly = True '只输出界面上显示的列
        Tb.SaveExcel(FilePath, "销售明细账", Sf)

        Dim Prc As New Foxtable.Process
        Prc.File = FilePath
        Prc.Start()
    End Function

    Function AAPP026CB2(ByVal Args() As Object)
        Forms("Cx_xs").Show(Integer.MaxValue, Integer.MaxValue)
    End Function

End Module
