' Deletes the selected Ywry value from 配置表, saves, and drops it from ListBox1. If Main is open its
' APP007TreeView1 is rebuilt from the remaining values.
Imports Foxtable

Partial Public Module UserCode

   Public Sub Click_d258352d(ByVal e As Foxtable.ControlEventArgs)
      Dim Value As String = e.Form.Controls("ListBox1").Selecteditem

      Foxtable.GlobalProperties.DataTables("配置表").DeleteFor("项目 = 'Ywry' and 值 = '" & Replace(Value, "'", "''") & "'")
      Foxtable.GlobalProperties.DataTables("配置表").Save()
      e.Form.Controls("ListBox1").items.remove(Value)

      If Foxtable.GlobalProperties.Forms("Main").Opened Then

         Dim S1 As TreeView = Foxtable.GlobalProperties.Forms("Main").Controls("APP007TreeView1").basecontrol
         S1.Nodes.Clear()
         ' The tree gets one root keyed A with a child per Ywry value, keyed and labelled by that
         ' value.
         Dim Hj2 As TreeNode = S1.Nodes.Add("A", "全部客户")
         For Each R As DataRow In GlobalProperties.DataTables("配置表").Select("项目 = 'Ywry'")
            Hj2.Nodes.Add(R("值"), R("值"))

         Next
      End If
  End Sub

End Module
