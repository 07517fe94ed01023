' Closes the form that edits the FCSJ list.
Partial Public Module UserCode

    Public Sub Click_31d817e9(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

End Module
