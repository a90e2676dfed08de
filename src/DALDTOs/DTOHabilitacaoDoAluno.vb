Namespace DALDTOs
    ''' <summary>
    ''' A student's qualification record for one course: averages, certificate date, record book
    ''' references, year of completion and the subjects.
    ''' </summary>
    Public Class DTOHabilitacaoDoAluno

        ''' <summary>
        ''' Key of the qualification record, taken from idHabilitacao.
        ''' </summary>
        Public Property PK_HabilitacoesRecorrente As Integer
        Public Property FK_Curso As Integer
        Public Property FK_Aluno As Integer
        ''' <summary>
        ''' A Decimal keeps the average's fractional digits exactly as given; MediaAcessoES below is
        ''' a separate value, not derived from this one.
        ''' </summary>
        Public Property MediaCurso As Decimal
        Public Property DataCartaCurso As Date
        Public Property MediaAcessoES As Decimal
        Public Property TermoLivro As String
        Public Property TermoFolha As String
        ''' <summary>
        ''' The year of completion is set on its own, apart from DataConclusao, and the constructor
        ''' does not check that the two agree.
        ''' </summary>
        Public Property AnoLectivoConclusao As Integer
        Public Property NomeCurso As String
        ''' <summary>
        ''' Holds the list reference the caller passed, not a copy, so later changes to that list
        ''' show here; it is Nothing when Nothing is passed.
        ''' </summary>
        Public Property ListaDisciplinasHabilitacao As List(Of DTOHabilitacaoDisciplina)
        Public Property DataConclusao As Date

        ''' <summary>
        ''' Arguments are stored in order; listaDisciplinas comes before dataConclusao, which is the
        ''' last argument even though its property is declared last too.
        ''' </summary>
        Public Sub New(ByVal idHabilitacao As Integer, ByVal idCurso As Integer, ByVal idAluno As Integer, ByVal mediaCurso As Decimal, ByVal dataCartaCurso As Date, ByVal mediaAcessoES As Decimal, ByVal termoLivro As String, ByVal termoFolha As String, ByVal anoLectivoConclusao As Integer, ByVal nomeCurso As String, ByVal listaDisciplinas As List(Of DTOHabilitacaoDisciplina), ByVal dataConclusao As Date)
            Me.PK_HabilitacoesRecorrente = idHabilitacao
            Me.FK_Curso = idCurso
            Me.FK_Aluno = idAluno
            Me.MediaCurso = mediaCurso
            Me.DataCartaCurso = dataCartaCurso
            Me.MediaAcessoES = mediaAcessoES
            Me.TermoLivro = termoLivro
            Me.TermoFolha = termoFolha
            Me.AnoLectivoConclusao = anoLectivoConclusao
            Me.NomeCurso = nomeCurso
            Me.ListaDisciplinasHabilitacao = listaDisciplinas
            Me.DataConclusao = dataConclusao
        End Sub

    End Class
End Namespace
