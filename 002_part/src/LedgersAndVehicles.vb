' Button handlers on the "Main" form for three screens: a landscape print preview of the sales
' journal grid (APP026), an Excel export of the purchase detail grid plus opening its query form
' (APP027), and vehicle-record maintenance (APP028), covering filter, add, delete, export and
' print. Each handler first writes the screen code into the shared Vars "Pcode" and "Pgrid". It
' then finds its controls by joining that code to a control name, so APP028 code reaches
' "APP028Table1". Adding a vehicle follows an order: AAPP028CB2 opens the entry panel and locks
' buttons Cb1 to Cb5, AAPP028CB6 validates and saves the row, and AAPP028CB7 unlocks the buttons,
' clears and collapses the panel.
Option Compare Text
Imports Foxtable
Imports Foxtable.Service
Imports System.Reflection
Imports C1.C1Preview

Partial Public Module UserCode

	Function AAPP026CB3(ByVal Args() As Object)
		Vars.Var("Pcode") = "APP026"
		Vars.Var("Pgrid") = "销售日记账"
		Dim Pf As Foxtable.WinForm.Form = Forms("Main")
		' The grid is looked up by name, for example "APP026Table1", so a renamed control breaks
		' every handler for that screen.
		Dim Grid As Foxtable.Table = Pf.Controls(Vars.Var("Pcode") & "Table1").Table
		Dim P As New Foxtable.PrintDoc
		Dim RtTable As New C1.C1Preview.RenderTable
		Dim Rt As New C1.C1Preview.RenderText
		P.PageSetting.Landscape = True
		P.PageSetting.LeftMargin = 10
		P.PageSetting.RightMargin = 10
		P.PageSetting.TopMargin = 20
		P.PageSetting.BottomMargin = 20
		RtTable.Style.Spacing.Top = 4
		' The report title takes the "值" column of the row at index 1 of "配置表" and adds the report
		' name to it; that row must exist.
		Rt.Text = DataTables("配置表").DataRows(1)("值") & "销售日记账"
		Rt.Style.Font = New Font("微软雅黑", 16)
		Rt.Style.TextAlignHorz = AlignHorzEnum.Center
		P.Body.Children.Add(Rt)
		' The branch caption is printed only when the combo box holds a value.
		If Pf.Controls(Vars.Var("Pcode") & "Combobox110").value IsNot Nothing Then
			Rt = New C1.C1Preview.RenderText
			Rt.Text = "分厂: " & Pf.Controls(Vars.Var("Pcode") & "Combobox110").value
			Rt.Style.Font = New Font("微软雅黑", 10, FontStyle.Bold)
			Rt.Style.TextAlignHorz = AlignHorzEnum.Left
			P.Body.Children.Add(Rt)
		End If
		RtTable.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, Color.LightGray)
		RtTable.CellStyle.Spacing.All = 1
		RtTable.Style.Font = Grid.Font
		RtTable.Rows(0).Style.BackColor = Color.Beige
		RtTable.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center
		' Marks row 0 as a header row group so the column captions repeat at the top of every
		' printed page.
		RtTable.RowGroups(0, 1).Header = TableHeaderEnum.All
		' Eleven columns, matching header cells 0 through 10 set below.
		RtTable.Cols.Count = 11
		RtTable.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
		RtTable.Cols(3).Style.TextAlignHorz = AlignHorzEnum.Center
		RtTable.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center
		RtTable.Cols(5).Style.TextAlignHorz = AlignHorzEnum.Center
		RtTable.Cells(0, 0).Text = "序号"
		RtTable.Cells(0, 1).Text = "日期"
		RtTable.Cells(0, 2).Text = "业务员"
		RtTable.Cells(0, 3).Text = "工地名称"
		RtTable.Cells(0, 4).Text = "品名"
		RtTable.Cells(0, 5).Text = "规格"
		RtTable.Cells(0, 6).Text = "单位"
		RtTable.Cells(0, 7).Text = "数量"
		RtTable.Cells(0, 8).Text = "单价"
		RtTable.Cells(0, 9).Text = "金额"
		RtTable.Cells(0, 10).Text = "单据编号"
		Dim i As Integer
		With Grid
			' Grid row i goes to table row i + 1 because row 0 holds the captions; for example,
			' the third grid row (i = 2) prints in row 3 with sequence number 3.
			For i = 0 To .Rows.Count - 1
				RtTable.Cells(i + 1, 0).Text = i + 1
				RtTable.Cells(i + 1, 1).Text = .Rows(i).Item("单据日期")
				RtTable.Cells(i + 1, 2).Text = .Rows(i).Item("业务员")
				RtTable.Cells(i + 1, 3).Text = .Rows(i).Item("工地名称")
				RtTable.Cells(i + 1, 4).Text = .Rows(i).Item("品名")
				RtTable.Cells(i + 1, 5).Text = .Rows(i).Item("规格")
				RtTable.Cells(i + 1, 6).Text = .Rows(i).Item("单位")
				RtTable.Cells(i + 1, 7).Text = .Rows(i).Item("数量")
				RtTable.Cells(i + 1, 8).Text = .Rows(i).Item("单价")
				RtTable.Cells(i + 1, 9).Text = .Rows(i).Item("金额")
				RtTable.Cells(i + 1, 10).Text = .Rows(i).Item("单据编号")
			Next
		End With
		' Only the sequence, date and salesperson columns get fixed widths.
		RtTable.Cols(0).Width = 10
		RtTable.Cols(1).Width = 30
		RtTable.Cols(2).Width = 30
		P.Body.Children.Add(RtTable)
		' The query period line is added only when the grid shows at least one row, so an empty
		' result prints just the caption row.
		If Grid.Rows.Count > 0 Then
			Rt = New C1.C1Preview.RenderText
			Rt.Style.Spacing.Top = 4
			Rt.Style.Spacing.Right = 50
			Rt.Style.Font = Grid.Font
			Rt.Style.TextAlignHorz = AlignHorzEnum.Left
			Rt.Text = "查询期间: " & Pf.Controls(Vars.Var("Pcode") & "DateTimePicker110").value & " 至 " & Pf.Controls(Vars.Var("Pcode") & "DateTimePicker111").value
			P.Body.Children.Add(Rt)
		End If
		Dim Rt1 As New C1.C1Preview.RenderTable
		Rt1.Cells(0, 0).Text = "打印日期:" & Date.Now
		' [PageNo] and [PageCount] are placeholders the preview fills with the current page and
		' the total page count.
		Rt1.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
		Rt1.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
		Rt1.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
		Rt1.Style.Borders.Top = New C1.C1Preview.LineDef
		Rt1.CellStyle.Spacing.Bottom = 0.5
		Rt1.Style.FontSize = 8
		P.PageFooter = Rt1
		P.Preview()
	End Function

	Function AAPP027CB1(ByVal Args() As Object)
		Vars.Var("Pcode") = "APP027"
		Vars.Var("Pgrid") = "采购明细账"
		Dim Pf As Foxtable.WinForm.Form = Forms("Main")
		Dim Grid As Foxtable.Table = Pf.Controls(Vars.Var("Pcode") & "Table1").Table
		' The workbook is written to the project's Reports folder and then opened with the program
		' associated with .xls files.
		Dim FileName As String = ProjectPath & "Reports\采购明细账.xls"
		Dim SF As New Foxtable.SaveExcelFlags
		SF.RowNumber = True
		SF.CellStyle = True
		SF.VisibleOnly = True
		Grid.SaveExcel(FileName, "采购明细账", SF)
		Dim p As New Foxtable.Process
		p.File = FileName
		p.Start()
	End Function

	Function AAPP027CB2(ByVal Args() As Object)
		' Opens the "Cx_cg" form with both arguments set to Int32.MaxValue.
		Forms("Cx_cg").Show(Int32.MaxValue, Int32.MaxValue)
	End Function

	Function AAPP028CB1(ByVal Args() As Object)
		Vars.Var("Pcode") = "APP028"
		Vars.Var("Pgrid") = "车辆档案"
		Dim Pf As Foxtable.WinForm.Form = Forms("Main")
		Dim Grid As Foxtable.Table = Pf.Controls(Vars.Var("Pcode") & "Table1").Table
		Dim Str As String
		With Pf.Controls(Vars.Var("Pcode") & "TextBox110")
			If .Value IsNot Nothing Then
				' Str is still unset here, so the " And " prefix is never added and the next line
				' assigns the clause rather than appending to it.
				If Str > "" Then Str &= " And "
				' Single quotes in the input are doubled so they stay inside the quoted pattern;
				' typing ab'c gives 车牌号 like '%ab''c%', a substring match on the plate number.
				Str = "车牌号 like '%" & .value.ToString().Replace("'", "''") & "%'"
			End If
		End With
		' When the text box is empty, Str is never assigned and the load runs with an unset
		' filter.
		Grid.DataTable.LoadFilter = Str
		Grid.DataTable.Load(True)
	End Function

	Function AAPP028CB2(ByVal Args() As Object)
		Vars.Var("Pcode") = "APP028"
		Vars.Var("Pgrid") = "车辆档案"
		Dim Pf As Foxtable.WinForm.Form = Forms("Main")
		Dim SplitContainer1 As Foxtable.WinForm.SplitContainer = Pf.Controls(Vars.Var("Pcode") & "SplitContainer1")
		Dim x As Integer
		For x = 1 To 5
			' Disables buttons Cb1 to Cb5 while the entry panel is open; AAPP028CB7 enables them
			' again.
			Pf.Controls(Vars.Var("Pcode") & "Cb" & x).Enabled = False
		Next
		Pf.Controls(Vars.Var("Pcode") & "flag").Value = "N"
		SplitContainer1.Panel1.Collapsed = False
	End Function

	Function AAPP028CB3(ByVal Args() As Object)
		Vars.Var("Pcode") = "APP028"
		Vars.Var("Pgrid") = "车辆档案"
		Dim Pf As Foxtable.WinForm.Form = Forms("Main")
		Dim Grid As Foxtable.Table = Pf.Controls(Vars.Var("Pcode") & "Table1").Table
		With Grid
			' With no current row there is nothing to delete, so the handler stops.
			If .Current Is Nothing Then Exit Function
			.Current.Delete()
			' Saves the whole table at once, so the deletion is stored immediately with no
			' separate confirm step.
			.DataTable.Save()
		End With
	End Function

	Function AAPP028CB4(ByVal Args() As Object)
		Vars.Var("Pcode") = "APP028"
		Vars.Var("Pgrid") = "车辆档案"
		Dim Pf As Foxtable.WinForm.Form = Forms("Main")
		Dim Grid As Foxtable.Table = Pf.Controls(Vars.Var("Pcode") & "Table1").Table
		Dim FileName As String = ProjectPath & "Reports\车辆档案.xls"
		Dim SF As New Foxtable.SaveExcelFlags
		SF.RowNumber = True
		SF.CellStyle = True
		SF.VisibleOnly = True
		Grid.SaveExcel(FileName, "车辆档案", SF)
		Dim p As New Foxtable.Process
		p.File = FileName
		p.Start()
	End Function

	Function AAPP028CB5(ByVal Args() As Object)
		Vars.Var("Pcode") = "APP028"
		Vars.Var("Pgrid") = "车辆档案"
		Dim Pf As Foxtable.WinForm.Form = Forms("Main")
		Dim Grid As Foxtable.Table = Pf.Controls(Vars.Var("Pcode") & "Table1").Table
		Dim P As New Foxtable.PrintDoc
		Dim RtTable As New C1.C1Preview.RenderTable
		Dim Rt As New C1.C1Preview.RenderText
		' Landscape is not set here, so this report uses the default orientation, unlike the sales
		' journal.
		P.PageSetting.LeftMargin = 10
		P.PageSetting.RightMargin = 10
		P.PageSetting.TopMargin = 20
		P.PageSetting.BottomMargin = 20
		RtTable.Style.Spacing.Top = 4
		Rt.Text = DataTables("配置表").DataRows(1)("值") & "车辆信息表"
		Rt.Style.Font = New Font("微软雅黑", 16)
		Rt.Style.TextAlignHorz = AlignHorzEnum.Center
		P.Body.Children.Add(Rt)
		RtTable.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, Color.LightGray)
		RtTable.CellStyle.Spacing.All = 1
		RtTable.Style.Font = Grid.Font
		RtTable.Rows(0).Style.BackColor = Color.Beige
		RtTable.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center
		RtTable.RowGroups(0, 1).Header = TableHeaderEnum.All
		RtTable.Cols.Count = 4
		RtTable.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
		RtTable.Cols(3).Style.TextAlignHorz = AlignHorzEnum.Center
		RtTable.Cells(0, 0).Text = "序号"
		RtTable.Cells(0, 1).Text = "车主名称"
		RtTable.Cells(0, 2).Text = "车牌号码"
		RtTable.Cells(0, 3).Text = "备注信息"

		Dim i, Rows As Integer
		With Grid
			For i = 0 To .Rows.Count - 1
				RtTable.Cells(i + 1, 0).Text = i + 1
				RtTable.Cells(i + 1, 1).Text = .Rows(i).Item("车主")
				RtTable.Cells(i + 1, 2).Text = .Rows(i).Item("车牌号")
				RtTable.Cells(i + 1, 3).Text = .Rows(i).Item("备注")
			Next
		End With
		RtTable.Cols(0).Width = 10
		RtTable.Cols(1).Width = 30
		RtTable.Cols(2).Width = 30
		RtTable.Cols(3).Width = 30
		'合计行
		Rows = RtTable.Rows.Count + 1
		' The total text spans the first three of the four columns.
		RtTable.Cells(Rows, 0).SpanCols = 3
		RtTable.Cells(Rows, 0).Style.TextAlignHorz = AlignHorzEnum.Center
		RtTable.Cells(Rows, 0).Text = "当前合计:  " & Grid.Rows.Count & "条车辆信息."
		'合计行

		P.Body.Children.Add(RtTable)
		Rt = New C1.C1Preview.RenderText
		Rt.Style.Spacing.Top = 4
		Rt.Style.Spacing.Right = 50
		Rt.Style.Font = Grid.Font
		Rt.Style.TextAlignHorz = AlignHorzEnum.Left
		' Adds a "制单:" caption below the table.
		Rt.Text = "制单:"
		P.Body.Children.Add(Rt)
		Dim Rt1 As New C1.C1Preview.RenderTable
		Rt1.Cells(0, 0).Text = "打印日期:" & Date.Now
		Rt1.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
		Rt1.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
		Rt1.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
		Rt1.Style.Borders.Top = New C1.C1Preview.LineDef
		Rt1.CellStyle.Spacing.Bottom = 0.5
		Rt1.Style.FontSize = 8
		P.PageFooter = Rt1
		P.Preview()
	End Function

	Function AAPP028CB6(ByVal Args() As Object)
		Vars.Var("Pcode") = "APP028"
		Vars.Var("Pgrid") = "车辆档案"
		Dim Pf As Foxtable.WinForm.Form = Forms("Main")
		Dim Grid As Foxtable.Table = Pf.Controls(Vars.Var("Pcode") & "Table1").Table
		' The two lists are paired by position, so TextBox1 needs 车主名称 and TextBox2 needs 车牌号;
		' TextBox3 (remarks) is optional.
		Dim Controls As String = "TextBox1,TextBox2"
		Dim Texts As String = "车主名称,车牌号"
		Dim Cts = Controls.Split(",")
		Dim Txts = Texts.Split(",")
		Dim i As Integer
		For i = 0 To Cts.Length - 1
			' On a missing value it names the field, puts focus on that box and stops before any
			' row is added.
			If Pf.Controls(Vars.Var("Pcode") & Cts(i)).value = Nothing Then
				MessageBox.Show("请填写" & Txts(i) & "!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Pf.Controls(Vars.Var("Pcode") & Cts(i)).Select()
				Exit Function
			End If
		Next
		Dim R = Grid.AddNew
		R("车主") = Pf.Controls(Vars.Var("Pcode") & "TextBox1").value
		R("车牌号") = Pf.Controls(Vars.Var("Pcode") & "TextBox2").value
		R("备注") = Pf.Controls(Vars.Var("Pcode") & "TextBox3").value
		' The new row is saved before the function named APP028Cb7 runs.
		R.Save()
		Functions.Execute("APP028Cb7")
	End Function

	Function AAPP028CB7(ByVal Args() As Object)
		Vars.Var("Pcode") = "APP028"
		Vars.Var("Pgrid") = "车辆档案"
		Dim Pf As Foxtable.WinForm.Form = Forms("Main")
		Dim SplitContainer1 As Foxtable.WinForm.SplitContainer = Pf.Controls(Vars.Var("Pcode") & "SplitContainer1")
		Dim Panel1 As Foxtable.WinForm.Panel = Pf.Controls(Vars.Var("Pcode") & "Panel1")
		' Empties the entry controls so the next add starts blank.
		Panel1.ClearControl()
		Dim x As Integer
		For x = 1 To 5
			Pf.Controls(Vars.Var("Pcode") & "Cb" & x).Enabled = True
		Next
		SplitContainer1.Panel1.Collapsed = True
		' Discards any unsaved edits in the vehicle table; rows already saved through R.Save() or
		' DataTable.Save() are not undone.
		Pf.Controls(Vars.Var("Pcode") & "Table1").Table.DataTable.RejectChanges()
	End Function

End Module
