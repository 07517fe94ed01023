' Closes the query form without touching the grid.
Partial Public Module UserCode

    Public Sub Click_b2dcb5ca(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

End Module
