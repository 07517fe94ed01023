' Drives two screens on the Main form: the customer file (APP007) and sales slips (APP009). Each
' handler stores a screen code in Vars "Pcode", and that code is prefixed to every control name it
' looks up. On the customer screen, one handler binds the side panel to the current row for
' editing, one clears it, and one discards the edits. On the sales screen, handlers create a slip
' and load its detail lines, post it, delete it, export the list and preview it. Posting lowers
' stock, appends a receivable row to 应收应付 and sets 记账标志; the refresh handler then locks the slip,
' and delete refuses it.
Option Compare Text
Imports System.Math
Imports Foxtable
Imports Foxtable.Util
Imports System.IO
Imports System.Net.Mail
Imports C1.C1Excel
Imports Foxtable.ThirdParty
Imports C1.C1Preview

Partial Public Module UserCode

		''' <summary>
		''' Leaves entry mode: it clears the panel, re-enables the five buttons and the tree, and
		''' hides the panel. RejectChanges discards every unsaved edit in the customer DataTable,
		''' not only the row that was bound to the panel.
		''' </summary>
		Public Function AAPP007CB7(ByVal ParamArray Args() As Object)
			Vars.Var("Pcode") = "APP007"
			Vars.Var("Pgrid") = "客户档案"
			
			Dim sp As WinForm.SplitContainer = Forms("Main").Controls(Vars.Var("Pcode") & "SplitContainer1")
			Dim p As WinForm.Panel = Forms("Main").Controls(Vars.Var("Pcode") & "Panel1")
			p.ClearControl()
			For i As Integer = 1 To 5
				Forms("Main").Controls(Vars.Var("Pcode") & "Cb" & i).Enabled = True
			Next
			Forms("Main").Controls(Vars.Var("Pcode") & "TreeView1").Enabled = True
			sp.Panel1.Collapsed = True
			Forms("Main").Controls(Vars.Var("Pcode") & "Table1").Table.DataTable.RejectChanges()
		End Function

		''' <summary>
		''' Prepares the panel for a new entry: it sets flag to N, locks the buttons and the tree,
		''' and shows the panel.
		''' </summary>
		Public Function AAPP007CB2(ByVal ParamArray Args() As Object)
			Vars.Var("Pcode") = "APP007"
			Vars.Var("Pgrid") = "客户档案"
			Dim sp As WinForm.SplitContainer = Forms("Main").Controls(Vars.Var("Pcode") & "SplitContainer1")
			Dim p As WinForm.Panel = Forms("Main").Controls(Vars.Var("Pcode") & "Panel1")
			' These are the same nine controls that AAPP007CB8 binds, so all of them are unbound
			' before ClearControl empties them, and clearing them leaves the current row's fields
			' unchanged.
			For Each c As String In "TextBox1,TextBox2,ComboBox1,TextBox3,TextBox4,TextBox5,TextBox6,NumericComboBox1,CheckBox1".Split(",")
				Forms("Main").Controls(Vars.Var("Pcode") & c).BindingField = ""
			Next
			p.ClearControl()
			For i As Integer = 1 To 5
				Forms("Main").Controls(Vars.Var("Pcode") & "Cb" & i).Enabled = False
			Next
			Forms("Main").Controls(Vars.Var("Pcode") & "TreeView1").Enabled = False
			Forms("Main").Controls(Vars.Var("Pcode") & "flag").Value = "N"
			sp.Panel1.Collapsed = False
		End Function

		Public Function AAPP007CB8(ByVal ParamArray Args() As Object)
			Vars.Var("Pcode") = "APP007"
			Vars.Var("Pgrid") = "客户档案"
			Dim tb As Table = Forms("Main").Controls(Vars.Var("Pcode") & "Table1").Table
			' Without a current row there is nothing to bind, so it returns before the panel is
			' touched.
			If tb.Current Is Nothing Then Return Nothing
			Functions.Execute("APP007Cb2")
			' The panel's controls edit the current customer row; Cb6 with flag Y saves it.
			Dim s() As String = "TextBox1,TextBox2,ComboBox1,TextBox3,TextBox4,TextBox5,TextBox6,NumericComboBox1,CheckBox1".Split(",")
			Dim s2() As String = "客户名称,客户地址,业务员,老板,电话,手机,备注,期初金额,启用".Split(",")
			' s and s2 are paired by index, so the two lists must keep the same order and length;
			' for example, index 7 binds NumericComboBox1 to 期初金额.
			For i As Integer = 0 To s.Length - 1
				Forms("Main").Controls(Vars.Var("Pcode") & s(i)).BindingField = tb.Name & "." & s2(i)
			Next
			Forms("Main").Controls(Vars.Var("Pcode") & "flag").Value = "Y"
		End Function

		' Runs when Main loads: the customer tree as Jcsj11 builds it.
		Public Function AAPP007TREE(ByVal ParamArray Args() As Object)
			Dim S1 As System.Windows.Forms.TreeView = Forms("Main").Controls("APP007TreeView1").basecontrol
			' Clearing first stops repeated loads from stacking branches; a value that appears
			' twice in 配置表 still becomes two child nodes.
			S1.Nodes.Clear()
			Dim Hj2 As System.Windows.Forms.TreeNode = S1.Nodes.Add("A", "全部客户")
			For Each R As DataRow In DataTables("配置表").Select("项目 = 'Ywry'")
				' Each 值 serves as both the node key and its text.
				Hj2.Nodes.Add(R("值"), R("值"))
			Next
		End Function

		' Runs when a node of APP007TreeView1 is chosen: a 业务员 node filters the customers, the root shows all.
		Public Function AAPP007TREEVIEW1(ByVal ParamArray Args() As Object)
			Dim nd As System.Windows.Forms.TreeNode = Forms("Main").Controls("APP007TreeView1").basecontrol.SelectedNode
			Dim tb As Table = Forms("Main").Controls("APP007Table1").Table
			' Level 0 is the 全部客户 root, so choosing it, or having no selection, removes the
			' filter.
			If nd Is Nothing OrElse nd.Level = 0 Then
				tb.Filter = ""
			Else
				' Doubling quotes keeps a name such as O'Hara as one literal: 业务员 = 'O''Hara'.
				tb.Filter = "业务员 = '" & Replace(nd.Text, "'", "''") & "'"
			End If
		End Function

		Public Function AAPP009CB1(ByVal ParamArray Args() As Object)
			Forms("Cx_xsd").Show()
		End Function

		Public Function AAPP009CB10(ByVal ParamArray Args() As Object)
			Vars.Var("Pcode") = "APP009"
			Vars.Var("Pgrid") = "销售出货"
			Dim fm As WinForm.Form = Forms("Main")
			Dim bdt As Table = fm.Controls(Vars.Var("Pcode") & "Table1").Table
			Dim mdt As Table = fm.Controls(Vars.Var("Pcode") & "Table2").Table
			' Posting works only from saved data: a modified header or any pending detail change
			' stops it before stock or the ledger is touched.
			If bdt.Current.DataRow.RowState <> Foxtable.DataRowState.Unchanged OrElse mdt.DataTable.HasChanges Then
				MessageBox.Show("单据未保存,请先保存单据!")
				Return Nothing
			End If
			Dim cmd As New SQLCommand
			cmd.ConnectionName = "erp"
			For Each row As Row In mdt.Rows
				' Each detail row lowers stock of the product matching both name and spec; a row
				' whose product is not in 产品表 changes nothing.
				cmd.CommandText = "update {产品表} set [当前库存] = [当前库存] - " & row("数量") & " where 产品名称 = '" & Replace(row("品名") & "", "'", "''") & "' And 规格型号 = '" & Replace(row("规格") & "", "'", "''") & "'"
				cmd.ExecuteNonQuery()
			Next '增减当前库存
			
			' The sum covers only the detail rows loaded for this slip, which AAPP009CB3 loads by
			' 单据编号 with 单据类型 '3'.
			Dim x As Double = mdt.DataTable.Compute("sum(金额)") '销售总金额
			' The highest _Identify counts as the latest entry for this 一级单位/二级单位 pair. If no 类型
			' '3' row exists, ExecuteScalar returns Nothing, which converts to 0 as the opening
			' balance.
			cmd.CommandText = "select top 1 [结余] from {应收应付} where 一级单位 = '" & Replace(bdt.Current("一级单位") & "", "'", "''") & "' And 二级单位 = '" & Replace(bdt.Current("二级单位") & "", "'", "''") & "' and 类型 = '3' order by [_Identify] desc"
			Dim a As Double = cmd.ExecuteScalar '相同客户上一次的结余,否则5行反算新期初(结余)
			
			' Same lookup for the running balance of the 一级单位 alone, across all of its 二级单位.
			cmd.CommandText = "select top 1 [一级结余] from {应收应付} where 一级单位 = '" & Replace(bdt.Current("一级单位") & "", "'", "''") & "' And 类型 = '3' order by [_Identify] desc"
			Dim b As Double = cmd.ExecuteScalar '一级科目上一次的结余,否则5行反算新期初(一级结余)
			Dim sql As String
			sql = "Insert Into {应收应付} ([日期],[一级单位],[二级单位],[科目],[期初],[贷方],[借方],[结余],[类型],[备注],[一级期初],[一级结余])"
			' Because + binds tighter than &, a + x and b + x are added before concatenation. With
			' a = 1000 and x = 250, the row gets 期初 1000, 贷方 250 and 结余 1250, and the slip number
			' goes into 备注.
			sql &= " values(#" & bdt.Current("单据日期") & "#,'" & Replace(bdt.Current("一级单位") & "", "'", "''") & "','" & Replace(bdt.Current("二级单位") & "", "'", "''") & "','销售应收'," & a & "," & x & ",0," & a + x & ",'3','" & Replace(bdt.Current("单据编号") & "", "'", "''") & "'," & b & "," & b + x & ")"
			' The insert is sent again until ExecuteNonQuery reports at least one affected row.
			Do
				cmd.CommandText = sql
			Loop Until cmd.ExecuteNonQuery > 0 '增减应收
			
			' After 记账标志 is saved, the AAPP009CB3 refresh disables the detail grid and Cb7–Cb10,
			' and AAPP009CB11 then refuses to delete the slip.
			bdt.Current("记账标志") = True
			bdt.Current.Save()
			mdt.DataTable.Save()
			Functions.Execute("APP009Cb3")
			MessageBox.Show("记账完毕!")
		End Function

		Public Function AAPP009CB11(ByVal ParamArray Args() As Object)
			Vars.Var("Pcode") = "APP009"
			Vars.Var("Pgrid") = "销售出货"
			Dim frm As WinForm.Form = Forms("Main")
			Dim bdt As Table = frm.Controls(Vars.Var("Pcode") & "Table1").Table
			Dim mdt As Table = frm.Controls(Vars.Var("Pcode") & "Table2").Table
			If bdt.Current Is Nothing Then
				Return Nothing
			End If
			' A posted slip has already changed stock and the ledger, so it is kept.
			If bdt.Current("记账标志") Then
				MessageBox.Show("单据已记账,无法删除!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return Nothing
			End If
			If MessageBox.Show("您确定要删除这条单据吗?", "询问", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
				' The detail rows and the header are both marked for deletion first; the details
				' are then saved before the header.
				mdt.DataTable.DataRows.Clear(True)
				bdt.Current.Delete()
				mdt.DataTable.Save()
				bdt.DataTable.Save()
			End If
		End Function

		Public Function AAPP009CB2(ByVal ParamArray Args() As Object)
			Vars.Var("Pcode") = "APP009"
			Vars.Var("Pgrid") = "销售出货"
			Dim fm As WinForm.Form = Forms("Main")
			Dim bdt As Table = fm.Controls(Vars.Var("Pcode") & "Table1").Table
			
			' AddNew makes the new slip current, so the refresh below loads its detail set while
			' redraw is paused.
			bdt.StopRedraw()
			bdt.AddNew()
			Functions.Execute("APP009Cb3")
			bdt.ResumeRedraw()
		End Function

		Public Function AAPP009CB3(ByVal ParamArray Args() As Object)
			Vars.Var("Pcode") = "APP009"
			Vars.Var("Pgrid") = "销售出货"
			Dim fm As WinForm.Form = Forms("Main")
			Dim sp As WinForm.SplitContainer = fm.Controls(Vars.Var("Pcode") & "SplitContainer1")
			Dim bdt As Table = fm.Controls(Vars.Var("Pcode") & "Table1").Table
			Dim mdt As WinForm.Table = fm.Controls(Vars.Var("Pcode") & "Table2")
			If bdt.Current Is Nothing Then
				Return Nothing
			End If
			fm.StopRedraw()
			
			' Only lines with this slip number and type '3' are loaded, the same type code
			' AAPP009CB10 writes to 应收应付.
			mdt.Table.DataTable.LoadFilter = "单据编号 = '" & Replace(bdt.Current("单据编号") & "", "'", "''") & "' And 单据类型 = '3'"
			mdt.Table.DataTable.Load(True)
			
			' Editing stays enabled only while 记账标志 is False.
			mdt.Enabled = bdt.Current("记账标志") = False
			fm.Controls(Vars.Var("Pcode") & "Cb7").Enabled = (bdt.Current("记账标志") = False)
			fm.Controls(Vars.Var("Pcode") & "Cb8").Enabled = (bdt.Current("记账标志") = False)
			fm.Controls(Vars.Var("Pcode") & "Cb9").Enabled = (bdt.Current("记账标志") = False)
			fm.Controls(Vars.Var("Pcode") & "Cb10").Enabled = (bdt.Current("记账标志") = False)
					
			' Switches from the list panel to the detail panel.
			sp.Panel1.Collapsed = True
			sp.Panel2.Collapsed = False
			fm.Controls("TabControl1").basecontrol.VisualStyle = 5
			fm.ResumeRedraw()
		End Function

		Public Function AAPP009CB4(ByVal ParamArray Args() As Object)
			Vars.Var("Pcode") = "APP009"
			Vars.Var("Pgrid") = "销售出货"
			Dim fm As WinForm.Form = Forms("Main")
			Dim tb As Table = fm.Controls(Vars.Var("Pcode") & "Table1").Table
			' The export is written to the project's Reports folder, then opened with the program
			' associated with .xls files.
			Dim FileName As String = ProjectPath & "Reports\销售单据.xls"
			Dim flag As New SaveExcelFlags
			flag.RowNumber = True
			flag.CellStyle = True
			flag.VisibleOnly = True
			tb.SaveExcel(FileName, "销售单据", flag)
			Dim p As New Foxtable.Process
			p.File = FileName
			p.Start()
		End Function

		Public Function AAPP009CB5(ByVal ParamArray Args() As Object)
			Vars.Var("Pcode") = "APP009"
			Vars.Var("Pgrid") = "销售出货"
			Dim fm As WinForm.Form = Forms("Main")
			Dim tb As Table = fm.Controls(Vars.Var("Pcode") & "Table1").Table
			Dim doc As New PrintDoc '创建一个PrintDoc类的对象
			Dim Table1 As New RenderTable '创建表对象
			Dim strTxt As New RenderText
			
			doc.PageSetting.LeftMargin = 10
			doc.PageSetting.RightMargin = 10
			doc.PageSetting.TopMargin = 20
			doc.PageSetting.BottomMargin = 20
			
			Table1.Style.Spacing.Top = 4
			' DataRows(1) is the second row of 配置表; its 值 prefixes the title.
			strTxt.Text = DataTables("配置表").DataRows(1)("值") & "销售单列表"
			strTxt.Style.Font = New Font("微软雅黑", 16)
			strTxt.Style.TextAlignHorz = AlignHorzEnum.Center
			doc.Body.Children.Add(strTxt)
			
			Table1.Style.GridLines.All = New LineDef(0.3, Color.LightGray)
			Table1.CellStyle.Spacing.All = 1
			Table1.Style.Font = tb.Font
			Table1.Rows(0).Style.BackColor = Color.Beige
			Table1.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center
			' Marks row 0 as a header repeated at the top of every page.
			Table1.RowGroups(0, 1).Header = TableHeaderEnum.All
			Table1.Cols.Count = 7
			Table1.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
			Table1.Cols(3).Style.TextAlignHorz = AlignHorzEnum.Center
			Table1.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
			Table1.Cols(5).Style.TextAlignHorz = AlignHorzEnum.Center
			Table1.Cells(0, 0).Text = "序号"
			Table1.Cells(0, 1).Text = "单据日期"
			Table1.Cells(0, 2).Text = "单据编号"
			Table1.Cells(0, 3).Text = "业务员"
			Table1.Cells(0, 4).Text = "工地名称"
			Table1.Cells(0, 5).Text = "分厂"
			Table1.Cells(0, 6).Text = "备注"
			' Data row i goes to table row i + 1, below the headings; columns 3 and 4 hold 一级单位
			' and 二级单位 under the 业务员 and 工地名称 headings.
			For i As Integer = 0 To tb.Rows.Count - 1
				Table1.Cells(i + 1, 0).Text = i + 1
				Table1.Cells(i + 1, 1).Text = tb.Rows(i)("单据日期")
				Table1.Cells(i + 1, 2).Text = tb.Rows(i)("单据编号")
				Table1.Cells(i + 1, 3).Text = tb.Rows(i)("一级单位")
				Table1.Cells(i + 1, 4).Text = tb.Rows(i)("二级单位")
				Table1.Cells(i + 1, 5).Text = tb.Rows(i)("分厂")
				Table1.Cells(i + 1, 6).Text = tb.Rows(i)("备注")
			Next '填充table
			
			Table1.Cols(0).Width = 10
			Table1.Cols(1).Width = 20
			Table1.Cols(2).Width = 20
			Table1.Cols(3).Width = 20
			Table1.Cols(4).Width = 40
			Table1.Cols(5).Width = 20
			Dim nRow1 As Integer '尾部行下标
			' With 3 slips, rows 0–3 are filled, so Count is 4 and the total goes into row 5.
			nRow1 = Table1.Rows.Count + 1
			Table1.Cells(nRow1, 0).SpanCols = 3
			Table1.Cells(nRow1, 0).Style.TextAlignHorz = AlignHorzEnum.Center
			Table1.Cells(nRow1, 0).Text = "当前合计:  " & tb.Rows.Count & "张销售单."
			
			doc.Body.Children.Add(Table1)
			
			strTxt = New RenderText
			strTxt.Style.Spacing.Top = 4
			strTxt.Style.Spacing.Right = 50
			strTxt.Style.Font = tb.Font
			strTxt.Style.TextAlignHorz = AlignHorzEnum.Left
			strTxt.Text = "制单:"
			doc.Body.Children.Add(strTxt)
			
			Dim Table2 As New RenderTable
			Table2.Cells(0, 0).Text = "打印日期:" & Date.Now
			' [PageNo] and [PageCount] are tags the preview fills in for each page.
			Table2.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
			Table2.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
			Table2.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
			Table2.Style.Borders.Top = New LineDef
			Table2.CellStyle.Spacing.Bottom = 0.5
			Table2.Style.FontSize = 8
			' As the page footer, Table2 prints the date and page count on every page.
			doc.PageFooter = Table2
			doc.Preview()
		End Function

End Module
