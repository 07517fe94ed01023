' Closes the form that edits the SRLX list.
Partial Public Module UserCode

   Public Sub Click_6ceabaf2(ByVal e As Foxtable.ControlEventArgs)
      e.Form.Close()

   End Sub

End Module
