' Prefills TextBox3 with Admin and focuses TextBox1 when the form loads.
Partial Public Module UserCode

   Public Sub AfterLoad_f8c923bc(ByVal e As Foxtable.FormEventArgs)

      e.Form.Controls("TextBox3").value = "Admin"
      e.Form.Controls("TextBox1").Select()

   End Sub

End Module
