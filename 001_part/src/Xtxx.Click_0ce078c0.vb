' Opens the Jcsj8 form, which edits the SRLX list.
Partial Public Module UserCode

    Public Sub Click_0ce078c0(ByVal e As Foxtable.ControlEventArgs)

      Foxtable.GlobalProperties.Forms("Jcsj8").Show(Int32.MaxValue)

    End Sub

End Module
