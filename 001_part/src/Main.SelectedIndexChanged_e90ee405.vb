' Keeps TabControl2 on the same page index as the tab control that raised the event.
Partial Public Module UserCode

   Public Sub SelectedIndexChanged_e90ee405(ByVal e As Foxtable.ControlEventArgs)
      e.Form.StopRedraw
      e.Form.Controls("TabControl2").SelectedIndex = e.Sender.SelectedIndex

      e.Form.Controls("TabControl2").basecontrol.VisualStyle = 5
      e.Form.ResumeRedraw()
   End Sub

End Module
