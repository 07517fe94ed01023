''' <summary>Accounts, cash ledger and its drop-down lists, profit, vehicles, freight and the Cx_yf query.</summary>
Public Class MoneyTests
    ''' <summary>
    ''' Sets each control named by the prefix plus a pair's first element to that pair's second
    ''' element, in order, and only then clicks the button, so the save sees every value. Controls
    ''' not named keep whatever an earlier call left in them, and several tests below rely on that.
    ''' An odd number of pair items makes pairs(i + 1) run past the array and throw.
    ''' </summary>
    Private Shared Sub Enter(ByVal s As Session, ByVal prefix As String, ByVal button As String, ByVal ParamArray pairs() As Object)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            s.SetValue("Main", prefix & pairs(i), pairs(i + 1))
        Next
        s.Click("Main", prefix & button)
    End Sub

    ''' <summary>
    ''' Adds one entry through a base-data form by showing it, typing into TextBox1 and clicking
    ''' Button1. The drop-down tests below read these entries back as list items.
    ''' </summary>
    Private Shared Sub AddItem(ByVal s As Session, ByVal form As String, ByVal value As String)
        s.Form(form).Show()
        s.SetValue(form, "TextBox1", value)
        s.Click(form, "Button1")
    End Sub

    ''' <summary>
    ''' Cb1 opens the new-account panel and Cb6 saves it. The amount becomes the account's 当前余额,
    ''' which the ledger tests start from; in the cash test, 1000 moves to 1150 by +200 and -50.
    ''' </summary>
    Private Shared Sub AddAccount(ByVal s As Session, ByVal name As String, ByVal amount As Double)
        s.Form("Main").OpenPage("APP010")
        s.Click("Main", "APP010Cb1")
        Enter(s, "APP010", "Cb6", "TextBox1", name, "NumericComboBox1", amount, "TextBox2", "账户")
    End Sub

    ''' <summary>
    ''' Clicking the box opens its DropForm, and clicking the list with an item selected writes that
    ''' item into the box. The form is returned so a caller can check it afterwards.
    ''' </summary>
    Private Shared Function Pick(ByVal s As Session, ByVal box As String, ByVal item As String) As Foxtable.WinForm.Form
        Session.Raise(s.Control("Main", box), "OnClick")
        Dim f As Foxtable.WinForm.Form = s.Control("Main", box).DropForm
        f.Controls("ListBox1").SelectedItem = item
        Session.Raise(f.Controls("ListBox1"), "OnClick")
        Return f
    End Function

    Private Shared Function Grid(ByVal s As Session, ByVal name As String) As DataGridView
        Return s.Control("Main", name)
    End Function

    ''' <summary>
    ''' Row is a zero-based index into the grid's rows, and col is a column name.
    ''' </summary>
    Private Shared Function Cell(ByVal s As Session, ByVal name As String, ByVal row As Integer, ByVal col As String) As Object
        Return Grid(s, name).Rows(row).Cells(col).Value
    End Function

    <Fact>
    Public Sub AccountSavedWithOpeningRow_ReloadExportPrint()
        Session.Run(Sub(s)
            s.Login()
            s.Form("Main").OpenPage("APP010")
            s.Click("Main", "APP010Cb1")
            ' Cb1 opens the entry panel and marks it with flag N before anything is saved.
            Assert.False(s.Control("Main", "APP010SplitContainer1").Panel1.Collapsed)
            Assert.Equal("N", s.Control("Main", "APP010flag").Value)
            s.Click("Main", "APP010Cb6")
            ' Saving with no name is refused with this one message, and nothing else reaches
            ' Messages.
            Assert.Equal({"请填写账户名称!"}, s.Messages)
            Enter(s, "APP010", "Cb6", "TextBox1", "现金", "NumericComboBox1", 0, "TextBox2", "出纳")
            ' A successful save collapses the panel again.
            Assert.True(s.Control("Main", "APP010SplitContainer1").Panel1.Collapsed)
            Dim r As DataRow = s.Query("select * from 资金表").Rows(0)
            ' The save also writes an opening row to 资金表. With an opening amount of 0, 期初 and 结余
            ' are both 0, and 单据类别 is "0", which the ledger test's filter later relies on to leave
            ' such rows out.
            Assert.Equal({"期初建账", "现金", "0", "0", "0"}, {r("科目"), r("账户"), r("期初"), r("结余"), r("单据类别")}.Select(Function(v) CStr(v)))
            ' A row written straight to the table, bypassing the form, appears only after Cb2
            ' reloads the grid, giving 2 rows.
            s.Query("insert into 账户表 (账户名称, 初始余额, 当前余额) values ('银行', 5, 5)")
            s.Click("Main", "APP010Cb2")
            Assert.Equal(2, Grid(s, "APP010Table1").Rows.Count)
            s.Click("Main", "APP010Cb3")
            ' Cb3 exports the grid to an .xls under Reports and then opens that file.
            Assert.Contains("open: " & s.Folder & "Reports\账户信息.xls", s.Output.ToString())
            s.Click("Main", "APP010Cb4")
            ' Cb4 prints as one text message holding a title, tab-separated rows and a count
            ' footer.
            Assert.Contains("账户列表", s.Messages.Last())
            Assert.Contains("1	现金	0	0	出纳", s.Messages.Last())
            Assert.Contains("当前合计:  2个结算账户.", s.Messages.Last())
        End Sub)
    End Sub

    <Fact>
    Public Sub DropDownListsFillAndPutTheItemIntoTheBox()
        Session.Run(Sub(s)
            s.Login()
            ' Items added through Jcsj8, Jcsj4 and Jcsj2 fill the lists of DropDownBox1, 2 and 3,
            ' as the final assertion shows. Jcsj4 gets two items so the test can check that the
            ' list keeps their order.
            AddItem(s, "Jcsj8", "利息") : AddItem(s, "Jcsj4", "房租") : AddItem(s, "Jcsj4", "电费") : AddItem(s, "Jcsj2", "一厂")
            s.Form("Main").OpenPage("APP011")
            s.Click("Main", "APP011Cb2")
            ' Cb2 starts a new entry first, and raising OnClick on DropDownBox2 then opens the
            ' Fylx form.
            Session.Raise(s.Control("Main", "APP011DropDownBox2"), "OnClick")
            Dim f As Foxtable.WinForm.Form = s.Form("Fylx")
            Assert.True(f.Opened)
            Assert.Equal({"房租", "电费"}, CType(f.Controls("ListBox1"), ListBox).Items.Cast(Of Object))
            f.Controls("ListBox1").SelectedItem = "电费"
            ' The list click both fills DropDownBox2 and closes Fylx.
            Session.Raise(f.Controls("ListBox1"), "OnClick")
            Assert.False(f.Opened)
            Pick(s, "APP011DropDownBox1", "利息")
            Pick(s, "APP011DropDownBox3", "一厂")
            Assert.Equal({"利息", "电费", "一厂"}, {1, 2, 3}.Select(Function(i) s.Control("Main", "APP011DropDownBox" & i).Value))
        End Sub)
    End Sub

    <Fact>
    Public Sub CashLedgerEntryMovesBalance_QueryExportPrintReset()
        Session.Run(Sub(s)
            s.Login()
            AddItem(s, "Jcsj8", "利息") : AddItem(s, "Jcsj4", "房租") : AddItem(s, "Jcsj2", "一厂")
            AddAccount(s, "现金", 1000)
            s.Form("Main").OpenPage("APP011")
            s.Click("Main", "APP011Cb1")
            ' With no account chosen, the query is refused.
            Assert.Equal("账户为必选项!", s.Messages.Last())
            s.Click("Main", "APP011Cb2")
            Enter(s, "APP011", "Cb6", "DateTimePicker1", Date.Today, "ComboBox1", "现金", "NumericComboBox1", 50)
            ' Amount, date and account alone are not enough; an income or expense type is
            ' required.
            Assert.Equal("请填写收入类型或费用类型!", s.Messages.Last())
            Pick(s, "APP011DropDownBox1", "利息")
            ' Date and account still hold the values set above, so only the amount has to be given
            ' again.
            Enter(s, "APP011", "Cb6", "NumericComboBox1", 200)
            s.Click("Main", "APP011Cb2")
            Pick(s, "APP011DropDownBox2", "房租") : Pick(s, "APP011DropDownBox3", "一厂")
            Enter(s, "APP011", "Cb6", "DateTimePicker1", Date.Today, "ComboBox1", "现金", "NumericComboBox1", 50, "TextBox1", "房东")
            ' 1000 opening plus 200 income minus 50 expense gives 1150.
            Assert.Equal(1150.0, s.Scalar("select 当前余额 from 账户表"))
            ' The text comparison > '0' leaves out the opening row with 单据类别 "0", keeping only the
            ' two entries.
            Dim t As DataTable = s.Query("select 科目, 分厂, 往来单位, 期初, 收入, 支出, 结余, 单据类别 from 资金表 where 单据类别 > '0' order by _Identify")
            ' Income row, 单据类别 4: 期初 is the account's 1000 and 收入 is 200, so 结余 is 1200. No branch
            ' or partner was given, so those fields join as empty.
            Assert.Equal("利息|||1000|200|0|1200|4", String.Join("|", t.Rows(0).ItemArray))
            ' Expense row, 单据类别 5: it starts from the previous row's 1200 and takes off 50. Branch
            ' and partner come from DropDownBox3 and TextBox1.
            Assert.Equal("房租|一厂|房东|1200|0|50|1150|5", String.Join("|", t.Rows(1).ItemArray))
            Enter(s, "APP011", "Cb1", "Combobox110", "现金", "DateTimePicker110", Date.Today.AddDays(-1), "DateTimePicker111", Date.Today)
            ' Yesterday to today covers the opening row and both entries.
            Assert.Equal(3, Grid(s, "APP011Table1").Rows.Count)
            Assert.Equal(1150.0, Cell(s, "APP011Table1", 2, "结余"))
            s.Click("Main", "APP011Cb5")
            Assert.Contains("Reports\资金表.xls", s.Output.ToString())
            s.Click("Main", "APP011Cb8")
            Assert.Contains("账户名称: 现金", s.Messages.Last())
            Assert.Contains("房租	现金	房东	一厂	1200	0	50	1150	5", s.Messages.Last())
            ' Only the start date moves, to tomorrow, so nothing dated today matches and the grid
            ' empties.
            Enter(s, "APP011", "Cb1", "DateTimePicker110", Date.Today.AddDays(1))
            Assert.Equal(0, Grid(s, "APP011Table1").Rows.Count)
            s.Click("Main", "APP011Cb2")
            s.SetValue("Main", "APP011TextBox2", "x")
            ' Cb7 after Cb2 discards the entry: the text is cleared, the query button is enabled
            ' again and the panel folds away.
            s.Click("Main", "APP011Cb7")
            Assert.Null(s.Control("Main", "APP011TextBox2").Value)
            Assert.True(s.Control("Main", "APP011Cb1").Enabled)
            Assert.True(s.Control("Main", "APP011SplitContainer1").Panel1.Collapsed)
        End Sub)
    End Sub

    ''' <summary>
    ''' Every row is dated today in the text form used for stored dates. Worked result for 一厂: sales
    ''' are 600 + 400 = 1000, purchases are 600, fees are 30 (the 70 with 单据类别 "2" is not counted)
    ''' and freight is 50 (the 40 of type "9" is not counted), so profit is 320. The line
    ''' ('P1','3',999) shares P1's number but not its type, and it shows in no total.
    ''' </summary>
    Private Shared Sub ProfitData(ByVal s As Session)
        Dim d As String = Date.Today.ToString("yyyy-MM-dd 00:00:00")
        s.Query("insert into 单据主表 (单据编号, 单据类型, 单据日期, 分厂) values ('S1','3',?,'一厂'),('P1','2',?,'一厂'),('P2','2',?,'二厂')", d, d, d)
        s.Query("insert into 单据子表 (单据编号, 单据类型, 金额) values ('S1','3',600),('S1','3',400),('P1','2',600),('P2','2',200),('P1','3',999)")
        s.Query("insert into 资金表 (日期, 分厂, 支出, 单据类别) values (?,'一厂',30,'5'),(?,'三厂',10,'5'),(?,'一厂',70,'2')", d, d, d)
        s.Query("insert into 运费登记 (日期, 分厂, 增加应付, 减少应付, 类型) values (?,'一厂',50,0,'8'),(?,'一厂',0,40,'9')", d, d)
    End Sub

    <Fact>
    Public Sub ProfitPerBranchWithTotalRow_ExportPrint()
        Session.Run(Sub(s)
            s.Login()
            ProfitData(s)
            s.Form("Main").OpenPage("APP015")
            Enter(s, "APP015", "Cb1", "DateTimePicker110", Date.Today)
            Dim g As DataGridView = Grid(s, "APP015Table1")
            ' The four amount columns get these header texts.
            Assert.Equal({"销售总额", "进货总额", "费用总额", "运输费用"}, {"金额1", "金额2", "金额3", "金额4"}.Select(Function(c) g.Columns(c).HeaderText))
            Dim rows = g.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", {"分厂", "金额1", "金额2", "金额3", "金额4", "利润总额"}.Select(Function(c) r.Cells(c).Value))).ToList()
            ' A branch with no figure of a kind shows an empty cell. The total row sums each
            ' column: 320 - 200 - 10 = 110.
            Assert.Equal({"一厂|1000|600|30|50|320", "二厂||200|||-200", "三厂|||10||-10", "利润总计|1000|800|40|50|110"}, rows)
            s.Click("Main", "APP015Cb2")
            Assert.Contains("Reports\盈利分析.xls", s.Output.ToString())
            s.Click("Main", "APP015Cb3")
            ' In the print, profit follows fees directly, with no freight figure between them.
            Assert.Contains("一厂	1000	600	30	320", s.Messages.Last())
        End Sub)
    End Sub

    <Fact>
    Public Sub ProfitRules_BranchFilterHasNoTotalRow_NoFilterLeavesGrid_DatesBound()
        Session.Run(Sub(s)
            s.Login()
            ProfitData(s)
            s.Form("Main").OpenPage("APP015")
            ' A branch filter gives that branch's row alone, with no total row; 二厂 only bought
            ' goods worth 200.
            Enter(s, "APP015", "Cb1", "Combobox110", "二厂")
            Assert.Equal(1, Grid(s, "APP015Table1").Rows.Count)
            Assert.Equal(-200.0, Cell(s, "APP015Table1", 0, "利润总额"))
            ' With neither branch nor dates set, Cb1 leaves the grid as it was, still one row.
            Enter(s, "APP015", "Cb1", "Combobox110", Nothing)
            Assert.Equal(1, Grid(s, "APP015Table1").Rows.Count)
            ' An end date of yesterday excludes every row dated today, so only the total row is
            ' left.
            Enter(s, "APP015", "Cb1", "DateTimePicker111", Date.Today.AddDays(-1))
            Assert.Equal({"利润总计"}, Grid(s, "APP015Table1").Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("分厂").Value))
        End Sub)
    End Sub

    Private Shared Sub AddVehicle(ByVal s As Session, ByVal owner As String, ByVal plate As String)
        s.Form("Main").OpenPage("APP028")
        s.Click("Main", "APP028Cb2")
        ' TextBox3 is the vehicle type, and it is blanked here so that no type from an earlier
        ' entry stays in it.
        Enter(s, "APP028", "Cb6", "TextBox1", owner, "TextBox2", plate, "TextBox3", "")
    End Sub

    <Fact>
    Public Sub VehicleAddFilterDeleteExportPrint()
        Session.Run(Sub(s)
            s.Login()
            s.Form("Main").OpenPage("APP028")
            s.Click("Main", "APP028Cb2")
            Enter(s, "APP028", "Cb6", "TextBox1", "张三")
            ' A vehicle without a plate is refused.
            Assert.Equal("请填写车牌号!", s.Messages.Last())
            ' The owner set above is still in TextBox1, so only plate and type are added.
            Enter(s, "APP028", "Cb6", "TextBox2", "京A1", "TextBox3", "大车")
            AddVehicle(s, "李四", "沪B2")
            Assert.Equal(2L, s.Scalar("select count(*) from 车辆表"))
            ' Filtering on 京 leaves only 张三's vehicle.
            Enter(s, "APP028", "Cb1", "TextBox110", "京")
            Assert.Equal(1, Grid(s, "APP028Table1").Rows.Count)
            s.Click("Main", "APP028Cb4")
            Assert.Contains("Reports\车辆档案.xls", s.Output.ToString())
            s.Click("Main", "APP028Cb5")
            Assert.Contains("1	张三	京A1	大车", s.Messages.Last())
            Assert.Contains("当前合计:  1条车辆信息.", s.Messages.Last())
            ' Cb3 deletes the current row, the only one left after the filter, so 李四's vehicle
            ' remains.
            s.Click("Main", "APP028Cb3")
            Assert.Equal("李四", s.Scalar("select group_concat(车主) from 车辆表"))
        End Sub)
    End Sub

    <Fact>
    Public Sub FreightChargesAndPayments_RunningBalancePerOwner_Refusals_CxYf()
        Session.Run(Sub(s)
            s.Login()
            AddAccount(s, "现金", 1000)
            AddVehicle(s, "张三", "京A1") : AddVehicle(s, "张三", "京A2") : AddVehicle(s, "李四", "沪B2")
            s.Form("Main").OpenPage("APP029")
            s.Click("Main", "APP029Cb1")
            ' Cb1 starts a freight charge marked N, and ComboBox1 then holds the branch.
            Assert.Equal("N", s.Control("Main", "APP029flag").Value)
            Enter(s, "APP029", "Cb6", "DateTimePicker1", Date.Today, "ComboBox1", "一厂", "NumericComboBox1", 300)
            Assert.Equal("请填写车牌号!", s.Messages.Last())
            ' Everything except the plate is still set, so adding the plate lets the charge save.
            Enter(s, "APP029", "Cb6", "ComboBox2", "京A1")
            For Each c In {"京A2:200", "沪B2:70"}
                s.Click("Main", "APP029Cb1")
                ' Each string is split at the colon into plate and amount.
                Enter(s, "APP029", "Cb6", "DateTimePicker1", Date.Today, "ComboBox1", "二厂", "ComboBox2", c.Split(":"c)(0), "NumericComboBox1", CDbl(c.Split(":"c)(1)))
            Next
            s.Click("Main", "APP029Cb2")
            ' Cb2 switches to a payment marked Y. ComboBox1 now holds the account and ComboBox2
            ' the owner.
            Assert.Equal("Y", s.Control("Main", "APP029flag").Value)
            Enter(s, "APP029", "Cb6", "DateTimePicker1", Date.Today, "ComboBox1", "现金", "ComboBox2", "张三")
            Assert.Equal("请填写付款金额!", s.Messages.Last())
            Enter(s, "APP029", "Cb6", "NumericComboBox1", 450)
            s.Click("Main", "APP029Cb2")
            Enter(s, "APP029", "Cb6", "DateTimePicker1", Date.Today, "ComboBox1", "现金", "ComboBox2", "李四", "NumericComboBox1", 70)
            ' The running balance follows the owner, not the plate. 张三 starts at 300, and 京A2's
            ' 200 makes 500. 李四 is at 70. 张三 then pays 450, leaving 50, and 李四 pays 70, leaving 0.
            Assert.Equal("张三:300,张三:500,李四:70,张三:50,李四:0", s.Scalar("select group_concat(车主 || ':' || cast(结余 as int)) from 运费登记"))
            ' The cash ledger holds the opening 1000, then 1000 - 450 = 550 and 550 - 70 = 480.
            Assert.Equal("1000,550,480", s.Scalar("select group_concat(cast(结余 as int)) from 资金表"))
            Assert.Equal(480.0, s.Scalar("select 当前余额 from 账户表"))
            ' The grid starts with a total row of 50 + 0, then one row per owner showing that
            ' owner's last balance.
            Assert.Equal({"总计:50", "张三:50", "李四:0"}, {0, 1, 2}.Select(Function(i) Cell(s, "APP029Table1", i, "车主") & ":" & Cell(s, "APP029Table1", i, "应付运费")))
            s.Click("Main", "APP029Cb3")
            Assert.Contains("Reports\运费明细.xls", s.Output.ToString())
            s.Click("Main", "APP029Cb4")
            s.SetValue("Cx_yf", "ComboBox2", "张三")
            ' Cb4 opened the Cx_yf form. Button1 lists 张三's three entries, Button2 groups them
            ' into a total row and his own row, and Button3 clears the owner box.
            s.Click("Cx_yf", "Button1")
            Assert.Equal(3, Grid(s, "APP029Table1").Rows.Count)
            s.Click("Cx_yf", "Button2")
            Assert.Equal({"总计", "张三"}, {0, 1}.Select(Function(i) Cell(s, "APP029Table1", i, "车主")))
            s.Click("Cx_yf", "Button3")
            Assert.Null(s.Control("Cx_yf", "ComboBox2").Value)
            ' An account with no row in 账户表: the payment is written, no balance changes.
            s.Click("Main", "APP029Cb2")
            Enter(s, "APP029", "Cb6", "DateTimePicker1", Date.Today, "ComboBox1", "银行", "ComboBox2", "李四", "NumericComboBox1", 10)
            ' Five earlier entries plus this one give 6, and the balance stays at 480.
            Assert.Equal("6|480", s.Scalar("select count(*) || '|' || (select cast(当前余额 as int) from 账户表) from 运费登记"))
        End Sub)
    End Sub

    <Fact>
    Public Sub CxYfPickListsRefillOnEnter()
        Session.Run(Sub(s)
            s.Login()
            AddItem(s, "Jcsj2", "一厂") : AddItem(s, "Jcsj2", "二厂")
            ' Vehicles and freight rows are written straight to the tables so the lists have data
            ' without going through the forms.
            s.Query("insert into 车辆表 (车主, 车牌号) values ('张三','京A1'),('李四','沪B2'),('张三','京A2')")
            s.Query("insert into 运费登记 (车主, 车牌号) values ('张三','京A1'),('张三','京A2'),('李四','沪B2')")
            s.Form("Main").OpenPage("APP029")
            s.Click("Main", "APP029Cb4")
            Dim box = Function(n As String) s.Control("Cx_yf", n)
            ' Entering a box rebuilds its ComboList. Branches come from the Jcsj2 entries, and
            ' each owner appears once.
            Session.Raise(box("ComboBox1"), "OnEnter")
            Assert.Equal("一厂|二厂", box("ComboBox1").ComboList)
            Session.Raise(box("ComboBox2"), "OnEnter")
            Assert.Equal("张三|李四", box("ComboBox2").ComboList)
            ' The plate list depends on the chosen owner, so it holds only 张三's two plates.
            s.SetValue("Cx_yf", "ComboBox2", "张三")
            Session.Raise(box("ComboBox3"), "OnEnter")
            Assert.Equal("京A1|京A2", box("ComboBox3").ComboList)
        End Sub)
    End Sub
End Class
