' Handles button actions for two screens on the "Main" form: sales-slip entry (APP009) and account
' management (APP010). Each function first stores its screen code in the shared Vars, then finds
' controls by prefixing that code to a suffix, so "APP009" & "Table1" gives "APP009Table1". On the
' sales-slip screen, Table1 holds the slip header and Table2 its lines. The functions discard
' edits and switch panels, add a line tied to the current slip, delete a line, and validate, total
' and save both tables. The account functions reload all rows, export the grid to Excel and open
' it, and build a print preview.
Option Compare Text
Imports Foxtable
Imports Foxtable.GlobalProperties
Imports C1.C1Preview

Partial Module UserCode

    Public Function AAPP009CB6(ByVal Args() As Object) As Object
        ' Pcode must be set before any lookup below, because every control name is built from it;
        ' a stale value from another screen would resolve different controls.
        Vars.Var("Pcode") = "APP009"
        Vars.Var("Pgrid") = "销售出货"

        Dim FM As Foxtable.WinForm.Form = Forms("Main")
        Dim sp As Foxtable.WinForm.SplitContainer = FM.Controls(Vars.Var("Pcode") & "SplitContainer1")
        Dim MT As Foxtable.DataTable = FM.Controls(Vars.Var("Pcode") & "Table1").Table.DataTable
        Dim DT As Foxtable.DataTable = FM.Controls(Vars.Var("Pcode") & "Table2").Table.DataTable
        ' Redraw is suspended while unsaved changes are dropped and panels switch, so the form
        ' repaints once at ResumeRedraw.
        FM.StopRedraw()
        ' Unsaved added, edited or deleted rows are discarded, lines first and then the header,
        ' returning both tables to their last loaded or saved state.
        DT.RejectChanges()
        MT.RejectChanges()
        sp.Panel2.Collapsed = True
        sp.Panel1.Collapsed = False
        FM.Controls("TabControl1").basecontrol.VisualStyle = 5
        FM.ResumeRedraw()
    End Function

    Public Function AAPP009CB7(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP009"
        Vars.Var("Pgrid") = "销售出货"

        Dim FM As Foxtable.WinForm.Form = Forms("Main")
        Dim D As Foxtable.Table = FM.Controls(Vars.Var("Pcode") & "Table1").Table
        Dim DT As Foxtable.Table = FM.Controls(Vars.Var("Pcode") & "Table2").Table
        Dim R As Foxtable.Row
        '检查必填信息************************************
        If FM.Controls(Vars.Var("Pcode") & "DateTimePicker210").Value Is Nothing Then
            MessageBox.Show("请填写销售单日期!")
            FM.Controls(Vars.Var("Pcode") & "DateTimePicker210").Select()
            Return Nothing
        End If
        If FM.Controls(Vars.Var("Pcode") & "TextBox210").Value Is Nothing Then
            MessageBox.Show("请填写销售单编号!")
            FM.Controls(Vars.Var("Pcode") & "TextBox210").Select()
            Return Nothing
        End If
        '2011.7.2添加，业务员信息不能为空
        If FM.Controls(Vars.Var("Pcode") & "ComboBox210").Value Is Nothing Then
            MessageBox.Show("请填写业务员!")
            FM.Controls(Vars.Var("Pcode") & "ComboBox210").Select()
            Return Nothing
        End If
        '添加结束
        If FM.Controls(Vars.Var("Pcode") & "ComboBox211").Value Is Nothing Then
            MessageBox.Show("请选择工地!")
            FM.Controls(Vars.Var("Pcode") & "ComboBox211").Select()
            Return Nothing
        End If
        If FM.Controls(Vars.Var("Pcode") & "ComboBox212").Value Is Nothing Then
            MessageBox.Show("请选择分厂!")
            FM.Controls(Vars.Var("Pcode") & "ComboBox212").Select()
            Return Nothing
        End If

        ' Without a current header row there is no slip number to copy, so no line is added.
        If D.Current Is Nothing Then Return Nothing
        ' The new line is linked to its header through the shared slip number. It is marked with
        ' type "3", the value the save function's duplicate query filters on.
        R = DT.AddNew
        R("单据编号") = D.Current("单据编号")
        R("单据类型") = "3"

    End Function

    Public Function AAPP009CB8(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP009"
        Vars.Var("Pgrid") = "销售出货"

        Dim FM As Foxtable.WinForm.Form = Forms("Main")
        Dim DT As Foxtable.Table = FM.Controls(Vars.Var("Pcode") & "Table2").Table
        ' Deletes only the selected line, and only in memory; it reaches the database when the
        ' save function calls Save.
        If DT.Current Is Nothing Then Exit Function
        DT.Current.Delete()
    End Function

    Public Function AAPP009CB9(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP009"
        Vars.Var("Pgrid") = "销售出货"

        Dim FM As Foxtable.WinForm.Form = Forms("Main")
        Dim MT As Foxtable.Table = FM.Controls(Vars.Var("Pcode") & "Table1").Table
        Dim DT As Foxtable.Table = FM.Controls(Vars.Var("Pcode") & "Table2").Table
        Dim SQL As Foxtable.SQLCommand
        Dim Answer As Integer
        Dim R As Foxtable.Row
        '检查必填信息************************************
        If FM.Controls(Vars.Var("Pcode") & "DateTimePicker210").Value Is Nothing Then
            MessageBox.Show("请填写销售单日期!")
            FM.Controls(Vars.Var("Pcode") & "DateTimePicker210").Select()
            Return Nothing
        End If
        If FM.Controls(Vars.Var("Pcode") & "TextBox210").Value Is Nothing Then
            MessageBox.Show("请填写销售单编号!")
            FM.Controls(Vars.Var("Pcode") & "TextBox210").Select()
            Return Nothing
        End If
        '20110702添加，业务员信息不能为空
        If FM.Controls(Vars.Var("Pcode") & "ComboBox210").Value Is Nothing Then
            MessageBox.Show("请填写业务员!")
            FM.Controls(Vars.Var("Pcode") & "ComboBox210").Select()
            Return Nothing
        End If
        '添加结束
        If FM.Controls(Vars.Var("Pcode") & "ComboBox211").Value Is Nothing Then
            MessageBox.Show("请填写工地名称!")
            FM.Controls(Vars.Var("Pcode") & "ComboBox211").Select()
            Return Nothing
        End If
        If FM.Controls(Vars.Var("Pcode") & "ComboBox212").Value Is Nothing Then
            MessageBox.Show("请填写分厂!")
            FM.Controls(Vars.Var("Pcode") & "ComboBox212").Select()
            Return Nothing
        End If
        '销售单编号是否重复检查，如果是新增的记录，则需要检查
        If MT.Current.DataRow.RowState = Foxtable.DataRowState.Added Then
            SQL = New Foxtable.SQLCommand
            SQL.ConnectionName = "erp"
            SQL.CommandText = "select count(*) from {单据主表} where 单据编号 = '" & Replace(FM.Controls(Vars.Var("Pcode") & "TextBox210").value, "'", "''") & "' And 单据类型 = '3'"
            Answer = SQL.ExecuteScalar
            ' Any stored type-3 slip with the same number stops the save before anything is
            ' written.
            If Answer > 0 Then
                MessageBox.Show("销售单编号重复,请仔细核对!")
                FM.Controls(Vars.Var("Pcode") & "TextBox210").Select()
                Return Nothing
            End If
        End If
        '检查子表非空
        If DT.Rows.Count = 0 Then
            MessageBox.Show("无效单据,请填写单据明细!")
            Return Nothing
        End If
        '检查子表品名跟数量是否为空白

        For Each R In DT.Rows
            If R.IsNull("品名") OrElse R.IsNull("数量") Then
                MessageBox.Show("请检查品名或数量是否有未填写情况!")
                Return Nothing
            End If
        Next

        ' The header holds the sums of its lines.
        MT.Current("总数量") = DT.DataTable.Compute("Sum(数量)")
        MT.Current("总金额") = DT.DataTable.Compute("Sum(金额)")
        ' Lines are saved before the header row, and then the function named APP009Cb2 is run.
        DT.DataTable.Save()
        MT.DataTable.Save()
        Functions.Execute("APP009Cb2")
    End Function

    Public Function AAPP010CB2(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP010"
        Vars.Var("Pgrid") = "账户管理"
        Dim FM As Foxtable.WinForm.Form = Forms("Main")
        Dim MT As Foxtable.Table = FM.Controls(Vars.Var("Pcode") & "Table1").Table
        ' Clearing LoadFilter removes any row condition, so the following Load reads every account
        ' row.
        MT.DataTable.LoadFilter = ""
        MT.DataTable.Load(True)
    End Function

    Public Function AAPP010CB3(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP010"
        Vars.Var("Pgrid") = "账户管理"
        Dim FM As Foxtable.WinForm.Form = Forms("Main")
        Dim MT As Foxtable.Table = FM.Controls(Vars.Var("Pcode") & "Table1").Table
        ' The export always goes to this single fixed path under the project's Reports folder.
        Dim FileName As String = Foxtable.GlobalProperties.ProjectPath & "Reports\账户信息.xls"
        Dim F As New SaveExcelFlags
        Dim P As Foxtable.Process
        ' The sheet gets row numbers and cell styles, and only what is visible in the grid is
        ' written.
        F.RowNumber = True
        F.CellStyle = True
        F.VisibleOnly = True
        MT.SaveExcel(FileName, "账户信息", F)
        ' Starting a process with only a file path opens the workbook in the program the system
        ' associates with .xls files.
        P = New Foxtable.Process
        P.File = FileName
        P.Start()
    End Function
    '默认打印按钮
    Public Function AAPP010CB4(ByVal Args() As Object) As Object
        Vars.Var("Pcode") = "APP010"
        Vars.Var("Pgrid") = "账户管理"
        Dim FM As Foxtable.WinForm.Form = Forms("Main")
        Dim MT As Foxtable.Table = FM.Controls(Vars.Var("Pcode") & "Table1").Table

        ' Builds the preview from top to bottom: a centred title, a bordered account table whose
        ' heading row repeats on each page, a "制单:" label, and a footer with the print date and
        ' page numbers.
        Dim doc As New PrintDoc
        Dim table As New RenderTable
        Dim text As New RenderText
        doc.PageSetting.LeftMargin = 10
        doc.PageSetting.RightMargin = 10
        doc.PageSetting.TopMargin = 20
        doc.PageSetting.BottomMargin = 20

        table.Style.Spacing.Top = 4

        ' 标题
        text.Text = Foxtable.GlobalProperties.DataTables("配置表").DataRows(1)("值") & "账户列表"
        text.Style.Font = New Font("微软雅黑", 16)
        text.Style.TextAlignHorz = AlignHorzEnum.Center
        doc.Body.Children.Add(text)


        table.Style.GridLines.All = New LineDef(0.3, Color.LightGray)
        table.CellStyle.Spacing.All = 1
        table.Style.Font = MT.Font
        table.Rows(0).Style.BackColor = Color.Beige
        table.Rows(0).Style.TextAlignHorz = AlignHorzEnum.Center

        ' The group starting at row 0 with count 1 is the heading row, and it repeats at the top
        ' of every page the table spans.
        table.RowGroups(0, 1).Header = TableHeaderEnum.All
        table.Cols.Count = 5
        table.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Center
        table.Cols(3).Style.TextAlignHorz = AlignHorzEnum.Center
        table.Cols(4).Style.TextAlignHorz = AlignHorzEnum.Center

        table.Cells(0, 0).Text = "序号"
        table.Cells(0, 1).Text = "账户名称"
        table.Cells(0, 2).Text = "初始余额"
        table.Cells(0, 3).Text = "当前余额"
        table.Cells(0, 4).Text = "账户描述"

        ' Data starts at row 1 because row 0 holds the headings, and 序号 counts from 1, so the
        ' third account lands in row 3 with number 3.
        For m As Integer = 0 To MT.Rows.Count - 1
            table.Cells(m + 1, 0).Text = m + 1
            table.Cells(m + 1, 1).Text = MT.Rows(m)("账户名称")
            table.Cells(m + 1, 2).Text = MT.Rows(m)("初始余额")
            table.Cells(m + 1, 3).Text = MT.Rows(m)("当前余额")
            table.Cells(m + 1, 4).Text = MT.Rows(m)("账户描述")
        Next

        ' Only the first four columns get fixed widths, and 账户描述 keeps its default width.
        table.Cols(0).Width = 10
        table.Cols(1).Width = 30
        table.Cols(2).Width = 30
        table.Cols(3).Width = 30

        ' After the loop the table has MT.Rows.Count + 1 rows, so c skips one index. With 3
        ' accounts, rows 0–3 are filled, Count is 4, and the total goes in row 5, which leaves row
        ' 4 empty.
        Dim c As Integer = table.Rows.Count + 1
        ' The total text spans the first three columns.
        table.Cells(c, 0).SpanCols = 3
        table.Cells(c, 0).Style.TextAlignHorz = AlignHorzEnum.Center
        table.Cells(c, 0).Text = "当前合计:  " & MT.Rows.Count & "个结算账户."


        doc.Body.Children.Add(table)
        text = New RenderText
        text.Style.Spacing.Top = 4
        text.Style.Spacing.Right = 50
        text.Style.Font = MT.Font
        text.Style.TextAlignHorz = AlignHorzEnum.Left

        ' 输出左边的制单
        text.Text = "制单:"
        doc.Body.Children.Add(text)

        ' 打印页脚，包括页码和日期时间
        Dim tb As New RenderTable
        ' [PageNo] and [PageCount] are tags the preview library fills in for each page, while the
        ' date is set once when the document is built.
        tb.Cells(0, 0).Text = "打印日期:" & Date.Now
        tb.Cells(0, 1).Text = "第[PageNo]页,共[PageCount]页"
        tb.Cols(0).Style.TextAlignHorz = AlignHorzEnum.Left
        tb.Cols(1).Style.TextAlignHorz = AlignHorzEnum.Right
        tb.Style.Borders.Top = New LineDef
        tb.CellStyle.Spacing.Bottom = 0.5

        tb.Style.FontSize = 8
        ' The footer table is used as the page footer so it appears on every page, and Preview
        ' then renders and shows the document.
        doc.PageFooter = tb
        doc.Preview()

    End Function
End Module
