Imports System.Runtime.CompilerServices

Namespace Global.InovarMais.Core.Extensions.Data

    ''' <summary>Reading DataRow cells without DBNull checks.</summary>
    Public Module DataRows

        ''' <summary>The cell as text; "" when the column is missing or the cell is NULL.</summary>
        <Extension()>
        Public Function [Try](row As DataRow, column As String) As String
            Dim value As Object = Cell(row, column)
            If ValueConversion.IsNull(value) Then Return ""
            Return ValueConversion.ToOrDefault(Of String)(value, value.ToString())
        End Function

        ''' <summary>The cell as T; T's default (0, Nothing, False ...) when the column is missing, the cell is NULL or it does not convert.</summary>
        <Extension()>
        Public Function [Try](Of T)(row As DataRow, column As String) As T
            Return ValueConversion.ToOrDefault(Of T)(Cell(row, column), Nothing)
        End Function

        ''' <summary>The cell as T; defaultValue when the column is missing, the cell is NULL or it does not convert.</summary>
        <Extension()>
        Public Function [Try](Of T)(row As DataRow, column As String, defaultValue As T) As T
            Return ValueConversion.ToOrDefault(Of T)(Cell(row, column), defaultValue)
        End Function

        Private Function Cell(row As DataRow, column As String) As Object
            If row Is Nothing OrElse column Is Nothing OrElse row.RowState = DataRowState.Deleted Then Return Nothing
            Dim index As Integer = row.Table.Columns.IndexOf(column)
            If index < 0 Then Return Nothing
            Return row(index)
        End Function

    End Module

End Namespace
