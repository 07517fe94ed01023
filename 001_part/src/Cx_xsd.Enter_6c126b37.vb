' Fills the combo with 配置表's FCSJ values in 值 order.
Partial Public Module UserCode

   Public Sub Enter_6c126b37(ByVal e As Foxtable.ControlEventArgs)
      e.Sender.ComboList = Foxtable.GlobalProperties.DataTables("配置表").GetComboListString("值", "项目 = 'FCSJ'", "值")
   End Sub

End Module
