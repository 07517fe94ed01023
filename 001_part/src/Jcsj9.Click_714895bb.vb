' Closes the form that edits the HPLB list.
Partial Public Module UserCode

    Public Sub Click_714895bb(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

End Module
