' On entry, lists every 客户名称 in 客户表 whose 客户类型 is '1', read from erp.
Imports Foxtable

Partial Public Module UserCode

    Public Sub Enter_b425367a(ByVal e As Foxtable.ControlEventArgs)

        Dim Sql As New SQLCommand
        Sql.ConnectionName = "erp"
        Sql.CommandText = "select 客户名称 from {客户表} where 客户类型 = '1'"
        Dim DT As DataTable = Sql.ExecuteReader
        e.Sender.Combolist = DT.GetComboListString("客户名称")
    End Sub

End Module
