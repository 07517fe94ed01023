''' <summary>The to-do list and purchasing: suppliers, orders, payments, payables, purchase ledger.</summary>
Public Class PurchasingTests
    ''' <summary>
    ''' Cb2 starts a new supplier and Cb6 saves it; SetValue takes several name-and-value pairs at
    ''' once here. The opening amount becomes the supplier's opening payable.
    ''' </summary>
    Private Shared Sub Supplier(ByVal s As Session, ByVal name As String, ByVal opening As Double)
        s.Form("Main").OpenPage("APP004")
        s.Click("Main", "APP004Cb2")
        s.SetValue("Main", "APP004TextBox1", name, "APP004NumericComboBox1", opening)
        s.Click("Main", "APP004Cb6")
    End Sub

    ''' <summary>Order CG1 of 钢厂 for 一厂 with lines of 钢板 (2 × 100) and 钢管 (3 × 50), picked from Jcsj12.</summary>
    Private Shared Sub Order(ByVal s As Session)
        ' Stocks start at 5 and 0 so that posting the order's quantities of 2 and 3 can be checked
        ' as 7 and 3.
        s.Query("insert into 产品表 (产品名称,规格型号,产品类别,计量单位,当前库存) values ('钢板','A1','原材料','张',5),('钢管','B2','原材料','根',0)")
        s.Form("Main").OpenPage("APP005")
        s.Click("Main", "APP005Cb2")
        s.SetValue("Main", "APP005DateTimePicker210", Date.Today, "APP005TextBox210", "CG1", "APP005ComboBox210", "钢厂", "APP005ComboBox211", "一厂")
        Dim t2 = s.Grid("APP005Table2")
        For i As Integer = 0 To 1
            s.Click("Main", "APP005Cb7")
            ' Each Cb7 adds an empty line, and PickProduct then fills it from row i of Jcsj12.
            s.PickProduct("APP005Table2", "Jcsj12", i)
            ' Quantity, price and amount are all set by hand: 2 × 100 = 200 and 3 × 50 = 150, or
            ' 350 in all.
            t2.Current("数量") = {2, 3}(i) : t2.Current("单价") = {100, 50}(i) : t2.Current("金额") = {200, 150}(i)
        Next
        ' The picked line carries the product's name, spec and unit from 产品表.
        Assert.Equal("钢管|B2|根", t2.Current("品名") & "|" & t2.Current("规格") & "|" & t2.Current("单位"))
    End Sub

    <Fact>
    Public Sub ToDoListAddsFiltersDeletesSavesExportsAndColours()
        Session.Run(Sub(s)
            s.Login()
            s.Form("Main").OpenPage("APP001")
            Dim t = s.Grid("APP001Table1")
            For i As Integer = 1 To 3
                ' Each Cb2 adds a row dated today.
                s.Click("Main", "APP001Cb2")
                t.Current("事项") = "事" & i
            Next
            Assert.True(t.Rows.All(Function(r) CDate(r("日期")) = Date.Today))
            t.Rows(0)("已完成") = True
            t.Rows(1)("日期") = Date.Today.AddDays(1)
            Dim g As DataGridView = s.Control("Main", "APP001Table1")
            ' Column 0 of each row is formatted in turn: completed 事1 is grey, 事2 dated tomorrow
            ' is blue, and 事3, due today and not done, is red.
            For i As Integer = 0 To 2
                Dim e As New DataGridViewCellFormattingEventArgs(0, i, Nothing, GetType(String), New DataGridViewCellStyle)
                Session.Raise(g, "OnCellFormatting", e)
                Assert.Equal({"Gray", "Blue", "Red"}(i), e.CellStyle.ForeColor.Name)
            Next
            ' Cb4 saves all three rows.
            s.Click("Main", "APP001Cb4")
            Assert.Equal(3L, s.Scalar("select count(*) from 日程表"))
            s.SetValue("Main", "APP001DateTimePicker1", Date.Today.AddDays(1))
            ' A date filter of tomorrow keeps only 事2.
            s.Click("Main", "APP001Cb1")
            Assert.Equal("事2", t.Rows.Single()("事项"))
            ' Cb3 deletes that current row. Clearing the filter, querying and saving then leave
            ' two rows in the table.
            s.Click("Main", "APP001Cb3")
            s.SetValue("Main", "APP001DateTimePicker1", Nothing)
            s.Click("Main", "APP001Cb1", "APP001Cb4")
            Assert.Equal(2L, s.Scalar("select count(*) from 日程表"))
            s.Click("Main", "APP001Cb5")
            Dim d As String = Date.Today.ToString("MM/dd/yyyy")
            ' The export writes a header row and then the two remaining items, 事3 before 事1, with
            ' dates in MM/dd/yyyy form.
            Assert.Equal("_Identify|日期|事项|已完成|备注|1|3|" & d & "|事3|False|2|1|" & d & "|事1|True", s.Sheet("待办事项.xls"))
            Assert.Contains("open: " & s.Folder & "Reports\待办事项.xls", s.Output.ToString())
                End Sub)
    End Sub

    <Fact>
    Public Sub SupplierIsAddedWithOpeningPayableEditedExportedAndPrinted()
        Session.Run(Sub(s)
            s.Login()
            Supplier(s, "钢厂", 5000)
            ' A supplier is saved with 客户类型 2. Saving also writes an opening 应收应付 row, 期初应付, whose
            ' 结余 is the 5000 opening.
            Assert.Equal("2|5000|5000|期初应付", String.Join("|", s.Query("select 客户类型, 期初金额, (select 结余 from 应收应付), (select 科目 from 应收应付) from 客户表 where 客户名称 = '钢厂'").Rows(0).ItemArray))
            Assert.True(CType(s.Control("Main", "APP004SplitContainer1"), SplitContainer).Panel1Collapsed)
            s.SetValue("Main", "APP004TextBox110", "钢")
            ' Querying with 钢 and then clicking Cb5 loads the found supplier into the panel and
            ' disables the query button while editing.
            s.Click("Main", "APP004Cb1", "APP004Cb5")
            Assert.Equal("钢厂", s.Control("Main", "APP004TextBox1").Value)
            Assert.False(s.Control("Main", "APP004Cb1").Enabled)
            s.SetValue("Main", "APP004TextBox3", "张三")
            ' Saving the edit updates the existing row instead of adding one.
            s.Click("Main", "APP004Cb6")
            Assert.Equal("张三", s.Scalar("select 老板 from 客户表 where 客户名称 = '钢厂'"))
            ' 新增 after 修改: the panel no longer writes into the row it showed.
            Supplier(s, "丙供应商", 0)
            Assert.Equal("钢厂:张三|丙供应商:", String.Join("|", s.Query("select 客户名称 || ':' || ifnull(老板, '') from 客户表").Rows.Cast(Of System.Data.DataRow).Select(Function(r) r(0))))
            s.Click("Main", "APP004Cb3")
            Assert.Contains("张三", s.Sheet("供应商资料.xls"))
            s.Click("Main", "APP004Cb4")
            ' The print lists the suppliers and counts both of them.
            Assert.Matches("供应商列表[\s\S]*钢厂[\s\S]*2家供应商", s.Messages.Last())
                End Sub)
    End Sub

    <Fact>
    Public Sub PurchaseOrderPickedSavedPostedAndNotDeletable()
        Session.Run(Sub(s)
            s.Login()
            Order(s)
            ' A line whose product is not in 产品表 changes no stock.
            s.Click("Main", "APP005Cb7")
            s.Grid("APP005Table2").Current("品名") = "铁丝" : s.Grid("APP005Table2").Current("数量") = 1
            ' Posting before saving is refused, and nothing is written.
            s.Click("Main", "APP005Cb10")
            Assert.Equal("单据未保存,请先保存单据!", s.Messages.Last())
            Assert.Equal(0L, s.Scalar("select count(*) from 单据主表"))
            s.Click("Main", "APP005Cb9")
            ' Saving writes all three lines, including 铁丝, under type 2.
            Assert.Equal(3L, s.Scalar("select count(*) from 单据子表 where 单据编号 = 'CG1' and 单据类型 = '2'"))
            s.Click("Main", "APP005Cb6")
            s.SetValue("Main", "APP005TextBox110", "钢厂")
            ' The opened order saves again under its own number.
            s.Click("Main", "APP005Cb1", "APP005Cb3", "APP005Cb9", "APP005Cb6", "APP005Cb1", "APP005Cb3", "APP005Cb10")
            ' The only messages are the earlier refusal and the posting notice, so the repeat save
            ' raised no duplicate-number refusal.
            Assert.Equal({"单据未保存,请先保存单据!", "记账完毕!"}, s.Messages)
            ' Stock becomes 5 + 2 = 7 for 钢板 and 0 + 3 = 3 for 钢管.
            Assert.Equal("7|3", String.Join("|", s.Query("select 当前库存 from 产品表 order by _Identify").Rows.Cast(Of System.Data.DataRow).Select(Function(r) r(0))))
            Assert.True(CBool(s.Scalar("select 记账标志 from 单据主表 where 单据编号 = 'CG1'")))
            s.Click("Main", "APP005Cb11")
            ' A posted order cannot be deleted.
            Assert.Equal("单据已记账,无法删除!", s.Messages.Last())
            s.Click("Main", "APP005Cb6", "APP005Cb4")
            Assert.Contains("CG1", s.Sheet("采购单据.xls"))
            s.Click("Main", "APP005Cb5")
            ' The print ends with the count of orders.
            Assert.Matches("采购单列表[\s\S]*CG1[\s\S]*1张采购单", s.Messages.Last())
                End Sub)
    End Sub

    <Fact>
    Public Sub UnpostedOrderIsDeletedWithItsLines()
        Session.Run(Sub(s)
            s.Login()
            Order(s)
            s.Click("Main", "APP005Cb9")
            ' A second order is written straight to the tables to check that deleting CG1 touches
            ' only CG1's rows.
            s.Query("insert into 单据主表 (单据编号, 单据类型) values ('CG2', '2'); insert into 单据子表 (单据编号, 单据类型, 品名) values ('CG2', '2', '钢板')")
            s.Click("Main", "APP005Cb6", "APP005Cb1")
            Dim t1 = s.Grid("APP005Table1")
            ' The grid is moved onto CG1 before Cb3 opens it.
            t1.Source.Position = t1.Rows.FindIndex(Function(r) r("单据编号") = "CG1")
            s.Click("Main", "APP005Cb3")
            ' Yes answers the confirmation that Cb11 asks for.
            s.Reply = DialogResult.Yes
            s.Click("Main", "APP005Cb11")
            Assert.Equal("您确定要删除这条单据吗?", s.Messages.Last())
            ' CG1's header and all its lines are gone, while CG2 and its line remain.
            Assert.Equal("CG2|CG2:钢板", s.Scalar("select (select group_concat(单据编号) from 单据主表) || '|' || (select group_concat(单据编号 || ':' || 品名) from 单据子表)"))
            ' With no order left in the editor, 增行 adds no line.
            s.Click("Main", "APP005Cb11")
            s.SetValue("Main", "APP005DateTimePicker210", Date.Today, "APP005TextBox210", "CG3", "APP005ComboBox210", "钢厂", "APP005ComboBox211", "一厂")
            s.Click("Main", "APP005Cb7")
            Assert.Equal(0, s.Grid("APP005Table2").Rows.Count)
                End Sub)
    End Sub

    <Fact>
    Public Sub OrderSaveRefusesEachMissingOrWrongEntry()
        Session.Run(Sub(s)
            s.Login()
            Order(s)
            Dim t2 = s.Grid("APP005Table2")
            ' Each header field is blanked in turn, saved and restored, so every save hits exactly
            ' one refusal, in field order.
            For Each c In {"APP005DateTimePicker210", "APP005TextBox210", "APP005ComboBox210", "APP005ComboBox211"}
                Dim v = s.Control("Main", c).Value
                s.SetValue("Main", c, Nothing)
                s.Click("Main", "APP005Cb9")
                s.SetValue("Main", c, v)
            Next
            ' A line with no quantity is refused.
            t2.Current("数量") = DBNull.Value
            s.Click("Main", "APP005Cb9")
            t2.Current("数量") = 3
            ' With no lines at all, the order is refused as empty.
            t2.DataTable.DataRows.Clear(True)
            s.Click("Main", "APP005Cb9")
            ' A number already in 单据主表 is refused as a duplicate.
            s.Query("insert into 单据主表 (单据编号, 单据类型) values ('CG1', '2')")
            s.Click("Main", "APP005Cb9")
            Assert.Equal({"请填写采购单日期!", "请填写采购单编号!", "请填写供应商名称!", "请填写所属分厂!", "请检查品名或数量是否有未填写情况!", "无效单据,请填写单据明细!", "采购单编号重复,请仔细核对!"}, s.Messages)
            ' None of the refused saves wrote a line.
            Assert.Equal(0L, s.Scalar("select count(*) from 单据子表"))
                End Sub)
    End Sub

    <Fact>
    Public Sub PaymentLowersAccountAndWritesBothLedgers()
        Session.Run(Sub(s)
            s.Login()
            Supplier(s, "钢厂", 5000)
            ' The 资金表 row gives the account a prior balance of 3000.
            s.Query("insert into 账户表 (账户名称, 当前余额) values ('现金', 3000); insert into 资金表 (账户, 结余) values ('现金', 3000)")
            s.Form("Main").OpenPage("APP006")
            s.Click("Main", "APP006Cb2")
            Assert.False(CType(s.Control("Main", "APP006SplitContainer1"), SplitContainer).Panel1Collapsed)
            s.SetValue("Main", "APP006DateTimePicker1", Date.Today, "APP006ComboBox1", "现金", "APP006ComboBox2", "钢厂", "APP006NumericComboBox1", 1200)
            s.Click("Main", "APP006Cb6")
            ' 3000 - 1200 = 1800.
            Assert.Equal(1800.0, s.Scalar("select 当前余额 from 账户表"))
            ' The newest payable row goes from the 5000 opening, with a 借方 of 1200, to a balance
            ' of 3800.
            Assert.Equal("5000|1200|3800", String.Join("|", s.Query("select 期初,借方,结余 from 应收应付 order by _Identify desc").Rows(0).ItemArray))
            ' The newest cash row records 1200 paid out, a balance of 1800 and 单据类别 2.
            Assert.Equal("1200|1800|2", String.Join("|", s.Query("select 支出,结余,单据类别 from 资金表 order by _Identify desc").Rows(0).ItemArray))
            s.SetValue("Main", "APP006Combobox110", "现金")
            s.Click("Main", "APP006Cb1", "APP006Cb5")
            Dim g As DataGridView = s.Control("Main", "APP006Table1")
            ' Cb5 after a query by account puts a total row first.
            Assert.Equal("总计", g.Rows(0).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible).FormattedValue)
            ' A query after the total row, its last row chosen: by account, then by supplier.
            Dim last = Sub() g.CurrentCell = g.Rows(g.RowCount - 1).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
            ' Each repeat of the query and total starts with the grid's last row current.
            last()
            s.Click("Main", "APP006Cb1", "APP006Cb5")
            last()
            ' Clearing the account and filtering on 钢 finds the one payment by its supplier.
            s.SetValue("Main", "APP006Combobox110", Nothing) : s.SetValue("Main", "APP006TextBox110", "钢")
            s.Click("Main", "APP006Cb1")
            Assert.Equal("钢厂", s.Grid("APP006Table1").Rows.Single()("一级单位"))
            s.Click("Main", "APP006Cb3")
            Assert.Contains("1200", s.Sheet("付款单据.xls"))
            s.Click("Main", "APP006Cb4")
            Assert.Matches("付款单列表[\s\S]*钢厂[\s\S]*1笔付款业务", s.Messages.Last())
            ' An account with no row in 账户表: the payment is written, no balance changes.
            s.Click("Main", "APP006Cb2")
            s.SetValue("Main", "APP006DateTimePicker1", Date.Today, "APP006ComboBox1", "银行", "APP006ComboBox2", "钢厂", "APP006NumericComboBox1", 100)
            s.Click("Main", "APP006Cb6")
            ' Two payments are stored, and the balance stays at 1800.
            Assert.Equal("2|1800", s.Scalar("select count(*) || '|' || (select cast(当前余额 as int) from 账户表) from 收付款"))
                End Sub)
    End Sub

    <Fact>
    Public Sub PayablesShowSupplierLines()
        Session.Run(Sub(s)
            s.Login()
            Supplier(s, "钢厂", 5000)
            Supplier(s, "铁厂", 700)
            s.Form("Main").OpenPage("APP023")
            ' A start date of yesterday takes in both suppliers' opening rows.
            s.SetValue("Main", "APP023DateTimePicker110", Date.Today.AddDays(-1))
            s.Click("Main", "APP023Cb1")
            Assert.Equal(2, s.Grid("APP023Table1").Rows.Count)
            s.SetValue("Main", "APP023Combobox110", "铁厂")
            s.Click("Main", "APP023Cb1")
            ' Filtering on 铁厂 shows its 700 opening as the remaining payable.
            Assert.Equal(700.0, CDbl(s.Grid("APP023Table1").Rows.Single()("结余应付")))
            s.Click("Main", "APP023Cb2")
            Assert.Contains("期初应付", s.Sheet("应付账款.xls"))
            s.Click("Main", "APP023Cb3")
            Assert.Matches("应付账款[\s\S]*铁厂[\s\S]*700", s.Messages.Last())
                End Sub)
    End Sub

    <Fact>
    Public Sub PurchaseLedgerPicksListsGroupsAndClears()
        Session.Run(Sub(s)
            s.Login()
            Supplier(s, "钢厂", 100)
            Order(s)
            s.Click("Main", "APP005Cb9")
            s.Form("Main").OpenPage("APP027")
            ' Cb2 opens the Cx_cg query form.
            s.Click("Main", "APP027Cb2")
            For i As Integer = 1 To 3
                ' Entering each box fills its ComboList: ComboBox2 lists suppliers and ComboBox3
                ' lists products.
                Session.Raise(s.Control("Cx_cg", "ComboBox" & i), "OnEnter", EventArgs.Empty)
            Next
            Assert.Equal("钢厂", s.Control("Cx_cg", "ComboBox2").ComboList)
            Assert.Equal("钢板|钢管", s.Control("Cx_cg", "ComboBox3").ComboList)
            s.SetValue("Cx_cg", "ComboBox3", "钢管")
            Session.Raise(s.Control("Cx_cg", "ComboBox4"), "OnEnter", EventArgs.Empty)
            ' The spec list follows the chosen product, so 钢管 gives only B2.
            Assert.Equal("B2", s.Control("Cx_cg", "ComboBox4").ComboList)
            s.SetValue("Cx_cg", "ComboBox3", Nothing, "ComboBox2", "钢厂")
            ' With the product cleared and the supplier set, Button1 lists both lines of CG1.
            s.Click("Cx_cg", "Button1")
            Dim t = s.Grid("APP027Table1")
            Assert.Equal({"钢板", "钢管"}, t.Rows.Select(Function(r) CStr(r("品名"))))
            s.Click("Cx_cg", "Button2")
            ' Button2 groups the lines, and the last row totals 200 + 150 = 350.
            Assert.Equal(350.0, CDbl(t.Rows.Last()("金额")))
            s.Click("Main", "APP027Cb1")
            Assert.Contains("钢管", s.Sheet("采购明细账.xls"))
            ' Button3 clears the query boxes.
            s.Click("Cx_cg", "Button3")
            Assert.Null(s.Control("Cx_cg", "ComboBox2").Value)
                End Sub)
    End Sub
End Class
