' Tints Table1's empty area white on load and reloads Table1 from 产品表 over erp each time the
' drop-down opens.
Partial Public Module UserCode

   Sub AfterLoad_0b4d24e3(ByVal e As Foxtable.FormEventArgs)
      e.Form.Controls("Table1").Table.DataTable.SysStyles("EmptyArea").BackColor = Color.White
   End Sub

   Sub DropDownOpening_0b4d24e3(ByVal e As Foxtable.FormEventArgs)
      e.Form.Controls("Table1").Table.fill("select 产品名称,规格型号,计量单位,产品类别 from {产品表}", "erp", True)
   End Sub
End Module
