Partial Public Module UserCode

   ''' <summary>
   ''' Lets the user pick a folder and writes the chosen path into TextBox1 on the form that raised
   ''' the event.
   ''' </summary>
   Public Sub Click_4cd6851a(ByVal e As Foxtable.ControlEventArgs)
      Dim DIR_X As New FolderBrowserDialog
      ' Cancelling the dialog leaves TextBox1 unchanged.
      If DIR_X.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
         ' TextBox1 is looked up by name on the form that raised the event.
         e.Form.Controls("TextBox1").value = DIR_X.SelectedPath

      End If

   End Sub

End Module
