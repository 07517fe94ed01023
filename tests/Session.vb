''' <summary>
''' Runs the program as its users do: a fresh copy of Project/ opened by the host, forms clicked
''' on one UI thread; message boxes and preview windows are recorded and closed.
''' </summary>
Public Class Session
    Public ReadOnly Folder As String
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Output As New StringWriter
    ''' <summary>The button that answers a yes/no message box; otherwise it is closed.</summary>
    Public Reply As DialogResult = DialogResult.None

    Private Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "fxtest_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Dim source As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Session).Assembly.Location), "..", "Project"))
        For Each f As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            If f.EndsWith("data.mdb") OrElse f.EndsWith("project.cfg") OrElse f.Contains("Reports") Then Continue For
            Dim target As String = Folder & f.Substring(source.Length + 1)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target)
        Next
    End Sub

    ''' <summary>Starts the host on a fresh project and runs the steps on its UI thread.</summary>
    Public Shared Sub Run(ByVal steps As Action(Of Session), Optional ByVal prepare As Action(Of Session) = Nothing)
        Dim s As New Session
        If prepare IsNot Nothing Then prepare(s)
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Dim watch As New System.Windows.Forms.Timer With {.Interval = 50}
                                AddHandler watch.Tick, AddressOf s.Answer
                                watch.Start()
                                Dim out As TextWriter = Console.Out
                                Console.SetOut(s.Output)
                                Try
                                    Foxtable.Syscmd.Project.Exited = False
                                    Foxtable.Host.Start(s.Folder)
                                    steps(s)
                                Catch ex As Exception
                                    failure = ex
                                Finally
                                    Console.SetOut(out)
                                    watch.Stop()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        f.Dispose()
                                    Next
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>Records and closes message boxes and print previews.</summary>
    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name.Contains("MessageBox") Then
                Messages.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                Dim answer As Button = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = Reply.ToString())
                If answer Is Nothing Then f.Close() Else answer.PerformClick()
            ElseIf f.Text = "打印预览" Then
                Messages.Add(f.Controls("Preview").Text)
                f.Close()
            End If
        Next
    End Sub

    Public Function Form(ByVal name As String) As Foxtable.WinForm.Form
        Return Foxtable.Forms(name)
    End Function

    Public Function Control(ByVal form As String, ByVal name As String) As Object
        Return Foxtable.Forms(form).Controls(name)
    End Function

    ''' <summary>The Foxtable.Table of a form's grid.</summary>
    Public Function Grid(ByVal name As String, Optional ByVal form As String = "Main") As Foxtable.Table
        Return CType(Control(form, name), Foxtable.WinForm.Table).Table
    End Function

    ''' <summary>Raises a protected event method of a WinForms control, as the user's action does.</summary>
    Public Shared Sub Raise(ByVal c As Object, ByVal method As String, Optional ByVal e As EventArgs = Nothing)
        e = If(e, EventArgs.Empty)
        c.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(c, {e})
        Application.DoEvents()
    End Sub

    ''' <summary>Clicks a form's buttons in order.</summary>
    Public Sub Click(ByVal form As String, ByVal ParamArray names() As String)
        For Each name As String In names
            CType(Control(form, name), Button).PerformClick()
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>Sets a form's controls: name, value, name, value, …</summary>
    Public Sub SetValue(ByVal form As String, ByVal ParamArray pairs() As Object)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            Control(form, pairs(i)).Value = pairs(i + 1)
        Next
    End Sub

    ''' <summary>Clicks a Main grid's 品名 cell, double-clicks row i of the product list that opens (its right-click
    ''' menu stays shut); gives the products listed.</summary>
    Public Function PickProduct(ByVal grid As String, ByVal form As String, ByVal i As Integer) As String
        Dim g As DataGridView = Control("Main", grid)
        Raise(g, "OnCellClick", New DataGridViewCellEventArgs(g.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = "品名").Index, 0))
        Dim list As Foxtable.WinForm.Table = Control(form, "Table1")
        Dim listed As String = String.Join("|", list.Table.Rows.Select(Function(r) r("产品名称") & r("规格型号")))
        list.ContextMenuStrip.Show(0, 0)
        Assert.False(list.ContextMenuStrip.Visible)
        list.Table.Source.Position = i
        Raise(list, "OnCellDoubleClick", New DataGridViewCellEventArgs(0, i))
        Assert.False(Foxtable.Forms(form).Opened)
        Return listed
    End Function

    ''' <summary>Logs in with the given password and opens Main.</summary>
    Public Sub Login(Optional ByVal password As String = "888")
        SetValue("Login", "TextBox1", "Admin")
        SetValue("Login", "TextBox2", password)
        Click("Login", "Button1")
    End Sub

    ''' <summary>Runs a query on the project's database file.</summary>
    Public Function Query(ByVal text As String, ByVal ParamArray values() As Object) As System.Data.DataTable
        Using cn As New SqliteConnection("Data Source=" & Folder & "bin/data.mdb")
            Dim t As New System.Data.DataTable
            Using a As New SqliteDataAdapter(text, cn)
                For Each v As Object In values : a.SelectCommand.Parameters.Add(New SqliteParameter With {.Value = v}) : Next
                a.Fill(t)
            End Using
            Return t
        End Using
    End Function

    ''' <summary>The sheet's cell texts, row by row, of an export under Reports/.</summary>
    Public Function Sheet(ByVal file As String) As String
        Using f As New FileStream(Folder & "Reports/" & file, FileMode.Open)
            Dim sh = New HSSFWorkbook(f).GetSheetAt(0)
            Return String.Join("|", Enumerable.Range(0, sh.LastRowNum + 1).SelectMany(Function(i) sh.GetRow(i).Cells.Select(Function(c) c.ToString())))
        End Using
    End Function

    Public Function Scalar(ByVal text As String, ByVal ParamArray values() As Object) As Object
        Return Query(text, values).Rows(0)(0)
    End Function
End Class
