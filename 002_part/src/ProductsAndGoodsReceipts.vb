' Handlers for two screens on the shared "Main" form: a product stock list (APP020) and
' finished-goods receipts (APP021). Most handlers first write the screen code to the global var
' Pcode, then find controls by joining Pcode with a control suffix, so the prefix must match the
' control names on Main. Product editing runs in a fixed cycle: APP020Cb2 (new) or APP020Cb9
' (edit) opens the side panel, disables Cb1–Cb5 and the tree, and sets the hidden "flag" control
' to N or Y. APP020Cb6 then checks the inputs and either adds a row or saves the table, depending
' on the flag, and finally calls APP020Cb7, which collapses the panel, re-enables the controls and
' rejects pending changes. The receipt handlers load documents by factory and date range and post
' the quantities into product stock through SQL. Option Compare Text makes string comparisons such
' as the button caption check and filters > "" case-insensitive.
Option Compare Text
Imports Foxtable
Imports C1.C1Preview

Partial Public Module UserCode


#Region "APP019"

    '点[供应商信息]菜单
    Function AAPP019(ByVal Args() As Object)
        Foxtable.GlobalProperties.Forms("Klgg").Show(Int32.MaxValue, Int32.MaxValue)
    End Function
#End Region

#Region "APP020"

    '选择产品名称进行筛选
    Function AAPP020CB1(ByVal Args() As Object)
        ' Pcode must be set before any lookup below, because every control name is built from it.
        GlobalProperties.Vars.Var("Pcode") = "APP020"
        GlobalProperties.Vars.Var("Pgrid") = "产品库存"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim Table1 As Table = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table    '获取table1的引用
        Dim cmb As WinForm.ComboBox = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "ComboBox110")
        Dim filters As String
        With cmb
            ' A Nothing value gives an empty filter, which shows all rows; otherwise it is a
            ' substring match with single quotes doubled, so the value ab'c becomes 产品名称 Like
            ' '%ab''c%'.
            filters = If(.Value Is Nothing, "", "产品名称 Like '%" & Convert.ToString(.Value).Replace("'", "''") & "%'")
        End With
        Table1.Filter = filters
    End Function

    '导出Excel
    Function AAPP020CB3(ByVal Args() As Object)
        GlobalProperties.Vars.Var("Pcode") = "APP020"
        GlobalProperties.Vars.Var("Pgrid") = "产品库存"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim Table1 As Table = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table    '获取table1的引用
        ' The export always writes to the same file under the project's Reports folder,
        ' overwriting the previous export.
        Dim str As String = GlobalProperties.ProjectPath & "Reports\产品资料.xls"
        Dim sef As New SaveExcelFlags
        sef.RowNumber = True
        sef.CellStyle = True
        sef.VisibleOnly = True
        Table1.SaveExcel(str, "产品资料", sef)

        ' Starting a process on the saved file opens it in whatever program the system associates
        ' with .xls.
        Dim p As New Foxtable.Process
        p.File = str
        p.Start()
    End Function

    '打印产品列表
    Function AAPP020CB4(ByVal Args() As Object)
        GlobalProperties.Vars.Var("Pcode") = "APP020"
        GlobalProperties.Vars.Var("Pgrid") = "产品库存"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim Table1 As Table = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table    '获取table1的引用
        Dim pd As New Foxtable.PrintDoc
        Dim rtbl As New C1.C1Preview.RenderTable
        Dim title As New C1.C1Preview.RenderText

        '设置页边距
        pd.PageSetting.LeftMargin = 10
        pd.PageSetting.RightMargin = 10
        pd.PageSetting.TopMargin = 20
        pd.PageSetting.BottomMargin = 20
        'table的Spacing.Top属性用来确定表格和标题的距离
        rtbl.Style.Spacing.Top = 4
        '添加标题
        title.Text = GlobalProperties.DataTables("配置表").DataRows(1)("值") & "产品库存列表"
        title.Style.Font = New Font("微软雅黑", 16)
        title.Style.TextAlignHorz = AlignHorzEnum.Center
        pd.Body.Children.Add(title)

        '添加表格边框，单元格边距
        rtbl.Style.GridLines.All = New LineDef(0.3, Color.LightGray)
        rtbl.CellStyle.Spacing.All = 1
        rtbl.Style.Font = Table1.Font '设置表格的文本和表格控件一致
        '设置行颜色 和对齐方式
        rtbl.Rows(0).Style.BackColor = Color.Beige
        rtbl.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center

        '设置标题
        rtbl.RowGroups(0, 1).Header = TableHeaderEnum.All 'RowGroup为行组，可以让一组行一起重复显示，这里我们只有一个标题行
        ' Seven columns, one for each header cell 0–6 set below.
        rtbl.Cols.Count = 7
        '设置列对齐方式
        rtbl.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
        rtbl.Cols(3).Style.TextAlignHorz = AlignHorzEnum.Center
        rtbl.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
        rtbl.Cols(5).Style.TextAlignHorz = AlignHorzEnum.Center

        '设置表头行
        rtbl.Cells(0, 0).Text = "序号"
        rtbl.Cells(0, 1).Text = "产品名称"
        rtbl.Cells(0, 2).Text = "规格型号"
        rtbl.Cells(0, 3).Text = "产品类别"
        rtbl.Cells(0, 4).Text = "计量单位"
        rtbl.Cells(0, 5).Text = "当前库存"
        rtbl.Cells(0, 6).Text = "备注"

        Dim i As Integer
        '填入数据
        With Table1
            ' Each row i of the Table1 view goes to render row i+1, because render row 0 holds the
            ' header; the printed rows are whatever the grid currently shows.
            For i = 0 To .Rows.Count - 1
                rtbl.Cells(i + 1, 0).Text = i + 1
                rtbl.Cells(i + 1, 1).Text = .Rows(i)("产品名称")
                rtbl.Cells(i + 1, 2).Text = .Rows(i)("规格型号")
                rtbl.Cells(i + 1, 3).Text = .Rows(i)("产品类别")
                rtbl.Cells(i + 1, 4).Text = .Rows(i)("计量单位")
                rtbl.Cells(i + 1, 5).Text = .Rows(i)("当前库存")
                rtbl.Cells(i + 1, 6).Text = .Rows(i)("备注")
            Next
        End With

        '设置列宽
        rtbl.Cols(0).Width = 10
        rtbl.Cols(1).Width = 40
        rtbl.Cols(2).Width = 20
        rtbl.Cols(3).Width = 15
        rtbl.Cols(4).Width = 10
        rtbl.Cols(5).Width = 15
        rtbl.Cols(6).Width = 15

        ' After N data rows the render table has N+1 rows, so i = N+2 and one blank row is left
        ' before the total; with 5 products, rows 0–5 are filled, row 6 is blank and the total is
        ' on row 7.
        i = rtbl.Rows.Count + 1
        ' The total text spans columns 0–2, so it is not squeezed into the narrow 序号 column.
        rtbl.Cells(i, 0).SpanCols = 3
        rtbl.Cells(i, 0).Style.TextAlignHorz = AlignHorzEnum.Center
        rtbl.Cells(i, 0).Text = "当前合计:  " & Table1.Rows.Count & "种产品."

        '添加表格到Body中
        pd.Body.Children.Add(rtbl)

        '增加落款
        Dim NewRT As New RenderText
        '设置和表格的距离和对其方式
        NewRT.Style.Spacing.Top = 4
        NewRT.Style.Spacing.Right = 50
        NewRT.Style.Font = Table1.Font
        NewRT.Style.TextAlignHorz = AlignHorzEnum.Left
        NewRT.Text = "制单:"
        pd.Body.Children.Add(NewRT)

        '打印页码和打印日期
        Dim PageFoot As New RenderTable
        ' The date is fixed when the report is built, while the [PageNo] and [PageCount] tags are
        ' filled in by the preview engine on each page.
        PageFoot.Cells(0, 0).Text = "打印日期:" & DateTime.Now
        PageFoot.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        PageFoot.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
        PageFoot.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
        PageFoot.Style.Borders.Top = New LineDef() '设置TOP边框为默认样式
        PageFoot.CellStyle.Spacing.Bottom = 0.5 '设置下边距为0.5
        PageFoot.Style.FontSize = 8.0 '设置文字为8号字
        ' Assigning the table as the page footer repeats it on every page.
        pd.PageFooter = PageFoot '设置为页脚

        pd.Preview()
    End Function

    '过滤零库存
    Function AAPP020CB5(ByVal Args() As Object)
        GlobalProperties.Vars.Var("Pcode") = "APP020"
        GlobalProperties.Vars.Var("Pgrid") = "产品库存"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim Table1 As Table = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table    '获取table1的引用
        With Main.Controls("APP020Cb5")
            If .text = "隐藏零库存(&I)" Then
                Table1.Filter = "当前库存 <> 0"
                .text = "显示全部(&S)"
            Else
                Table1.Filter = ""
                .text = "隐藏零库存(&I)"
            End If
        End With
    End Function


    '添加和保存
    Function AAPP020CB6(ByVal Args() As Object)

        GlobalProperties.Vars.Var("Pcode") = "APP020"
        GlobalProperties.Vars.Var("Pgrid") = "产品库存"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim Table1 As Table = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table    '获取table1的引用
        Dim str1 As String
        Dim str2 As String
        ' Only these five fields are required; 单价 (NumericComboBox1) and 备注 (TextBox4) may stay
        ' empty. Both lists are paired by position.
        str1 = "TextBox1,TextBox2,ComboBox1,TextBox3,NumericComboBox2"
        str2 = "产品名称,规格型号,产品类别,计量单位,当前库存"
        Dim ArrControlName() As String = str1.Split(",")
        Dim ArrItemName() As String = str2.Split(",")
        Dim i As Integer
        For i = 0 To ArrControlName.Length - 1
            ' The first empty control stops the save: its field is named in the message, focus
            ' moves to it, and nothing is written.
            If Main.Controls(GlobalProperties.Vars.Var("Pcode") & ArrControlName(i)).value Is Nothing Then
                Windows.Forms.MessageBox.Show("请填写" & ArrItemName(i) & "!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Main.Controls(GlobalProperties.Vars.Var("Pcode") & ArrControlName(i)).Select()
                Return Nothing
            End If
        Next

        Dim r As Row
        ' With flag N a new row is built from all seven controls. With flag Y the controls are
        ' already bound to the current row, so the edits are in the table and only the save is
        ' needed. Any other flag value saves nothing but still refreshes and closes the panel.
        If Main.Controls(GlobalProperties.Vars.Var("Pcode") & "flag").value = "N" Then
            str1 = "TextBox1,TextBox2,ComboBox1,TextBox3,NumericComboBox1,NumericComboBox2,TextBox4"
            str2 = "产品名称,规格型号,产品类别,计量单位,单价,当前库存,备注"
            ArrControlName = str1.Split(",")
            ArrItemName = str2.Split(",")
            r = Table1.AddNew()
            For i = 0 To ArrControlName.Length - 1
                r.Item(ArrItemName(i)) = Main.Controls(GlobalProperties.Vars.Var("Pcode") & ArrControlName(i)).value
            Next
            r.Save()
        ElseIf Main.Controls(GlobalProperties.Vars.Var("Pcode") & "flag").value = "Y" Then
            Table1.DataTable.Save()
        End If

        ' The product-name dropdown is rebuilt so that added or renamed products appear. APP020Cb7
        ' then closes the panel; its RejectChanges finds nothing pending after a successful save.
        Main.Controls(GlobalProperties.Vars.Var("Pcode") & "ComboBox110").ComboList = Table1.DataTable.GetComboListString("产品名称", "", "_Identify")
        GlobalProperties.Functions.Execute("APP020Cb7")
    End Function

    '放弃修改
    Function AAPP020CB7(ByVal Args() As Object)
        GlobalProperties.Vars.Var("Pcode") = "APP020"
        GlobalProperties.Vars.Var("Pgrid") = "产品库存"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim SplitContainer1 As WinForm.SplitContainer = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "SplitContainer1")
        Dim Panel1 As WinForm.Panel = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Panel1")
        ' Clears the input controls on the edit panel.
        Panel1.ClearControl()  '清除所有控件
        ' Re-enables buttons Cb1–Cb5, which Cb2 and Cb9 disabled while the panel was open.
        For i As Integer = 1 To 5
            Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Cb" & i).Enabled = True
        Next
        Main.Controls(GlobalProperties.Vars.Var("Pcode") & "TreeView1").Enabled = True
        SplitContainer1.Panel1.Collapsed = True
        ' Discards unsaved edits; in edit mode the controls were bound directly to the row, so
        ' this undoes any typing that was not saved.
        Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table.DataTable.RejectChanges()
    End Function

    '新增产品
    Function AAPP020CB2(ByVal Args() As Object)
        GlobalProperties.Vars.Var("Pcode") = "APP020"
        GlobalProperties.Vars.Var("Pgrid") = "产品库存"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim SplitContainer1 As WinForm.SplitContainer = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "SplitContainer1")
        Dim Panel1 As WinForm.Panel = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Panel1")
        ' Bindings set by APP020Cb9 are removed first, so clearing the panel does not write empty
        ' values into the row those controls were bound to.
        For Each c As String In "TextBox1,TextBox2,ComboBox1,TextBox3,NumericComboBox1,NumericComboBox2,TextBox4".Split(",")
            Main.Controls(GlobalProperties.Vars.Var("Pcode") & c).BindingField = ""
        Next
        Panel1.ClearControl()  '清除所有控件
        ' Categories come from 配置表 rows whose 项目 is 'HPLB', the same source APP020Tree uses for
        ' the category tree.
        Main.Controls(GlobalProperties.Vars.Var("Pcode") & "ComboBox1").ComboList = GlobalProperties.DataTables("配置表").GetComboListString("值", "项目 = 'HPLB'")
        For i As Integer = 1 To 5
            Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Cb" & i).Enabled = False
        Next
        Main.Controls(GlobalProperties.Vars.Var("Pcode") & "TreeView1").Enabled = False
        SplitContainer1.Panel1.Collapsed = False
        ' Flag N tells APP020Cb6 to add a new row instead of saving edits.
        Main.Controls(GlobalProperties.Vars.Var("Pcode") & "flag").Value = "N"
    End Function

    '修改当前产品
    Function AAPP020CB9(ByVal Args() As Object)
        GlobalProperties.Vars.Var("Pcode") = "APP020"
        GlobalProperties.Vars.Var("Pgrid") = "产品库存"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim SplitContainer1 As WinForm.SplitContainer = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "SplitContainer1")
        ' Without a current row there is nothing to edit, so the panel stays closed.
        If Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table.Current Is Nothing Then Return Nothing
        Dim ArrControlName() As String = "TextBox1,TextBox2,ComboBox1,TextBox3,NumericComboBox1,NumericComboBox2,TextBox4".Split(",")
        Dim ArrItemName() As String = "产品名称,规格型号,产品类别,计量单位,单价,当前库存,备注".Split(",")
        Main.Controls(GlobalProperties.Vars.Var("Pcode") & "ComboBox1").ComboList = GlobalProperties.DataTables("配置表").GetComboListString("值", "项目 = 'HPLB'")
        '控件绑定到当前行
        For i As Integer = 0 To ArrControlName.Length - 1
            ' A binding of the form TableName.Field ties each control to that field of Table1's
            ' current row, so edits go straight into the row until they are saved or rejected.
            Main.Controls(GlobalProperties.Vars.Var("Pcode") & ArrControlName(i)).BindingField = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table.Name & "." & ArrItemName(i)
        Next
        For i As Integer = 1 To 5
            Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Cb" & i).Enabled = False
        Next
        Main.Controls(GlobalProperties.Vars.Var("Pcode") & "TreeView1").Enabled = False
        SplitContainer1.Panel1.Collapsed = False
        Main.Controls(GlobalProperties.Vars.Var("Pcode") & "flag").Value = "Y"
    End Function

    '生成类别树
    Function AAPP020TREE(ByVal Args() As Object)
        Dim S1 As TreeView = GlobalProperties.Forms("Main").Controls("APP020TreeView1").basecontrol
        S1.Nodes.Clear()
        ' The root node sits at Level 0. Each child uses the category value as both key and text,
        ' so APP020TreeView1 can filter on Node.Name.
        Dim Hj2 As TreeNode = S1.Nodes.Add("A", "全部类别")
        For Each R As DataRow In GlobalProperties.DataTables("配置表").Select("项目 = 'HPLB'")
            Hj2.Nodes.Add(R("值"), R("值"))
        Next
    End Function

    '按类别筛选
    Function AAPP020TREEVIEW1(ByVal Args() As Object)
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim Node As TreeNode = Main.Controls("APP020TreeView1").basecontrol.SelectedNode
        If Node Is Nothing Then Return Nothing
        ' Selecting the root clears the filter; a category node filters by exact match, with
        ' quotes doubled.
        Main.Controls("APP020Table1").Table.Filter = If(Node.Level = 0, "", "产品类别 = '" & Node.Name.Replace("'", "''") & "'")
    End Function

    '选择供应商
    Function AAPP020CB8(ByVal Args() As Object)
        Foxtable.GlobalProperties.Forms("Jcsj9").Show(Int32.MaxValue, Int32.MaxValue)
    End Function
