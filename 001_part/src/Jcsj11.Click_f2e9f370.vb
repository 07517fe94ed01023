' Adds the TextBox1 text as a Ywry value in 配置表, selects it in ListBox1, and refreshes the Main
' form's APP007TreeView1 when Main is open. TextBox1 is then emptied and refocused for the next
' entry.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_f2e9f370(ByVal e As Foxtable.ControlEventArgs)
        Dim Value As String = e.Form.Controls("TextBox1").text
        ' Empty text skips the add, but the tree is still rebuilt below.
        If Value <> "" Then
            ' Only a Ywry value not yet in 配置表 is saved as a new row and added to the list.
            If Foxtable.GlobalProperties.DataTables("配置表").Find("项目 = 'Ywry' and 值 = '" & Replace(Value, "'", "''") & "'") Is Nothing Then
                Dim r1 As DataRow = Foxtable.GlobalProperties.DataTables("配置表").AddNew
                r1("项目") = "Ywry"
                r1("值") = Value
                r1.Save()
                e.Form.Controls("ListBox1").items.add(Value)
            End If
            ' An existing value is selected rather than added twice.
            e.Form.Controls("ListBox1").selecteditem = Value
        End If

        If Foxtable.GlobalProperties.Forms("Main").Opened Then

            Dim S1 As TreeView = Foxtable.GlobalProperties.Forms("Main").Controls("APP007TreeView1").basecontrol
            S1.Nodes.Clear()
            ' Clearing first keeps the tree's children equal to the current Ywry rows.
            Dim Hj2 As TreeNode = S1.Nodes.Add("A", "全部客户")
            For Each R As DataRow In GlobalProperties.DataTables("配置表").Select("项目 = 'Ywry'")
                Hj2.Nodes.Add(R("值"), R("值"))

            Next
        End If

        e.Form.Controls("TextBox1").text = ""
        e.Form.Controls("TextBox1").Select()

    End Sub

End Module
