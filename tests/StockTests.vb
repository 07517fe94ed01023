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
    ''' <summary>APP021: a new receipt with date, number and plant, and a line of qty of product name/spec.</summary>
    Private Shared Sub NewReceipt(ByVal s As Session, ByVal number As String, Optional ByVal name As String = "螺钉", Optional ByVal spec As String = "M6", Optional ByVal qty As Object = 10)
        s.Click("Main", "APP021Cb2")
        s.SetValue("Main", "APP021DateTimePicker210", #12/1/2026#)
        s.SetValue("Main", "APP021TextBox210", number)
        s.SetValue("Main", "APP021ComboBox210", "一厂")
        s.Click("Main", "APP021Cb7")
        Dim line As Foxtable.Row = Grid(s, "APP021Table2").Current
        line("品名") = name : line("规格") = spec : line("单位") = "个" : line("数量") = qty
    End Sub

    <Fact>
    Public Sub ProductDropDownOfReceiptLines()
        Session.Run(Sub(s)
                        Prepare(s)
                        s.Form("Main").OpenPage("APP021")
                        NewReceipt(s, "R1")
                        Dim g As Foxtable.WinForm.Table = s.Control("Main", "APP021Table2")
                        Dim col As Integer = g.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = "品名").Index
                        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {New DataGridViewCellEventArgs(col, 0)})
                        Assert.True(s.Form("Jcsj14").Opened)
                        Dim list As Foxtable.Table = CType(s.Control("Jcsj14", "Table1"), Foxtable.WinForm.Table).Table
                        Assert.Equal("螺钉M6|螺钉M8|垫片D1", String.Join("|", list.Rows.Select(Function(r) r("产品名称") & r("规格型号"))))
                    End Sub)
    End Sub

    <Fact>
    Public Sub ReceiptSavedWithEachRefusalQueriedExportedPrinted()
        Session.Run(Sub(s)
                        Prepare(s)
                        s.Form("Main").OpenPage("APP021")
                        s.Click("Main", "APP021Cb2")
                        s.Click("Main", "APP021Cb9")
                        s.SetValue("Main", "APP021DateTimePicker210", #12/1/2026#)
                        s.Click("Main", "APP021Cb9")
                        s.SetValue("Main", "APP021TextBox210", "R1")
                        s.Click("Main", "APP021Cb9")
                        s.SetValue("Main", "APP021ComboBox210", "一厂")
                        s.Click("Main", "APP021Cb9")
                        s.Click("Main", "APP021Cb7")
                        s.Click("Main", "APP021Cb9")
                        Assert.Equal({"请填写入库单日期!", "请填写入库单编号!", "请填写入库分厂!", "无效单据,请填写单据明细!", "请检查品名或数量是否有未填写情况!"}, s.Messages)
                        Dim line As Foxtable.Row = Grid(s, "APP021Table2").Current
                        line("品名") = "螺钉" : line("规格") = "M6" : line("数量") = 10
                        s.Click("Main", "APP021Cb9")
                        Assert.Equal("R1|1|一厂|False|R1|1|螺钉|10", String.Join("|", s.Query("select m.单据编号, m.单据类型, m.分厂, m.记账标志, d.单据编号, d.单据类型, d.品名, d.数量 from 单据主表 m, 单据子表 d").Rows(0).ItemArray))
                        NewReceipt(s, "R1")
                        s.Click("Main", "APP021Cb9")
                        Assert.Equal("入库单编号重复,请仔细核对!", s.Messages.Last())
                        s.Click("Main", "APP021Cb6")
                        s.SetValue("Main", "APP021ComboBox110", "一厂")
                        s.Click("Main", "APP021Cb1")
                        Assert.Equal(1, Grid(s, "APP021Table1").Rows.Count)
                        Pick(s, "APP021Table1", 0)
                        s.Click("Main", "APP021Cb3")
                        Assert.Equal("螺钉", Grid(s, "APP021Table2").Rows.Single()("品名"))
                        s.Click("Main", "APP021Cb6")
                        s.Click("Main", "APP021Cb4")
                        Assert.Contains("open: " & s.Folder & "Reports\入库单据.xls", s.Output.ToString())
                        s.Click("Main", "APP021Cb5")
                        Assert.Contains("R1" & vbTab & "一厂", s.Messages.Last())
                        Assert.Contains("当前合计:  1张入库单.", s.Messages.Last())
                    End Sub)
    End Sub

    <Fact>
    Public Sub ReceiptPostRaisesStockOnlyAndLocksIt()
        Session.Run(Sub(s)
                        Prepare(s)
                        s.Form("Main").OpenPage("APP021")
                        NewReceipt(s, "R1", "螺钉", "M8", 7)
                        s.Click("Main", "APP021Cb10")
                        Assert.Equal("单据未保存,请先保存单据!", s.Messages.Last())
                        s.Click("Main", "APP021Cb9")
                        s.Click("Main", "APP021Cb6")
                        Pick(s, "APP021Table1", 0)
                        s.Click("Main", "APP021Cb3")
                        s.Click("Main", "APP021Cb10")
                        Assert.Equal("记账完毕!", s.Messages.Last())
                        Assert.Equal("M6:0.0|M8:12.0|D1:0.0", String.Join("|", s.Query("select 规格型号 || ':' || 当前库存 from 产品表").Rows.Cast(Of System.Data.DataRow).Select(Function(r) r(0))))
                        Assert.Equal(0L, s.Scalar("select (select count(*) from 应收应付) + (select count(*) from 资金表)"))
                        Assert.True(CBool(s.Scalar("select 记账标志 from 单据主表")))
                        Assert.False(s.Control("Main", "APP021Cb9").Enabled)
                        Assert.False(s.Control("Main", "APP021Cb10").Enabled)
                        s.Click("Main", "APP021Cb6")
                        s.Click("Main", "APP021Cb11")
                        Assert.Equal("单据已记账,无法删除!", s.Messages.Last())
                        Assert.Equal(1L, s.Scalar("select count(*) from 单据子表"))
                    End Sub)
    End Sub
End Class
