' Closes the form holding the Ywry list.
Partial Public Module UserCode

    Public Sub Click_7c1bc41b(ByVal e As Foxtable.ControlEventArgs)


        e.Form.Close()
    End Sub

End Module
