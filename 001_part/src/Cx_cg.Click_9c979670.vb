' Closes the query form when its close button is clicked.
Partial Public Module UserCode

    Public Sub Click_9c979670(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

End Module
