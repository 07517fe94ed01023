' Pressing Enter in the box selects Button1 and fires its click handler.
Partial Public Module UserCode

   Public Sub KeyDown_748d5198(ByVal e As Foxtable.ControlKeyEventArgs)
      If e.keycode = Keys.Enter Then
         e.Form.Controls("Button1").Select()
         e.Form.Controls("Button1").performclick()
      End If

   End Sub

End Module
