Option Compare Text

Partial Public Module UserCode

    Public Sub Click_cb1d5271(ByVal e As Foxtable.ControlEventArgs)
        Dim Message As String = e.Form.Controls("ListBox1").Selecteditem
        ' No selection gives Nothing, which equals "" in VB, so nothing is deleted.
        If Message <> "" Then
            Foxtable.GlobalProperties.DataTables("配置表").DeleteFor("项目 = 'FCSJ' and 值 = '" & Replace(Message, "'", "''") & "'")
            Foxtable.GlobalProperties.DataTables("配置表").Save()
            e.Form.Controls("ListBox1").items.remove(Message)


        End If

    End Sub

End Module
