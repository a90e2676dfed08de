Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace Global.InovarMais.Core.Extensions

    ''' <summary>Fixed date texts, whatever the current culture.</summary>
    Public Module Dates

        ''' <summary>"dd/MM/yyyy", e.g. 5 March 2012 gives "05/03/2012" (for display).</summary>
        <Extension()>
        Public Function To_ddmmyyyy_ZeroPadded(value As Date) As String
            Return value.ToString("dd'/'MM'/'yyyy", CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
