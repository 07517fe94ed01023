' Supplies 规格型号 choices for the 产成品 product chosen in ComboBox4, queried from 产品表 over erp.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Enter_98aad05f(ByVal e As Foxtable.ControlEventArgs)

        ' With ComboBox4 empty the list is cleared, so specs of an earlier product do not linger.
        If e.Form.Controls("ComboBox4").value = Nothing Then
            e.Sender.Combolist = Nothing
        Else
            Dim Sql As New SQLCommand
            Sql.ConnectionName = "erp"
            Sql.CommandText = "select 规格型号 from {产品表} where 产品类别 = '产成品'and 产品名称 = '" & Replace(e.Form.Controls("ComboBox4").value, "'", "''") & "'"
            Dim DT As DataTable = Sql.ExecuteReader
            e.Sender.Combolist = DT.GetComboListString("规格型号")
        End If
    End Sub

End Module
