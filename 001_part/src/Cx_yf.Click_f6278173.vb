' Closes the query form; filter values are not kept.
Partial Public Module UserCode

    Public Sub Click_f6278173(ByVal e As Foxtable.ControlEventArgs)

        e.Form.Close()
    End Sub

End Module
