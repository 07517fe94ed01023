' Handles buttons on the Main form for several screens. A to-do list (日程表) can be filtered, added
' to, deleted from, saved, sorted and exported. Calculator and Notepad can be launched. A supplier
' register (供方档案) supports a load filter, Excel export, print preview and an entry panel. A
' purchase list (原料采购) has its own load filter. The APP004 and APP005 handlers first store Pcode
' and Pgrid in global Vars, and every control is then found by joining Pcode to a suffix, so Pcode
' must be set before any lookup. Add (CB2) and edit (CB5) set the hidden "flag" control to N or Y,
' which the save handler (CB6) reads. Option Compare Text makes string comparisons such as `filter
' > ""` and `flag = "N"` case-insensitive.
Option Compare Text

Partial Public Module UserCode
    Function AAPP001CB1(ByVal ParamArray Args() As Object)
        Dim dt As Object = Foxtable.GlobalProperties.Forms("Main").Controls("APP001DateTimePicker1")
        ' The date is placed between # marks in the filter text, so only rows with exactly that
        ' date stay visible; a picker with no value clears the filter and shows every row.
        If dt.Value IsNot Nothing Then
            Foxtable.GlobalProperties.Tables("日程表").Filter = "日期 = #" & Foxtable.GlobalProperties.Forms("Main").Controls("APP001DateTimePicker1").value & "#"
        Else
            Foxtable.GlobalProperties.Tables("日程表").Filter = ""
        End If
        dt = Nothing
    End Function

    Function AAPP001CB2(ByVal ParamArray Args() As Object)

        '增加
        Foxtable.GlobalProperties.Tables("日程表").AddNew()
    End Function

    Function AAPP001CB3(ByVal ParamArray Args() As Object)
        '删除
        If Foxtable.GlobalProperties.Tables("日程表").Current IsNot Nothing Then
            Foxtable.GlobalProperties.Tables("日程表").Current.Delete()
        End If
    End Function

    Function AAPP001CB4(ByVal ParamArray Args() As Object)
        '保存并排序
        Foxtable.GlobalProperties.DataTables("日程表").Save() '保存
        Foxtable.GlobalProperties.Tables("日程表").Sort = "已完成,日期" '排序
    End Function

    Function AAPP001CB5(ByVal ParamArray Args() As Object)
        '导出
        Dim file As String = Foxtable.GlobalProperties.ProjectPath & "Reports\待办事项.xls"
        Dim savesetting As New Foxtable.SaveExcelFlags
        savesetting.RowNumber = True
        savesetting.CellStyle = True
        ' VisibleOnly False writes hidden columns too, unlike the supplier export, which exports
        ' only visible columns.
        savesetting.VisibleOnly = False

        Foxtable.GlobalProperties.Tables("日程表").SaveExcel(file, "待办事项", savesetting)
        Dim p As New Foxtable.Process
        ' Opens the exported workbook with whatever program the system associates with .xls files.
        p.File = file
        p.Start()
    End Function

    Function AAPP002(ByVal ParamArray Args() As Object)
        '计算器
        Dim pro As New Foxtable.Process
        pro.File = "Calc.exe"
        pro.Start()
    End Function

    Function AAPP003(ByVal ParamArray Args() As Object)
        '记事本
        Dim pro As New Foxtable.Process
        pro.File = "Notepad.exe"
        pro.Start()
    End Function

    Function AAPP004CB1(ByVal ParamArray Args() As Object)
        ' Pcode must be set before the lookups below, e.g. "APP004" & "Table1" gives the control
        ' name "APP004Table1".
        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP004"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "供方档案"

        Dim frm = Foxtable.GlobalProperties.Forms("Main")
        Dim tb As Foxtable.Table = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table
        Dim tb3 As Foxtable.WinForm.TextBox = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "TextBox110")
        Dim filter As String
        With tb3
            ' An empty search box loads every type '2' record; otherwise it loads a contains-match
            ' on the name. Single quotes are doubled, so a'b becomes 'a''b' and the SQL literal
            ' stays intact.
            If .Value Is Nothing Then
                filter = "客户类型 = '2'"
            Else
                filter = "客户名称 Like '%" & Replace(.Value, "'", "''") & "%' and 客户类型 = '2'"
            End If
        End With
        ' Rows are reloaded from the data source with this LoadFilter, so only matching records
        ' reach the grid.
        tb.DataTable.LoadFilter = filter
        tb.DataTable.Load(True)
    End Function

    Function AAPP004CB3(ByVal ParamArray Args() As Object)
        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP004"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "供方档案"

        '导出
        Dim frm = Foxtable.GlobalProperties.Forms("Main")
        Dim tb As Foxtable.Table = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table

        Dim file As String = Foxtable.GlobalProperties.ProjectPath & "Reports\供应商资料.xls"
        Dim savesetting As New Foxtable.SaveExcelFlags
        savesetting.RowNumber = True
        savesetting.CellStyle = True
        ' Only visible columns are exported here.
        savesetting.VisibleOnly = True

        tb.SaveExcel(file, "供应商资料", savesetting)
        Dim p As New Foxtable.Process
        p.File = file
        p.Start()
    End Function

    Function AAPP004CB4(ByVal ParamArray Args() As Object)
        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP004"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "供方档案"


        Dim frm = Foxtable.GlobalProperties.Forms("Main")
        Dim tb As Foxtable.Table = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table

        Dim pd As New Foxtable.PrintDoc

        'RenderTable显示数据
        Dim rt As New C1.C1Preview.RenderTable
        Dim rtext As New C1.C1Preview.RenderText
        '页边距
        pd.PageSetting.LeftMargin = 10
        pd.PageSetting.RightMargin = 10
        pd.PageSetting.TopMargin = 20
        pd.PageSetting.BottomMargin = 20

        '大标题
        rt.Style.Spacing.Top = 4
        ' The heading is the 值 column of the second row (index 1) of 配置表, followed by 供应商列表.
        rtext.Text = Foxtable.GlobalProperties.DataTables("配置表").DataRows(1)("值") & "供应商列表"
        rtext.Style.Font = New System.Drawing.Font("微软雅黑", 16)
        rtext.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        pd.Body.Children.Add(rtext)

        '表格样式
        '从Foxtable中获取表格样式'
        rt.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, System.Drawing.Color.LightGray)
        rt.CellStyle.Spacing.All = 1
        rt.Style.Font = tb.Font
        ' Row 0 holds the column headings; marking it as a header group repeats it at the top of
        ' every printed page.
        rt.Rows(0).Style.BackColor = Color.Beige
        rt.Rows(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        rt.RowGroups(0, 1).Header = C1.C1Preview.TableHeaderEnum.All
        ' Seven columns match the seven heading cells below; the serial, boss, phone and mobile
        ' columns are centred.
        rt.Cols.Count = 7 '设定列数
        rt.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        rt.Cols(3).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        rt.Cols(4).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        rt.Cols(5).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center

        '单头
        rt.Cells(0, 0).Text = "序号"
        rt.Cells(0, 1).Text = "客户名称"
        rt.Cells(0, 2).Text = "客户地址"
        rt.Cells(0, 3).Text = "老板"
        rt.Cells(0, 4).Text = "电话"
        rt.Cells(0, 5).Text = "手机"
        rt.Cells(0, 6).Text = "备注"

        '数据
        For i As Integer = 0 To tb.Rows.Count - 1
            ' Data row i goes to table row i+1 because row 0 is the heading; the serial number is
            ' 1-based, so 5 visible rows fill table rows 1–5 with serials 1–5.
            rt.Cells(i + 1, 0).Text = i + 1
            rt.Cells(i + 1, 1).Text = tb.Rows(i)("客户名称")
            rt.Cells(i + 1, 2).Text = tb.Rows(i)("客户地址")
            rt.Cells(i + 1, 3).Text = tb.Rows(i)("老板")
            rt.Cells(i + 1, 4).Text = tb.Rows(i)("电话")
            rt.Cells(i + 1, 5).Text = tb.Rows(i)("手机")
            rt.Cells(i + 1, 6).Text = tb.Rows(i)("备注")
        Next

        'x列宽
        rt.Cols(0).Width = 10
        rt.Cols(1).Width = 40
        rt.Cols(2).Width = 40
        rt.Cols(3).Width = 20
        rt.Cols(4).Width = 20
        rt.Cols(5).Width = 20
        rt.Cols(6).Width = 20

        ' After the loop, Rows.Count is the heading plus N data rows, so the total lands at N+2.
        ' For 5 suppliers, rows 0–5 are filled, the total goes to row 7, and row 6 is left blank
        ' as a gap.
        Dim rows As Integer = rt.Rows.Count + 1
        ' The total text spans the first three columns.
        rt.Cells(rows, 0).SpanCols = 3

        rt.Cells(rows, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
        rt.Cells(rows, 0).Text = "当前合计:  " & tb.Rows.Count & "家供应商."
        pd.Body.Children.Add(rt)

        Dim rt2 As New C1.C1Preview.RenderText
        rt2.Style.Spacing.Top = 4 '显示距上方多少,纸张上方为0
        rt2.Style.Spacing.Right = 50
        rt2.Style.Font = tb.Font
        rt2.Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left '形容控件放置在哪个地方
        rt2.Text = "制单:"
        pd.Body.Children.Add(rt2)

        'PageFooter
        Dim rt3 As New C1.C1Preview.RenderTable
        rt3.Cells(0, 0).Text = "打印日期:" & Date.Now
        ' [PageNo] and [PageCount] are filled in per page by the preview engine.
        rt3.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        rt3.Cols(0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
        rt3.Cols(1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
        rt3.Style.Borders.Top = New C1.C1Preview.LineDef
        rt3.CellStyle.Spacing.Bottom = 0.5
        rt3.Style.FontSize = 8
        ' Assigned as the page footer, so the date and page count print on every page.
        pd.PageFooter = rt3

        pd.Preview()

    End Function

    Function AAPP004CB6(ByVal ParamArray Args() As Object)
        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP004"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "供方档案"
        Dim frm = Foxtable.GlobalProperties.Forms("Main")
        Dim tb As Foxtable.Table = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table
        ' Both the name and the opening amount are required; on failure, focus moves to the empty
        ' control and the function exits before anything is written.
        If frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "TextBox1").value = Nothing Then
            MessageBox.Show("请填写供应商名称!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "TextBox1").Select()
            Exit Function
        ElseIf frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "NumericComboBox1").value Is Nothing Then
            MessageBox.Show("请填写期初金额!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "NumericComboBox1").Select()
            Exit Function
        End If

        Dim ctrls, cols As String

        '最后一步保存完成
        If frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "flag").value = "N" Then

            ctrls = "TextBox1,TextBox2,TextBox3,TextBox4,TextBox5,TextBox6,NumericComboBox1"

            cols = "客户名称,客户地址,老板,电话,手机,备注,期初金额"
            ' The two lists are paired by position (TextBox1→客户名称 … NumericComboBox1→期初金额), so
            ' they must keep the same order and length.
            Dim ctrls_() As String = ctrls.Split(",")
            Dim cols_() As String = cols.Split(",")
            Dim newr As Foxtable.Row = tb.AddNew()
            ' Uses the same 客户类型 value that the load filter in AAPP004CB1 selects on, so the new
            ' row appears after a reload.
            newr("客户类型") = "2"
            For i As Integer = 0 To ctrls_.Length - 1
                newr(cols_(i)) = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & ctrls_(i)).value
            Next
            newr("启用") = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "CheckBox1").checked
            ' The row is saved before building the SQL, and the amount and name are read back from
            ' it.
            newr.Save()

            '生成期初应付信息
            Dim ERP As New Foxtable.SQLCommand
            ' An opening payable entry goes into 应收应付 on the "erp" connection. For an amount of
            ' 500, 期初 and 结余 are 500, 贷方 and 借方 are 0, 科目 is 期初应付, and 一级单位 is the supplier name.
            ERP.ConnectionName = "erp"

            Dim QC As Double = newr("期初金额")
            Dim SQL As String = "Insert Into {应收应付} ([日期],[一级单位],[科目],[期初],[贷方],[借方],[结余],[类型],[备注])"

            ' The supplier name has its quotes doubled; `& ""` turns a null name into an empty
            ' string before Replace.
            SQL = SQL & " values(#" & Date.Today & "#,'" & Replace(newr("客户名称") & "", "'", "''") & "','期初应付'," & QC & ",0,0," & QC & ",'2','期初建账')"
            ' Reassigns the command and executes it repeatedly until ExecuteNonQuery reports at
            ' least one affected row.
            Do
                ERP.CommandText = SQL
            Loop Until ERP.ExecuteNonQuery > 0

        ElseIf frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "flag").value = "Y" Then
            ' In edit mode the panel controls are bound to Table1's current row, so saving the
            ' DataTable stores the edits.
            tb.DataTable.Save()
        End If


        ' Runs after either branch to close the entry panel.
        Foxtable.GlobalProperties.Functions.Execute("APP004Cb7")
    End Function

    Function AAPP004CB2(ByVal ParamArray Args() As Object)
        '新增: 打开录入面板
        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP004"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "供方档案"
        Dim frm = Foxtable.GlobalProperties.Forms("Main")
        Dim sc As Foxtable.WinForm.SplitContainer = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "SplitContainer1")
        ' Bindings are removed first, so clearing the panel and typing into it does not write into
        ' whichever row is current.
        For Each c As String In "TextBox1,TextBox2,TextBox3,TextBox4,TextBox5,TextBox6,NumericComboBox1,CheckBox1".Split(",")
            frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & c).BindingField = ""
        Next
        CType(frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Panel1"), Foxtable.WinForm.Panel).ClearControl()
        ' Buttons Cb1–Cb4 stay disabled while the panel is open; AAPP004CB7 enables them again.
        For i As Integer = 1 To 4
            frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Cb" & i).Enabled = False
        Next
        frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "flag").value = "N"
        sc.Panel1.Collapsed = False
    End Function

    Function AAPP004CB5(ByVal ParamArray Args() As Object)
        '修改: 录入面板绑定当前行
        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP004"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "供方档案"
        Dim frm = Foxtable.GlobalProperties.Forms("Main")
        Dim sc As Foxtable.WinForm.SplitContainer = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "SplitContainer1")
        Dim ctrls_() As String = "TextBox1,TextBox2,TextBox3,TextBox4,TextBox5,TextBox6,NumericComboBox1,CheckBox1".Split(",")
        Dim cols_() As String = "客户名称,客户地址,老板,电话,手机,备注,期初金额,启用".Split(",")
        For i As Integer = 0 To ctrls_.Length - 1
            ' Builds binding paths such as Main_APP004Table1.客户名称. Here CheckBox1 is bound to 启用
            ' along with the other seven controls, whereas the insert path in AAPP004CB6 copies
            ' CheckBox1 separately.
            frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & ctrls_(i)).BindingField = "Main_" & Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1." & cols_(i)
        Next
        For i As Integer = 1 To 4
            frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Cb" & i).Enabled = False
        Next
        frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "flag").value = "Y"
        sc.Panel1.Collapsed = False
    End Function

    Function AAPP004CB7(ByVal ParamArray Args() As Object)
        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP004"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "供方档案"
        Dim frm = Foxtable.GlobalProperties.Forms("Main")
        Dim sc As Foxtable.WinForm.SplitContainer = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "SplitContainer1")
        Dim p1 As Foxtable.WinForm.Panel
        p1 = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Panel1")
        ' Clears the panel's inputs, then re-enables the four buttons and collapses the panel.
        p1.ClearControl()

        '按钮逻辑

        For i As Integer = 1 To 4
            '按钮
            frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Cb" & i).Enabled = True
        Next
        sc.Panel1.Collapsed = True
        ' Discards unsaved changes in the table, undoing bound edits when the panel is closed
        ' without saving.
        frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table.DataTable.RejectChanges()
    End Function

    Function AAPP005CB1(ByVal ParamArray Args() As Object)
        Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP005"
        Foxtable.GlobalProperties.Vars.Var("Pgrid") = "原料采购"

        Dim frm = Foxtable.GlobalProperties.Forms("Main")
        Dim tb As Foxtable.Table = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table

        Dim filter As String
        Dim tb1 As Object = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "TextBox110")
        ' Up to three conditions (unit, start date, end date) are joined with " And ", in that
        ' order.
        If tb1.Value IsNot Nothing Then
            filter = "一级单位 = '" & Replace(tb1.Value, "'", "''") & "'"
        End If
        tb1 = Nothing

        Dim tb2 As Object = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "DateTimePicker110")
        If tb2.Value IsNot Nothing Then
            ' filter starts as Nothing, which compares as an empty string, so " And " is added
            ' only after an earlier condition exists.
            If filter > "" Then
                filter = filter & " And "
            End If
            filter = filter & "单据日期 >= #" & tb2.Value & "#"
        End If
        tb2 = Nothing

        Dim tb3 As Object = frm.Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "DateTimePicker111")
        If tb3.Value IsNot Nothing Then
            If filter > "" Then
                filter = filter & " And "
            End If
            filter = filter & "单据日期 <= #" & tb3.Value & "#"
        End If
        tb3 = Nothing

        ' With all three inputs empty, nothing is reloaded and the grid keeps its previous rows. A
        ' unit A with only a start date d gives 一级单位 = 'A' And 单据日期 >= #d# And 单据类型 = '2'.
        If filter > "" Then
            filter = filter & " And 单据类型 = '2'"
            tb.DataTable.LoadFilter = filter
            tb.DataTable.Load(True)
        End If

    End Function

End Module
