' Stand-in for SubSonic 2's ActiveRecord / ActiveList bases, inherited by the generated data layer's records and collections.
Imports System.Globalization

Namespace Global.SubSonic

    ''' <summary>A row of one table: column values by name, loaded by key or by a column, saved by INSERT or UPDATE.</summary>
    Public MustInherit Class ActiveRecord(Of T As {ActiveRecord(Of T), New})
        Implements IRecord

        Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private _isNew As Boolean = True

        Protected MustOverride Function GetSchema() As TableSchema.Table

        Friend Shared Function SchemaOf() As TableSchema.Table
            Return New T().GetSchema()
        End Function

        Public ReadOnly Property IsNew As Boolean
            Get
                Return _isNew
            End Get
        End Property

        ' ---- column values ---------------------------------------------------------------------

        ''' <summary>The value converted to V; default(V) (Nothing for Nullable and reference types) when NULL or unset.</summary>
        Protected Function GetColumnValue(Of V)(columnName As String) As V
            Dim value As Object = Nothing
            If Not _values.TryGetValue(columnName, value) OrElse value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            If TypeOf value Is V Then Return DirectCast(value, V)
            Return DirectCast(ConvertTo(value, GetType(V)), V)
        End Function

        Friend Shared Function ConvertTo(value As Object, type As Type) As Object
            Dim target = If(Nullable.GetUnderlyingType(type), type)
            If target.IsInstanceOfType(value) Then Return value
            If target.IsEnum Then
                If TypeOf value Is String Then Return [Enum].Parse(target, DirectCast(value, String), True)
                Return [Enum].ToObject(target, Convert.ChangeType(value, [Enum].GetUnderlyingType(target), CultureInfo.InvariantCulture))
            End If
            If target Is GetType(Boolean) AndAlso TypeOf value IsNot String Then Return Convert.ToDecimal(value, CultureInfo.InvariantCulture) <> 0D
            If target Is GetType(Guid) Then Return New Guid(value.ToString())
            If target Is GetType(String) Then Return Convert.ToString(value, CultureInfo.InvariantCulture)
            Return Convert.ChangeType(value, target, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Sets a column's value; Nothing -> NULL.</summary>
        Protected Sub SetColumnValue(columnName As String, value As Object)
            Dim c = GetSchema().GetColumn(columnName)
            _values(If(c IsNot Nothing, c.ColumnName, columnName)) = If(value, DBNull.Value)
        End Sub

        Protected Function IsColumnNull(columnName As String) As Boolean
            Dim value As Object = Nothing
            Return Not _values.TryGetValue(columnName, value) OrElse value Is Nothing OrElse IsDBNull(value)
        End Function

        Private Function HasValue(columnName As String) As Boolean
            Return Not IsColumnNull(columnName)
        End Function

        ' ---- loading ---------------------------------------------------------------------------

        ''' <summary>Loads the row with this primary key; IsNew stays True when there is none.</summary>
        Protected Sub LoadByKey(keyValue As Object)
            Dim pk = GetSchema().PrimaryKey
            If pk Is Nothing Then Throw New InvalidOperationException(GetSchema().Name & " has no primary key.")
            LoadByParam(pk.ColumnName, keyValue)
        End Sub

        ''' <summary>Loads the first row (by primary key) whose column holds this value; IsNew stays True when there is none.</summary>
        Protected Sub LoadByParam(columnName As String, value As Object)
            If value Is Nothing OrElse IsDBNull(value) Then Return
            Dim schema = GetSchema()
            Dim q = New [Select]().From(schema).Where(columnName).IsEqualTo(value)
            If schema.PrimaryKey IsNot Nothing Then q.OrderAsc(schema.PrimaryKey.ColumnName)
            q.Paged(1, 1)
            Dim table = q.ExecuteDataSet().Tables(0)
            If table.Rows.Count > 0 Then LoadRow(table.Rows(0))
        End Sub

        ''' <summary>Takes the row's values of this table's columns (other columns are ignored); the record is then not new.</summary>
        Friend Sub LoadRow(row As DataRow) Implements IRecord.LoadRow
            For Each c In GetSchema().Columns
                If row.Table.Columns.Contains(c.ColumnName) Then _values(c.ColumnName) = row(c.ColumnName)
            Next
            _isNew = False
        End Sub

        Private ReadOnly Property IRecord_Schema As TableSchema.Table Implements IRecord.Schema
            Get
                Return GetSchema()
            End Get
        End Property

        ' ---- saving ----------------------------------------------------------------------------

        ''' <summary>INSERT when new (the auto-increment key is then read back into the key column), UPDATE otherwise.
        ''' CreatedOn (when new and unset) and ModifiedOn get the current time when the table has them.</summary>
        Public Sub Save()
            Save(Nothing)
        End Sub

        ''' <summary>As Save(), also filling CreatedBy (when new) and ModifiedBy with the user name when the table has them.</summary>
        Public Sub Save(userName As String)
            Dim schema = GetSchema()
            Dim now = Date.Now
            If _isNew AndAlso schema.GetColumn("CreatedOn") IsNot Nothing AndAlso Not HasValue("CreatedOn") Then SetColumnValue("CreatedOn", now)
            If schema.GetColumn("ModifiedOn") IsNot Nothing Then SetColumnValue("ModifiedOn", now)
            If userName IsNot Nothing Then
                If _isNew AndAlso schema.GetColumn("CreatedBy") IsNot Nothing Then SetColumnValue("CreatedBy", userName)
                If schema.GetColumn("ModifiedBy") IsNot Nothing Then SetColumnValue("ModifiedBy", userName)
            End If
            If _isNew Then Insert(schema) Else Update(schema)
        End Sub

        Private Shared Function KeyIsUnset(value As Object) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then Return True
            If TypeOf value Is String Then Return DirectCast(value, String) = ""
            Try
                Return Convert.ToDecimal(value, CultureInfo.InvariantCulture) = 0D
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Sub Insert(schema As TableSchema.Table)
            Dim pk = schema.PrimaryKey
            Dim pkValue As Object = Nothing
            Dim keyGiven = pk IsNot Nothing AndAlso _values.TryGetValue(pk.ColumnName, pkValue) AndAlso Not KeyIsUnset(pkValue)
            Dim cols = schema.Columns.Where(Function(c) _values.ContainsKey(c.ColumnName) AndAlso (Not c.IsPrimaryKey OrElse keyGiven)).ToList()
            Dim params = cols.Select(Function(c, i) New KeyValuePair(Of String, Object)("@p" & i.ToString(CultureInfo.InvariantCulture), _values(c.ColumnName))).ToList()
            Dim sql = "INSERT INTO [" & schema.Name & "] (" & String.Join(", ", cols.Select(Function(c) "[" & c.ColumnName & "]")) & ") VALUES (" &
                      String.Join(", ", params.Select(Function(p) p.Key)) & ")"
            Using conn = SqlServerStandIn.Db.Open(SqlServerStandIn.Db.ConnectionString(schema.Provider))
                Using cmd = SqlServerStandIn.Db.CreateCommand(conn, sql)
                    SqlServerStandIn.Db.AddParameters(cmd, params)
                    cmd.ExecuteNonQuery()
                End Using
                If pk IsNot Nothing AndAlso Not keyGiven Then
                    ' The new key is read back with a separate SELECT LAST_INSERT_ID() on the same
                    ' connection. SubSonic 2's SQL Server provider appends SELECT SCOPE_IDENTITY()
                    ' to the insert batch instead.
                    Using cmd = SqlServerStandIn.Db.CreateCommand(conn, "SELECT LAST_INSERT_ID()")
                        Dim id = cmd.ExecuteScalar()
                        _values(pk.ColumnName) = ConvertTo(id, ClrType(pk.DataType))
                    End Using
                End If
            End Using
            _isNew = False
        End Sub

        Private Sub Update(schema As TableSchema.Table)
            Dim pk = schema.PrimaryKey
            If pk Is Nothing Then Throw New InvalidOperationException(schema.Name & " has no primary key.")
            Dim cols = schema.Columns.Where(Function(c) Not c.IsPrimaryKey AndAlso _values.ContainsKey(c.ColumnName)).ToList()
            If cols.Count = 0 Then Return
            Dim params = cols.Select(Function(c, i) New KeyValuePair(Of String, Object)("@p" & i.ToString(CultureInfo.InvariantCulture), _values(c.ColumnName))).ToList()
            params.Add(New KeyValuePair(Of String, Object)("@pk", _values(pk.ColumnName)))
            Dim sql = "UPDATE [" & schema.Name & "] SET " & String.Join(", ", cols.Select(Function(c, i) "[" & c.ColumnName & "] = " & params(i).Key)) &
                      " WHERE [" & pk.ColumnName & "] = @pk"
            SqlServerStandIn.Db.Execute(SqlServerStandIn.Db.ConnectionString(schema.Provider), sql, params.ToArray())
        End Sub

        Private Shared Function ClrType(type As DbType) As Type
            Select Case type
                Case DbType.Int16 : Return GetType(Short)
                Case DbType.Int64 : Return GetType(Long)
                Case DbType.Decimal : Return GetType(Decimal)
                Case DbType.String, DbType.AnsiString, DbType.StringFixedLength, DbType.AnsiStringFixedLength : Return GetType(String)
                Case Else : Return GetType(Integer)
            End Select
        End Function

        ' ---- deleting --------------------------------------------------------------------------

        ''' <summary>Deletes the row with this primary key; the number of rows deleted.</summary>
        Public Shared Function Delete(keyValue As Object) As Integer
            Dim schema = SchemaOf()
            If schema.PrimaryKey Is Nothing Then Throw New InvalidOperationException(schema.Name & " has no primary key.")
            Return Delete(schema.PrimaryKey.ColumnName, keyValue)
        End Function

        ''' <summary>Deletes the rows whose column holds this value; the number of rows deleted.</summary>
        Public Shared Function Delete(columnName As String, value As Object) As Integer
            Dim schema = SchemaOf()
            Dim c = schema.GetColumn(columnName)
            ' Both Delete overloads end here and always run a physical DELETE. SubSonic 2's
            ' ActiveRecord.Delete instead marks the row through a Deleted or IsDeleted column when
            ' the table has one, and leaves physical removal to Destroy.
            Dim sql = "DELETE FROM [" & schema.Name & "] WHERE [" & If(c IsNot Nothing, c.ColumnName, columnName) & "] = @p0"
            Return SqlServerStandIn.Db.Execute(SqlServerStandIn.Db.ConnectionString(schema.Provider), sql,
                                               New KeyValuePair(Of String, Object)("@p0", value))
        End Function
    End Class

    ''' <summary>A list of records of one table, filled by Load from the Where filters (ANDed).</summary>
    Public Class ActiveList(Of T As {ActiveRecord(Of T), New}, TList As {ActiveList(Of T, TList), New})
        Inherits List(Of T)
        Implements IRecordList

        Private ReadOnly _filters As New List(Of Tuple(Of String, Comparison, Object))

        Private Function Self() As TList
            Return DirectCast(CObj(Me), TList)
        End Function

        Public Function Where(columnName As String, value As Object) As TList
            Return Where(columnName, Comparison.Equals, value)
        End Function

        Public Function Where(columnName As String, comparison As Comparison, value As Object) As TList
            _filters.Add(Tuple.Create(columnName, comparison, value))
            Return Self()
        End Function

        ''' <summary>Replaces the items with the table's rows that pass every filter, in key order.</summary>
        Public Function Load() As TList
            Dim schema = ActiveRecord(Of T).SchemaOf()
            Dim q As SqlQuery = New [Select]().From(schema)
            For Each f In _filters
                Dim c = q.Where(f.Item1)
                Select Case f.Item2
                    Case Comparison.Equals : c.IsEqualTo(f.Item3)
                    Case Comparison.NotEquals : c.IsNotEqualTo(f.Item3)
                    Case Comparison.Like : c.Like(CStr(f.Item3))
                    Case Comparison.NotLike : c.NotLike(CStr(f.Item3))
                    Case Comparison.GreaterThan : c.IsGreaterThan(f.Item3)
                    Case Comparison.GreaterOrEquals : c.IsGreaterThanOrEqualTo(f.Item3)
                    Case Comparison.LessThan : c.IsLessThan(f.Item3)
                    Case Comparison.LessOrEquals : c.IsLessThanOrEqualTo(f.Item3)
                    Case Comparison.In : c.In(New Object() {f.Item3})
                    Case Comparison.NotIn : c.NotIn(New Object() {f.Item3})
                End Select
            Next
            If schema.PrimaryKey IsNot Nothing Then q.OrderAsc(schema.PrimaryKey.ColumnName)
            Clear()
            LoadRows(q.ExecuteDataSet().Tables(0))
            Return Self()
        End Function

        Friend Sub LoadRows(table As DataTable) Implements IRecordList.LoadRows
            For Each row As DataRow In table.Rows
                Dim record As New T()
                record.LoadRow(row)
                Add(record)
            Next
        End Sub

        Private ReadOnly Property IRecordList_ItemSchema As TableSchema.Table Implements IRecordList.ItemSchema
            Get
                Return ActiveRecord(Of T).SchemaOf()
            End Get
        End Property

        Public Function GetList() As List(Of T)
            Return New List(Of T)(Me)
        End Function

        Public Sub BatchSave()
            For Each record In Me
                record.Save()
            Next
        End Sub

        Public Sub BatchSave(userName As String)
            For Each record In Me
                record.Save(userName)
            Next
        End Sub
    End Class

End Namespace
