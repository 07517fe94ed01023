' Clears and refills ListBox1 with 配置表 值 for 项目 FYLX whenever the drop-down opens.
Imports Foxtable

Partial Public Module UserCode

   Public Sub DropDownOpening_6cb8ec6e(ByVal e As Foxtable.FormEventArgs)
      Dim L As Foxtable.WinForm.ListBox = e.Form.Controls("ListBox1")
      L.Items.Clear()

      For Each R As DataRow In Foxtable.GlobalProperties.DataTables("配置表").Select("项目 = 'FYLX'")
         L.Items.Add(R("值"))

      Next
   End Sub

End Module
