' Stand-in for the host application's data objects (tables, rows, SQL commands) over SQLite.
' Not the host itself.

Namespace Foxtable

    Public Enum DataRowState
        Detached = System.Data.DataRowState.Detached
        Unchanged = System.Data.DataRowState.Unchanged
        Added = System.Data.DataRowState.Added
        Deleted = System.Data.DataRowState.Deleted
        Modified = System.Data.DataRowState.Modified
    End Enum

    Public Module Sql
        ''' <summary>Turns the code's Access dialect into SQLite: {T}, #date#, select top N.</summary>
        Public Function Translate(ByVal text As String) As String
            ' Only three forms are rewritten here: {…} names, #…# dates and a leading top. Any
            ' other Access syntax reaches SQLite unchanged. For example, & between two strings
            ' joins them in Access, but SQLite reads it as a bitwise AND of numbers.
            If String.IsNullOrEmpty(text) Then Return text
            text = Regex.Replace(text, "\{([^}]+)\}", "[$1]")
            text = Regex.Replace(text, "#([^#]+)#", Function(m) "'" & Date.Parse(m.Groups(1).Value).ToString("yyyy-MM-dd HH:mm:ss") & "'")
            ' Only a "select top N" at the very start of the text becomes a trailing "limit N". A
            ' top inside a subquery therefore reaches SQLite unchanged, although Access accepts it
            ' there. Access's top N also keeps every row tied on the order by values, which limit
            ' N cuts off: "select top 2" over the ordered values 5, 4, 4 gives three rows in
            ' Access and two here.
            Dim top As Match = Regex.Match(text, "^\s*select\s+top\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If top.Success Then text = "select " & text.Substring(top.Length) & " limit " & top.Groups(1).Value
            Return text
        End Function

        Friend Function Bind(ByVal cmd As SqliteCommand, ByVal value As Object) As SqliteParameter
            If TypeOf value Is Date Then value = CDate(value).ToString("yyyy-MM-dd HH:mm:ss")
            Dim p As New SqliteParameter With {.Value = If(value, DBNull.Value)}
            cmd.Parameters.Add(p)
            Return p
        End Function

        ''' <summary>Runs a select and gives its rows; columns named in numeric are Double.</summary>
        Friend Function Query(ByVal text As String, ByVal connection As String, Optional ByVal numeric As ICollection(Of String) = Nothing) As System.Data.DataTable
            Dim t As New System.Data.DataTable
            Using cn As SqliteConnection = Connections.Open(connection), cmd As New SqliteCommand(Translate(text), cn), rd As SqliteDataReader = cmd.ExecuteReader()
                For i As Integer = 0 To rd.FieldCount - 1
                    Dim ty As Type = rd.GetFieldType(i)
                    If (numeric IsNot Nothing AndAlso numeric.Contains(rd.GetName(i))) OrElse ty Is GetType(Single) OrElse ty Is GetType(Decimal) Then ty = GetType(Double)
                    t.Columns.Add(rd.GetName(i), If(ty Is GetType(Object), GetType(String), ty))
                Next
                While rd.Read()
                    Dim r As System.Data.DataRow = t.NewRow()
                    For i As Integer = 0 To rd.FieldCount - 1
                        If Not rd.IsDBNull(i) Then r(i) = Convert.ChangeType(rd.GetValue(i), t.Columns(i).DataType)
                    Next
                    t.Rows.Add(r)
                End While
                t.AcceptChanges()
            End Using
            Return t
        End Function
    End Module

    Public Class SQLCommand
        Public ConnectionName As String = "erp"
        Public CommandText As String
        Public ReadOnly Parameters As New SQLParameters

        Private Function Run(Of T)(ByVal work As Func(Of SqliteCommand, T)) As T
            Using cn As SqliteConnection = Connections.Open(ConnectionName), cmd As New SqliteCommand(Translate(CommandText), cn)
                For Each v As Object In Parameters.Values
                    Bind(cmd, v)
                Next
                Return work(cmd)
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Run(Function(c) c.ExecuteNonQuery())
        End Function

        Public Function ExecuteScalar() As Object
            Dim v As Object = Run(Function(c) c.ExecuteScalar())
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Function

        Public Function ExecuteReader() As DataTable
            Return New DataTable("", Nothing, Query(CommandText, ConnectionName), Nothing)
        End Function
    End Class

    ''' <summary>The ? parameters of an SQLCommand, in the order added.</summary>
    Public Class SQLParameters
        Friend ReadOnly Values As New List(Of Object)

        Public Sub Add(ByVal name As String, ByVal value As Object)
            Values.Add(value)
        End Sub

        Public Sub Clear()
            Values.Clear()
        End Sub
    End Class

    Public Class DataTableCollection
        Private Items As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal name As String) As DataTable
            Get
                Return Items(name)
            End Get
        End Property

        Public Sub Add(ByVal t As DataTable)
            Items(t.Name) = t
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub

        ''' <summary>Drops the unsaved edits of every table.</summary>
        Public Sub RejectChanges()
            For Each t As DataTable In Items.Values
                t.RejectChanges()
            Next
        End Sub
    End Class

    ''' <summary>A table's loaded rows: a copy of a database table, or rows given by a query.</summary>
    Public Class DataTable
        Public ReadOnly Name As String
        Public ReadOnly SourceTable As String
        Public Base As System.Data.DataTable
        Public LoadFilter As String
        Public LoadOrder As String
        Public ConnectionName As String = "erp"
        Friend Def As XElement
        Friend Views As New List(Of Table)
        Private Styles As New Dictionary(Of String, CellStyle)

        Public Sub New(ByVal name As String, ByVal source As String, ByVal data As System.Data.DataTable, ByVal def As XElement)
            Me.Name = name : SourceTable = source : Me.Def = def
            If def IsNot Nothing Then LoadFilter = def.@filter : LoadOrder = def.@order
            Base = If(data, New System.Data.DataTable(name))
            If source IsNot Nothing Then Load()
        End Sub

        Public Sub Load(Optional ByVal async As Boolean = False)
            Dim text As String = "select * from [" & SourceTable & "]"
            If Not String.IsNullOrEmpty(LoadFilter) Then text &= " where " & LoadFilter
            If Not String.IsNullOrEmpty(LoadOrder) Then text &= " order by " & LoadOrder
            Dim t As System.Data.DataTable = Query(text, ConnectionName)
            If Base.Columns.Count = 0 Then
                Base.Merge(t)
            Else
                Base.Rows.Clear()
                For Each r As System.Data.DataRow In t.Rows
                    Base.ImportRow(r)
                Next
            End If
            Base.AcceptChanges()
            Refresh()
        End Sub

        ''' <summary>Shows the rows again in every grid of this table.</summary>
        Friend Sub Refresh()
            For Each v As Table In Views
                v.Rebind()
            Next
        End Sub

        ''' <summary>Writes the inserts, updates and deletes to the database.</summary>
        Public Sub Save()
            For Each r As System.Data.DataRow In Base.Rows.Cast(Of System.Data.DataRow).ToList()
                SaveRow(r)
            Next
        End Sub

        Friend Sub SaveRow(ByVal r As System.Data.DataRow)
            If r.RowState = System.Data.DataRowState.Unchanged OrElse r.RowState = System.Data.DataRowState.Detached Then Return
            ' An update writes only the columns that changed.
            Dim cols As List(Of System.Data.DataColumn) = Base.Columns.Cast(Of System.Data.DataColumn).Where(Function(c) c.ColumnName <> "_Identify" AndAlso c.Expression = "" AndAlso (r.RowState <> System.Data.DataRowState.Modified OrElse Not Equals(r(c, System.Data.DataRowVersion.Original), r(c)))).ToList()
            If r.RowState = System.Data.DataRowState.Modified AndAlso cols.Count = 0 Then r.AcceptChanges() : Return
            Using cn As SqliteConnection = Connections.Open(ConnectionName), cmd As New SqliteCommand("", cn)
                If r.RowState = System.Data.DataRowState.Deleted Then
                    cmd.CommandText = "delete from [" & SourceTable & "] where [_Identify] = ?"
                    Bind(cmd, r("_Identify", System.Data.DataRowVersion.Original))
                ElseIf r.RowState = System.Data.DataRowState.Added Then
                    cols = cols.Where(Function(c) Not r.IsNull(c)).ToList()
                    cmd.CommandText = "insert into [" & SourceTable & "] (" & String.Join(",", cols.Select(Function(c) "[" & c.ColumnName & "]")) & ") values (" & String.Join(",", cols.Select(Function(c) "?")) & ")"
                    If cols.Count = 0 Then cmd.CommandText = "insert into [" & SourceTable & "] default values"
                    cols.ForEach(Sub(c) Bind(cmd, r(c)))
                Else
                    cmd.CommandText = "update [" & SourceTable & "] set " & String.Join(",", cols.Select(Function(c) "[" & c.ColumnName & "] = ?")) & " where [_Identify] = ?"
                    cols.ForEach(Sub(c) Bind(cmd, r(c)))
                    Bind(cmd, r("_Identify"))
                End If
                cmd.ExecuteNonQuery()
                If r.RowState = System.Data.DataRowState.Added Then
                    cmd.CommandText = "select last_insert_rowid()" : cmd.Parameters.Clear()
                    Base.Columns("_Identify").ReadOnly = False
                    r("_Identify") = cmd.ExecuteScalar()
                End If
            End Using
            r.AcceptChanges()
        End Sub

        Public Sub RejectChanges()
            Base.RejectChanges()
        End Sub

        Public Function HasChanges() As Boolean
            Return Base.GetChanges() IsNot Nothing
        End Function

        Public Function [Select](ByVal filter As String, Optional ByVal sort As String = "") As List(Of DataRow)
            Return Base.Select(filter, sort).Select(Function(r) New DataRow(Me, r)).ToList()
        End Function

        Public Function Find(ByVal filter As String, Optional ByVal sort As String = "") As DataRow
            Return [Select](filter, sort).FirstOrDefault()
        End Function

        Public Function AddNew() As DataRow
            Dim r As System.Data.DataRow = Base.NewRow()
            For Each c As System.Data.DataColumn In Base.Columns
                If c.DataType Is GetType(Boolean) AndAlso c.Expression = "" Then r(c) = False
            Next
            ' A column's default value from the definition (default="单据类型=2,…").
            If Def IsNot Nothing AndAlso Def.@default IsNot Nothing Then
                For Each pair As String In Def.@default.Split(","c)
                    r(pair.Split("="c)(0)) = pair.Split("="c)(1)
                Next
            End If
            Dim row As New DataRow(Me, r)
            If Def IsNot Nothing AndAlso Def.@DataRowAdding IsNot Nothing Then Invoke(Def.@DataRowAdding, New DataRowEventArgs With {.DataRow = row})
            Base.Rows.Add(r)
            Return row
        End Function

        Public Sub DeleteFor(ByVal filter As String)
            For Each r As System.Data.DataRow In Base.Select(filter)
                r.Delete()
            Next
        End Sub

        Public ReadOnly Property DataRows As DataRowList
            Get
                Return New DataRowList(Me)
            End Get
        End Property

        Public Function Compute(ByVal expression As String, Optional ByVal filter As String = "") As Object
            Dim v As Object = Base.Compute(expression, filter)
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Function

        ''' <summary>The distinct values of a column, joined by |.</summary>
        Public Function GetComboListString(ByVal column As String, Optional ByVal filter As String = "", Optional ByVal sort As String = "") As String
            Return String.Join("|", Base.Select(filter, sort).Where(Function(r) Not r.IsNull(column)).Select(Function(r) CStr(r(column))).Distinct())
        End Function

        Public ReadOnly Property SysStyles(ByVal name As String) As CellStyle
            Get
                Return Style(name)
            End Get
        End Property

        ''' <summary>A cell style of this table: from the project definition, or made on first use.</summary>
        Public Function Style(ByVal name As String) As CellStyle
            If Not Styles.ContainsKey(name) Then
                Dim s As New CellStyle
                Dim d As XElement = If(Def Is Nothing, Nothing, Def.Elements("Style").FirstOrDefault(Function(x) x.@name = name))
                If d IsNot Nothing Then s.BackColor = Color.FromName(d.@BackColor) : s.ForeColor = Color.FromName(d.@ForeColor)
                Styles(name) = s
            End If
            Return Styles(name)
        End Function

        Public ReadOnly Property DataCols As DataColCollection
            Get
                Return New DataColCollection(Me)
            End Get
        End Property
    End Class

    ''' <summary>The loaded rows of a DataTable; Clear deletes them all (Save writes the deletes).</summary>
    Public Class DataRowList
        Inherits List(Of DataRow)

        Public Sub New(ByVal owner As DataTable)
            MyBase.New(owner.Base.Rows.Cast(Of System.Data.DataRow).Where(Function(r) r.RowState <> System.Data.DataRowState.Deleted).Select(Function(r) New DataRow(owner, r)))
        End Sub

        Public Shadows Sub Clear(Optional ByVal all As Boolean = False)
            ForEach(Sub(r) r.Delete())
        End Sub
    End Class

    Public Class CellStyle
        Public BackColor As Color = Color.Empty
        Public ForeColor As Color = Color.Empty
    End Class

    Public Class DataColCollection
        Private ReadOnly Owner As DataTable

        Friend Sub New(ByVal owner As DataTable)
            Me.Owner = owner
        End Sub

        ''' <summary>Adds a column; with an expression it is computed from the others.</summary>
        Public Sub Add(ByVal name As String, ByVal type As Type, Optional ByVal expression As String = "")
            Owner.Base.Columns.Add(name, type, expression)
            Owner.Refresh()
        End Sub
    End Class

    ''' <summary>One row of a DataTable.</summary>
    Public Class DataRow
        Public ReadOnly Base As System.Data.DataRow
        Private ReadOnly Owner As DataTable

        Public Sub New(ByVal owner As DataTable, ByVal base As System.Data.DataRow)
            Me.Owner = owner : Me.Base = base
        End Sub

        Default Public Property Item(ByVal column As String) As Object
            Get
                Dim v As Object = Base(column)
                Return If(TypeOf v Is DBNull, Nothing, v)
            End Get
            Set(ByVal value As Object)
                If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "" AndAlso Base.Table.Columns(column).DataType IsNot GetType(String)) Then value = DBNull.Value
                Base(column) = value
            End Set
        End Property

        Public ReadOnly Property RowState As DataRowState
            Get
                Return CType(Base.RowState, DataRowState)
            End Get
        End Property

        Public Function IsNull(ByVal column As String) As Boolean
            Return Base.IsNull(column)
        End Function

        Public Sub Save()
            Owner.SaveRow(Base)
        End Sub

        Public Sub Delete()
            Base.Delete()
        End Sub
    End Class

    ''' <summary>A row as a grid shows it.</summary>
    Public Class Row
        Inherits DataRow

        Public Sub New(ByVal owner As DataTable, ByVal base As System.Data.DataRow)
            MyBase.New(owner, base)
        End Sub

        Public ReadOnly Property DataRow As DataRow
            Get
                Return Me
            End Get
        End Property
    End Class

End Namespace
