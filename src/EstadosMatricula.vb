Imports System.ComponentModel

Namespace Global.InovarServices.Utils.EnumsNS
    ''' <summary>
    ''' The state of an enrolment line as stored in LinhaMatricula.EstadoMatricula. The stored text
    ''' is each member's Description (read with ToDescription), the same code as the line's
    ''' situation (Fk_SituacaoMatricula): 2 annulled, 4 excluded for absences.
    ''' </summary>
    Public Enum EstadosMatricula
        <Description("2")>
        Anulado = 2
        <Description("4")>
        Excluido = 4
    End Enum
End Namespace
