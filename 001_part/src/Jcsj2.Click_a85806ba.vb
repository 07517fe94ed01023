' Adds the TextBox1 text as a new FCSJ row in 配置表 and selects it in ListBox1, or reports a
' duplicate through the Tsxx form.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_a85806ba(ByVal e As Foxtable.ControlEventArgs)

        Dim Value As String = e.Form.Controls("TextBox1").text
        If Value <> "" Then
            Dim r As DataRow = Foxtable.GlobalProperties.DataTables("配置表").Find("项目 = 'FCSJ' and 值 = '" & Replace(Value, "'", "''") & "'")
            If r Is Nothing Then
                Dim r1 As DataRow = Foxtable.GlobalProperties.DataTables("配置表").AddNew
                r1("项目") = "FCSJ"
                r1("值") = Value
                r1.Save()

                e.Form.Controls("ListBox1").items.add(Value)
                e.Form.Controls("ListBox1").SelectedItem = Value
                e.Form.Controls("TextBox1").text = ""
            Else

                ' Message must be set before Tsxx opens, since its AfterLoad copies Message into
                ' its label.
                Foxtable.GlobalProperties.Vars.Var("Message") = "该项目已经存在!"
                Foxtable.GlobalProperties.Forms("Tsxx").Show(Int32.MaxValue)
            End If

        End If

        ' Focus returns to TextBox1 whether or not a row was added.
        e.Form.Controls("TextBox1").Select()


    End Sub

End Module
