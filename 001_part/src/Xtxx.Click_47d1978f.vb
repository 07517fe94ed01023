' Opens the Xtbf backup and restore form.
Partial Public Module UserCode

    Public Sub Click_47d1978f(ByVal e As Foxtable.ControlEventArgs)

        Foxtable.GlobalProperties.Forms("Xtbf").Show(Int32.MaxValue)

    End Sub

End Module
