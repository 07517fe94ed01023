' Rebuilds the combo list from all 产品名称 in 产品表 with 产品类别 原材料, queried from erp on every entry.
Imports Foxtable

Partial Public Module UserCode

    Public Sub Enter_77703f6f(ByVal e As Foxtable.ControlEventArgs)

        Dim Sql As New SQLCommand
        Sql.ConnectionName = "erp"
        Sql.CommandText = "select 产品名称 from {产品表} where 产品类别 = '原材料'"
        Dim DT As DataTable = Sql.ExecuteReader
        e.Sender.Combolist = DT.GetComboListString("产品名称")
    End Sub

End Module
