' Populates ListBox1 with 配置表's HPLB values at load and sets focus to TextBox1.
Imports Foxtable

Partial Public Module UserCode

    Public Sub AfterLoad_1b9cf45c(ByVal e As Foxtable.FormEventArgs)
        For Each d As DataRow In Foxtable.GlobalProperties.DataTables("配置表").Select("项目 = 'HPLB'")

            e.Form.Controls("ListBox1").items.Add(d("值"))
        Next

        e.Form.Controls("TextBox1").Select()

    End Sub

End Module
