' Closes this form; TextBox edits are not saved.
Partial Public Module UserCode

    Public Sub Click_271a89fb(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

End Module
