' Deletes the selected HPLB category from 配置表 only when no 产品表 row uses it, then removes it from
' ListBox1 and rebuilds APP020TreeView1 if Main is open.
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_918e254e(ByVal e As Foxtable.ControlEventArgs)

        Dim Value As String = e.Form.Controls("ListBox1").Selecteditem
        ' Any product whose 产品类别 equals the category blocks the delete, and a notice is shown
        ' through Tsxx instead.
        If Foxtable.GlobalProperties.DataTables("产品表").Select("产品类别 = '" & Replace(Value, "'", "''") & "'").count > 0 Then
            Foxtable.GlobalProperties.Vars.Var("Message") = "此类别已有商品,不能删除!"
            Foxtable.GlobalProperties.Forms("Tsxx").Show(Int32.MaxValue)
        Else
            Foxtable.GlobalProperties.DataTables("配置表").DeleteFor("项目 = 'HPLB' and 值 = '" & Replace(Value, "'", "''") & "'")
            Foxtable.GlobalProperties.DataTables("配置表").Save()

            e.Form.Controls("ListBox1").items.remove(Value)

            If Foxtable.GlobalProperties.Forms("Main").Opened Then

                Dim S1 As TreeView = Foxtable.GlobalProperties.Forms("Main").Controls("APP020TreeView1").basecontrol
                ' The tree is cleared and rebuilt so it matches the rows left after the delete.
                S1.Nodes.Clear()
                Dim Hj2 As TreeNode = S1.Nodes.Add("A", "全部类别")
                For Each R As DataRow In GlobalProperties.DataTables("配置表").Select("项目 = 'HPLB'")
                    Hj2.Nodes.Add(R("值"), R("值"))

                Next
            End If
        End If
    End Sub

End Module
