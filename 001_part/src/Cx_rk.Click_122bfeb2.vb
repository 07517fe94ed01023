' Closes this query form; nothing else is reset or saved.
Partial Public Module UserCode

   Public Sub Click_122bfeb2(ByVal e As Foxtable.ControlEventArgs)
      e.Form.Close()
   End Sub

End Module
