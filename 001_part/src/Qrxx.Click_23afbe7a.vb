' Records a No answer by setting Vars yon to False, then closes.
Partial Public Module UserCode

   Public Sub Click_23afbe7a(ByVal e As Foxtable.ControlEventArgs)
      Foxtable.GlobalProperties.Vars.Var("yon") = False
      e.Form.Close()

   End Sub

End Module
