' Shows the Message var in Label1 under the main window's title and plays the asterisk sound.
Partial Public Module UserCode

   Public Sub AfterLoad_35759589(ByVal e As Foxtable.FormEventArgs)

      e.Form.Text = Foxtable.GlobalProperties.BaseMainForm.Text

      e.Form.Controls("Label1").text = Foxtable.GlobalProperties.Vars.Var("Message")
      System.Media.SystemSounds.Asterisk.Play()

   End Sub

End Module
