' Plays the exclamation sound, copies the main window title, and shows the Message var in Label1.
Partial Public Module UserCode

   Public Sub AfterLoad_fceceafd(ByVal e As Foxtable.FormEventArgs)
    System.Media.SystemSounds.Exclamation.Play()

   e.Form.Text = Foxtable.GlobalProperties.BaseMainForm.Text

      e.Form.Controls("Label1").text = Foxtable.GlobalProperties.Vars.Var("Message")

   End Sub

End Module
