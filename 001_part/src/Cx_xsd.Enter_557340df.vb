' Lists 配置表's Ywry values, sorted by 值, in the entered combo.
Partial Public Module UserCode

   Public Sub Enter_557340df(ByVal e As Foxtable.ControlEventArgs)
      e.Sender.ComboList = Foxtable.GlobalProperties.DataTables("配置表").GetComboListString("值", "项目 = 'Ywry'", "值")
   End Sub

End Module
