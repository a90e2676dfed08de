' Describes one turma with its keys, course name, internal code, two flags, the school year and
' its list of subject entries, all as auto-implemented properties. The fourteen-argument
' constructor copies each argument into its property without checks.
Namespace DALDTOs
Public Class DTOTurmaNew

    Public Property ExportarMISI As Boolean
    Public Property PK_Turma As Integer
    Public Property FK_Ano As Integer
    Public Property Designacao As String
    Public Property FK_DT As Integer
    Public Property FK_DTAtendimento As Integer
    Public Property FK_DC As Integer
    Public Property FK_Curso As Integer
    ''' <summary>
    ''' Stores the caller's list reference, not a copy, so items added or removed through either
    ''' reference appear in both; it is Nothing if Nothing is passed.
    ''' </summary>
    Public Property ListaDisciplina As List(Of DTODisciplinasDaTurma)
    Public Property NomeCurso As String
    Public Property CodigoInterno As String
    Public Property FK_TempoAtendimento As Integer
    Public Property TGlobal As Boolean
    Public Property AnoLetivo As Integer

    ''' <summary>
    ''' Argument order differs from property order (exportar and turmaTipoGlobal come near the end),
    ''' so callers must follow this parameter list.
    ''' </summary>
    Public Sub New(idTurma As Integer, idAno As Integer, nomeTurma As String, idDT As Integer, idDTAtendimento As Integer, idDC As Integer, idCurso As Integer, _
                   lista As List(Of DTODisciplinasDaTurma), nomeCurso As String, CodInterno As String, idTempoAtendimento As Integer, turmaTipoGlobal As Boolean, exportar As Boolean, anoLetivo As Integer)

        Me.ExportarMISI = exportar
        Me.TGlobal = turmaTipoGlobal
        Me.FK_TempoAtendimento = idTempoAtendimento
        Me.PK_Turma = idTurma
        Me.FK_Ano = idAno
        Me.Designacao = nomeTurma
        Me.FK_DT = idDT
        Me.FK_DTAtendimento = idDTAtendimento
        Me.FK_DC = idDC
        Me.FK_Curso = idCurso
        Me.ListaDisciplina = lista
        Me.NomeCurso = nomeCurso
        Me.CodigoInterno = CodInterno
        Me.AnoLetivo = anoLetivo
    End Sub

End Class
End Namespace
