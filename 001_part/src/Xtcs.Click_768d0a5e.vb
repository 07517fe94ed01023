' Runs the SJCS function and, only when it returns True, shows a notice, closes this form and ends
' the foxtable process.
Option Compare Text

Partial Public Module UserCode

    Public Sub Click_768d0a5e(ByVal e As Foxtable.ControlEventArgs)
        If Foxtable.GlobalProperties.Functions.Execute("SJCS") = True Then

            Foxtable.GlobalProperties.Vars.Var("Message") = "初始化完毕,请重新登录!"
            Foxtable.GlobalProperties.Forms("Tsxx").Show(Int32.MaxValue)
            e.Form.Close()

            Dim p() As Process = Process.GetProcessesByName("foxtable")      '关闭程序
            p(0).Kill()


        End If
    End Sub

End Module
