' Opens the Jcsj4 form, which edits the FYLX list.
Partial Public Module UserCode

    Public Sub Click_10bb6282(ByVal e As Foxtable.ControlEventArgs)

        Foxtable.GlobalProperties.Forms("Jcsj4").Show(Int32.MaxValue)
    End Sub

End Module
