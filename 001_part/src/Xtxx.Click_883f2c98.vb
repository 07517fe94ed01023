' Opens the Jcsj2 form, which edits the FCSJ list.
Partial Public Module UserCode

    Public Sub Click_883f2c98(ByVal e As Foxtable.ControlEventArgs)


        Foxtable.GlobalProperties.Forms("Jcsj2").Show(Int32.MaxValue)
    End Sub

End Module
