' Fills the combo with 配置表's Ywry values sorted by 值.
Partial Public Module UserCode

   Public Sub Enter_ad1f91e6(ByVal e As Foxtable.ControlEventArgs)
      e.Sender.ComboList = Foxtable.GlobalProperties.DataTables("配置表").GetComboListString("值", "项目 = 'Ywry'", "值")
   End Sub

End Module
