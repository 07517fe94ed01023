' Lets the user pick a file and puts its full path in TextBox2; cancelling leaves it unchanged.
Partial Public Module UserCode

   Public Sub Click_9a99c3b3(ByVal e As Foxtable.ControlEventArgs)
      Dim DIR_X As New OpenFileDialog
      If DIR_X.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
         e.Form.Controls("TextBox2").value = DIR_X.FileName

      End If

   End Sub

End Module
