Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace Global.InovarMais.Core.Extensions

    ''' <summary>String helpers (FormatWith, EscapeToSql) and enum descriptions.</summary>
    Public Module Strings

        ''' <summary>String.Format(text, args).</summary>
        <Extension()>
        Public Function FormatWith(text As String, ParamArray args As Object()) As String
            Return String.Format(text, args)
        End Function

        ''' <summary>The text with each ' doubled, for use inside an SQL '...' literal (no quotes are added; Nothing gives "").</summary>
        <Extension()>
        Public Function EscapeToSql(text As String) As String
            If text Is Nothing Then Return ""
            Return text.Replace("'", "''")
        End Function

        ''' <summary>The member's [Description] text, or its name when it has none.</summary>
        <Extension()>
        Public Function GetDescription(value As [Enum]) As String
            If value Is Nothing Then Return ""
            Dim name As String = value.ToString()
            Dim field As Reflection.FieldInfo = value.GetType().GetField(name)
            If field IsNot Nothing Then
                Dim attribute = DirectCast(System.Attribute.GetCustomAttribute(field, GetType(DescriptionAttribute)), DescriptionAttribute)
                If attribute IsNot Nothing Then Return attribute.Description
            End If
            Return name
        End Function

        ''' <summary>Same as GetDescription: the member's [Description] text (the code stored in the database), or its name.</summary>
        <Extension()>
        Public Function ToDescription(value As [Enum]) As String
            Return GetDescription(value)
        End Function

    End Module

End Namespace
