' Sets Vars yon to True for the caller, then closes the form.
Partial Public Module UserCode

   Public Sub Click_9dc69dce(ByVal e As Foxtable.ControlEventArgs)
      Foxtable.GlobalProperties.Vars.Var("yon") = True
      e.Form.Close()
   End Sub

End Module
