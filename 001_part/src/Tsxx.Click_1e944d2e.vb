' Dismisses the Tsxx notice form on click.
Partial Public Module UserCode

    Public Sub Click_1e944d2e(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

End Module
