' Each time the drop-down opens, ListBox1 is cleared and refilled with 配置表's SRLX values so it
' reflects current rows.
Imports Foxtable

Partial Public Module UserCode

    Public Sub DropDownOpening_435035f6(ByVal e As Foxtable.FormEventArgs)


        Dim L As Foxtable.WinForm.ListBox = e.Form.Controls("ListBox1")
        L.Items.Clear()

        For Each R As DataRow In Foxtable.GlobalProperties.DataTables("配置表").Select("项目 = 'SRLX'")
            L.Items.Add(R("值"))

        Next
    End Sub

End Module
