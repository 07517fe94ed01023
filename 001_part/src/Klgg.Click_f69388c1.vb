' Closes the password change form without saving.
Partial Public Module UserCode

    Public Sub Click_f69388c1(ByVal e As Foxtable.ControlEventArgs)
        e.Form.Close()
    End Sub

End Module
