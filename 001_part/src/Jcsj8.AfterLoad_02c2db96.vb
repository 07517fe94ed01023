' Loads 配置表's SRLX values into ListBox1 on form load and focuses TextBox1.
Imports Foxtable

Partial Public Module UserCode

   Public Sub AfterLoad_02c2db96(ByVal e As Foxtable.FormEventArgs)


      For Each d As DataRow In Foxtable.GlobalProperties.DataTables("配置表").Select("项目 = 'SRLX'")

         e.Form.Controls("ListBox1").items.Add(d("值"))
      Next

      e.Form.Controls("TextBox1").Select()


   End Sub

End Module
