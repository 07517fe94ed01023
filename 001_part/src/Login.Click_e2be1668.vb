' Checks the login: an empty user name or a mismatch with the saved pwd config value keeps the
' form open, and a match closes it and shows Main.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub Click_e2be1668(ByVal e As Foxtable.ControlEventArgs)
        e.Form.StopRedraw()
        Dim k As String

        Dim t1 As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox1")
        Dim t2 As Foxtable.WinForm.TextBox = e.Form.Controls("TextBox2")
        If t1.Value = "" Then
            MessageBox.Show("请输入用户名称!")
            t1.Select()


        Else
            ' GetConfigValue falls back to a built-in default when no pwd has been saved.
            k = ProjectConfig.GetConfigValue("pwd", "888")
            If k <> t2.Value Then
                MessageBox.Show("口令错误!")

                t2.Select()


            Else


                e.Form.Close()
                GlobalProperties.Forms("Main").Show(Int32.MaxValue)
            End If
        End If

        e.Form.ResumeRedraw()
    End Sub

End Module
