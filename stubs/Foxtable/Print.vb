' Stand-in for the host application's printing (PrintDoc) and for the C1.C1Preview print objects.
' The preview is a plain window that shows the document as text. Not the host itself.

Namespace C1.C1Preview

    Public Enum AlignHorzEnum
        Left
        Center
        Right
    End Enum

    Public Enum TableHeaderEnum
        All
    End Enum

    ''' <summary>
    ''' Width and colour are ignored here; C1's LineDef keeps them for the line it draws.
    ''' </summary>
    Public Class LineDef
        Public Sub New(Optional ByVal width As Double = 0.3, Optional ByVal color As Color = Nothing)
        End Sub
    End Class

    Public Class Sides
        Public All, Top, Bottom, Right As Object
    End Class

    ''' <summary>
    ''' Nothing reads these settings when the document becomes text, so they change no output,
    ''' whereas C1 applies them when it renders.
    ''' </summary>
    Public Class Style
        Public Font As Font
        Public FontSize As Double
        Public TextAlignHorz As AlignHorzEnum
        Public BackColor As Color
        Public ReadOnly Spacing As New Sides
        Public ReadOnly GridLines As New Sides
        Public ReadOnly Borders As New Sides
    End Class

    Public MustInherit Class RenderObject
        Public ReadOnly Style As New Style
        Public MustOverride Function ToText() As String
    End Class

    Public Class RenderText
        Inherits RenderObject
        Public Text As String

        Public Overrides Function ToText() As String
            Return Text
        End Function
    End Class

    Public Class TableCell
        Public Text As String
        Public SpanCols As Integer = 1
        Public ReadOnly Style As New Style
    End Class

    Public Class TablePart
        Public Width As Double
        Public ReadOnly Style As New Style
        Public Header As TableHeaderEnum
    End Class

    Public Class TableParts
        Private ReadOnly Items As New Dictionary(Of Integer, TablePart)
        Public Count As Integer

        Default Public ReadOnly Property Item(ByVal index As Integer) As TablePart
            Get
                If Not Items.ContainsKey(index) Then Items(index) = New TablePart
                Return Items(index)
            End Get
        End Property
    End Class

    Public Class RenderTable
        Inherits RenderObject
        Public ReadOnly CellStyle As New Style
        Private ReadOnly Grid As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, TableCell))
        Public ReadOnly Cols As New TableParts
        Public ReadOnly Rows As New RowParts(Me)

        Public ReadOnly Property Cells(ByVal row As Integer, ByVal col As Integer) As TableCell
            Get
                If Not Grid.ContainsKey(row) Then Grid(row) = New SortedDictionary(Of Integer, TableCell)
                If Not Grid(row).ContainsKey(col) Then Grid(row)(col) = New TableCell
                Return Grid(row)(col)
            End Get
        End Property

        Public ReadOnly Property RowGroups(ByVal first As Integer, ByVal count As Integer) As TablePart
            Get
                ' Each call returns a new, unattached part, so settings made through it are
                ' dropped, unlike C1, where the group applies to those rows.
                Return New TablePart
            End Get
        End Property

        Friend ReadOnly Property RowCount As Integer
            Get
                Return If(Grid.Count = 0, 0, Grid.Keys.Max() + 1)
            End Get
        End Property

        ''' <summary>The cells row by row, tab-separated; a spanned cell covers the columns after it.</summary>
        Public Overrides Function ToText() As String
            Dim lines As New List(Of String)
            For r As Integer = 0 To RowCount - 1
                Dim cells As New List(Of String)
                If Grid.ContainsKey(r) Then
                    Dim c As Integer = 0
                    While c <= If(Grid(r).Count = 0, -1, Grid(r).Keys.Max())
                        Dim cell As TableCell = Nothing
                        Grid(r).TryGetValue(c, cell)
                        cells.Add(If(cell Is Nothing, "", cell.Text))
                        c += If(cell Is Nothing, 1, Math.Max(1, cell.SpanCols))
                    End While
                End If
                lines.Add(String.Join(vbTab, cells))
            Next
            Return String.Join(vbCrLf, lines)
        End Function
    End Class

    Public Class RowParts
        Private ReadOnly Owner As RenderTable
        Private ReadOnly Items As New Dictionary(Of Integer, TablePart)

        Public Sub New(ByVal owner As RenderTable)
            Me.Owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As TablePart
            Get
                If Not Items.ContainsKey(index) Then Items(index) = New TablePart
                Return Items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Owner.RowCount
            End Get
        End Property
    End Class

    Public Class RenderObjects
        Inherits List(Of RenderObject)
    End Class

    Public Class RenderBody
        Public ReadOnly Children As New RenderObjects
    End Class

    Public Class PageSettings
        Public LeftMargin, RightMargin, TopMargin, BottomMargin As Double
        Public Landscape As Boolean
    End Class

End Namespace

Namespace Foxtable

    ''' <summary>A printable document; Preview shows it as text in a window.</summary>
    Public Class PrintDoc
        Public ReadOnly PageSetting As New PageSettings
        Public ReadOnly Body As New RenderBody
        Public PageHeader As RenderObject
        Public PageFooter As RenderObject

        Public Function ToText() As String
            Dim parts As New List(Of String)
            If PageHeader IsNot Nothing Then parts.Add(PageHeader.ToText())
            parts.AddRange(Body.Children.Select(Function(o) o.ToText()))
            If PageFooter IsNot Nothing Then parts.Add(PageFooter.ToText())
            Return String.Join(vbCrLf, parts).Replace("[PageNo]", "1").Replace("[PageCount]", "1")
        End Function

        Public Sub Preview()
            Dim f As New System.Windows.Forms.Form With {.Text = "打印预览", .Width = 800, .Height = 600}
            f.Controls.Add(New System.Windows.Forms.TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = ToText(), .Name = "Preview"})
            f.ShowDialog()
        End Sub
    End Class

End Namespace
