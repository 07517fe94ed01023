''' <summary>Start-up, connection and login.</summary>
Public Class StartTests
    <Fact>
    Public Sub StartConnectsAndOpensLogin()
        Session.Run(Sub(s)
                        ' With no steps run, the host opens Login and creates bin/data.mdb, which
                        ' Session's copy of the project leaves out; four 配置表 rows have 系统 = 1.
                        Assert.True(s.Form("Login").Opened)
                        Assert.True(File.Exists(s.Folder & "bin/data.mdb"))
                        Assert.Equal(4, CInt(s.Scalar("select count(*) from 配置表 where 系统 = 1")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub ConnectionThatFailsEndsProgram()
        Session.Run(Sub(s)
                        Assert.Contains("数据配置字符串错误,请重新设置!", s.Messages)
                        Assert.False(s.Form("Login").Opened)
                    End Sub,
                    Sub(s) File.WriteAllText(s.Folder & "bin/config.ini", "Data Source=ZZZnowhere\data.mdb"))
    End Sub

    <Fact>
    Public Sub LoginRefusesEmptyNameAndWrongPasswordThenOpensMain()
        Session.Run(Sub(s)
                        s.Click("Login", "Button1")
                        Assert.Equal({"请输入用户名称!"}, s.Messages)
                        s.Login("123")
                        Assert.Equal("口令错误!", s.Messages.Last())
                        Assert.False(s.Form("Main").Opened)
                        s.SetValue("Login", "TextBox2", "888")
                        ' Pressing Enter in the password box logs in as Button1 does, opening Main
                        ' and closing Login.
                        Session.Raise(s.Control("Login", "TextBox2"), "OnKeyDown", New KeyEventArgs(Keys.Enter))
                        Assert.True(s.Form("Main").Opened)
                        Assert.False(s.Form("Login").Opened)
                    End Sub)
    End Sub

    <Fact>
    Public Sub ExitButtonEndsTheFoxtableProcess()
        ' A copy of sleep named foxtable runs for 60 seconds; clicking Login's Button2 must end
        ' that process within 5 seconds.
        Dim program As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "foxtable")
        Directory.CreateDirectory(Path.GetDirectoryName(program))
        File.Copy("/bin/sleep", program)
        Dim p As Process = Process.Start(program, "60")
        Session.Run(Sub(s) s.Click("Login", "Button2"))
        Assert.True(p.WaitForExit(5000))
    End Sub
End Class
