' Loads the 客户名称 of every 客户表 row with 客户类型 '1' into the combo on each entry.
Imports Foxtable

Partial Public Module UserCode

   Public Sub Enter_e8cbe8cd(ByVal e As Foxtable.ControlEventArgs)

      Dim Sql As New SQLCommand
      Sql.ConnectionName = "erp"
      sql.CommandText = "select 客户名称 from {客户表} where 客户类型 = '1'"
      Dim DT As DataTable = Sql.ExecuteReader
      e.Sender.Combolist = DT.GetComboListString("客户名称")

   End Sub

End Module
