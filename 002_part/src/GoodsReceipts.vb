' Drives a master/detail goods-receipt screen on the "Main" form, where header rows sit in Table1
' and their line items in Table2. Each routine first stores "APP021" in Vars "Pcode" because every
' control is found by that prefix plus a control name. CB3 loads one document's lines and shows
' the detail panel, CB6 drops unsaved edits and shows the list again, and CB2 adds a header and
' then runs APP021Cb3. CB7 and CB8 add and remove lines, CB11 deletes a whole document, and CB4
' and CB5 export or print the header list. Headers whose 记账标志 is True are treated as locked.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties
Imports Foxtable.Events
Imports Foxtable.Commands
Imports Foxtable.WF
Imports Foxtable.Printing
Imports C1.C1Preview

Partial Public Module UserCode

    ''' <summary>
    ''' Deletes the current header and the detail rows currently loaded in Table2. Table2 holds only
    ''' the rows that CB3 loaded for the open document.
    ''' </summary>
    Public Function AAPP021CB11(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP021"
        Vars.Var("Pgrid") = "成品入库"

        Dim Form As WinForm.Form = Forms("Main")
        Dim Table1 As Table = Form.Controls(Vars.Var("Pcode") & "Table1").Table
        Dim Table2 As Table = Form.Controls(Vars.Var("Pcode") & "Table2").Table
        ' With no current header, the routine returns quietly without showing a message.
        If Table1.Current Is Nothing Then Return Nothing
        If Table1.Current("记账标志") = True Then
            MessageBox.Show("单据已记账,无法删除!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If
        ' Any answer other than Yes leaves every row untouched.
        If MessageBox.Show("您确定要删除这条单据吗?", "询问", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
            Exit Function
        End If
        '先清除子表
        Table2.DataTable.DataRows.Clear(True)
        Table1.Current.Delete()
        ' The detail table is saved before the header, so the line deletions are written before
        ' their parent row is removed.
        Table2.DataTable.Save()
        Table1.DataTable.Save()


    End Function

    '新增主表
    Public Function AAPP021CB2(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP021"
        Vars.Var("Pgrid") = "成品入库"

        Dim Form As WinForm.Form = Forms("Main")
        Dim Table1 As Table = Form.Controls(Vars.Var("Pcode") & "Table1").Table


        ' Redraw stays off across AddNew and the follow-up routine, so the grid repaints once
        ' after the new row is opened.
        Table1.StopRedraw()

        Table1.AddNew()
        ' Runs APP021Cb3 after AddNew, so that routine sees the new row as Table1.Current and
        ' shows the detail panel for it.
        Functions.Execute("APP021Cb3")

        Table1.ResumeRedraw()


    End Function


    ''' <summary>
    ''' Opens the current header in the detail view. Its lines are loaded and editing is allowed
    ''' only while the header's 记账标志 is False.
    ''' </summary>
    Public Function AAPP021CB3(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP021"
        Vars.Var("Pgrid") = "成品入库"

        Dim Form As WinForm.Form = Forms("Main")
        Dim SplitContainer1 As WinForm.SplitContainer = Form.Controls(Vars.Var("Pcode") & "SplitContainer1")
        Dim Table1 As Table = Form.Controls(Vars.Var("Pcode") & "Table1").Table
        Dim Table2 As WinForm.Table = Form.Controls(Vars.Var("Pcode") & "Table2")


        If Table1.Current Is Nothing Then Return Nothing

        Form.StopRedraw()

        ' Single quotes in the document number are doubled so they cannot end the literal, so a
        ' number O'1 becomes 'O''1'. Only rows with 单据类型 '1' are loaded, which are the same rows
        ' that CB7 creates.
        Table2.Table.DataTable.LoadFilter = "单据编号 = '" & Replace(Convert.ToString(Table1.Current("单据编号")), "'", "''") & "' And 单据类型 = '1'"
        Table2.Table.DataTable.Load(True)
        ' The detail grid and buttons Cb7 to Cb10 are all enabled only when 记账标志 is False, so a
        ' posted document is read-only here.
        Table2.Enabled = (Table1.Current("记账标志") = False)

        Form.Controls(Vars.Var("Pcode") & "Cb7").Enabled = (Table1.Current("记账标志") = False)
        Form.Controls(Vars.Var("Pcode") & "Cb8").Enabled = (Table1.Current("记账标志") = False)
        Form.Controls(Vars.Var("Pcode") & "Cb9").Enabled = (Table1.Current("记账标志") = False)
        Form.Controls(Vars.Var("Pcode") & "Cb10").Enabled = (Table1.Current("记账标志") = False)

        ' Collapsing Panel1 and expanding Panel2 swaps the list for the detail view, and CB6
        ' reverses this.
        SplitContainer1.Panel1.Collapsed = True
        SplitContainer1.Panel2.Collapsed = False
        Form.Controls("TabControl1").basecontrol.VisualStyle = 5

        Form.ResumeRedraw()

    End Function

    Public Function AAPP021CB4(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP021"
        Vars.Var("Pgrid") = "成品入库"

        Dim Form As WinForm.Form = Forms("Main")

        Dim Table1 As Table = Form.Controls(Vars.Var("Pcode") & "Table1").Table

        ' The export goes to a fixed file name under the project's Reports folder, so each export
        ' targets the same file.
        Dim file As String = ProjectPath & "Reports\入库单据.xls"

        Dim flags As New SaveExcelFlags
        flags.RowNumber = True
        flags.CellStyle = True
        ' Setting VisibleOnly to False includes hidden columns in the sheet as well.
        flags.VisibleOnly = False
        Table1.SaveExcel(file, "入库单据", flags)

        ' 打开Excel文件
        Dim myProcess As New Process
        ' Starting a process on the file path opens the sheet with whatever program is associated
        ' with the file type.
        myProcess.File = file
        myProcess.Start()


    End Function

    Public Function AAPP021CB5(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP021"
        Vars.Var("Pgrid") = "成品入库"

        Dim Form As WinForm.Form = Forms("Main")
        Dim Table1 As Table = Form.Controls(Vars.Var("Pcode") & "Table1").Table

        Dim pd As PrintDoc = New PrintDoc
        Dim rtTable As C1.C1Preview.RenderTable = New C1.C1Preview.RenderTable
        Dim rtText As C1.C1Preview.RenderText = New C1.C1Preview.RenderText

        pd.PageSetting.LeftMargin = 10
        pd.PageSetting.RightMargin = 10
        pd.PageSetting.TopMargin = 20
        pd.PageSetting.BottomMargin = 20


        rtTable.Style.Spacing.Top = 4

        '输出标题
        rtText.Text = Foxtable.Globalproperties.DataTables("配置表").DataRows(1)("值") & "产成品入库单列表"
        rtText.Style.Font = New Font("微软雅黑", 16)
        rtText.Style.TextAlignHorz = AlignHorzEnum.Center
        pd.Body.Children.Add(rtText)


        ' 输出表头
        rtTable.Style.GridLines.All = New C1.C1Preview.LineDef(0.3, Color.LightGray)
        rtTable.CellStyle.Spacing.All = 1
        rtTable.Style.Font = Table1.Font

        rtTable.Rows(0).Style.BackColor = Color.Beige
        rtTable.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center

        ' Row 0 is marked as the table header so it repeats on every printed page.
        rtTable.RowGroups(0, 1).Header = TableHeaderEnum.All

        ' 设置列数
        rtTable.Cols.Count = 5

        rtTable.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
        rtTable.Cols(3).Style.TextAlignHorz = AlignHorzEnum.Center
        rtTable.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center

        '列表头
        rtTable.Cells(0, 0).Text = "序号"
        rtTable.Cells(0, 1).Text = "单据日期"
        rtTable.Cells(0, 2).Text = "单据编号"
        rtTable.Cells(0, 3).Text = "分厂"
        rtTable.Cells(0, 4).Text = "备注"


        ' 输出数据的部分
        Dim i As Integer
        With Table1
            ' Grid row i is written to render row i+1 because row 0 holds the headings, so the
            ' third row (i=2) prints on row 3 with serial number 3.
            For i = 0 To .Rows.Count - 1
                rtTable.Cells(i + 1, 0).Text = i + 1
                rtTable.Cells(i + 1, 1).Text = .Rows(i)("单据日期")
                rtTable.Cells(i + 1, 2).Text = .Rows(i)("单据编号")
                rtTable.Cells(i + 1, 3).Text = .Rows(i)("分厂")
                rtTable.Cells(i + 1, 4).Text = .Rows(i)("备注")
            Next
        End With

        rtTable.Cols(0).Width = 10
        rtTable.Cols(1).Width = 20
        rtTable.Cols(2).Width = 20

        rtTable.Cols(3).Width = 30


        '列合计  
        Dim row As Integer = rtTable.Rows.Count + 1

        ' The count spans the first three columns.
        rtTable.Cells(row, 0).SpanCols = 3
        rtTable.Cells(row, 0).Style.TextAlignHorz = AlignHorzEnum.Center
        rtTable.Cells(row, 0).Text = "当前合计:  " & Table1.Rows.Count & "张入库单."

        pd.Body.Children.Add(rtTable)

        rtText = New C1.C1Preview.RenderText()
        rtText.Style.Spacing.Top = 4
        rtText.Style.Spacing.Right = 50
        rtText.Style.Font = Table1.Font
        rtText.Style.TextAlignHorz = AlignHorzEnum.Left
        rtText.Text = "制单:"
        pd.Body.Children.Add(rtText)


        ' 添加页脚
        Dim footer As C1.C1Preview.RenderTable = New C1.C1Preview.RenderTable()

        footer.Cells(0, 0).Text = "打印日期:" & Date.Now
        ' The preview replaces [PageNo] and [PageCount] on each page.
        footer.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        footer.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
        footer.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
        footer.Style.Borders.Top = New C1.C1Preview.LineDef()
        footer.CellStyle.Spacing.Bottom = 0.5
        footer.Style.FontSize = 8

        pd.PageFooter = footer

        pd.Preview()


    End Function

    Public Function AAPP021CB6(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP021"
        Vars.Var("Pgrid") = "成品入库"

        Dim Form As WinForm.Form = Forms("Main")
        Dim SplitContainer1 As WinForm.SplitContainer = Form.Controls(Vars.Var("Pcode") & "SplitContainer1")
        Dim Table1 As DataTable = Form.Controls(Vars.Var("Pcode") & "Table1").Table.DataTable
        Dim Table2 As DataTable = Form.Controls(Vars.Var("Pcode") & "Table2").Table.DataTable


        Form.StopRedraw()

        ' Unsaved edits to both tables are discarded, detail first, including pending detail
        ' deletions from CB8 and rows added by CB7.
        Table2.RejectChanges()
        Table1.RejectChanges()

        SplitContainer1.Panel2.Collapsed = True
        SplitContainer1.Panel1.Collapsed = False
        Form.Controls("TabControl1").basecontrol.VisualStyle = 5

        Form.ResumeRedraw()


    End Function

    Public Function AAPP021CB7(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP021"
        Vars.Var("Pgrid") = "成品入库"

        Dim Form As WinForm.Form = Forms("Main")
        Dim Table1 As Table = Form.Controls(Vars.Var("Pcode") & "Table1").Table
        Dim Table2 As Table = Form.Controls(Vars.Var("Pcode") & "Table2").Table

        ' Each of the three header fields must have a value. An empty field shows a message, moves
        ' focus to that control and stops before any row is added.
        If Form.Controls(Vars.Var("Pcode") & "DateTimePicker210").Value Is Nothing Then
            MessageBox.Show("请填写入库单日期!")
            Form.Controls(Vars.Var("Pcode") & "DateTimePicker210").Select()
            Return Nothing
        End If

        If Form.Controls(Vars.Var("Pcode") & "TextBox210").Value Is Nothing Then
            MessageBox.Show("请填写入库单编号!")
            Form.Controls(Vars.Var("Pcode") & "TextBox210").Select()
            Return Nothing
        End If

        If Form.Controls(Vars.Var("Pcode") & "ComboBox210").Value Is Nothing Then
            MessageBox.Show("请填写入库分厂!")
            Form.Controls(Vars.Var("Pcode") & "ComboBox210").Select()
            Return Nothing
        End If


        '等你新增详细的时候自动获取主表数据
        If Table1.Current Is Nothing Then Return Nothing
        ' The new line copies the header's 单据编号 and takes 单据类型 "1", which ties it to the header
        ' and matches CB3's load filter.
        Dim Row1 As Row = Table2.AddNew()
        Row1.Item("单据编号") = Table1.Current.Item("单据编号")
        Row1.Item("单据类型") = "1"


    End Function

    Public Function AAPP021CB8(ByVal ParamArray Args() As Object)
        Vars.Var("Pcode") = "APP021"
        Vars.Var("Pgrid") = "成品入库"

        Dim Form As WinForm.Form = Forms("Main")
        Dim Table2 As Table = Form.Controls(Vars.Var("Pcode") & "Table2").Table
        ' Deletes the selected line without asking first. The deletion is not saved here, so it
        ' stays pending until a save, and CB6 can still undo it.
        If Table2.Current IsNot Nothing Then
            Table2.Current.Delete()
        End If


    End Function


End Module
