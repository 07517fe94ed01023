' Offers the distinct 车牌号 already recorded in 运费登记 for the 车主 chosen in ComboBox2.
Imports Foxtable

Partial Public Module UserCode

   Public Sub Enter_9659e99f(ByVal e As Foxtable.ControlEventArgs)

      ' With no owner chosen the list is left as it was, not cleared.
      If e.Form.Controls("ComboBox2").value Is Nothing Then

      Else

         Dim K As String = e.Form.Controls("ComboBox2").value

         Dim Sql As New SQLCommand
         Sql.ConnectionName = "erp"
         sql.CommandText = "select distinct 车牌号 from {运费登记} where 车主 = '" & Replace(K, "'", "''") & "'"
         Dim DT As DataTable = Sql.ExecuteReader
         e.Sender.Combolist = DT.GetComboListString("车牌号")

      End If


   End Sub

End Module
