' On entering the combo, lists every 客户名称 from 客户表 whose 客户类型 is '2', read fresh from erp each
' time.
Imports Foxtable

Partial Public Module UserCode

    Public Sub Enter_470bb106(ByVal e As Foxtable.ControlEventArgs)
        Dim Sql As New SQLCommand
        Sql.ConnectionName = "erp"
        Sql.CommandText = "select 客户名称 from {客户表} where 客户类型 = '2'"
        Dim DT As DataTable = Sql.ExecuteReader
        e.Sender.Combolist = DT.GetComboListString("客户名称")
    End Sub

End Module
