Imports System.Runtime.CompilerServices

Namespace Global.InovarMais.Core.Extensions

    ''' <summary>
    ''' JSON through ServiceStack.Text's JsonSerializer. The package keeps its own ToJson/FromJson (and a
    ''' FormatWith) in namespace ServiceStack, which callers do not import; these put them beside the
    ''' other helpers, so that FormatWith stays unambiguous.
    ''' </summary>
    Public Module JsonExtensions

        <Extension()>
        Public Function ToJson(Of T)(value As T) As String
            Return Global.ServiceStack.Text.JsonSerializer.SerializeToString(Of T)(value)
        End Function

        <Extension()>
        Public Function FromJson(Of T)(json As String) As T
            Return Global.ServiceStack.Text.JsonSerializer.DeserializeFromString(Of T)(json)
        End Function

    End Module

End Namespace
