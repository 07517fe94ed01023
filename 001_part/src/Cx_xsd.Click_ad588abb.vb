' Closes the form when the close button is clicked.
Partial Public Module UserCode


   Public Sub Click_ad588abb(ByVal e As Foxtable.ControlEventArgs)

      e.Form.Close()
   End Sub

End Module
