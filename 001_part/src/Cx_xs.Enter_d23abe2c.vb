' Re-queries erp on every entry and lists all 产品名称 in 产品表 whose 产品类别 is 产成品.
Imports Foxtable

Partial Public Module UserCode

    Public Sub Enter_d23abe2c(ByVal e As Foxtable.ControlEventArgs)

        Dim Sql As New SQLCommand
        Sql.ConnectionName = "erp"
        Sql.CommandText = "select 产品名称 from {产品表} where 产品类别 = '产成品'"
        Dim DT As DataTable = Sql.ExecuteReader
        e.Sender.Combolist = DT.GetComboListString("产品名称")
    End Sub

End Module
