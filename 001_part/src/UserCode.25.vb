Partial Public Module UserCode

   Sub AfterLoad_40f9ce12(ByVal e As Foxtable.FormEventArgs)
      e.Form.Controls("Table1").Table.DataTable.SysStyles("EmptyArea").BackColor = Color.White
   End Sub

   ''' <summary>
   ''' Refills the product grid from the database whenever the drop-down opens.
   ''' </summary>
   Sub DropDownOpening_40f9ce12(ByVal e As Foxtable.FormEventArgs)
      e.Form.Controls("Table1").Table.fill("select 产品名称,规格型号,计量单位,产品类别 from {产品表}", "erp", True)
   End Sub
End Module
