' Deletes the SRLX rows matching the ListBox1 selection, saves 配置表, and removes the item; an empty
' selection skips all of it.
Option Compare Text

Partial Public Module UserCode

    Public Sub Click_ee5d57a5(ByVal e As Foxtable.ControlEventArgs)

        Dim Value As String = e.Form.Controls("ListBox1").Selecteditem
        If Value <> "" Then
            Foxtable.GlobalProperties.DataTables("配置表").DeleteFor("项目 ='SRLX' and 值 = '" & Replace(Value, "'", "''") & "'")
            Foxtable.GlobalProperties.DataTables("配置表").Save()
            e.Form.Controls("ListBox1").items.remove(Value)


        End If
    End Sub

End Module
