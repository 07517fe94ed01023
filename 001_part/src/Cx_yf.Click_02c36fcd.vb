' Runs the global function APP029Cb5 when the button is clicked.
Partial Public Module UserCode

   Public Sub Click_02c36fcd(ByVal e As Foxtable.ControlEventArgs)


      Foxtable.GlobalProperties.Functions.Execute("APP029Cb5")

   End Sub

End Module
