' Closes the form that edits the FYLX list.
Partial Public Module UserCode

    Public Sub Click_32cc4a78(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

End Module
