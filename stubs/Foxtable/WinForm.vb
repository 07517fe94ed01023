' Stand-in for the host application's forms and form controls: real WinForms controls built
' from the project definition (Forms.xml). Not the host itself.

Namespace Foxtable

    Public Class FormCollection
        Private Items As New Dictionary(Of String, WinForm.Form)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal name As String) As WinForm.Form
            Get
                If Not Items.ContainsKey(name) Then
                    Dim def As XElement = Host.Definition.Elements("Form").FirstOrDefault(Function(f) f.@name = name)
                    If def Is Nothing Then Throw New ArgumentException("No form " & name)
                    Items(name) = New WinForm.Form(name, def)
                End If
                Return Items(name)
            End Get
        End Property

        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

End Namespace

Namespace Foxtable.WinForm

    ''' <summary>A project form: built from its definition when first used, rebuilt after it closes.</summary>
    Public Class Form
        Public ReadOnly Name As String
        Private ReadOnly Def As XElement
        Public BaseForm As System.Windows.Forms.Form
        Friend Named As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private Pages As New Dictionary(Of String, TabPage)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>The box (or grid cell) that opened this form as its drop-down.</summary>
        Public DropDownBox As Object
        Private Loaded As Boolean

        Public Sub New(ByVal name As String, ByVal def As XElement)
            Me.Name = name : Me.Def = def
        End Sub

        Private Sub Build()
            If BaseForm IsNot Nothing AndAlso Not BaseForm.IsDisposed Then Return
            Named.Clear() : Pages.Clear() : Loaded = False
            BaseForm = New System.Windows.Forms.Form With {.Text = Def.@text, .Width = Number(Def.@width, 640), .Height = Number(Def.@height, 480), .StartPosition = FormStartPosition.CenterScreen}
            Fill(BaseForm, Def)
        End Sub

        Public ReadOnly Property Controls As ControlFinder
            Get
                Build()
                Return New ControlFinder(Me)
            End Get
        End Property

        Public Sub Show(ByVal ParamArray args() As Object)
            Build()
            BaseForm.Show()
            BaseForm.Activate()
            Loading()
        End Sub

        Private Sub Loading()
            If Loaded Then Return
            Loaded = True
            If Def.@AfterLoad IsNot Nothing Then Invoke(Def.@AfterLoad, New FormEventArgs(Me))
            For Each f As String In Def.Descendants().Select(Function(d) d.@load).Where(Function(v) v IsNot Nothing).ToList()
                Functions.Execute(f)
            Next
        End Sub

        ''' <summary>Opens this form as the drop-down of a box or grid cell.</summary>
        Public Sub OpenDropDown(ByVal box As Object)
            Build()
            DropDownBox = box
            box.DropForm = Me
            Loading()
            If Def.@DropDownOpening IsNot Nothing Then Invoke(Def.@DropDownOpening, New FormEventArgs(Me))
            BaseForm.Show()
        End Sub

        Public Sub Close()
            If BaseForm IsNot Nothing Then BaseForm.Close()
        End Sub

        Public ReadOnly Property Opened As Boolean
            Get
                Return BaseForm IsNot Nothing AndAlso Not BaseForm.IsDisposed AndAlso BaseForm.Visible
            End Get
        End Property

        Public Property Text As String
            Get
                Build()
                Return BaseForm.Text
            End Get
            Set(ByVal value As String)
                Build()
                BaseForm.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Only suspends layout, which in WinForms does not stop painting, so the form can still
        ''' repaint while changes are made.
        ''' </summary>
        Public Sub StopRedraw()
            BaseForm.SuspendLayout()
        End Sub

        Public Sub ResumeRedraw()
            BaseForm.ResumeLayout()
        End Sub

        ''' <summary>Opens a module page of TabControl1, adding it again if it was closed.</summary>
        Public Sub OpenPage(ByVal name As String)
            Dim tabs As TabControl = Named("TabControl1")
            Dim page As TabPage = Pages(name)
            If Not tabs.TabPages.Contains(page) Then tabs.TabPages.Add(page)
            tabs.SelectedTab = page
        End Sub

        Private Sub Fill(ByVal parent As System.Windows.Forms.Control, ByVal def As XElement)
            Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}
            parent.Controls.Add(flow)
            Dim last As System.Windows.Forms.Control = Nothing
            For Each x As XElement In def.Elements()
                If x.Name.LocalName = "Break" Then
                    If last IsNot Nothing Then flow.SetFlowBreak(last, True)
                    Continue For
                End If
                last = Make(x)
                flow.Controls.Add(last)
            Next
        End Sub

        Private Function Make(ByVal x As XElement) As System.Windows.Forms.Control
            Dim c As System.Windows.Forms.Control
            Select Case x.Name.LocalName
                Case "Label" : c = New Label With {.AutoSize = True, .Padding = New Padding(0, 6, 0, 0)}
                Case "TextBox" : c = New TextBox With {.PasswordChar = If(x.@password = "true", "*"c, Nothing), .Multiline = (x.@multiline = "true")}
                Case "NumericComboBox" : c = New NumericComboBox
                Case "ComboBox" : c = New ComboBox With {.ComboList = x.@list}
                Case "DateTimePicker" : c = New DateTimePicker
                Case "CheckBox" : c = New CheckBox With {.AutoSize = True}
                Case "RadioButton" : c = New System.Windows.Forms.RadioButton With {.AutoSize = True}
                Case "Button" : c = New Button
                Case "ListBox" : c = New ListBox With {.Height = 200}
                Case "TreeView" : c = New TreeView With {.Height = 300}
                Case "DropDownBox" : c = New DropDownBox With {.FormName = x.@form}
                Case "Table" : c = MakeTable(x)
                Case "Panel"
                    c = New Panel With {.Width = 400, .Height = 300}
                    Fill(c, x)
                Case "SplitContainer"
                    Dim s As New SplitContainer With {.Width = 960, .Height = 520}
                    Fill(s.Panels(0), x.Element("Panel1"))
                    Fill(s.Panels(1), x.Element("Panel2"))
                    If x.@collapsed = "1" Then s.Panel1.Collapsed = True
                    If x.@collapsed = "2" Then s.Panel2.Collapsed = True
                    c = s
                Case "TabControl"
                    Dim t As New TabControl With {.Width = 980, .Height = 560}
                    For Each p As XElement In x.Elements("TabPage")
                        Dim page As New TabPage(p.@text) With {.Name = p.@name}
                        Fill(page, p)
                        If p.@name IsNot Nothing Then Pages(p.@name) = page
                        If p.@name Is Nothing OrElse x.@name <> "TabControl1" OrElse t.TabPages.Count = 0 Then t.TabPages.Add(page)
                    Next
                    c = t
                Case Else : Throw New NotSupportedException(x.Name.LocalName)
            End Select
            c.Name = x.@name
            If x.@text IsNot Nothing Then c.Text = x.@text
            If x.@width IsNot Nothing Then c.Width = CInt(x.@width)
            If x.@height IsNot Nothing Then c.Height = CInt(x.@height)
            If x.@enabled = "false" Then c.Enabled = False
            If c.Name <> "" Then Named(c.Name) = c
            Wire(c, x)
            Return c
        End Function

        Private Shared Function Number(ByVal text As String, ByVal fallback As Integer) As Integer
            Return If(text Is Nothing, fallback, CInt(text))
        End Function

        Private Function MakeTable(ByVal x As XElement) As System.Windows.Forms.Control
            Dim grid As New Table With {.Width = Number(x.@width, 940), .Height = Number(x.@height, 380), .AllowUserToAddRows = False, .ReadOnly = (x.@readonly = "true")}
            Dim key As String = Name & "_" & x.@name
            ' The grid's right-click menu.
            grid.ContextMenuStrip = New ContextMenuStrip
            grid.ContextMenuStrip.Items.Add("复制", Nothing, Sub() Clipboard.SetDataObject(grid.GetClipboardContent()))
            Dim data As DataTable
            If x.@datatable IsNot Nothing Then
                data = DataTables(x.@datatable)
                key = x.@datatable
            Else
                data = New DataTable(key, x.@table, Nothing, x)
                DataTables.Add(data)
            End If
            grid.Table = New Foxtable.Table(key, data, grid)
            Tables.Add(grid.Table)
            If x.@columns IsNot Nothing Then grid.Shown = x.@columns.Split(","c)
            If x.@dropdown IsNot Nothing Then
                Dim pair() As String = x.@dropdown.Split(":"c)
                AddHandler grid.CellClick, Sub(s, e)
                                               If e.RowIndex >= 0 AndAlso grid.Columns(e.ColumnIndex).DataPropertyName = pair(0) Then Forms(pair(1)).OpenDropDown(New CellDropDown(grid.Table, pair(0)))
                                           End Sub
            End If
            AddHandler grid.CellFormatting, Sub(s, e) grid.DrawCell(e, data)
            Return grid
        End Function

        ''' <summary>Binds a control's events, function, page or form to what the definition names.</summary>
        Private Sub Wire(ByVal c As System.Windows.Forms.Control, ByVal x As XElement)
            Dim h As String = x.@Click
            If h IsNot Nothing Then AddHandler c.Click, Sub() Invoke(h, New ControlEventArgs(Me, c))
            If x.@function IsNot Nothing AndAlso TypeOf c Is TreeView Then
                AddHandler CType(c, TreeView).AfterSelect, Sub() Functions.Execute(x.@function)
            ElseIf x.@function IsNot Nothing Then
                AddHandler c.Click, Sub() Functions.Execute(x.@function)
            End If
            If x.@open IsNot Nothing Then AddHandler c.Click, Sub() Forms("Main").OpenPage(x.@open)
            If x.@form IsNot Nothing AndAlso TypeOf c Is Button Then AddHandler c.Click, Sub() Forms(x.@form).Show()
            If x.@Enter IsNot Nothing Then AddHandler c.Enter, Sub() Invoke(x.@Enter, New ControlEventArgs(Me, c))
            If x.@KeyDown IsNot Nothing Then AddHandler c.KeyDown, Sub(s, e) Invoke(x.@KeyDown, New ControlKeyEventArgs(Me, c, e.KeyCode))
            If x.@AfterSelectNode IsNot Nothing Then AddHandler CType(c, TreeView).AfterSelect, Sub() Invoke(x.@AfterSelectNode, New ControlEventArgs(Me, c))
            If x.@SelectedIndexChanged IsNot Nothing Then
                If TypeOf c Is TabControl Then AddHandler CType(c, TabControl).SelectedIndexChanged, Sub() Invoke(x.@SelectedIndexChanged, New ControlEventArgs(Me, c))
                If TypeOf c Is ListBox Then AddHandler CType(c, ListBox).SelectedIndexChanged, Sub() Invoke(x.@SelectedIndexChanged, New ControlEventArgs(Me, c))
            End If
            If x.@DoubleClick IsNot Nothing Then
                If TypeOf c Is Table Then
                    Dim g As Table = c
                    AddHandler g.CellDoubleClick, Sub(s, e)
                                                      If e.RowIndex >= 0 Then Invoke(x.@DoubleClick, New RowColEventArgs With {.Row = g.Table.Current})
                                                  End Sub
                Else
                    AddHandler c.DoubleClick, Sub() Invoke(x.@DoubleClick, New ControlEventArgs(Me, c))
                End If
            End If
            If x.@BeforeShowContextMenu IsNot Nothing Then
                AddHandler c.ContextMenuStrip.Opening, Sub(s, e)
                                                           Dim args As New BeforeShowContextMenuEventArgs
                                                           Invoke(x.@BeforeShowContextMenu, args)
                                                           e.Cancel = args.Cancel
                                                       End Sub
            End If
            If x.@bind IsNot Nothing Then
                Dim pair() As String = x.@bind.Split("."c)
                Bindings.Add(New Binding(CType(Named(pair(0)), Table).Table, pair(1), c))
            End If
        End Sub

        Private Bindings As New List(Of Binding)
    End Class

    ''' <summary>Finds a form's controls by name, wherever they sit.</summary>
    Public Class ControlFinder
        Implements IEnumerable
        Private ReadOnly Owner As Form

        Public Sub New(ByVal owner As Form)
            Me.Owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                If Not Owner.Named.ContainsKey(name) Then Throw New ArgumentException("No control " & name & " on form " & Owner.Name)
                Return Owner.Named(name)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Owner.Named.Values.Select(Function(c) New Control(c)).GetEnumerator()
        End Function
    End Class

    ''' <summary>A form control as the Controls enumeration gives it.</summary>
    Public Class Control
        Public ReadOnly basecontrol As System.Windows.Forms.Control

        Public Sub New(ByVal c As System.Windows.Forms.Control)
            basecontrol = c
        End Sub

        ''' <summary>
        ''' Only Font is passed through to the underlying control here; the host's own control
        ''' wrapper offers far more members.
        ''' </summary>
        Public Property Font As Font
            Get
                Return basecontrol.Font
            End Get
            Set(ByVal value As Font)
                basecontrol.Font = value
            End Set
        End Property
    End Class

    ''' <summary>Keeps an editor control and a column of a grid's current row in step.</summary>
    Friend Class Binding
        Private ReadOnly Table As Foxtable.Table
        Private ReadOnly Column As String
        Private ReadOnly Control As Object
        Private Busy As Boolean
        ' The handlers, kept so that Detach removes the very delegates that were added.
        Private ReadOnly OnCurrent As EventHandler = Sub() Show()
        Private ReadOnly OnList As System.ComponentModel.ListChangedEventHandler = Sub() Show()
        Private ReadOnly OnEdit As EventHandler = Sub() Write()

        Public Sub New(ByVal table As Foxtable.Table, ByVal column As String, ByVal control As System.Windows.Forms.Control)
            Me.Table = table : Me.Column = column : Me.Control = control
            AddHandler table.Source.CurrentChanged, OnCurrent
            AddHandler table.Source.ListChanged, OnList
            AddHandler control.TextChanged, OnEdit
            If TypeOf control Is System.Windows.Forms.CheckBox Then AddHandler CType(control, System.Windows.Forms.CheckBox).CheckedChanged, OnEdit
            If TypeOf control Is System.Windows.Forms.DateTimePicker Then AddHandler CType(control, System.Windows.Forms.DateTimePicker).ValueChanged, OnEdit
            Show()
        End Sub

        Public Sub Detach()
            RemoveHandler Table.Source.CurrentChanged, OnCurrent
            RemoveHandler Table.Source.ListChanged, OnList
            RemoveHandler CType(Control, System.Windows.Forms.Control).TextChanged, OnEdit
            If TypeOf Control Is System.Windows.Forms.CheckBox Then RemoveHandler CType(Control, System.Windows.Forms.CheckBox).CheckedChanged, OnEdit
            If TypeOf Control Is System.Windows.Forms.DateTimePicker Then RemoveHandler CType(Control, System.Windows.Forms.DateTimePicker).ValueChanged, OnEdit
        End Sub

        ''' <summary>Binds a control to "Table.Column" of Tables (empty: unbinds); used by BindingField.</summary>
        Public Shared Function Rebind(ByVal old As Binding, ByVal field As String, ByVal control As System.Windows.Forms.Control) As Binding
            If old IsNot Nothing Then old.Detach()
            If field = "" Then Return Nothing
            Dim i As Integer = field.LastIndexOf("."c)
            Return New Binding(Tables(field.Substring(0, i)), field.Substring(i + 1), control)
        End Function

        Private Sub Show()
            If Busy Then Return
            Busy = True
            Dim r As Row = Table.Current
            Control.Value = If(r Is Nothing, Nothing, r(Column))
            Busy = False
        End Sub

        Private Sub Write()
            If Busy Then Return
            Dim r As Row = Table.Current
            If r Is Nothing Then Return
            Busy = True
            If Not Equals(r(Column), Control.Value) Then r(Column) = Control.Value
            Busy = False
        End Sub
    End Class

    ''' <summary>A grid cell that a drop-down form writes into.</summary>
    Public Class CellDropDown
        Private ReadOnly Table As Foxtable.Table
        Private ReadOnly Column As String

        Public Sub New(ByVal table As Foxtable.Table, ByVal column As String)
            Me.Table = table : Me.Column = column
        End Sub

        Public Property Value As Object
            Get
                Return Table.Current(Column)
            End Get
            Set(ByVal value As Object)
                Table.Current(Column) = value
            End Set
        End Property

        Public DropForm As Form

        Public Sub CloseDropdown()
            DropForm.Close()
        End Sub
    End Class

End Namespace
