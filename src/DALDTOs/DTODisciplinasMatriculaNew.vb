Namespace DALDTOs
    ''' <summary>
    ''' A subject of an enrolment: subject, option group, enrolment line, shift, situation and its
    ''' date, final grade, name, order and training component. FK_LinhaMatricula 0 means the line is
    ''' not saved yet.
    ''' </summary>
    Public Class DTODisciplinasMatriculaNew

        Public Property PK_Disciplina As Integer
        Public Property FK_GrupoOpcaoDisciplinar As Integer
        Public Property FK_LinhaMatricula As Integer
        Public Property FK_OfertaTurno As Integer
        Public Property FK_Situacao As Integer
        Public Property DataSituacao As Date
        Public Property ClassificacaoFinal As Integer
        Public Property NomeDisciplina As String
        Public Property Ordem As Integer
        Public Property FK_Componente As Integer

        Public Sub New(ByVal idDisciplina As Integer, ByVal idGrupo As Integer, ByVal idLinhaMatricula As Integer, ByVal idOfertaTurno As Integer, ByVal idSituacao As Integer, ByVal dataSituacao As Date, ByVal classificacaoFinal As Integer, ByVal nomeDisciplina As String, ByVal ordem As Integer, ByVal idComponente As Integer)
            Me.PK_Disciplina = idDisciplina
            Me.FK_GrupoOpcaoDisciplinar = idGrupo
            Me.FK_LinhaMatricula = idLinhaMatricula
            Me.FK_OfertaTurno = idOfertaTurno
            Me.FK_Situacao = idSituacao
            Me.DataSituacao = dataSituacao
            Me.ClassificacaoFinal = classificacaoFinal
            Me.NomeDisciplina = nomeDisciplina
            Me.Ordem = ordem
            Me.FK_Componente = idComponente
        End Sub

    End Class
End Namespace
