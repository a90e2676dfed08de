Imports System.Runtime.CompilerServices

Namespace Global.InovarMais.Core.Extensions.Data

    ''' <summary>DataTable helpers: distinct column values, NULL clean-up, first cell, sorting and mapping.</summary>
    Public Module DataTables

        ''' <summary>The column's distinct values as Integer, in order of first appearance; NULL cells are skipped.</summary>
        <Extension()>
        Public Function Distinct(table As DataTable, column As String) As List(Of Integer)
            Return Distinct(Of Integer)(table, column)
        End Function

        ''' <summary>The column's distinct values as T, in order of first appearance; NULL cells are skipped.</summary>
        <Extension()>
        Public Function Distinct(Of T)(table As DataTable, column As String) As List(Of T)
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return New List(Of T)
            Return DistinctValues(Of T)(table.Rows.Cast(Of DataRow)(), column)
        End Function

        ''' <summary>The distinct values as Integer of a column over some rows (e.g. from DataTable.Select), in order of first appearance.</summary>
        <Extension()>
        Public Function Distinct(rows As IEnumerable(Of DataRow), column As String) As List(Of Integer)
            If rows Is Nothing Then Return New List(Of Integer)
            Return DistinctValues(Of Integer)(rows, column)
        End Function

        Private Function DistinctValues(Of T)(rows As IEnumerable(Of DataRow), column As String) As List(Of T)
            Dim result As New List(Of T)
            Dim seen As New HashSet(Of T)
            For Each row As DataRow In rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim value As Object = row(column)
                If ValueConversion.IsNull(value) Then Continue For
                Dim item As T = ValueConversion.ToStrict(Of T)(value)
                If seen.Add(item) Then result.Add(item)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Replaces every NULL cell by its column type's empty value: 0 for numbers, "" for text, False for
        ''' Boolean (also TimeSpan.Zero and Guid.Empty). Date and binary cells stay NULL. Rows that had no
        ''' pending changes keep none. The flag is accepted for the callers' sake and changes nothing.
        ''' </summary>
        <Extension()>
        Public Sub UnNullify(table As DataTable, Optional flag As Boolean = True)
            If table Is Nothing Then Return
            Dim columns As New List(Of KeyValuePair(Of DataColumn, Object))
            For Each col As DataColumn In table.Columns
                Dim empty As Object = EmptyValue(col.DataType)
                If empty IsNot Nothing AndAlso col.Expression = "" Then columns.Add(New KeyValuePair(Of DataColumn, Object)(col, empty))
            Next
            If columns.Count = 0 Then Return

            Dim wasReadOnly As New List(Of DataColumn)
            For Each c In columns
                If c.Key.ReadOnly Then
                    wasReadOnly.Add(c.Key)
                    c.Key.ReadOnly = False
                End If
            Next
            Try
                For Each row As DataRow In table.Rows
                    If row.RowState = DataRowState.Deleted Then Continue For
                    Dim unchanged As Boolean = row.RowState = DataRowState.Unchanged
                    Dim changed As Boolean = False
                    For Each c In columns
                        If row.IsNull(c.Key) Then
                            row(c.Key) = c.Value
                            changed = True
                        End If
                    Next
                    If changed AndAlso unchanged Then row.AcceptChanges()
                Next
            Finally
                For Each col In wasReadOnly
                    col.ReadOnly = True
                Next
            End Try
        End Sub

        Private Function EmptyValue(type As Type) As Object
            Select Case Type.GetTypeCode(type)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return Convert.ChangeType(0, type)
                Case TypeCode.String
                    Return ""
                Case TypeCode.Boolean
                    Return False
            End Select
            If type Is GetType(TimeSpan) Then Return TimeSpan.Zero
            If type Is GetType(Guid) Then Return Guid.Empty
            Return Nothing
        End Function

        ''' <summary>The first row's first cell as T; defaultValue when there is no row or column, or the cell is NULL.</summary>
        <Extension()>
        Public Function FirstCell(Of T)(table As DataTable, defaultValue As T) As T
            If table Is Nothing OrElse table.Rows.Count = 0 OrElse table.Columns.Count = 0 Then Return defaultValue
            Return ValueConversion.ToOrDefault(Of T)(table.Rows(0)(0), defaultValue)
        End Function

        ''' <summary>A view of the table sorted by the column, ascending or descending (the table itself is not changed).</summary>
        <Extension()>
        Public Function Sort(table As DataTable, column As String, ascending As Boolean) As DataView
            Dim view As New DataView(table)
            If Not String.IsNullOrEmpty(column) Then
                If table.Columns.Contains(column) Then
                    view.Sort = "[" & column.Replace("]", "\]") & "]" & If(ascending, " ASC", " DESC")
                ElseIf column.IndexOfAny({","c, "["c, " "c}) >= 0 Then
                    view.Sort = column & If(ascending, " ASC", " DESC")
                End If
            End If
            Return view
        End Function

        ''' <summary>
        ''' One new T per row, each column copied into T's same-named writable public property or field
        ''' (names compared case-insensitively); other columns are ignored and NULL cells leave the default.
        ''' </summary>
        <Extension()>
        Public Function ToTypedList(Of T As New)(table As DataTable) As List(Of T)
            Dim result As New List(Of T)
            If table Is Nothing Then Return result
            Dim setters As New List(Of KeyValuePair(Of DataColumn, Action(Of Object, Object)))
            For Each col As DataColumn In table.Columns
                Dim setter As Action(Of Object, Object) = MemberSetter(GetType(T), col.ColumnName)
                If setter IsNot Nothing Then setters.Add(New KeyValuePair(Of DataColumn, Action(Of Object, Object))(col, setter))
            Next
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim item As Object = New T()
                For Each s In setters
                    s.Value.Invoke(item, row(s.Key))
                Next
                result.Add(DirectCast(item, T))
            Next
            Return result
        End Function

        Private Function MemberSetter(type As Type, name As String) As Action(Of Object, Object)
            Dim flags = System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance
            Dim props = type.GetProperties(flags).Where(Function(p) p.CanWrite AndAlso p.GetIndexParameters().Length = 0).ToList()
            Dim prop = If(props.FirstOrDefault(Function(p) p.Name = name),
                          props.FirstOrDefault(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)))
            If prop IsNot Nothing Then
                Return Sub(item, value)
                           Dim converted As Object = Nothing
                           If ValueConversion.TryConvert(value, prop.PropertyType, converted) Then prop.SetValue(item, converted, Nothing)
                       End Sub
            End If
            Dim fields = type.GetFields(flags).Where(Function(f) Not f.IsInitOnly).ToList()
            Dim field = If(fields.FirstOrDefault(Function(f) f.Name = name),
                           fields.FirstOrDefault(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)))
            If field IsNot Nothing Then
                Return Sub(item, value)
                           Dim converted As Object = Nothing
                           If ValueConversion.TryConvert(value, field.FieldType, converted) Then field.SetValue(item, converted)
                       End Sub
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A dictionary from the key column to the value column. Rows with a NULL key are skipped; a NULL
        ''' value gives V's default; when a key repeats, its first row wins.
        ''' </summary>
        <Extension()>
        Public Function ToDictionary(Of K, V)(table As DataTable, keyColumn As String, valueColumn As String) As Dictionary(Of K, V)
            Dim result As New Dictionary(Of K, V)
            If table Is Nothing Then Return result
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim rawKey As Object = row(keyColumn)
                If ValueConversion.IsNull(rawKey) Then Continue For
                Dim key As K = ValueConversion.ToStrict(Of K)(rawKey)
                If result.ContainsKey(key) Then Continue For
                Dim rawValue As Object = row(valueColumn)
                result.Add(key, If(ValueConversion.IsNull(rawValue), Nothing, ValueConversion.ToStrict(Of V)(rawValue)))
            Next
            Return result
        End Function

    End Module

End Namespace
