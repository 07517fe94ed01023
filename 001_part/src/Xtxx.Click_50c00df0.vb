' Runs Button3's click handler first, then closes the form.
Partial Public Module UserCode

   Public Sub Click_50c00df0(ByVal e As Foxtable.ControlEventArgs)
      e.Form.Controls("Button3").performclick()
      e.Form.Close()
   End Sub

End Module
