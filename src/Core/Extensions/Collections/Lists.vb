Imports System.Runtime.CompilerServices

Namespace Global.InovarMais.Core.Extensions.Collections

    ''' <summary>List and collection helpers: distinct member values, CSV / IN lists, dictionary look-up, IsIn.</summary>
    Public Module Lists

        ''' <summary>
        ''' The distinct values as Integer of one column of the items, in order of first appearance; Nothing
        ''' and NULL values are skipped. column is a database column name for data-layer records
        ''' (X.Columns.Y) and a property name for other objects (case-insensitive); DataRows are read by column.
        ''' </summary>
        <Extension()>
        Public Function Distinct(Of TItem)(items As IEnumerable(Of TItem), column As String) As List(Of Integer)
            Return Distinct(Of TItem, Integer)(items, column)
        End Function

        ''' <summary>As Distinct(items, column), with the values converted to TValue.</summary>
        <Extension()>
        Public Function Distinct(Of TItem, TValue)(items As IEnumerable(Of TItem), column As String) As List(Of TValue)
            Dim result As New List(Of TValue)
            If items Is Nothing Then Return result
            Dim seen As New HashSet(Of TValue)
            Dim reader As Func(Of Object, Object) = Nothing
            Dim readerType As Type = Nothing
            For Each item As TItem In items
                If item Is Nothing Then Continue For
                Dim itemType As Type = item.GetType()
                If itemType IsNot readerType Then
                    reader = ValueConversion.MemberReader(itemType, column)
                    readerType = itemType
                End If
                Dim value As Object = reader(item)
                If ValueConversion.IsNull(value) Then Continue For
                Dim converted As TValue = ValueConversion.ToStrict(Of TValue)(value)
                If seen.Add(converted) Then result.Add(converted)
            Next
            Return result
        End Function

        ''' <summary>The values joined by commas, with no brackets ("1,2,3"; "" when empty).</summary>
        <Extension()>
        Public Function ToCsv(Of T)(values As IEnumerable(Of T)) As String
            If values Is Nothing Then Return ""
            Return String.Join(",", values)
        End Function

        ''' <summary>
        ''' An SQL IN list with its parentheses: "(1, 2, 3)", toInclude appended as one more item, "(-1)" when
        ''' there is nothing.
        ''' </summary>
        <Extension()>
        Public Function BuildIN(values As IEnumerable(Of Integer), Optional toInclude As String = "") As String
            Dim items As New List(Of String)
            If values IsNot Nothing Then items.AddRange(values.Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture)))
            If Not String.IsNullOrEmpty(toInclude) Then items.Add(toInclude)
            If items.Count = 0 Then Return "(-1)"
            Return "(" & String.Join(", ", items) & ")"
        End Function

        ''' <summary>The key's value, or defaultValue when the key is missing.</summary>
        <Extension()>
        Public Function [Try](Of K, V)(dictionary As IDictionary(Of K, V), key As K, defaultValue As V) As V
            Dim value As V = Nothing
            If dictionary IsNot Nothing AndAlso key IsNot Nothing AndAlso dictionary.TryGetValue(key, value) Then Return value
            Return defaultValue
        End Function

        ''' <summary>True when value equals one of the given values.</summary>
        <Extension()>
        Public Function IsIn(Of T)(value As T, ParamArray values As T()) As Boolean
            If values Is Nothing Then Return False
            Dim comparer As EqualityComparer(Of T) = EqualityComparer(Of T).Default
            For Each candidate As T In values
                If comparer.Equals(value, candidate) Then Return True
            Next
            Return False
        End Function

    End Module

End Namespace
