' Closes the form; any filter values entered are discarded with it.
Partial Public Module UserCode

    Public Sub Click_c8cf4efc(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

End Module
