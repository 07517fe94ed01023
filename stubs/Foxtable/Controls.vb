' Stand-in for the host application's form controls: WinForms controls with the members the
' project's code uses (Value, ComboList, basecontrol, …). Not the host itself.
Namespace Foxtable.WinForm

    Public Class TextBox
        Inherits System.Windows.Forms.TextBox

        Public Overridable Property Value As Object
            Get
                Return If(Text = "", Nothing, Text)
            End Get
            Set(ByVal v As Object)
                Text = If(v Is Nothing, "", CStr(v))
            End Set
        End Property

        Private Bound As Binding
        Public WriteOnly Property BindingField As String
            Set(ByVal v As String)
                Bound = Binding.Rebind(Bound, v, Me)
            End Set
        End Property
    End Class

    ''' <summary>A box for numbers: Value is a Double, or Nothing while empty.</summary>
    Public Class NumericComboBox
        Inherits TextBox

        Public Overrides Property Value As Object
            Get
                Dim d As Double
                Return If(Double.TryParse(Text, d), CObj(d), Nothing)
            End Get
            Set(ByVal v As Object)
                MyBase.Value = v
            End Set
        End Property
    End Class

    ''' <summary>A text box whose click opens a form as its drop-down.</summary>
    Public Class DropDownBox
        Inherits TextBox
        Public FormName As String
        Public DropForm As Form

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Forms(FormName).OpenDropDown(Me)
        End Sub

        Public Sub CloseDropdown()
            DropForm.Close()
        End Sub
    End Class

    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox

        Public Property Value As Object
            Get
                Return If(Text = "", Nothing, Text)
            End Get
            Set(ByVal v As Object)
                Text = If(v Is Nothing, "", CStr(v))
            End Set
        End Property

        Private Bound As Binding
        Public WriteOnly Property BindingField As String
            Set(ByVal v As String)
                Bound = Binding.Rebind(Bound, v, Me)
            End Set
        End Property

        ''' <summary>The items, separated by |.</summary>
        Public Property ComboList As String
            Get
                Return String.Join("|", Items.Cast(Of Object))
            End Get
            Set(ByVal v As String)
                Dim keep As String = Text
                Items.Clear()
                If Not String.IsNullOrEmpty(v) Then Items.AddRange(v.Split("|"c))
                Text = keep
            End Set
        End Property
    End Class

    ''' <summary>A date picker whose Value is Nothing while it is empty (unchecked).</summary>
    Public Class DateTimePicker
        Inherits System.Windows.Forms.DateTimePicker

        Public Sub New()
            ShowCheckBox = True
            Checked = False
        End Sub

        Public Shadows Property Value As Object
            Get
                Return If(Checked, CObj(MyBase.Value.Date), Nothing)
            End Get
            Set(ByVal v As Object)
                Dim before As Object = Value
                If v Is Nothing Then
                    Checked = False
                Else
                    Checked = True
                    MyBase.Value = CDate(v)
                End If
                ' Checking or unchecking the box changes Value too.
                If Not Equals(before, Value) Then OnValueChanged(EventArgs.Empty)
            End Set
        End Property

        ' Mono's picker checks and unchecks its box (click, space) without a ValueChanged.
        Protected Overrides Sub WndProc(ByRef m As Message)
            Dim before As Boolean = Checked
            MyBase.WndProc(m)
            If Checked <> before Then OnValueChanged(EventArgs.Empty)
        End Sub
    End Class

    Public Class CheckBox
        Inherits System.Windows.Forms.CheckBox

        Public Property Value As Object
            Get
                Return Checked
            End Get
            Set(ByVal v As Object)
                Checked = (v IsNot Nothing AndAlso CBool(v))
            End Set
        End Property

        Private Bound As Binding
        Public WriteOnly Property BindingField As String
            Set(ByVal v As String)
                Bound = Binding.Rebind(Bound, v, Me)
            End Set
        End Property
    End Class

    Public Class Button
        Inherits System.Windows.Forms.Button
    End Class

    Public Class Label
        Inherits System.Windows.Forms.Label
    End Class

    Public Class ListBox
        Inherits System.Windows.Forms.ListBox
    End Class

    Public Class TreeView
        Inherits System.Windows.Forms.TreeView

        Public ReadOnly Property basecontrol As System.Windows.Forms.TreeView
            Get
                Return Me
            End Get
        End Property
    End Class

    ''' <summary>A container whose ClearControl empties the input controls inside it.</summary>
    Public Class Panel
        Inherits System.Windows.Forms.Panel

        Public Sub ClearControl()
            Clear(Me)
        End Sub

        Private Sub Clear(ByVal parent As System.Windows.Forms.Control)
            For Each c As System.Windows.Forms.Control In parent.Controls
                If TypeOf c Is TextBox Then CType(c, TextBox).Value = Nothing
                If TypeOf c Is ComboBox Then CType(c, ComboBox).Value = Nothing
                If TypeOf c Is DateTimePicker Then CType(c, DateTimePicker).Value = Nothing
                If TypeOf c Is CheckBox Then CType(c, CheckBox).Checked = False
                Clear(c)
            Next
        End Sub
    End Class

    Public Class SplitContainer
        Inherits System.Windows.Forms.SplitContainer

        Public ReadOnly Property Panels As SplitterPanel()
            Get
                Return {MyBase.Panel1, MyBase.Panel2}
            End Get
        End Property

        Public Shadows ReadOnly Property Panel1 As SplitPanel
            Get
                Return New SplitPanel(Me, 1)
            End Get
        End Property

        Public Shadows ReadOnly Property Panel2 As SplitPanel
            Get
                Return New SplitPanel(Me, 2)
            End Get
        End Property
    End Class

    Public Class SplitPanel
        Private ReadOnly Owner As System.Windows.Forms.SplitContainer
        Private ReadOnly Index As Integer

        Public Sub New(ByVal owner As System.Windows.Forms.SplitContainer, ByVal index As Integer)
            Me.Owner = owner : Me.Index = index
        End Sub

        Public Property Collapsed As Boolean
            Get
                Return If(Index = 1, Owner.Panel1Collapsed, Owner.Panel2Collapsed)
            End Get
            Set(ByVal v As Boolean)
                If Index = 1 Then Owner.Panel1Collapsed = v Else Owner.Panel2Collapsed = v
            End Set
        End Property
    End Class

    Public Class TabControl
        Inherits System.Windows.Forms.TabControl
        ''' <summary>
        ''' VisualStyle is only stored in this stub and nothing reads it, so the value 5 set by the
        ''' sales screen changes nothing on screen. In Foxtable, setting it on the tab control's
        ''' base control changes how the tabs are drawn.
        ''' </summary>
        Public VisualStyle As Integer

        ''' <summary>
        ''' This stub's basecontrol returns the tab control itself. Foxtable instead returns the
        ''' separate underlying tab component, which is where VisualStyle takes effect.
        ''' </summary>
        Public ReadOnly Property basecontrol As TabControl
            Get
                Return Me
            End Get
        End Property

        Public Shadows ReadOnly Property TabPages As TabPageList
            Get
                Return New TabPageList(Me)
            End Get
        End Property

        Public Shadows ReadOnly Property TabPages(ByVal index As Integer) As TabPage
            Get
                Return MyBase.TabPages(index)
            End Get
        End Property
    End Class

    Public Class TabPageList
        Inherits System.Windows.Forms.TabControl.TabPageCollection

        Public Sub New(ByVal owner As System.Windows.Forms.TabControl)
            MyBase.New(owner)
        End Sub

        Public Sub Delete(ByVal index As Integer)
            RemoveAt(index)
        End Sub
    End Class

    ''' <summary>A grid showing a Foxtable.Table; DrawCell styles come from the table's definition.</summary>
    Public Class Table
        Inherits DataGridView
        Public Table As Foxtable.Table
        Public Shown() As String

        Protected Overrides Sub OnDataBindingComplete(ByVal e As DataGridViewBindingCompleteEventArgs)
            MyBase.OnDataBindingComplete(e)
            For Each c As DataGridViewColumn In Columns
                Dim column As System.Data.DataColumn = Table.View.Table.Columns(c.DataPropertyName)
                If column IsNot Nothing Then c.HeaderText = column.Caption
                c.Visible = c.Name <> "_Identify" AndAlso (Shown Is Nothing OrElse Shown.Contains(c.DataPropertyName))
                If Shown IsNot Nothing AndAlso c.Visible Then c.DisplayIndex = Array.IndexOf(Shown, c.DataPropertyName)
            Next
        End Sub

        Friend Sub DrawCell(ByVal e As DataGridViewCellFormattingEventArgs, ByVal data As Foxtable.DataTable)
            Dim handler As String = If(data.Def Is Nothing, Nothing, data.Def.@DrawCell)
            Dim v As DataRowView = TryCast(Rows(e.RowIndex).DataBoundItem, DataRowView)
            If handler Is Nothing OrElse v Is Nothing Then Return
            Dim args As New DrawCellEventArgs With {.Row = New Row(data, v.Row)}
            Host.Invoke(handler, args)
            If args.Style Is Nothing Then Return
            e.CellStyle.BackColor = data.Style(args.Style).BackColor
            e.CellStyle.ForeColor = data.Style(args.Style).ForeColor
        End Sub
    End Class

End Namespace
