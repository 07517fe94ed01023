' Refreshes the combo with 配置表's FCSJ values, sorted by 值, on each entry.
Partial Public Module UserCode

   Public Sub Enter_9171c531(ByVal e As Foxtable.ControlEventArgs)
      e.Sender.ComboList = Foxtable.GlobalProperties.DataTables("配置表").GetComboListString("值", "项目 = 'FCSJ'", "值")
   End Sub

End Module
