' Sets the first tab page's background to WhiteSmoke on load.
Partial Public Module UserCode

   Public Sub AfterLoad_3318b597(ByVal e As Foxtable.FormEventArgs)
      e.Form.Controls("TabControl1").tabpages(0).backcolor = Color.WhiteSmoke
   End Sub

End Module
