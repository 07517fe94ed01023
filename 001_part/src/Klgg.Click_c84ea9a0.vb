' Saves a new password to the project config key pwd only when both entries match; otherwise both
' boxes are cleared for re-entry.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_c84ea9a0(ByVal e As Foxtable.ControlEventArgs)
        Dim p1 As String = e.Form.Controls("TextBox1").value
        Dim p2 As String = e.Form.Controls("TextBox2").value

        ' Option Compare Text makes this comparison ignore letter case.
        If p1 <> p2 Then


            MessageBox.Show("两次输入的密码必须一致!")
            e.Form.Controls("TextBox1").value = Nothing
            e.Form.Controls("TextBox2").value = Nothing
            e.Form.Controls("TextBox1").Select()

        Else

            ProjectConfig.SaveConfigValue("pwd", p2)
            MessageBox.Show("密码修改成功!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Form.Close()

        End If


    End Sub

End Module
