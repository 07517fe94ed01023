' Sets the first tab page's background to WhiteSmoke when the form loads.
Partial Public Module UserCode

   Public Sub AfterLoad_1f3f9063(ByVal e As Foxtable.FormEventArgs)
      e.Form.Controls("TabControl1").tabpages(0).backcolor = Color.WhiteSmoke
   End Sub

End Module
