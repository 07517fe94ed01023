''' <summary>J13 (Cx_rk pick lists), J15 (Jcsj14), J27 products APP020, J28 receipts APP021, J29 ledger APP022.</summary>
Public Class StockTests
    ''' <summary>Adds category 产成品 (Jcsj9), plant 一厂 (Jcsj2) and two products through APP020's panel.</summary>
    Private Shared Sub Prepare(ByVal s As Session)
        s.Login()
        s.Form("Main").OpenPage("APP020")
        s.Click("Main", "APP020Cb8")
        s.SetValue("Jcsj9", "TextBox1", "产成品") : s.Click("Jcsj9", "Button1")
        s.SetValue("Jcsj9", "TextBox1", "半成品") : s.Click("Jcsj9", "Button1")
        s.Form("Jcsj2").Show()
        s.SetValue("Jcsj2", "TextBox1", "一厂") : s.Click("Jcsj2", "Button1")
        For Each p In {({"螺钉", "M6", "产成品", "0"}), ({"螺钉", "M8", "产成品", "5"}), ({"垫片", "D1", "半成品", "0"})}
            s.Click("Main", "APP020Cb2")
            s.SetValue("Main", "APP020TextBox1", p(0)) : s.SetValue("Main", "APP020TextBox2", p(1))
            s.SetValue("Main", "APP020ComboBox1", p(2)) : s.SetValue("Main", "APP020TextBox3", "个")
            s.SetValue("Main", "APP020NumericComboBox2", p(3))
            s.Click("Main", "APP020Cb6")
        Next
    End Sub

    Private Shared Function Grid(ByVal s As Session, ByVal name As String) As Foxtable.Table
        Return CType(s.Control("Main", name), Foxtable.WinForm.Table).Table
    End Function

    <Fact>
    Public Sub PickListsOnCxRk()
        Session.Run(Sub(s)
                        Prepare(s)
                        s.Click("Main", "APP022Cb2")
                        Dim box = Function(n As String) CType(s.Control("Cx_rk", n), Foxtable.WinForm.ComboBox)
                        box("ComboBox1").Focus() : Application.DoEvents()
                        Assert.Equal("一厂", box("ComboBox1").ComboList)
                        box("ComboBox2").Focus() : Application.DoEvents()
                        Assert.Equal("螺钉", box("ComboBox2").ComboList)
                        s.SetValue("Cx_rk", "ComboBox2", "螺钉")
                        box("ComboBox3").Focus() : Application.DoEvents()
                        Assert.Equal("M6|M8", box("ComboBox3").ComboList)
                    End Sub)
    End Sub
End Class
