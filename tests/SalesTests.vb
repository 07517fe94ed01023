''' <summary>Sales: customers, sales slips, pick lists, receipts, receivables, sales ledger.</summary>
Public Class SalesTests
    ''' <summary>The rows a grid shows, total rows included.</summary>
    Private Shared Function Shown(s As Session, name As String) As List(Of DataRowView)
        ' Reads the binding source's list rather than Table.Rows, so total rows the grid adds are
        ' included; in the assertions below, item 0 is the 总计 row.
        Return s.Grid(name).Source.List.Cast(Of DataRowView).ToList()
    End Function

    ''' <summary>
    ''' Adds one customer through APP007's panel, which must already be open. Cb2 starts an entry,
    ''' then name, salesperson and opening amount are set, and Cb6 saves it.
    ''' </summary>
    Private Shared Sub Customer(s As Session, name As String, ywy As String, amount As Double)
        s.Click("Main", "APP007Cb2")
        s.SetValue("Main", "APP007TextBox1", name, "APP007ComboBox1", ywy, "APP007NumericComboBox1", amount)
        s.Click("Main", "APP007Cb6")
    End Sub

    ''' <summary>
    ''' Enters one receipt on APP024, which must already be open. The account defaults to 现金, and a
    ''' Nothing site books the receipt under 业务员回款, as ReceiptsWithAndWithoutSite checks.
    ''' </summary>
    Private Shared Sub Receipt(s As Session, ywy As String, site As String, amount As Double, Optional account As String = "现金")
        s.Click("Main", "APP024Cb2")
        s.SetValue("Main", "APP024DateTimePicker1", #2026-03-01#, "APP024ComboBox1", account, "APP024ComboBox2", ywy, "APP024ComboBox3", site, "APP024NumericComboBox1", amount)
        s.Click("Main", "APP024Cb6")
    End Sub

    ''' <summary>Slip S1 for 张三/工地A: 2 × 水泥 at 50, saved (Cb9) and selected.</summary>
    Private Shared Sub Slip(s As Session)
        ' Seeds a stock of 10 straight into the database, so that posting the slip's 2 units can
        ' be checked as 10 − 2 = 8.
        s.Query("insert into 产品表 (产品名称,规格型号,产品类别,计量单位,当前库存) values ('水泥','P42','产成品','吨',10)")
        s.Form("Main").OpenPage("APP009")
        s.Click("Main", "APP009Cb2")
        s.SetValue("Main", "APP009DateTimePicker210", #2026-03-01#, "APP009TextBox210", "S1", "APP009ComboBox210", "张三", "APP009ComboBox211", "工地A", "APP009ComboBox212", "一厂")
        ' Cb7 adds a detail line and makes it current; the line is filled through its row, with 金额
        ' set by hand to 2 × 50 = 100.
        s.Click("Main", "APP009Cb7")
        Dim line As Foxtable.Row = s.Grid("APP009Table2").Current
        line("品名") = "水泥" : line("规格") = "P42" : line("数量") = 2 : line("单价") = 50 : line("金额") = 100
        ' After Cb9 saves and Cb6 is clicked, position 0 selects S1 in APP009Table1 and Cb3 opens
        ' it, so callers can post or inspect it.
        s.Click("Main", "APP009Cb9", "APP009Cb6")
        s.Grid("APP009Table1").Source.Position = 0
        s.Click("Main", "APP009Cb3")
    End Sub

    <Fact>
    Public Sub CustomersAddEditTreeExportPrint()
        Session.Run(Sub(s)
            s.Login()
            s.Form("Main").OpenPage("APP007")
            ' The tree already has its root 全部客户 before any customer exists.
            Assert.Equal("全部客户", CType(s.Control("Main", "APP007TreeView1"), TreeView).Nodes(0).Text)
            ' Cb5 brings up Jcsj11, where 张三 is added before any customer names him.
            s.Click("Main", "APP007Cb5")
            s.SetValue("Jcsj11", "TextBox1", "张三")
            s.Click("Jcsj11", "Button1")
            Customer(s, "工地A", "张三", 1000)
            Customer(s, "工地B", "张三", 500)
            Customer(s, "工地C", "李四", 0)
            ' One-level balances run on per salesperson: 工地A opens at 1000, then 工地B adds 500,
            ' giving 1000 and 1500.
            Assert.Equal({1000.0, 1500.0}, s.Query("select 一级结余 from 应收应付 where 一级单位 = '张三'").Rows.Cast(Of Data.DataRow).Select(Function(r) CDbl(r(0))))
            s.Click("Main", "APP007Cb1")
            Dim t = s.Grid("APP007Table1")
            ' Position 1 is 工地B. Cb8 loads it into the panel and disables Cb1 while editing, and
            ' Cb6 writes the new address back to 客户表.
            t.Source.Position = 1
            s.Click("Main", "APP007Cb8")
            Assert.Equal("工地B", s.Control("Main", "APP007TextBox1").Value)
            Assert.False(CType(s.Control("Main", "APP007Cb1"), Button).Enabled)
            s.SetValue("Main", "APP007TextBox2", "北路1号")
            s.Click("Main", "APP007Cb6")
            Assert.Equal("北路1号", s.Scalar("select 客户地址 from 客户表 where 客户名称 = '工地B'"))
            Dim tree As TreeView = s.Control("Main", "APP007TreeView1")
            ' Only 张三 appears under the root. Selecting him filters the grid to his two sites, and
            ' selecting the root shows all three customers again.
            Assert.Equal({"张三"}, tree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            tree.SelectedNode = tree.Nodes(0).Nodes(0)
            Assert.Equal(2, t.Rows.Count)
            tree.SelectedNode = tree.Nodes(0)
            Assert.Equal(3, t.Rows.Count)
            s.Click("Main", "APP007Cb3")
            ' The export lists the header and then one row per customer; cells never written are
            ' absent from the joined string, which is why 工地A has no address field.
            Assert.Equal("客户名称|客户类型|客户地址|业务员|老板|电话|手机|期初金额|启用|备注|1|工地A|1|张三|1000|False|2|工地B|1|北路1号|张三|500|False|3|工地C|1|李四|0|False", s.Sheet("客户资料.xls"))
            s.Click("Main", "APP007Cb4")
            ' Cb4 opens a print preview, whose text Session records; it must contain the edited
            ' address.
            Assert.Contains("北路1号", s.Messages.Last())
        End Sub)
    End Sub

    <Fact>
    Public Sub SalesSlipSaveRefusals()
        Session.Run(Sub(s)
            s.Login()
            s.Form("Main").OpenPage("APP009")
            s.Click("Main", "APP009Cb2")
            ' Each pass clicks save before setting the next field, so the refusals arrive in field
            ' order: date, number, salesperson, site, plant.
            Dim boxes = {"DateTimePicker210", "TextBox210", "ComboBox210", "ComboBox211", "ComboBox212"}
            Dim values() As Object = {#2026-03-01#, "S1", "张三", "工地A", "一厂"}
            For i = 0 To 4
                s.Click("Main", "APP009Cb9")
                s.SetValue("Main", "APP009" & boxes(i), values(i))
            Next
            ' With the header complete, saving without lines, then adding an empty line and saving
            ' again, gives the last two refusals.
            s.Click("Main", "APP009Cb9", "APP009Cb7", "APP009Cb9")
            Assert.Equal({"请填写销售单日期!", "请填写销售单编号!", "请填写业务员!", "请填写工地名称!", "请填写分厂!", "无效单据,请填写单据明细!", "请检查品名或数量是否有未填写情况!"}, s.Messages)
            s.Grid("APP009Table2").Current("品名") = "水泥"
            s.Grid("APP009Table2").Current("数量") = 1
            ' A line with only 品名 and 数量 is enough to save; the header is stored with 单据类型 '3'.
            s.Click("Main", "APP009Cb9")
            Assert.Equal(1L, s.Scalar("select count(*) from 单据主表 where 单据编号 = 'S1' and 单据类型 = '3'"))
            ' The header is refilled with the same number S1, so the next save is refused as a
            ' duplicate.
            For i = 0 To 4
                s.SetValue("Main", "APP009" & boxes(i), values(i))
            Next
            s.Click("Main", "APP009Cb9")
            Assert.Equal("销售单编号重复,请仔细核对!", s.Messages.Last())
        End Sub)
    End Sub

    <Fact>
    Public Sub SalesSlipPostLowersStockWritesReceivableRefusesDelete()
        Session.Run(Sub(s)
            s.Login()
            s.Form("Main").OpenPage("APP007")
            Customer(s, "工地A", "张三", 1000)
            ' With no slip left in the editor, 增行 adds no line.
            s.Form("Main").OpenPage("APP009")
            ' Yes answers the confirmation Cb11 raises, so the new empty slip is deleted and Cb7
            ' then has no slip to add a line to.
            s.Reply = DialogResult.Yes
            s.Click("Main", "APP009Cb2", "APP009Cb11")
            s.SetValue("Main", "APP009DateTimePicker210", #2026-03-01#, "APP009TextBox210", "S0", "APP009ComboBox210", "张三", "APP009ComboBox211", "工地A", "APP009ComboBox212", "一厂")
            s.Click("Main", "APP009Cb7")
            Assert.Null(s.Grid("APP009Table2").Current)
            s.Click("Main", "APP009Cb6")
            Slip(s)
            ' A line whose product is not in 产品表 changes no stock.
            s.Click("Main", "APP009Cb7")
            ' 砂石 has no row in 产品表. After the post, only 水泥's stock drops, 10 − 2 = 8.
            s.Grid("APP009Table2").Current("品名") = "砂石" : s.Grid("APP009Table2").Current("数量") = 1
            s.Click("Main", "APP009Cb9", "APP009Cb6")
            s.Grid("APP009Table1").Source.Position = 0
            s.Click("Main", "APP009Cb3", "APP009Cb10")
            Assert.Equal("记账完毕!", s.Messages.Last())
            Assert.Equal(8.0, s.Scalar("select 当前库存 from 产品表"))
            ' The customer's opening 1000 plus the slip's 2 × 50 = 100 credit gives 1100 for both
            ' 结余 and 一级结余.
            Dim r = s.Query("select 期初, 贷方, 结余, 一级结余 from 应收应付 where 科目 = '销售应收'").Rows(0)
            Assert.Equal({1000.0, 100.0, 1100.0, 1100.0}, r.ItemArray.Select(Function(v) CDbl(v)))
            ' Once the slip is posted, Cb11 refuses to delete it.
            s.Click("Main", "APP009Cb11")
            Assert.Equal("单据已记账,无法删除!", s.Messages.Last())
            ' Cb4's export names 销售单据.xls in the captured console output, and Cb5's preview lists
            ' S1.
            s.Click("Main", "APP009Cb6", "APP009Cb4")
            Assert.Contains("销售单据.xls", s.Output.ToString())
            s.Click("Main", "APP009Cb5")
            Assert.Contains("S1", s.Messages.Last())
        End Sub)
    End Sub

    <Fact>
    Public Sub PickListsAndProductDropDown()
        Session.Run(Sub(s)
            s.Login()
            ' Adds plant 一厂 in Jcsj2 and salesperson 张三 in Jcsj11, so the drop-downs checked below
            ' have entries.
            For Each f In {"Jcsj2", "Jcsj11"}
                s.Form(f).Show()
                s.SetValue(f, "TextBox1", If(f = "Jcsj2", "一厂", "张三"))
                s.Click(f, "Button1")
            Next
            s.Form("Main").OpenPage("APP007")
            Customer(s, "工地A", "张三", 1000)
            Slip(s)
            ' Only one product exists, so the list shows 水泥P42, and picking row 0 fills 品名, 规格 and
            ' 单位 from it.
            Assert.Equal("水泥P42", s.PickProduct("APP009Table2", "Jcsj13", 0))
            Assert.Equal("水泥|P42|吨", String.Join("|", {"品名", "规格", "单位"}.Select(Function(c) s.Grid("APP009Table2").Current(c))))
            Dim lists As New List(Of String)
            ' Each entry is form.control. For Cx_xs, ComboBox4 is set to 水泥 first, so ComboBox5
            ' lists only that product's spec, P42.
            For Each box In "Cx_xsd.ComboBox1 Cx_xsd.ComboBox2 Cx_xsd.ComboBox3 Cx_ys.ComboBox2 Cx_ys.ComboBox3 Cx_xs.ComboBox1 Cx_xs.ComboBox2 Cx_xs.ComboBox3 Cx_xs.ComboBox4 Cx_xs.ComboBox5".Split(" "c)
                Dim n() As String = box.Split("."c)
                s.Form(n(0)).Show()
                If n(0) = "Cx_xs" Then s.SetValue(n(0), "ComboBox4", "水泥")
                ' Focus followed by DoEvents lets the box build its ComboList before it is read.
                CType(s.Control(n(0), n(1)), Control).Focus()
                Application.DoEvents()
                lists.Add(s.Control(n(0), n(1)).ComboList)
            Next
            Assert.Equal({"一厂", "张三", "工地A", "张三", "工地A", "一厂", "张三", "工地A", "水泥", "P42"}, lists)
        End Sub)
    End Sub

    <Fact>
    Public Sub CxXsdTotalsTheSlipsLinesAndOpensAChosenSlip()
        Session.Run(Sub(s)
            s.Login()
            s.Form("Main").OpenPage("APP009")
            s.Click("Main", "APP009Cb2")
            ' Each array holds a slip number followed by qty:amount lines: S1 has 5 units for
            ' 1550, and S2 has 3 for 3000 and 2 for 1600.
            For Each doc In {({"S1", "5:1550"}), ({"S2", "3:3000", "2:1600"})}
                s.SetValue("Main", "APP009DateTimePicker210", #2026-03-01#, "APP009TextBox210", doc(0), "APP009ComboBox210", "张三", "APP009ComboBox211", "工地A", "APP009ComboBox212", "一厂")
                For Each l In doc.Skip(1)
                    s.Click("Main", "APP009Cb7")
                    s.Grid("APP009Table2").Current("品名") = "水泥"
                    s.Grid("APP009Table2").Current("数量") = CDbl(l.Split(":"c)(0)) : s.Grid("APP009Table2").Current("金额") = CDbl(l.Split(":"c)(1))
                Next
                s.Click("Main", "APP009Cb9")
            Next
            ' Cb1 opens Cx_xsd. Its query for 张三 with RadioButton2 checked returns both slips.
            s.Click("Main", "APP009Cb6", "APP009Cb1")
            s.SetValue("Cx_xsd", "ComboBox2", "张三")
            CType(s.Control("Cx_xsd", "RadioButton2"), RadioButton).Checked = True
            s.Click("Cx_xsd", "Button1")
            Dim t = s.Grid("APP009Table1")
            Assert.Equal(2, t.Rows.Count)
            ' The total row sums both slips: 5 + 3 + 2 = 10 units and 1550 + 3000 + 1600 = 6150.
            Assert.Equal("总计|10|6150", String.Join("|", {"单据编号", "总数量", "总金额"}.Select(Function(c) Shown(s, "APP009Table1")(0)(c))))
            ' With the total at list item 0 and S1 at item 1, position 2 is S2; Cb3 loads it with
            ' its two lines.
            t.Source.Position = 2
            s.Click("Main", "APP009Cb3")
            Assert.Equal("S2", s.Control("Main", "APP009TextBox210").Value)
            Assert.Equal(2, s.Grid("APP009Table2").Rows.Count)
            ' Button2 clears the query form's fields.
            s.Click("Cx_xsd", "Button2")
            Assert.Null(s.Control("Cx_xsd", "ComboBox2").Value)
        End Sub)
    End Sub

    <Fact>
    Public Sub ReceiptsWithAndWithoutSite()
        Session.Run(Sub(s)
            s.Login()
            ' The account starts at 0 and the fund table at 200, so the balances checked below are
            ' these plus the receipts.
            s.Query("insert into 账户表 (账户名称,初始余额,当前余额) values ('现金',0,0)")
            s.Query("insert into 资金表 (账户,结余) values ('现金',200)")
            s.Form("Main").OpenPage("APP007")
            Customer(s, "工地A", "张三", 1000)
            s.Form("Main").OpenPage("APP024")
            ' Saving a new receipt that has no date is refused.
            s.Click("Main", "APP024Cb2", "APP024Cb6")
            Assert.Equal("请填写收款日期!", s.Messages.Last())
            Receipt(s, "张三", "工地A", 300)
            Receipt(s, "张三", Nothing, 100)
            Assert.Equal(400.0, s.Scalar("select 当前余额 from 账户表"))
            ' The 工地A receipt takes 1000 down by 300 to 700 on both levels. The receipt without a
            ' site lands under 业务员回款 and takes the salesperson's level from 700 to 600.
            Dim rows = s.Query("select 二级单位, 期初, 借方, 结余, 一级期初, 一级结余 from 应收应付 where 科目 = '销售收款' order by _Identify").Rows
            Assert.Equal({"工地A", "1000", "300", "700", "1000", "700"}, rows(0).ItemArray.Select(Function(v) v.ToString()))
            Assert.Equal({"业务员回款", "", "100", "", "700", "600"}, rows(1).ItemArray.Select(Function(v) v.ToString()))
            ' 资金表 runs on from 200: 200 + 300 = 500, then 500 + 100 = 600.
            Assert.Equal({500.0, 600.0}, s.Query("select 结余 from 资金表 where 科目 = '销售回款'").Rows.Cast(Of Data.DataRow).Select(Function(r) CDbl(r(0))))
            s.SetValue("Main", "APP024Combobox110", "现金")
            s.Click("Main", "APP024Cb1", "APP024Cb5")
            ' After Cb1 with account 现金 and then Cb5, item 0 is the total, 300 + 100 = 400.
            Assert.Equal(400.0, Shown(s, "APP024Table1")(0)("金额"))
            s.Click("Main", "APP024Cb3")
            ' The export puts the total row first, then the 100 receipt, then the 300 one; blank
            ' cells are absent from the string.
            Assert.Equal("日期|单据类型|账户|一级单位|二级单位|金额|备注|1|总计|400|2|03/01/2026|3|现金|张三|100|3|03/01/2026|3|现金|张三|工地A|300", s.Sheet("收款单据.xls"))
            s.Click("Main", "APP024Cb4")
            Assert.Contains("300", s.Messages.Last())
            ' An account with no row in 账户表: the receipt is written, no balance changes.
            Receipt(s, "张三", Nothing, 50, "银行")
            ' Three receipts are now stored, and the 现金 balance is still 400.
            Assert.Equal("3|400", s.Scalar("select count(*) || '|' || (select cast(当前余额 as int) from 账户表) from 收付款"))
        End Sub)
    End Sub

    <Fact>
    Public Sub ReceivablesPerSalespersonAndLines()
        Session.Run(Sub(s)
            s.Login()
            s.Form("Main").OpenPage("APP007")
            Customer(s, "工地A", "张三", 1000)
            Customer(s, "工地B", "李四", 300)
            s.Form("Main").OpenPage("APP025")
            s.Click("Main", "APP025Cb1")
            s.Click("Cx_ys", "Button1")
            Dim t = s.Grid("APP025Table1")
            ' The totals row sums both customers' opening amounts: 1000 + 300 = 1300.
            Assert.Equal({"总计", "1300"}, Shown(s, "APP025Table1")(0).Row.ItemArray.Select(Function(v) v.ToString()))
            s.SetValue("Cx_ys", "ComboBox2", "张三")
            ' Button2 with salesperson 张三 leaves only his single site.
            s.Click("Cx_ys", "Button2")
            Assert.Equal("工地A", t.Rows.Single()("工地名称"))
            s.Click("Main", "APP025Cb2")
            Assert.Contains("应收账款.xls", s.Output.ToString())
            s.Click("Main", "APP025Cb3")
            Assert.Contains("工地A", s.Messages.Last())
            ' Button3 clears the salesperson box.
            s.Click("Cx_ys", "Button3")
            Assert.Null(s.Control("Cx_ys", "ComboBox2").Value)
        End Sub)
    End Sub

    <Fact>
    Public Sub SalesLedgerLinesAndGrouped()
        Session.Run(Sub(s)
            s.Login()
            ' Slip is used here without any customer being added.
            Slip(s)
            s.Form("Main").OpenPage("APP026")
            s.Click("Main", "APP026Cb2")
            s.SetValue("Cx_xs", "ComboBox1", "一厂")
            ' Cb2 opens Cx_xs, and filtering by plant 一厂 lists S1's one line.
            s.Click("Cx_xs", "Button1")
            Dim t = s.Grid("APP026Table1")
            Assert.Equal("工地A", t.Rows.Single()("工地名称"))
            s.Click("Main", "APP026Cb1")
            Assert.Contains("销售明细账.xls", s.Output.ToString())
            s.Click("Main", "APP026Cb3")
            Assert.Contains("水泥", s.Messages.Last())
            s.Click("Cx_xs", "Button2")
            ' Button2's grouped view shows 水泥 with S1's quantity of 2.
            Assert.Equal(2.0, CDbl(t.Rows(0)("数量")))
            s.Click("Cx_xs", "Button3")
            Assert.Null(s.Control("Cx_xs", "ComboBox1").Value)
        End Sub)
    End Sub
End Class
