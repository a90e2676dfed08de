' Stand-in for SubSonic 2's fluent query builder (SqlQuery, Select, Delete, Constraint, Aggregate, OrderBy):
' builds parameterised SQL and runs it through the SQL Server stand-in (SqlServerStandIn.Db).
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.SubSonic

    Public Enum AggregateFunction
        Count
        Sum
        Avg
        Min
        Max
        GroupBy
    End Enum

    Public Enum Comparison
        [Equals]
        NotEquals
        [Like]
        NotLike
        GreaterThan
        GreaterOrEquals
        LessThan
        LessOrEquals
        [In]
        NotIn
    End Enum

    Public Class OrderBy
        Friend ReadOnly ColumnName As String
        Friend ReadOnly Descending As Boolean

        Private Sub New(columnName As String, descending As Boolean)
            Me.ColumnName = columnName
            Me.Descending = descending
        End Sub

        Public Shared Function Asc(columnName As String) As OrderBy
            Return New OrderBy(columnName, False)
        End Function

        Public Shared Function Desc(columnName As String) As OrderBy
            Return New OrderBy(columnName, True)
        End Function
    End Class

    Public Class [Aggregate]
        Friend ReadOnly Column As TableSchema.TableColumn
        Friend ReadOnly ColumnText As String
        Friend ReadOnly AliasName As String
        Friend ReadOnly [Function] As AggregateFunction

        Public Sub New(column As TableSchema.TableColumn, aggregateFunction As AggregateFunction)
            Me.New(column, Nothing, aggregateFunction)
        End Sub

        Public Sub New(column As TableSchema.TableColumn, aliasName As String, aggregateFunction As AggregateFunction)
            Me.Column = column
            Me.AliasName = aliasName
            Me.Function = aggregateFunction
        End Sub

        ''' <summary>columnName is emitted as written (e.g. X.YColumn.QualifiedName) unless it names a column of the query's tables.</summary>
        Public Sub New(columnName As String, aliasName As String, aggregateFunction As AggregateFunction)
            Me.ColumnText = columnName
            Me.AliasName = aliasName
            Me.Function = aggregateFunction
        End Sub
    End Class

    ''' <summary>Gathers the parameters of one statement (sub-selects included); BuildSqlStatement writes the values inline instead.</summary>
    Friend Class SqlBuild
        Public ReadOnly Parameters As New List(Of KeyValuePair(Of String, Object))
        Public ReadOnly Inline As Boolean

        Public Sub New(inline As Boolean)
            Me.Inline = inline
        End Sub

        Public Function Add(value As Object) As String
            If Inline Then Return Literal(value)
            Dim name = "@p" & Parameters.Count.ToString(CultureInfo.InvariantCulture)
            Parameters.Add(New KeyValuePair(Of String, Object)(name, If(value Is Nothing, DBNull.Value, value)))
            Return name
        End Function

        Public Shared Function Literal(value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return "NULL"
            If TypeOf value Is String OrElse TypeOf value Is Char OrElse TypeOf value Is Guid Then Return "'" & value.ToString().Replace("'", "''") & "'"
            If TypeOf value Is Date Then Return "'" & DirectCast(value, Date).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
            If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), "1", "0")
            If TypeOf value Is [Enum] Then Return Convert.ToInt64(value).ToString(CultureInfo.InvariantCulture)
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class SqlQuery
        Private Enum JoinKind
            Inner
            LeftOuter
        End Enum

        Private Class JoinItem
            Public Kind As JoinKind
            Public Table As TableSchema.Table
            Public JoinColumn As TableSchema.TableColumn
            Public OnColumn As TableSchema.TableColumn
        End Class

        Friend Class Condition
            Public Column As Object              ' String or TableSchema.TableColumn
            Public Op As String                  ' "=", "<>", ">", "<", ">=", "<=", "LIKE", "NOT LIKE", "IN", "NOT IN", "BETWEEN", "IS NULL", "IS NOT NULL"
            Public Values As List(Of Object)
            Public SubQuery As SqlQuery
            Public Conjunction As String = "AND"  ' how it joins the condition before it: "AND" or "OR"
            Public Open As String = ""           ' "(" where AndExpression opens a group
            Public Close As String = ""          ' ")" where CloseExpression ends one
        End Class

        Friend ReadOnly SelectItems As New List(Of Object)   ' String, TableSchema.TableColumn or Aggregate
        Private ReadOnly FromTables As New List(Of TableSchema.Table)
        Private ReadOnly Joins As New List(Of JoinItem)
        Friend ReadOnly Conditions As New List(Of Condition)
        Private ReadOnly Orders As New List(Of OrderBy)
        Private _pageIndex As Integer
        Private _pageSize As Integer
        Friend IsDelete As Boolean

        Public Sub New()
        End Sub

        ' ---- building --------------------------------------------------------------------------

        Public Function From(table As TableSchema.Table) As SqlQuery
            If table Is Nothing Then Throw New ArgumentNullException(NameOf(table))
            FromTables.Add(table)
            Return Me
        End Function

        Public Function From(Of T As {ActiveRecord(Of T), New})() As SqlQuery
            Return From(ActiveRecord(Of T).SchemaOf())
        End Function

        ''' <summary>INNER JOIN joinColumn's table ON onColumn = joinColumn.</summary>
        Public Function InnerJoin(joinColumn As TableSchema.TableColumn, onColumn As TableSchema.TableColumn) As SqlQuery
            Return AddJoin(JoinKind.Inner, joinColumn, onColumn)
        End Function

        Public Function LeftOuterJoin(joinColumn As TableSchema.TableColumn, onColumn As TableSchema.TableColumn) As SqlQuery
            Return AddJoin(JoinKind.LeftOuter, joinColumn, onColumn)
        End Function

        Private Function AddJoin(kind As JoinKind, joinColumn As TableSchema.TableColumn, onColumn As TableSchema.TableColumn) As SqlQuery
            Dim table = joinColumn.Table
            ' The first argument's table is the one joined; should it already be in the query, join the other one.
            If HasTable(table) AndAlso Not HasTable(onColumn.Table) Then table = onColumn.Table
            Joins.Add(New JoinItem With {.Kind = kind, .Table = table, .JoinColumn = joinColumn, .OnColumn = onColumn})
            Return Me
        End Function

        Private Function HasTable(table As TableSchema.Table) As Boolean
            Return AllTables().Any(Function(t) String.Equals(t.Name, table.Name, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Function AllTables() As IEnumerable(Of TableSchema.Table)
            Return FromTables.Concat(Joins.Select(Function(j) j.Table))
        End Function

        Public Function Where(columnName As String) As Constraint
            Return New Constraint(Me, columnName)
        End Function

        Public Function Where(column As TableSchema.TableColumn) As Constraint
            Return New Constraint(Me, column)
        End Function

        Public Function [And](columnName As String) As Constraint
            Return New Constraint(Me, columnName)
        End Function

        Public Function [And](column As TableSchema.TableColumn) As Constraint
            Return New Constraint(Me, column)
        End Function

        Public Function AndExpression(columnName As String) As Constraint
            Return New Constraint(Me, columnName, "AND", "(")
        End Function

        Public Function [Or](columnName As String) As Constraint
            Return New Constraint(Me, columnName, "OR")
        End Function

        Public Function CloseExpression() As SqlQuery
            Conditions.Last().Close &= ")"
            Return Me
        End Function

        Public Function OrderAsc(ParamArray columns() As String) As SqlQuery
            For Each c In columns
                Orders.Add(OrderBy.Asc(c))
            Next
            Return Me
        End Function

        Public Function OrderDesc(ParamArray columns() As String) As SqlQuery
            For Each c In columns
                Orders.Add(OrderBy.Desc(c))
            Next
            Return Me
        End Function

        ''' <summary>Page currentPage (from 1) of pageSize rows.</summary>
        Public Function Paged(currentPage As Integer, pageSize As Integer) As SqlQuery
            _pageIndex = Math.Max(currentPage, 1)
            _pageSize = pageSize
            Return Me
        End Function

        ' ---- SQL text --------------------------------------------------------------------------

        Private Shared ReadOnly BareNameRx As New Regex("^\[?(\w+)\]?$")
        Private Shared ReadOnly LeadingNameRx As New Regex("^(DISTINCT\s+)?\[?(\w+)\]?(\s+(?:AS\s+)?(?:\[[^\]]+\]|\w+))?$", RegexOptions.IgnoreCase)

        ''' <summary>A column of the FROM tables (first match), else of the joined tables (last match); Nothing when none has it.</summary>
        Friend Function FindColumn(columnName As String) As TableSchema.TableColumn
            For Each t In FromTables
                Dim c = t.GetColumn(columnName)
                If c IsNot Nothing Then Return c
            Next
            Dim found As TableSchema.TableColumn = Nothing
            For Each j In Joins
                Dim c = j.Table.GetColumn(columnName)
                If c IsNot Nothing Then found = c
            Next
            Return found
        End Function

        Friend Shared Function ColumnSql(c As TableSchema.TableColumn) As String
            Return "[" & c.Table.Name & "].[" & c.ColumnName & "]"
        End Function

        ''' <summary>A column name of the query's tables -> [Table].[Column]; any other text as written.</summary>
        Friend Function Resolve(column As Object) As String
            If TypeOf column Is TableSchema.TableColumn Then Return ColumnSql(DirectCast(column, TableSchema.TableColumn))
            Dim text = CStr(column).Trim()
            Dim m = BareNameRx.Match(text)
            If m.Success Then
                Dim c = FindColumn(m.Groups(1).Value)
                If c IsNot Nothing Then Return ColumnSql(c)
            End If
            Return text
        End Function

        ''' <summary>A select-list string: a column name, optionally after DISTINCT and before an alias, is qualified; the rest as written.</summary>
        Private Function ResolveSelectText(text As String) As String
            Dim m = LeadingNameRx.Match(text.Trim())
            If m.Success Then
                Dim c = FindColumn(m.Groups(2).Value)
                If c IsNot Nothing Then Return m.Groups(1).Value & ColumnSql(c) & m.Groups(3).Value
            End If
            Return text
        End Function

        Private Shared Function Bracket(name As String) As String
            Return "[" & name & "]"
        End Function

        Private Function SelectList(defaultTable As TableSchema.Table) As String
            Dim parts As New List(Of String)
            If SelectItems.Count = 0 Then
                Dim tables = If(defaultTable IsNot Nothing AndAlso HasTable(defaultTable), {defaultTable}, AllTables().ToArray())
                For Each t In tables
                    If t.Columns.Count = 0 Then
                        parts.Add(Bracket(t.Name) & ".*")
                    Else
                        parts.AddRange(t.Columns.Select(Function(c) ColumnSql(c)))
                    End If
                Next
            End If
            For Each item In SelectItems
                If TypeOf item Is TableSchema.TableColumn Then
                    Dim c = DirectCast(item, TableSchema.TableColumn)
                    parts.Add(ColumnSql(c) & If(c.AliasName IsNot Nothing, " AS " & Bracket(c.AliasName), ""))
                ElseIf TypeOf item Is [Aggregate] Then
                    Dim a = DirectCast(item, [Aggregate])
                    Dim expr = AggregateColumn(a)
                    Dim aliasName = a.AliasName
                    If a.Function <> AggregateFunction.GroupBy Then
                        expr = a.Function.ToString().ToUpperInvariant() & "(" & expr & ")"
                        If aliasName Is Nothing AndAlso a.Column IsNot Nothing Then aliasName = a.Column.ColumnName
                    End If
                    parts.Add(expr & If(aliasName IsNot Nothing, " AS " & Bracket(aliasName), ""))
                Else
                    parts.Add(ResolveSelectText(CStr(item)))
                End If
            Next
            Return String.Join(", ", parts)
        End Function

        Private Function AggregateColumn(a As [Aggregate]) As String
            Return If(a.Column IsNot Nothing, ColumnSql(a.Column), Resolve(a.ColumnText))
        End Function

        Friend Function BuildSql(build As SqlBuild, Optional defaultTable As TableSchema.Table = Nothing) As String
            If FromTables.Count = 0 Then Throw New InvalidOperationException("The query has no From table.")
            Dim nl = Environment.NewLine
            Dim sb As New StringBuilder()
            If IsDelete Then
                sb.Append("DELETE FROM ").Append(Bracket(FromTables(0).Name)).Append(nl)
            Else
                sb.Append("SELECT ").Append(SelectList(defaultTable)).Append(nl)
                sb.Append("FROM ").Append(String.Join(", ", FromTables.Select(Function(t) Bracket(t.Name)))).Append(nl)
                For Each j In Joins
                    Dim other = If(j.Table Is j.JoinColumn.Table, j.OnColumn, j.JoinColumn)
                    Dim own = If(j.Table Is j.JoinColumn.Table, j.JoinColumn, j.OnColumn)
                    sb.Append(If(j.Kind = JoinKind.Inner, "INNER JOIN ", "LEFT OUTER JOIN ")).Append(Bracket(j.Table.Name)) _
                      .Append(" ON ").Append(ColumnSql(other)).Append(" = ").Append(ColumnSql(own)).Append(nl)
                Next
            End If
            For i = 0 To Conditions.Count - 1
                sb.Append(If(i = 0, "WHERE ", Conditions(i).Conjunction & " ")).Append(Conditions(i).Open).Append(ConditionSql(Conditions(i), build)).Append(Conditions(i).Close).Append(nl)
            Next
            If Not IsDelete Then
                Dim groups = SelectItems.OfType(Of [Aggregate]).Where(Function(a) a.Function = AggregateFunction.GroupBy).ToList()
                If groups.Count > 0 Then
                    sb.Append("GROUP BY ").Append(String.Join(", ", groups.Select(Function(a) AggregateColumn(a)))).Append(nl)
                End If
                If Orders.Count > 0 Then
                    sb.Append("ORDER BY ").Append(String.Join(", ", Orders.Select(Function(o) Resolve(o.ColumnName) & If(o.Descending, " DESC", " ASC")))).Append(nl)
                End If
                If _pageSize > 0 Then
                    ' Paging is written as LIMIT/OFFSET text, so page 3 of 20 rows gives LIMIT 20
                    ' OFFSET 40. SubSonic 2's SQL Server 2005 generator pages with ROW_NUMBER()
                    ' instead.
                    sb.Append("LIMIT ").Append(_pageSize).Append(" OFFSET ").Append((_pageIndex - 1) * _pageSize).Append(nl)
                End If
            End If
            Return sb.ToString()
        End Function

        Private Function ConditionSql(c As Condition, build As SqlBuild) As String
            Dim col = Resolve(c.Column)
            Select Case c.Op
                Case "IS NULL", "IS NOT NULL"
                    Return col & " " & c.Op
                Case "BETWEEN"
                    Return col & " BETWEEN " & build.Add(c.Values(0)) & " AND " & build.Add(c.Values(1))
                Case "IN", "NOT IN"
                    If c.SubQuery IsNot Nothing Then Return col & " " & c.Op & " (" & c.SubQuery.BuildSql(build).TrimEnd() & ")"
                    ' An empty list: IN matches nothing, NOT IN everything.
                    If c.Values.Count = 0 Then Return If(c.Op = "IN", "1 = 0", "1 = 1")
                    Return col & " " & c.Op & " (" & String.Join(", ", c.Values.Select(Function(v) build.Add(v))) & ")"
                Case Else
                    Return col & " " & c.Op & " " & build.Add(c.Values(0))
            End Select
        End Function

        ''' <summary>The SQL text, values written inline; it ends with a line break.</summary>
        Public Function BuildSqlStatement() As String
            Return BuildSql(New SqlBuild(True))
        End Function

        Public Overrides Function ToString() As String
            Return BuildSqlStatement()
        End Function

        ' ---- running ---------------------------------------------------------------------------

        Friend Function ConnectionString() As String
            If FromTables.Count = 0 Then Throw New InvalidOperationException("The query has no From table.")
            Return SqlServerStandIn.Db.ConnectionString(FromTables(0).Provider)
        End Function

        Private Function Fill(Optional defaultTable As TableSchema.Table = Nothing) As DataTable
            Dim build As New SqlBuild(False)
            Dim sql = BuildSql(build, defaultTable)
            Return SqlServerStandIn.Db.Fill(ConnectionString(), sql, build.Parameters.ToArray())
        End Function

        Public Function ExecuteDataSet() As DataSet
            Dim ds As New DataSet()
            Dim table = Fill()
            table.TableName = "Table"
            ds.Tables.Add(table)
            Return ds
        End Function

        ''' <summary>An open reader; closing it closes its connection.</summary>
        Public Function ExecuteReader() As IDataReader
            Dim build As New SqlBuild(False)
            Dim sql = BuildSql(build)
            Dim conn = SqlServerStandIn.Db.Open(ConnectionString())
            Try
                Dim cmd = SqlServerStandIn.Db.CreateCommand(conn, sql)
                SqlServerStandIn.Db.AddParameters(cmd, build.Parameters)
                Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                conn.Dispose()
                Throw
            End Try
        End Function

        ''' <summary>The rows as a collection of records; with no select list, the record table's columns.</summary>
        Public Function ExecuteAsCollection(Of TList As New)() As TList
            Dim list As New TList()
            Dim loader = TryCast(list, IRecordList)
            If loader Is Nothing Then Throw New InvalidOperationException(GetType(TList).Name & " is not an ActiveList.")
            loader.LoadRows(Fill(loader.ItemSchema))
            Return list
        End Function

        ''' <summary>The first row as a record; Nothing when there is no row.</summary>
        Public Function ExecuteSingle(Of T As New)() As T
            Dim item As New T()
            Dim record = TryCast(item, IRecord)
            If record Is Nothing Then Throw New InvalidOperationException(GetType(T).Name & " is not an ActiveRecord.")
            Dim table = Fill(record.Schema)
            If table.Rows.Count = 0 Then Return Nothing
            record.LoadRow(table.Rows(0))
            Return item
        End Function

        ''' <summary>Runs the statement (a Delete); the number of rows affected.</summary>
        Public Function Execute() As Integer
            Dim build As New SqlBuild(False)
            Dim sql = BuildSql(build)
            Return SqlServerStandIn.Db.Execute(ConnectionString(), sql, build.Parameters.ToArray())
        End Function
    End Class

    Public Class [Select]
        Inherits SqlQuery

        Public Sub New()
        End Sub

        Public Sub New(ParamArray columns() As String)
            If columns IsNot Nothing Then SelectItems.AddRange(columns.Where(Function(c) c IsNot Nothing))
        End Sub

        Public Sub New(ParamArray aggregates() As [Aggregate])
            If aggregates IsNot Nothing Then SelectItems.AddRange(aggregates.Where(Function(a) a IsNot Nothing))
        End Sub

        Public Sub New(ParamArray columns() As TableSchema.TableColumn)
            If columns IsNot Nothing Then SelectItems.AddRange(columns.Where(Function(c) c IsNot Nothing))
        End Sub
    End Class

    Public Class Delete
        Inherits SqlQuery

        Public Sub New()
            IsDelete = True
        End Sub
    End Class

    ''' <summary>A column awaiting its comparison; each member adds the condition to the query and returns the query.</summary>
    Public Class Constraint
        Private ReadOnly _query As SqlQuery
        Private ReadOnly _column As Object
        Private ReadOnly _conjunction As String
        Private ReadOnly _open As String

        Friend Sub New(query As SqlQuery, column As Object, Optional conjunction As String = "AND", Optional open As String = "")
            _query = query
            _column = column
            _conjunction = conjunction
            _open = open
        End Sub

        Private Function Add(op As String, values As IEnumerable(Of Object), Optional subQuery As SqlQuery = Nothing) As SqlQuery
            _query.Conditions.Add(New SqlQuery.Condition With {.Column = _column, .Op = op, .Values = values.ToList(), .SubQuery = subQuery, .Conjunction = _conjunction, .Open = _open})
            Return _query
        End Function

        Public Function IsEqualTo(value As Object) As SqlQuery
            Return Add("=", {value})
        End Function

        Public Function IsNotEqualTo(value As Object) As SqlQuery
            Return Add("<>", {value})
        End Function

        Public Function IsGreaterThan(value As Object) As SqlQuery
            Return Add(">", {value})
        End Function

        Public Function IsGreaterThanOrEqualTo(value As Object) As SqlQuery
            Return Add(">=", {value})
        End Function

        Public Function IsLessThan(value As Object) As SqlQuery
            Return Add("<", {value})
        End Function

        Public Function IsLessThanOrEqualTo(value As Object) As SqlQuery
            Return Add("<=", {value})
        End Function

        Public Function IsBetweenAnd(value1 As Object, value2 As Object) As SqlQuery
            Return Add("BETWEEN", {value1, value2})
        End Function

        Public Function IsNull() As SqlQuery
            Return Add("IS NULL", {})
        End Function

        Public Function IsNotNull() As SqlQuery
            Return Add("IS NOT NULL", {})
        End Function

        Public Function [Like](value As String) As SqlQuery
            Return Add("LIKE", {value})
        End Function

        Public Function NotLike(value As String) As SqlQuery
            Return Add("NOT LIKE", {value})
        End Function

        ''' <summary>IN (sub-select). Needed as its own overload: VB would otherwise bind a SqlQuery to In(ParamArray Object()).</summary>
        Public Function [In](query As SqlQuery) As SqlQuery
            Return Add("IN", {}, query)
        End Function

        Public Function [In](values As IEnumerable) As SqlQuery
            Return AddList("IN", {values})
        End Function

        Public Function [In](ParamArray values() As Object) As SqlQuery
            Return AddList("IN", values)
        End Function

        Public Function NotIn(query As SqlQuery) As SqlQuery
            Return Add("NOT IN", {}, query)
        End Function

        Public Function NotIn(values As IEnumerable) As SqlQuery
            Return AddList("NOT IN", {values})
        End Function

        Public Function NotIn(ParamArray values() As Object) As SqlQuery
            Return AddList("NOT IN", values)
        End Function

        ''' <summary>Values, with lists flattened; a single SqlQuery (bound late through Object) becomes a sub-select.</summary>
        Private Function AddList(op As String, values As Object()) As SqlQuery
            If values Is Nothing Then values = {Nothing}
            If values.Length = 1 AndAlso TypeOf values(0) Is SqlQuery Then Return Add(op, {}, DirectCast(values(0), SqlQuery))
            Return Add(op, Flatten(values))
        End Function

        Friend Shared Function Flatten(values As IEnumerable) As List(Of Object)
            Dim result As New List(Of Object)
            If values Is Nothing Then Return result
            For Each v In values
                If TypeOf v Is IEnumerable AndAlso Not TypeOf v Is String AndAlso Not TypeOf v Is Byte() Then
                    result.AddRange(Flatten(DirectCast(v, IEnumerable)))
                Else
                    result.Add(v)
                End If
            Next
            Return result
        End Function
    End Class

    ''' <summary>What the query builder needs of a record: its table and loading one row.</summary>
    Friend Interface IRecord
        ReadOnly Property Schema As TableSchema.Table
        Sub LoadRow(row As DataRow)
    End Interface

    ''' <summary>What the query builder needs of a record list: its item table and loading rows.</summary>
    Friend Interface IRecordList
        ReadOnly Property ItemSchema As TableSchema.Table
        Sub LoadRows(table As DataTable)
    End Interface

End Namespace
