' Lists the Ywry values from 配置表 in ListBox1 on load and puts focus in TextBox1 for entry.
Imports Foxtable

Partial Public Module UserCode

   Public Sub AfterLoad_78a50c2c(ByVal e As Foxtable.FormEventArgs)

      For Each d As DataRow In Foxtable.GlobalProperties.DataTables("配置表").Select("项目 = 'Ywry'")

         e.Form.Controls("ListBox1").items.Add(d("值"))
      Next

      e.Form.Controls("TextBox1").Select()
   End Sub

End Module
