' Puts the selected list item into the drop-down box, then closes the drop-down.
Partial Public Module UserCode

   Public Sub Click_94de3476(ByVal e As Foxtable.ControlEventArgs)

      e.Form.DropDownBox.Value = e.Sender.SelectedItem
      e.Form.DropDownBox.CloseDropdown()

  End Sub

End Module
