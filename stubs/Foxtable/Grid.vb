' Stand-in for the host application's grid tables, table builders, subtotals and Excel export.
' Not the host itself.

Namespace Foxtable

    Public Enum JoinModeEnum
        InnerJoin
        LeftJoin
    End Enum

    Public Enum AggregateEnum
        Sum
    End Enum

    Public Class TableCollection
        Private Items As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal name As String) As Table
            Get
                Return Items(name)
            End Get
        End Property

        Public Sub Add(ByVal t As Table)
            Items(t.Name) = t
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub
    End Class

    ''' <summary>A grid's view of a DataTable: filter, sort, current row, subtotals.</summary>
    Public Class Table
        Public ReadOnly Name As String
        Public DataTable As DataTable
        Public ReadOnly Grid As DataGridView
        Public ReadOnly Source As New BindingSource
        Public View As DataView
        Public ReadOnly SubtotalGroups As New List(Of SubtotalGroup)
        Public GroupAboveData As Boolean

        Public Sub New(ByVal name As String, ByVal data As DataTable, ByVal grid As DataGridView)
            Me.Name = name : Me.Grid = grid : DataTable = data
            data.Views.Add(Me)
            Rebind()
        End Sub

        ''' <summary>Shows the DataTable's current rows (dropping a subtotal view).</summary>
        Friend Sub Rebind()
            If View Is Nothing OrElse View.Table IsNot DataTable.Base Then
                View = New DataView(DataTable.Base, If(View Is Nothing, "", View.RowFilter), If(View Is Nothing, "", View.Sort), DataViewRowState.CurrentRows)
            End If
            Show(View)
        End Sub

        ''' <summary>Puts a list in the grid, binding the grid again so that new columns show.</summary>
        Private Sub Show(ByVal list As DataView)
            If Source.DataSource Is list AndAlso Grid.ColumnCount = list.Table.Columns.Count Then Return
            ' The grid lets go first, so that no current cell stays on a row that the new list lacks.
            Grid.DataSource = Nothing
            If Source.DataSource IsNot list Then Source.DataSource = list
            Grid.DataSource = Source
        End Sub

        Public Property Filter As String
            Get
                Return View.RowFilter
            End Get
            Set(ByVal value As String)
                View.RowFilter = value
                Rebind()
            End Set
        End Property

        Public Property Sort As String
            Get
                Return View.Sort
            End Get
            Set(ByVal value As String)
                View.Sort = value
                Rebind()
            End Set
        End Property

        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return View.Cast(Of DataRowView).Select(Function(v) New Row(DataTable, v.Row)).ToList()
            End Get
        End Property

        Public ReadOnly Property Current As Row
            Get
                Dim v As DataRowView = TryCast(Source.Current, DataRowView)
                If v Is Nothing Then Return Nothing
                Dim r As System.Data.DataRow = v.Row
                ' A subtotal view shows copies: the data row behind one has its _Identify, a total row none.
                If r.Table IsNot DataTable.Base Then r = If(r.Table.Columns.Contains("_Identify") AndAlso Not r.IsNull("_Identify"), DataTable.Base.Select("_Identify = " & r("_Identify")).FirstOrDefault(), Nothing)
                Return If(r Is Nothing, Nothing, New Row(DataTable, r))
            End Get
        End Property

        Public Function AddNew() As Row
            Dim r As DataRow = DataTable.AddNew()
            Rebind()
            Dim i As Integer = View.Cast(Of DataRowView).ToList().FindIndex(Function(v) v.Row Is r.Base)
            If i >= 0 Then Source.Position = i
            Return New Row(DataTable, r.Base)
        End Function

        Public ReadOnly Property Cols As ColCollection
            Get
                Return New ColCollection(Me)
            End Get
        End Property

        Public Property Font As Font
            Get
                Return Grid.Font
            End Get
            Set(ByVal value As Font)
                Grid.Font = value
            End Set
        End Property

        ''' <summary>Shows the rows of a built source instead of the table's own.</summary>
        Public WriteOnly Property DataSource As fxDataSource
            Set(ByVal value As fxDataSource)
                DataTable.Base = value.Base
                DataTable.Refresh()
            End Set
        End Property

        Public Sub Fill(ByVal text As String, ByVal connection As String, Optional ByVal noCache As Boolean = False)
            DataTable.Base = Query(text, connection)
            DataTable.Refresh()
        End Sub

        Public Sub StopRedraw()
            ' This stub only calls SuspendLayout, which in WinForms pauses layout logic but not
            ' painting, so the grid keeps repainting. This differs from the host's StopRedraw,
            ' which stops the table redrawing until ResumeRedraw is called.
            Grid.SuspendLayout()
        End Sub

        Public Sub ResumeRedraw()
            Grid.ResumeLayout()
        End Sub

        ''' <summary>Shows the total rows of SubtotalGroups in the grid, above the data where asked.</summary>
        Public Sub Subtotal(Optional ByVal recalc As Boolean = True)
            Dim shown As System.Data.DataTable = View.ToTable()
            For Each g As SubtotalGroup In SubtotalGroups
                Dim result As System.Data.DataTable = shown.Clone()
                Dim head As System.Data.DataColumn = result.Columns.Cast(Of System.Data.DataColumn).First(Function(c) c.ColumnName <> "_Identify")
                If head.DataType IsNot GetType(String) Then head.DataType = GetType(Object)
                Dim keys As IEnumerable(Of Object) = If(g.GroupOn = "*", {CObj("*")}, shown.Rows.Cast(Of System.Data.DataRow).Select(Function(r) r(g.GroupOn)).Distinct())
                For Each k As Object In keys.ToList()
                    Dim members As List(Of System.Data.DataRow) = shown.Rows.Cast(Of System.Data.DataRow).Where(Function(r) g.GroupOn = "*" OrElse Equals(r(g.GroupOn), k)).ToList()
                    Dim total As System.Data.DataRow = result.NewRow()
                    total(head) = g.Caption
                    For Each c As String In g.TotalOn.Split(","c)
                        Dim values As IEnumerable(Of Double) = members.Where(Function(r) Not r.IsNull(c)).Select(Function(r) CDbl(r(c)))
                        ' This stub always sums, whatever the group's Aggregate holds, and
                        ' AggregateEnum here offers only Sum. The host also offers other
                        ' aggregates, such as count and average.
                        total(c) = values.Sum()
                    Next
                    If GroupAboveData Then result.Rows.Add(total)
                    members.ForEach(Sub(r) result.ImportRow(r))
                    If Not GroupAboveData Then result.Rows.Add(total)
                Next
                shown = result
            Next
            Show(New DataView(shown))
        End Sub

        ''' <summary>Writes the shown rows to an .xls workbook.</summary>
        Public Sub SaveExcel(ByVal file As String, ByVal sheetName As String, Optional ByVal flags As SaveExcelFlags = Nothing)
            If flags Is Nothing Then flags = New SaveExcelFlags
            Dim book As New HSSFWorkbook
            Dim sheet = book.CreateSheet(sheetName)
            Dim columns As List(Of DataGridViewColumn) = Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible OrElse Not flags.VisibleOnly).OrderBy(Function(c) c.DisplayIndex).ToList()
            Dim start As Integer = If(flags.RowNumber, 1, 0)
            Dim head = sheet.CreateRow(0)
            For j As Integer = 0 To columns.Count - 1
                head.CreateCell(j + start).SetCellValue(columns(j).HeaderText)
            Next
            Dim shown As DataView = TryCast(Source.DataSource, DataView)
            For i As Integer = 0 To shown.Count - 1
                Dim line = sheet.CreateRow(i + 1)
                If flags.RowNumber Then line.CreateCell(0).SetCellValue(i + 1)
                For j As Integer = 0 To columns.Count - 1
                    Dim v As Object = shown(i)(columns(j).DataPropertyName)
                    If TypeOf v Is Double OrElse TypeOf v Is Long OrElse TypeOf v Is Integer Then
                        line.CreateCell(j + start).SetCellValue(CDbl(v))
                    ElseIf Not TypeOf v Is DBNull Then
                        line.CreateCell(j + start).SetCellValue(CStr(v))
                    End If
                Next
            Next
            Directory.CreateDirectory(Path.GetDirectoryName(file.Replace("\", Path.DirectorySeparatorChar)))
            Using s As New FileStream(file.Replace("\", Path.DirectorySeparatorChar), FileMode.Create)
                book.Write(s)
            End Using
        End Sub
    End Class

    Public Class SaveExcelFlags
        Public RowNumber As Boolean
        Public CellStyle As Boolean
        Public VisibleOnly As Boolean
    End Class

    Public Class SubtotalGroup
        Public Aggregate As AggregateEnum = AggregateEnum.Sum
        Public GroupOn As String = "*"
        Public TotalOn As String
        Public Caption As String
    End Class

    Public Class ColCollection
        Implements IEnumerable
        Private ReadOnly Owner As Table

        Friend Sub New(ByVal owner As Table)
            Me.Owner = owner
        End Sub

        Private ReadOnly Property Shown As List(Of DataGridViewColumn)
            Get
                Return Owner.Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As Col
            Get
                If TypeOf index Is String Then Return New Col(Owner.Grid.Columns(CStr(index)))
                Return New Col(Shown(CInt(index)))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Shown.Count
            End Get
        End Property

        Public Function Contains(ByVal name As String) As Boolean
            Return Owner.Grid.Columns.Contains(name)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Shown.Select(Function(c) New Col(c)).GetEnumerator()
        End Function
    End Class

    Public Class Col
        Public ReadOnly Column As DataGridViewColumn

        Public Sub New(ByVal column As DataGridViewColumn)
            Me.Column = column
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Column.DataPropertyName
            End Get
        End Property

        Public ReadOnly Property IsNumeric As Boolean
            Get
                Return {GetType(Double), GetType(Long), GetType(Integer), GetType(Decimal)}.Contains(Column.ValueType)
            End Get
        End Property

        Public ReadOnly Property IsDate As Boolean
            Get
                Return Column.ValueType Is GetType(Date)
            End Get
        End Property
    End Class

    ''' <summary>Rows built by a table builder, ready for Table.DataSource.</summary>
    Public Class fxDataSource
        Public ReadOnly Base As System.Data.DataTable

        Public Sub New(ByVal base As System.Data.DataTable)
            Me.Base = base
        End Sub

        ''' <summary>Joins another source on a key: its other columns are added, unmatched keys become new rows.</summary>
        Public Sub Combine(ByVal key As String, ByVal other As fxDataSource, ByVal otherKey As String)
            For Each c As System.Data.DataColumn In other.Base.Columns
                If c.ColumnName <> otherKey AndAlso Not Base.Columns.Contains(c.ColumnName) Then Base.Columns.Add(c.ColumnName, c.DataType).Caption = c.Caption
            Next
            For Each o As System.Data.DataRow In other.Base.Rows
                Dim r As System.Data.DataRow = Base.Rows.Cast(Of System.Data.DataRow).FirstOrDefault(Function(x) Equals(x(key), o(otherKey)))
                If r Is Nothing Then r = Base.NewRow() : r(key) = o(otherKey) : Base.Rows.Add(r)
                For Each c As System.Data.DataColumn In other.Base.Columns
                    If c.ColumnName <> otherKey Then r(c.ColumnName) = o(c)
                Next
            Next
            Base.AcceptChanges()
        End Sub
    End Class

    ''' <summary>Builds a select over one table or joined tables.</summary>
    Public Class SQLJoinTableBuilder
        Public ConnectionName As String = "erp"
        Public Filter As String
        Public Order As String
        Protected From As String
        Protected ReadOnly Columns As New List(Of String)

        Public Sub New(ByVal name As String, ByVal table As String)
            From = "{" & table & "}"
        End Sub

        Public Sub AddTable(ByVal table1 As String, ByVal cols1() As String, ByVal table2 As String, ByVal cols2() As String, Optional ByVal mode As JoinModeEnum = JoinModeEnum.InnerJoin)
            Dim joins As String = String.Join(" and ", cols1.Select(Function(c, i) "{" & table1 & "}.[" & c & "] = {" & table2 & "}.[" & cols2(i) & "]"))
            From &= If(mode = JoinModeEnum.LeftJoin, " left join ", " inner join ") & "{" & table2 & "} on " & joins
        End Sub

        Public Sub AddCols(ByVal ParamArray cols() As String)
            Columns.AddRange(cols)
        End Sub

        Public Sub AddExp(ByVal name As String, ByVal expression As String)
            Columns.Add(expression & " as [" & name & "]")
        End Sub

        Protected Function Where() As String
            Return If(String.IsNullOrEmpty(Filter), "", " where " & Filter)
        End Function

        Protected Function OrderBy() As String
            Return If(String.IsNullOrEmpty(Order), "", " order by " & Order)
        End Function

        Public Overridable Function BuildDataSource() As fxDataSource
            Return New fxDataSource(Query("select " & If(Columns.Count = 0, "*", String.Join(",", Columns)) & " from " & From & Where() & OrderBy(), ConnectionName))
        End Function
    End Class

    ''' <summary>Builds a grouped select with sums, and a total row where VerticalTotal.</summary>
    Public Class SQLGroupTableBuilder
        Inherits SQLJoinTableBuilder
        Public VerticalTotal As Boolean
        Public ReadOnly Groups As New BuilderDefs
        Public ReadOnly Totals As New BuilderDefs

        Public Sub New(ByVal name As String, ByVal table As String)
            MyBase.New(name, table)
        End Sub

        Public Overrides Function BuildDataSource() As fxDataSource
            Dim picks As IEnumerable(Of String) = Groups.Items.Select(Function(g) g.Column & " as [" & g.Name & "]").Concat(Totals.Items.Select(Function(d) "sum(" & d.Column & ") as [" & d.Name & "]"))
            Dim text As String = "select " & String.Join(",", picks) & " from " & From & Where()
            If Groups.Items.Count > 0 Then text &= " group by " & String.Join(",", Groups.Items.Select(Function(g) g.Column))
            Dim t As System.Data.DataTable = Query(text, ConnectionName, Totals.Items.Select(Function(x) x.Name).ToList())
            For Each c In Totals.Items.Where(Function(x) x.Caption IsNot Nothing)
                t.Columns(c.Name).Caption = c.Caption
            Next
            If VerticalTotal Then
                Dim total As System.Data.DataRow = t.NewRow()
                If Groups.Items.Count > 0 Then total(Groups.Items(0).Name) = "总计"
                For Each x In Totals.Items
                    total(x.Name) = t.Rows.Cast(Of System.Data.DataRow).Where(Function(r) Not r.IsNull(x.Name)).Sum(Function(r) CDbl(r(x.Name)))
                Next
                t.Rows.Add(total)
                t.AcceptChanges()
            End If
            Return New fxDataSource(t)
        End Function
    End Class

    Public Class BuilderDefs
        Friend ReadOnly Items As New List(Of BuilderDef)

        Public Sub AddDef(ByVal column As String, Optional ByVal name As String = Nothing, Optional ByVal caption As String = Nothing, Optional ByVal flag As Boolean = False)
            Items.Add(New BuilderDef With {.Column = column, .Name = If(name, column.Split("."c).Last()), .Caption = caption})
        End Sub
    End Class

    Friend Class BuilderDef
        Public Column As String
        Public Name As String
        Public Caption As String
    End Class

End Namespace
