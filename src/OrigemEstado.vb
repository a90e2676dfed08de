Imports System.ComponentModel

Namespace Global.InovarServices.Utils.EnumsNS
    ''' <summary>
    ''' What set the state of an enrolment line, as stored in LinhaMatricula.OrigemEstado. The
    ''' stored number is each member's Description (read with ToDescription).
    ''' </summary>
    Public Enum OrigemEstado
        ''' <summary>The state was set by an absence record (averbamento de faltas).</summary>
        <Description("1")>
        AverbamentoFaltas = 1
    End Enum
End Namespace
