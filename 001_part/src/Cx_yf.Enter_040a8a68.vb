' Lists each distinct 车主 from 车辆表, queried from erp whenever the combo is entered.
Imports Foxtable

Partial Public Module UserCode

   Public Sub Enter_040a8a68(ByVal e As Foxtable.ControlEventArgs)

      Dim Sql As New SQLCommand
      Sql.ConnectionName = "erp"
      sql.CommandText = "select distinct 车主 from {车辆表}"
      Dim DT As DataTable = Sql.ExecuteReader
      e.Sender.Combolist = DT.GetComboListString("车主")

   End Sub

End Module
