''' <summary>Password, messages, settings, list editors, backup, restore, initialise, Main's navigation.</summary>
Public Class SystemTests
    ''' <summary>Chooses a navigation group on Main and clicks one of its entries.</summary>
    Private Shared Sub Nav(ByVal s As Session, ByVal group As Integer, ByVal button As String)
        ' Sets the group before clicking, so the clicked entry is always taken from the group the
        ' caller asked for, whatever group was selected before.
        s.Control("Main", "TabControl3").SelectedIndex = group
        s.Click("Main", button)
    End Sub

    Private Shared Function Tsxx(ByVal s As Session) As String
        Return If(s.Form("Tsxx").Opened, s.Control("Tsxx", "Label1").Text, Nothing)
    End Function

    Private Shared Function Items(ByVal s As Session, ByVal form As String) As List(Of String)
        ' Converts each ListBox entry with CStr so callers can compare and filter the list as
        ' plain strings.
        Return CType(s.Control(form, "ListBox1"), ListBox).Items.Cast(Of Object).Select(Function(o) CStr(o)).ToList()
    End Function

    Private Shared Function Tree(ByVal s As Session, ByVal name As String) As List(Of String)
        ' Reads only the children of the first root node, so the root's own text is not part of
        ' the result.
        Return CType(s.Control("Main", name), TreeView).Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToList()
    End Function

    <Fact>
    Public Sub PasswordRefusedWhenEntriesDifferThenSavedForLogin()
        Session.Run(Sub(s)
                        s.Login()
                        Nav(s, 0, "NAPP019")
                        ' The password dialog shows the user of the default login, Admin, in its
                        ' read-only field.
                        Assert.Equal("Admin", s.Control("Klgg", "TextBox3").Text)
                        s.SetValue("Klgg", "TextBox1", "abc") : s.SetValue("Klgg", "TextBox2", "abd")
                        s.Click("Klgg", "Button1")
                        Assert.Equal("两次输入的密码必须一致!", s.Messages.Last())
                        ' Joining both boxes gives an empty string only when both were cleared
                        ' after the mismatch.
                        Assert.Equal("", s.Control("Klgg", "TextBox1").Text & s.Control("Klgg", "TextBox2").Text)
                        s.SetValue("Klgg", "TextBox1", "abc") : s.SetValue("Klgg", "TextBox2", "abc")
                        s.Click("Klgg", "Button1")
                        Assert.Equal("密码修改成功!", s.Messages.Last())
                        Assert.False(s.Form("Klgg").Opened)
                        s.Form("Main").Close()
                        s.Form("Login").Show()
                        ' Logging in again with the default password must now fail, because the
                        ' saved password is abc.
                        s.Login()
                        Assert.Equal("口令错误!", s.Messages.Last())
                        s.Login("abc")
                        Assert.True(s.Form("Main").Opened)
                    End Sub)
    End Sub

    <Fact>
    Public Sub MessageAndConfirmForms()
        Session.Run(Sub(s)
                        s.Login()
                        Foxtable.Vars("Message") = "你好"
                        s.Form("Tsxx").Show()
                        Assert.Equal("你好", Tsxx(s))
                        Assert.Equal(s.Form("Main").Text, s.Form("Tsxx").Text)
                        ' Each pair holds the button to click and the value it should leave in
                        ' Vars("yon").
                        For Each answer In {("Button1", True), ("Button2", False)}
                            ' Starts from the opposite value, so the assert after the click proves
                            ' the button wrote the flag.
                            Foxtable.Vars("yon") = Not answer.Item2
                            s.Form("Qrxx").Show()
                            Assert.Equal("你好", s.Control("Qrxx", "Label1").Text)
                            s.Click("Qrxx", answer.Item1)
                            Assert.Equal(answer.Item2, Foxtable.Vars("yon"))
                            Assert.False(s.Form("Qrxx").Opened)
                        Next
                    End Sub)
    End Sub

    <Fact>
    Public Sub SettingsSavedShownAgainAndPrintedAsTitle()
        Session.Run(Sub(s)
                        s.Login()
                        Nav(s, 0, "NAPP016")
                        ' offset 1 skips the first row by _Identify, so the settings form must
                        ' show the second configuration row's value.
                        Assert.Equal(CStr(s.Scalar("select 值 from 配置表 order by _Identify limit 1 offset 1")), s.Control("Xtxx", "TextBox2").Text)
                        ' Button5 on the settings form opens the backup form without closing the
                        ' settings form.
                        s.Click("Xtxx", "Button5")
                        Assert.True(s.Form("Xtbf").Opened)
                        s.SetValue("Xtxx", "TextBox2", "新星公司")
                        s.Click("Xtxx", "Button6")
                        Assert.False(s.Form("Xtxx").Opened)
                        Assert.Equal("新星公司", s.Scalar("select 值 from 配置表 order by _Identify limit 1 offset 1"))
                        Nav(s, 0, "NAPP016")
                        Assert.Equal("新星公司", s.Control("Xtxx", "TextBox2").Text)
                        Nav(s, 5, "NAPP010")
                        ' Printing from page APP010 uses the saved company name as the start of
                        ' its title.
                        s.Click("Main", "APP010Cb4")
                        Assert.StartsWith("新星公司", s.Messages.Last())
                    End Sub)
    End Sub

    <Fact>
    Public Sub ListEditorsAddRefuseDuplicateDeleteAndRebuildTrees()
        Session.Run(Sub(s)
                        s.Login()
                        Nav(s, 0, "NAPP016")
                        ' Each triple holds the settings button that opens the editor, the editor
                        ' form, and the 项目 key its rows are stored under.
                        For Each f In {("Button1", "Jcsj2", "FCSJ"), ("Button2", "Jcsj4", "FYLX"), ("Button4", "Jcsj8", "SRLX")}
                            s.Click("Xtxx", f.Item1)
                            ' The second add of the same value must be refused, leaving exactly
                            ' one row and one list entry.
                            For i As Integer = 1 To 2
                                ' The apostrophe checks that the value reaches both the table and
                                ' the list unchanged.
                                s.SetValue(f.Item2, "TextBox1", "Joe's")
                                s.Click(f.Item2, "Button1")
                            Next
                            Assert.Equal("该项目已经存在!", Tsxx(s))
                            s.Click("Tsxx", "Button1")
                            Assert.Equal(1, CInt(s.Scalar("select count(*) from 配置表 where 项目 = ? and 值 = ?", f.Item3, "Joe's")))
                            Assert.Equal(1, Items(s, f.Item2).Where(Function(x) x = "Joe's").Count())
                            ' Button2 deletes the entry just added, which is still selected in the
                            ' list.
                            s.Click(f.Item2, "Button2")
                            Assert.DoesNotContain("Joe's", Items(s, f.Item2))
                            Assert.Equal(0, CInt(s.Scalar("select count(*) from 配置表 where 值 = ?", "Joe's")))
                        Next
                        ' Jcsj9 from APP020, Jcsj11 from APP007: both rebuild Main's trees.
                        s.Form("Main").OpenPage("APP020")
                        s.Click("Main", "APP020Cb8")
                        s.SetValue("Jcsj9", "TextBox1", "钢材") : s.Click("Jcsj9", "Button1")
                        s.SetValue("Jcsj9", "TextBox1", "Bob's") : s.Click("Jcsj9", "Button1")
                        ' Tree nodes follow insertion order, so both the Chinese and the quoted
                        ' name must appear in that order.
                        Assert.Equal({"钢材", "Bob's"}, Tree(s, "APP020TreeView1"))
                        s.Click("Main", "APP020Cb2")
                        ' Saving a product in category 钢材 is what makes deleting that category
                        ' refused below.
                        s.SetValue("Main", "APP020TextBox1", "角钢", "APP020TextBox2", "L5", "APP020ComboBox1", "钢材", "APP020TextBox3", "根", "APP020NumericComboBox2", 3)
                        s.Click("Main", "APP020Cb6")
                        s.Control("Jcsj9", "ListBox1").SelectedItem = "钢材"
                        s.Click("Jcsj9", "Button2")
                        Assert.Equal("此类别已有商品,不能删除!", Tsxx(s))
                        s.Control("Jcsj9", "ListBox1").SelectedItem = "Bob's"
                        s.Click("Jcsj9", "Button2")
                        Assert.Equal({"钢材"}, Tree(s, "APP020TreeView1"))
                        ' Only the still-used category row remains under HPLB after the failed and
                        ' the successful delete.
                        Assert.Equal(1, CInt(s.Scalar("select count(*) from 配置表 where 项目 = 'HPLB'")))
                        s.Form("Main").OpenPage("APP007")
                        s.Click("Main", "APP007Cb5")
                        ' This editor writes its rows under the 项目 key Ywry, checked as empty
                        ' after the delete.
                        s.SetValue("Jcsj11", "TextBox1", "O'Neil") : s.Click("Jcsj11", "Button1")
                        Assert.Contains("O'Neil", Tree(s, "APP007TreeView1"))
                        s.Click("Jcsj11", "Button2")
                        Assert.DoesNotContain("O'Neil", Tree(s, "APP007TreeView1"))
                        Assert.Equal(0, CInt(s.Scalar("select count(*) from 配置表 where 项目 = 'Ywry'")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub BackupThenRestoreBringsOldDataBack()
        Session.Run(Sub(s)
                        s.Login()
                        Nav(s, 0, "NAPP017")
                        ' The first page of the backup form has a WhiteSmoke background.
                        Assert.Equal(Drawing.Color.WhiteSmoke, s.Control("Xtbf", "TabControl1").TabPages(0).BackColor)
                        ' Restoring with no file chosen shows no message at all.
                        s.Click("Xtbf", "Button4")
                        Assert.Null(Tsxx(s))
                        ' Assumes s.Folder ends with a path separator.
                        Dim folder As String = s.Folder & "backup"
                        Directory.CreateDirectory(folder)
                        s.SetValue("Xtbf", "TextBox1", folder)
                        s.Click("Xtbf", "Button2")
                        Assert.Equal("数据备份完毕!", Tsxx(s))
                        s.Click("Tsxx", "Button1")
                        ' Single fails if the backup wrote no file or more than one.
                        Dim bak As String = Directory.GetFiles(folder).Single()
                        ' The backup name is 14 digits followed by data.bak.
                        Assert.Matches("^\d{14}data\.bak$", Path.GetFileName(bak))
                        ' The first 16 bytes of the backup differ from those of the live database,
                        ' so the backup is not a byte copy.
                        Assert.NotEqual(File.ReadAllBytes(s.Folder & "bin/data.mdb").Take(16), File.ReadAllBytes(bak).Take(16))
                        Nav(s, 0, "NAPP016")
                        s.Click("Xtxx", "Button1")
                        ' This row is added after the backup, so a working restore must remove it.
                        s.SetValue("Jcsj2", "TextBox1", "二厂") : s.Click("Jcsj2", "Button1")
                        Assert.Equal(1, CInt(s.Scalar("select count(*) from 配置表 where 值 = '二厂'")))
                        s.SetValue("Xtbf", "TextBox2", bak)
                        s.Click("Xtbf", "Button4")
                        Assert.Equal("数据恢复完毕!", Tsxx(s))
                        Assert.Equal(0, CInt(s.Scalar("select count(*) from 配置表 where 值 = '二厂'")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub InitialiseEmptiesBusinessDataKeepsSystemRowsAndEnds()
        Session.Run(Sub(s)
                        Dim link As String = s.Folder & "foxtable"
                        ' Puts an executable named foxtable in the session folder; started with
                        ' argument 60 it keeps running for a minute unless something ends it.
                        File.Copy("/bin/sleep", link)
                        Diagnostics.Process.Start("chmod", "+x " & link).WaitForExit()
                        Dim program As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo(link, "60") With {.UseShellExecute = False})
                        s.Login()
                        ' Business rows in two tables that initialising must remove.
                        s.Query("insert into 产品表 (产品名称) values ('角钢'); insert into 客户表 (客户名称) values ('甲')")
                        Nav(s, 0, "NAPP016")
                        s.Click("Xtxx", "Button1")
                        ' A non-system configuration row, which initialising must also remove.
                        s.SetValue("Jcsj2", "TextBox1", "一厂") : s.Click("Jcsj2", "Button1")
                        Nav(s, 0, "NAPP018")
                        Assert.Equal(Drawing.Color.WhiteSmoke, s.Control("Xtcs", "TabControl1").TabPages(0).BackColor)
                        ' The handler kills the first process named foxtable: here only the one started above.
                        Assert.Equal({program.Id}, Diagnostics.Process.GetProcessesByName("foxtable").Select(Function(x) x.Id))
                        s.Click("Xtcs", "Button1")
                        ' Exit within 5 seconds, well before its 60, proves the handler ended the
                        ' process.
                        Assert.True(program.WaitForExit(5000))
                        Assert.Equal("初始化完毕,请重新登录!", Tsxx(s))
                        Assert.False(s.Form("Xtcs").Opened)
                        Assert.Equal(0, CInt(s.Scalar("select (select count(*) from 产品表) + (select count(*) from 客户表)")))
                        ' Rows with 系统 = 0 are removed and rows with 系统 = 1 are kept; after setup
                        ' exactly 4 system rows remain.
                        Assert.Equal(0, CInt(s.Scalar("select count(*) from 配置表 where 系统 = 0")))
                        Assert.Equal(4, CInt(s.Scalar("select count(*) from 配置表 where 系统 = 1")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub CalculatorAndNotepadAreStarted()
        Session.Run(Sub(s)
                        s.Login()
                        Nav(s, 1, "NAPP002")
                        Nav(s, 1, "NAPP003")
                        ' Starting an external program is seen only as an "open:" line in the
                        ' session output.
                        Assert.Contains("open: Calc.exe", s.Output.ToString())
                        Assert.Contains("open: Notepad.exe", s.Output.ToString())
                    End Sub)
    End Sub

    <Fact>
    Public Sub EveryFormClosesWithItsCloseButton()
        Session.Run(Sub(s)
                        s.Login()
                        ' Sixteen Form.Button pairs, split on the space and then on the dot; each
                        ' form is opened and closed in turn.
                        For Each f As String In "Klgg.Button2 Tsxx.Button1 Xtxx.Button7 Jcsj2.Button3 Jcsj4.Button3 Jcsj8.Button3 Jcsj9.Button3 Jcsj11.Button3 Xtbf.Button5 Xtcs.Button2 Cx_cg.Button4 Cx_xsd.Button3 Cx_ys.Button4 Cx_xs.Button4 Cx_rk.Button4 Cx_yf.Button4".Split(" "c)
                            Dim n() As String = f.Split("."c)
                            s.Form(n(0)).Show()
                            ' Passing the pair as the message names the form that failed.
                            Assert.True(s.Form(n(0)).Opened, f)
                            s.Click(n(0), n(1))
                            Assert.False(s.Form(n(0)).Opened, f)
                        Next
                    End Sub)
    End Sub

    <Fact>
    Public Sub NavigationOpensPagesAndDoubleClickClosesThem()
        Session.Run(Sub(s)
                        s.Login()
                        Dim pages As TabControl = s.Control("Main", "TabControl1")
                        s.Control("Main", "TabControl3").SelectedIndex = 2
                        ' Choosing a group in TabControl3 moves TabControl2 to the same index.
                        Assert.Equal(2, s.Control("Main", "TabControl2").SelectedIndex)
                        ' Clicking three entries opens three pages; the last one clicked becomes
                        ' the selected page.
                        s.Click("Main", "NAPP004", "NAPP006", "NAPP005")
                        Assert.Equal("APP005", pages.SelectedTab.Name)
                        Dim edits As Foxtable.DataTable = Foxtable.DataTables("日程表")
                        ' An unsaved row, so the test can check that closing the page discards
                        ' pending edits.
                        edits.AddNew()
                        Dim before As Integer = pages.TabPages.Count
                        ' Double-clicking the tab strip closes the selected page and drops the
                        ' unsaved row, so the page count falls by one.
                        Session.Raise(pages, "OnDoubleClick")
                        Assert.Equal(before - 1, pages.TabPages.Count)
                        Assert.False(edits.HasChanges())
                        Assert.DoesNotContain(pages.TabPages.Cast(Of TabPage), Function(p) p.Name = "APP005")
                        ' A closed page can be opened again from its navigation entry.
                        s.Click("Main", "NAPP005")
                        Assert.Equal("APP005", pages.SelectedTab.Name)
                        pages.SelectedIndex = 0
                        ' With the first page selected, a double-click closes nothing and the
                        ' count stays the same.
                        Session.Raise(pages, "OnDoubleClick")
                        Assert.Equal(before, pages.TabPages.Count)
                    End Sub)
    End Sub

End Class
