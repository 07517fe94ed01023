' Closes the backup and restore form.
Partial Public Module UserCode

    Public Sub Click_8542efeb(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

End Module
