''' <summary>Stock: Cx_rk pick lists, the Jcsj14 product drop-down, products APP020, receipts APP021, ledger APP022.</summary>
Public Class StockTests
    ''' <summary>Adds categories (Jcsj9), plant 一厂 (Jcsj2) and three products through APP020's panel; opens a page.</summary>
    Private Shared Sub Prepare(ByVal s As Session, Optional ByVal page As String = "APP021")
        ' Categories are added through Jcsj9, reached by Cb8, before products use them, and plant
        ' 一厂 through Jcsj2. Each product's fourth item goes into NumericComboBox2 and becomes its
        ' starting 当前库存: 1, 5 and 2.
        s.Form("Main").OpenPage("APP020")
        s.Click("Main", "APP020Cb8")
        For Each c As String In {"产成品", "半成品"}
            s.SetValue("Jcsj9", "TextBox1", c) : s.Click("Jcsj9", "Button1")
        Next
        s.Form("Jcsj2").Show()
        s.SetValue("Jcsj2", "TextBox1", "一厂") : s.Click("Jcsj2", "Button1")
        For Each p In {({"螺钉", "M6", "产成品", "1"}), ({"螺钉", "M8", "产成品", "5"}), ({"垫片", "D1", "半成品", "2"})}
            s.Click("Main", "APP020Cb2")
            s.SetValue("Main", "APP020TextBox1", p(0), "APP020TextBox2", p(1), "APP020ComboBox1", p(2), "APP020TextBox3", "个", "APP020NumericComboBox2", p(3))
            s.Click("Main", "APP020Cb6")
        Next
        s.Form("Main").OpenPage(page)
    End Sub

    ''' <summary>Fills APP021's open receipt (date, number, plant) and gives it a line.</summary>
    Private Shared Sub Receipt(ByVal s As Session, ByVal number As String, Optional ByVal spec As String = "M6", Optional ByVal qty As Object = 10)
        ' The receipt must already be open in the editor. Cb7 adds a line each time, so repeated
        ' calls on one receipt add more lines.
        s.SetValue("Main", "APP021DateTimePicker210", #12/1/2026#, "APP021TextBox210", number, "APP021ComboBox210", "一厂")
        s.Click("Main", "APP021Cb7")
        Dim line As Foxtable.Row = s.Grid("APP021Table2").Current
        line("品名") = "螺钉" : line("规格") = spec : line("单位") = "个" : line("数量") = qty
    End Sub

    <Fact>
    Public Sub PickListsOnCxRk()
        Session.Run(Sub(s)
                        s.Login() : Prepare(s, "APP022")
                        s.Click("Main", "APP022Cb2")
                        Dim box = Function(n As String) CType(s.Control("Cx_rk", n), Foxtable.WinForm.ComboBox)
                        box("ComboBox1").Focus() : Application.DoEvents()
                        ' ComboList joins entries with |. ComboBox3 lists only the specs of the 品名
                        ' chosen in ComboBox2: M6 and M8.
                        Assert.Equal("一厂", box("ComboBox1").ComboList)
                        box("ComboBox2").Focus() : Application.DoEvents()
                        Assert.Equal("螺钉", box("ComboBox2").ComboList)
                        s.SetValue("Cx_rk", "ComboBox2", "螺钉")
                        box("ComboBox3").Focus() : Application.DoEvents()
                        Assert.Equal("M6|M8", box("ComboBox3").ComboList)
                    End Sub)
    End Sub

    <Fact>
    Public Sub ProductsAddEditFilterTreeExportPrint()
        Session.Run(Sub(s)
                        s.Login()
                        Dim tree As TreeView = s.Control("Main", "APP020TreeView1")
                        Assert.Equal("全部类别", tree.Nodes(0).Text)
                        Prepare(s, "APP020")
                        Assert.Equal(3L, s.Scalar("select count(*) from 产品表"))
                        Dim t As Foxtable.Table = s.Grid("APP020Table1")
                        Dim names = Function() String.Join(",", t.Rows.Select(Function(r) r("产品名称") & r("规格型号")))
                        ' The 半成品 node filters the grid to 垫片D1, and the root shows all three
                        ' products again.
                        tree.SelectedNode = tree.Nodes(0).Nodes("半成品")
                        Assert.Equal("垫片D1", names())
                        tree.SelectedNode = tree.Nodes(0)
                        Assert.Equal(3, t.Rows.Count)
                        ' Zeroing the stock of M6 and D1 makes Cb5's effect visible. After
                        ' filtering by 螺, Cb5 leaves only M8, which still has 5; a second Cb5
                        ' restores all three rows.
                        t.Rows(0)("当前库存") = 0 : t.Rows(2)("当前库存") = 0
                        s.SetValue("Main", "APP020ComboBox110", "螺")
                        s.Click("Main", "APP020Cb1")
                        Assert.Equal("螺钉M6,螺钉M8", names())
                        s.Click("Main", "APP020Cb5")
                        Assert.Equal("螺钉M8", names())
                        s.Click("Main", "APP020Cb5")
                        Assert.Equal(3, t.Rows.Count)
                        ' edit: the panel shows the current row, edits land in it, cancel drops them
                        s.Grid("APP020Table1").Source.Position = 1
                        ' Cb9 loads row 1 into the panel and disables Cb1. Cb7 then drops the 备注
                        ' edit, and the second Cb9 reloads the row before the saved change.
                        s.Click("Main", "APP020Cb9")
                        Assert.Equal("M8", s.Control("Main", "APP020TextBox2").Value)
                        Assert.False(s.Control("Main", "APP020Cb1").Enabled)
                        s.SetValue("Main", "APP020TextBox4", "不保存")
                        s.Click("Main", "APP020Cb7", "APP020Cb9")
                        s.SetValue("Main", "APP020TextBox2", "M10", "APP020NumericComboBox1", 2.5)
                        s.Click("Main", "APP020Cb6")
                        ' Row 2 now has spec M10 and price 2.5; its 备注 is empty because the
                        ' cancelled edit was never written.
                        Assert.Equal("M10|2.5|", String.Join("|", s.Query("select 规格型号, 单价, 备注 from 产品表 where _Identify = 2").Rows(0).ItemArray))
                        ' 新增 after 修改: the panel no longer writes into the row it showed.
                        s.Click("Main", "APP020Cb2")
                        ' Cb2 resets flag to N and clears the panel, so the save adds 垫圈W1 rather
                        ' than overwriting M10.
                        Assert.Equal("N", s.Control("Main", "APP020flag").Value)
                        Assert.Null(s.Control("Main", "APP020TextBox1").Value)
                        s.SetValue("Main", "APP020TextBox1", "垫圈", "APP020TextBox2", "W1", "APP020ComboBox1", "半成品", "APP020TextBox3", "个", "APP020NumericComboBox2", 0)
                        ' Cb3 exports 产品资料.xls, and the host writes the path it opens to the
                        ' captured console.
                        s.Click("Main", "APP020Cb6", "APP020Cb3")
                        Assert.Equal("螺钉M6,螺钉M10,垫片D1,垫圈W1", s.Scalar("select group_concat(产品名称 || 规格型号) from 产品表"))
                        Assert.Contains("open: " & s.Folder & "Reports\产品资料.xls", s.Output.ToString())
                        s.Click("Main", "APP020Cb4")
                        ' Cb4's preview holds tab-separated product rows and a count line of four
                        ' products.
                        Assert.Contains("螺钉" & vbTab & "M10" & vbTab & "产成品", s.Messages.Last())
                        Assert.Contains("当前合计:  4种产品.", s.Messages.Last())
                    End Sub)
    End Sub

    <Fact>
    Public Sub ReceiptSavedWithEachRefusalQueriedExportedPrinted()
        Session.Run(Sub(s)
                        s.Login() : Prepare(s)
                        ' Cb2 starts a receipt. Each Cb9 before a field is set gives that field's
                        ' refusal: date, number and plant, then no lines, then an empty line.
                        s.Click("Main", "APP021Cb2", "APP021Cb9")
                        s.SetValue("Main", "APP021DateTimePicker210", #12/1/2026#)
                        s.Click("Main", "APP021Cb9")
                        s.SetValue("Main", "APP021TextBox210", "R1")
                        s.Click("Main", "APP021Cb9")
                        s.SetValue("Main", "APP021ComboBox210", "一厂")
                        s.Click("Main", "APP021Cb9", "APP021Cb7", "APP021Cb9")
                        Assert.Equal({"请填写入库单日期!", "请填写入库单编号!", "请填写入库分厂!", "无效单据,请填写单据明细!", "请检查品名或数量是否有未填写情况!"}, s.Messages)
                        ' The 品名 cell opens Jcsj14; a double-click on a product fills the line.
                        Assert.Equal("螺钉M6|螺钉M8|垫片D1", s.PickProduct("APP021Table2", "Jcsj14", 0))
                        ' The picked product fills 品名, 规格 and 单位; 数量 still has to be entered
                        ' before saving.
                        Assert.Equal("螺钉|M6|个", String.Join("|", {"品名", "规格", "单位"}.Select(Function(c) s.Grid("APP021Table2").Current(c))))
                        s.Grid("APP021Table2").Current("数量") = 10
                        s.Click("Main", "APP021Cb9")
                        ' Header and line share 单据编号 R1 and 单据类型 1, and 记账标志 stays False until
                        ' posting.
                        Assert.Equal("R1|1|一厂|False|R1|1|螺钉|10", String.Join("|", s.Query("select m.单据编号, m.单据类型, m.分厂, m.记账标志, d.单据编号, d.单据类型, d.品名, d.数量 from 单据主表 m, 单据子表 d").Rows(0).ItemArray))
                        ' Refilling the header with the saved number R1 and saving is refused as a
                        ' duplicate.
                        Receipt(s, "R1")
                        s.Click("Main", "APP021Cb9")
                        Assert.Equal("入库单编号重复,请仔细核对!", s.Messages.Last())
                        ' After Cb6, querying plant 一厂 lists R1, and Cb3 opens it with its one
                        ' line.
                        s.Click("Main", "APP021Cb6")
                        s.SetValue("Main", "APP021ComboBox110", "一厂")
                        s.Click("Main", "APP021Cb1")
                        s.Grid("APP021Table1").Source.Position = 0
                        s.Click("Main", "APP021Cb3")
                        Assert.Equal("螺钉", s.Grid("APP021Table2").Rows.Single()("品名"))
                        ' The opened receipt saves again under its own number.
                        s.Grid("APP021Table2").Current("数量") = 12
                        s.Click("Main", "APP021Cb9")
                        ' The detail table still holds a single row, now 12, rather than a second
                        ' copy.
                        Assert.Equal(12L, s.Scalar("select cast(数量 as int) from 单据子表"))
                        ' Cb4 exports 入库单据.xls, and Cb5's preview counts one receipt.
                        s.Click("Main", "APP021Cb6", "APP021Cb4", "APP021Cb5")
                        Assert.Contains("open: " & s.Folder & "Reports\入库单据.xls", s.Output.ToString())
                        Assert.Contains("R1" & vbTab & "一厂", s.Messages.Last())
                        Assert.Contains("当前合计:  1张入库单.", s.Messages.Last())
                    End Sub)
    End Sub

    <Fact>
    Public Sub ReceiptPostRaisesStockOnlyAndLocksIt()
        Session.Run(Sub(s)
                        s.Login() : Prepare(s)
                        ' With no receipt left in the editor, 增行 adds no line.
                        s.Reply = DialogResult.Yes
                        ' Yes answers Cb11's confirmation, so the new receipt is deleted and Cb7
                        ' then finds nothing to add to.
                        s.Click("Main", "APP021Cb2", "APP021Cb11")
                        s.SetValue("Main", "APP021DateTimePicker210", #12/1/2026#, "APP021TextBox210", "R0", "APP021ComboBox210", "一厂")
                        s.Click("Main", "APP021Cb7")
                        Assert.Null(s.Grid("APP021Table2").Current)
                        s.Click("Main", "APP021Cb6", "APP021Cb2")
                        Receipt(s, "R1", "M8", 7)
                        ' A spec that is in no product changes no stock.
                        Receipt(s, "R1", "M9", 1)
                        ' Posting a receipt that has not been saved is refused.
                        s.Click("Main", "APP021Cb10")
                        Assert.Equal("单据未保存,请先保存单据!", s.Messages.Last())
                        s.Click("Main", "APP021Cb9", "APP021Cb6")
                        s.Grid("APP021Table1").Source.Position = 0
                        ' Opening the saved R1 and posting it adds 7 to M8, 5 + 7 = 12. M9 matches
                        ' no product, and M6 and D1 keep 1 and 2.
                        s.Click("Main", "APP021Cb3", "APP021Cb10")
                        Assert.Equal("记账完毕!", s.Messages.Last())
                        Assert.Equal("M6:1.0|M8:12.0|D1:2.0", String.Join("|", s.Query("select 规格型号 || ':' || 当前库存 from 产品表").Rows.Cast(Of System.Data.DataRow).Select(Function(r) r(0))))
                        ' Posting a receipt writes no receivable rows and no fund rows.
                        Assert.Equal(0L, s.Scalar("select (select count(*) from 应收应付) + (select count(*) from 资金表)"))
                        Assert.True(CBool(s.Scalar("select 记账标志 from 单据主表")))
                        ' After the post, Cb9 and Cb10 are disabled, and Cb11 refuses deletion,
                        ' leaving both lines.
                        Assert.False(s.Control("Main", "APP021Cb9").Enabled Or s.Control("Main", "APP021Cb10").Enabled)
                        s.Click("Main", "APP021Cb11")
                        Assert.Equal("单据已记账,无法删除!", s.Messages.Last())
                        Assert.Equal(2L, s.Scalar("select count(*) from 单据子表"))
                        ' A product saved after the post keeps the stock that the post wrote.
                        s.Form("Main").OpenPage("APP020")
                        ' Row 1 is M8. Saving a 备注 from the panel does not put back the stock of 5
                        ' it had before the post.
                        s.Grid("APP020Table1").Source.Position = 1
                        s.Click("Main", "APP020Cb9")
                        s.SetValue("Main", "APP020TextBox4", "常用")
                        s.Click("Main", "APP020Cb6")
                        Assert.Equal("12|常用", String.Join("|", s.Query("select 当前库存, 备注 from 产品表 where 规格型号 = 'M8'").Rows(0).ItemArray))
                    End Sub)
    End Sub

    <Fact>
    Public Sub LedgerLinesGroupedClearedExportedPrinted()
        Session.Run(Sub(s)
                        s.Login() : Prepare(s)
                        s.Click("Main", "APP021Cb2")
                        Receipt(s, "R1")
                        s.Click("Main", "APP021Cb9")
                        Receipt(s, "R2", "M8", 7)
                        s.Click("Main", "APP021Cb9")
                        s.Form("Main").OpenPage("APP022")
                        s.Click("Main", "APP022Cb2")
                        Dim t As Foxtable.Table = s.Grid("APP022Table1")
                        Dim shown = Function(cols As String) String.Join("|", t.Rows.Select(Function(r) String.Join(",", cols.Split(","c).Select(Function(c) r(c)))))
                        s.Click("Cx_rk", "Button2")
                        ' Button2 groups by product and spec and adds a 总计 row: 10 + 7 = 17.
                        Assert.Equal("螺钉,M6,10|螺钉,M8,7|总计,,17", shown("品名,规格,数量"))
                        ' Filtering on plant 一厂 and spec M8 leaves only R2's line.
                        s.SetValue("Cx_rk", "ComboBox1", "一厂", "ComboBox3", "M8")
                        s.Click("Cx_rk", "Button1")
                        Assert.Equal("R2,一厂,螺钉,M8,个,7", shown("单据编号,分厂,品名,规格,单位,数量"))
                        ' Button3 clears the filters, so Button1 again lists both receipts' lines.
                        s.Click("Cx_rk", "Button3")
                        Assert.Null(s.Control("Cx_rk", "ComboBox3").Value)
                        s.Click("Cx_rk", "Button1")
                        Assert.Equal(2, t.Rows.Count)
                        ' Cb1 exports 入库明细账.xls, and Cb3's preview shows R2's line with
                        ' tab-separated fields.
                        s.Click("Main", "APP022Cb1", "APP022Cb3")
                        Assert.Contains("open: " & s.Folder & "Reports\入库明细账.xls", s.Output.ToString())
                        Assert.Contains("R2" & vbTab & "一厂" & vbTab & "螺钉" & vbTab & "M8" & vbTab & "个" & vbTab & "7", s.Messages.Last())
                    End Sub)
    End Sub
End Class
