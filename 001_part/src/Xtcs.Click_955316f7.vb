' Closes the form without running SJCS.
Partial Public Module UserCode

    Public Sub Click_955316f7(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

End Module
