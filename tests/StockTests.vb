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
    ''' <summary>Makes row i of a Main grid current, as a click on it does.</summary>
    Private Shared Sub Pick(ByVal s As Session, ByVal name As String, ByVal i As Integer)
        Dim g As Foxtable.WinForm.Table = s.Control("Main", name)
        g.CurrentCell = g.Rows(i).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub ProductsAddEditFilterTreeExportPrint()
        Session.Run(Sub(s)
                        s.Login()
                        Dim tree As TreeView = s.Control("Main", "APP020TreeView1")
                        Assert.Equal("全部类别", tree.Nodes(0).Text)
                        Prepare(s)
                        Assert.Equal(3L, s.Scalar("select count(*) from 产品表"))
                        Dim t As Foxtable.Table = Grid(s, "APP020Table1")
                        Dim names = Function() String.Join(",", t.Rows.Select(Function(r) r("产品名称") & r("规格型号")))
                        tree.SelectedNode = tree.Nodes(0).Nodes("半成品")
                        Assert.Equal("垫片D1", names())
                        tree.SelectedNode = tree.Nodes(0)
                        Assert.Equal(3, t.Rows.Count)
                        s.SetValue("Main", "APP020ComboBox110", "螺")
                        s.Click("Main", "APP020Cb1")
                        Assert.Equal("螺钉M6,螺钉M8", names())
                        s.Click("Main", "APP020Cb5")
                        Assert.Equal("螺钉M8", names())
                        Assert.Equal("显示全部(&S)", s.Control("Main", "APP020Cb5").Text)
                        s.Click("Main", "APP020Cb5")
                        Assert.Equal(3, t.Rows.Count)
                        ' edit: the panel shows the current row and edits land in it
                        Pick(s, "APP020Table1", 1)
                        s.Click("Main", "APP020Cb9")
                        Assert.Equal("M8", s.Control("Main", "APP020TextBox2").Value)
                        Assert.False(s.Control("Main", "APP020Cb1").Enabled)
                        s.SetValue("Main", "APP020TextBox4", "不保存")
                        s.Click("Main", "APP020Cb7")
                        Assert.True(s.Control("Main", "APP020Cb1").Enabled)
                        s.Click("Main", "APP020Cb9")
                        s.SetValue("Main", "APP020TextBox2", "M10")
                        s.SetValue("Main", "APP020NumericComboBox1", 2.5)
                        s.Click("Main", "APP020Cb6")
                        Assert.Equal("M10|2.5|", String.Join("|", s.Query("select 规格型号, 单价, 备注 from 产品表 where _Identify = 2").Rows(0).ItemArray))
                        s.Click("Main", "APP020Cb2")
                        Assert.Equal("N", s.Control("Main", "APP020flag").Value)
                        Assert.Null(s.Control("Main", "APP020TextBox1").Value)
                        s.Click("Main", "APP020Cb7")
                        Assert.Equal(1L, s.Scalar("select count(*) from 产品表 where 规格型号 = 'M10'"))
                        s.Click("Main", "APP020Cb3")
                        Assert.Contains("open: " & s.Folder & "Reports\产品资料.xls", s.Output.ToString())
                        Assert.True(IO.File.Exists(s.Folder & "Reports/产品资料.xls"))
                        s.Click("Main", "APP020Cb4")
                        Assert.Contains("螺钉" & vbTab & "M10" & vbTab & "产成品", s.Messages.Last())
                        Assert.Contains("当前合计:  3种产品.", s.Messages.Last())
                    End Sub)
    End Sub
End Class