#End Region

#Region "APP021"

    '得到满足条件的成品入库单据
    Function AAPP021CB1(ByVal Args() As Object)
        GlobalProperties.Vars.Var("Pcode") = "APP021"
        GlobalProperties.Vars.Var("Pgrid") = "成品入库"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim filters As String
        Dim Table1 As Table = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table    '获取table1的引用


        ' If no criterion is set, filters stays Nothing. VB compares Nothing as an empty string,
        ' so the filters > "" checks below are then false.
        With Main.Controls(GlobalProperties.Vars.Var("Pcode") & "ComboBox110")
            If .Value IsNot Nothing Then
                filters = "分厂 = '" & Convert.ToString(.Value).Replace("'", "''") & "'"
            End If
        End With

        With Main.Controls(GlobalProperties.Vars.Var("Pcode") & "DateTimePicker110")
            If .Value IsNot Nothing Then
                If filters > "" Then filters &= " And "
                ' The date literal is the default string conversion of the picker value, wrapped
                ' in # delimiters.
                filters &= "单据日期 >= #" & .Value & "#"
            End If
        End With

        With Main.Controls(GlobalProperties.Vars.Var("Pcode") & "DateTimePicker111")
            If .Value IsNot Nothing Then
                If filters > "" Then filters &= " And "
                filters &= "单据日期 <= #" & .Value & "#"
            End If
        End With

        ' With no criterion nothing is reloaded and the table keeps its current rows. Otherwise
        ' 单据类型 '1' is added, and the table is reloaded from the source with the new load filter.
        If filters > "" Then
            filters &= " And 单据类型 = '1'"
            Table1.DataTable.LoadFilter = filters
            Table1.DataTable.Load(True)
        End If
    End Function

    '记账
    Function AAPP021CB10(ByVal Args() As Object)
        GlobalProperties.Vars.Var("Pcode") = "APP021"
        GlobalProperties.Vars.Var("Pgrid") = "成品入库"
        Dim Main As WinForm.Form = GlobalProperties.Forms("Main")
        Dim Table1 As Table = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table1").Table    '获取table1的引用
        Dim Table2 As Table = Main.Controls(GlobalProperties.Vars.Var("Pcode") & "Table2").Table    '获取table2的引用
        ' Posting needs a current header row and is refused while that header or any detail row
        ' has unsaved changes.
        If Table1.Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged OrElse Table2.DataTable.HasChanges Then
            Windows.Forms.MessageBox.Show("单据未保存,请先保存单据!")
            Return Nothing
        End If
        '相应的库存表的当前库存增加
        Dim s As New SQLCommand()
        s.ConnectionName = "erp"

        For Each r As Row In Table2.Rows
            ' The ? placeholders are filled in the order the parameters are added: quantity, then
            ' name, then spec. The list is cleared on each pass so parameters do not pile up
            ' across rows.
            s.CommandText = "update {产品表} set [当前库存] = [当前库存] + ? where 产品名称 = ? And 规格型号 = ?"
            s.Parameters.Clear()
            s.Parameters.Add("@数量", r("数量"))
            s.Parameters.Add("@品名", Convert.ToString(r("品名")))
            s.Parameters.Add("@规格", Convert.ToString(r("规格")))
            ' Each detail row adds its quantity to every product whose name and spec both
            ' match; a row that matches no product changes nothing.
            s.ExecuteNonQuery()
        Next
        ' The posted flag is set and both tables are saved only after every stock update has run.
        Table1.Current.Item("记账标志") = True
        Table1.Current.Save()
        Table2.DataTable.Save()
        ' Runs APP021Cb3 after the save and before the completion message.
        GlobalProperties.Functions.Execute("APP021Cb3")
        Windows.Forms.MessageBox.Show("记账完毕!")
    End Function
#End Region

End Module
