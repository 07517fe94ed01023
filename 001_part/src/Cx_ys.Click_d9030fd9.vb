' Shows each 一级单位's latest 一级结余 in the Main form's APP025Table1, topped by one 总计 sum row.
Imports Foxtable

Partial Public Module UserCode

   Public Sub Click_d9030fd9(ByVal e As Foxtable.ControlEventArgs)


      Foxtable.GlobalProperties.Vars.Var("Pcode") = "APP025"
      Foxtable.GlobalProperties.Vars.Var("Pgrid") = "应收账款"
      With CType(GlobalProperties.Forms("Main").Controls(Foxtable.GlobalProperties.Vars.Var("Pcode") & "Table1").Table, Table)

         ' The subquery finds each 一级单位's highest _Identify among 类型 '3' rows and the join keeps
         ' only that row, e.g. rows 5 and 9 for one unit yield row 9's balance.
         Dim yxs As String = "select a.一级单位 as 业务员,a.一级结余 as 应收总额 from {应收应付} a,(select 一级单位,max([_Identify]) as identify from {应收应付} where 类型 = '3' group by 一级单位) b where a.[_Identify] = b.identify and a.一级单位 = b.一级单位"

         .Fill(yxs, "erp", True)
         .SubtotalGroups.Clear()
         Dim tg As New SubtotalGroup
         tg.Aggregate = AggregateEnum.Sum
         tg.GroupOn = "*"
         tg.TotalOn = "应收总额"
         tg.Caption = "总计"
         .GroupAboveData = True
         .SubtotalGroups.Add(tg)
         .Subtotal(False)
 End With

   End Sub

End Module
