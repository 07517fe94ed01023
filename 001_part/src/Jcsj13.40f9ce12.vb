' Table1 is refilled from 产品表 over erp each time the drop-down opens, and its empty area is tinted
' white once on load.
Partial Public Module UserCode

   Sub AfterLoad_40f9ce12(ByVal e As Foxtable.FormEventArgs)
      e.Form.Controls("Table1").Table.DataTable.SysStyles("EmptyArea").BackColor = Color.White
   End Sub

   Sub DropDownOpening_40f9ce12(ByVal e As Foxtable.FormEventArgs)
      e.Form.Controls("Table1").Table.fill("select 产品名称,规格型号,计量单位,产品类别 from {产品表}", "erp", True)
   End Sub

   ''' <summary>
   ''' Writes the double-clicked product into the current line of APP009Table2 and closes the list.
   ''' </summary>
   Sub DoubleClick_40f9ce12(ByVal e As Foxtable.RowColEventArgs)
      With Foxtable.GlobalProperties.Tables("Main_APP009Table2").Current
         ' The 产品名称 goes through DropDownBox.Value, while 规格 and 单位 are written straight to the
         ' current row.
         Foxtable.GlobalProperties.Forms("Jcsj13").DropDownBox.Value = e.Row("产品名称")
         .Item("规格") = e.Row("规格型号")
         .Item("单位") = e.Row("计量单位")
      End With
      ' Closed only after all three values are written.
      Foxtable.GlobalProperties.Forms("Jcsj13").DropDownBox.CloseDropdown()
   End Sub
End Module
