' Puts focus in TextBox2 when the login form opens.
Partial Public Module UserCode

   Public Sub AfterLoad_c09c1622(ByVal e As Foxtable.FormEventArgs)

      e.Form.Controls("TextBox2").Select()
   End Sub

End Module
