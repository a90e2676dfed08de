Public Module Extensions

    ''' <summary>
    ''' Add a column with a default value to the DataTable
    ''' </summary>
    ''' <param name="columnName">Name of column</param>
    ''' <param name="value">Default value</param>
    <System.Runtime.CompilerServices.Extension>
    Public Sub AddColumn(Of T)(ByRef dt As DataTable, columnName As String, value As T)
        dt.Columns.Add(columnName, GetType(T))
        ' Committing first drops rows marked as deleted. Otherwise SetValue would hit them, and
        ' writing to a deleted row throws.
        dt.AcceptChanges()
        SetValue(dt, columnName, value)
    End Sub

    ''' <summary>
    ''' Sets default value for a column in the DataTable
    ''' </summary>
    ''' <param name="dt">DataTable object to be updated</param>
    ''' <param name="column">Column name</param>
    ''' <param name="value">Value to be set</param>
    Public Sub SetValue(ByRef dt As DataTable, column As String, value As Object)
        If dt Is Nothing Then Return
        Dim dr As DataRow
        For Each dr In dt.Rows
            dr(column) = value
        Next
        ' This marks the filled rows unchanged, and it also commits any changes the caller had
        ' pending.
        dt.AcceptChanges()
    End Sub

End Module
