' Copies the clicked list item into the drop-down box and closes it.
Partial Public Module UserCode

   Public Sub Click_cf478b05(ByVal e As Foxtable.ControlEventArgs)
      e.Form.DropDownBox.Value = e.Sender.SelectedItem
       e.Form.DropDownBox.CloseDropdown()
    End Sub

End Module
