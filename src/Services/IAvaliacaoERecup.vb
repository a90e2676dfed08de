Imports InovarRecorrenteDAL

Namespace Services
    ''' <summary>
    ''' Contract for loading and saving exam enrolments and grades of a recovery season. Four
    ''' members are scoped by disciplina, modulo, nomeEpoca and ano, and the three write members
    ''' among them each receive one DTOAvaliacaoInscricoesERecuperacao.
    ''' </summary>
    Public Interface IAvaliacaoERecup
        Function CarregaAlunosMatriculadosExame(ByVal disciplina As String, ByVal modulo As String, ByVal nomeEpoca As String, ByVal ano As Integer) As List(Of DALDTOs.DTOAvaliacaoInscricoesERecuperacao)
        Sub GuardaAvaliacoes(ByVal disciplina As String, ByVal modulo As String, ByVal nomeEpoca As String, ByVal ano As Integer, ByVal inscricao As DALDTOs.DTOAvaliacaoInscricoesERecuperacao)
        ''' <summary>
        ''' Takes only the season name and year, with no subject or module, unlike the per-subject
        ''' members.
        ''' </summary>
        Sub ActualizarNotasHabilitacoes(ByVal nomeEpoca As String, ByVal ano As Integer)
        Sub ActualizaExameNaInscricao(ByVal disciplina As String, ByVal modulo As String, ByVal nomeEpoca As String, ByVal ano As Integer, ByVal inscricao As DALDTOs.DTOAvaliacaoInscricoesERecuperacao, ByVal idGrupo As Integer)
        Sub GuardaClassificacaoFinal(ByVal disciplina As String, ByVal modulo As String, ByVal nomeEpoca As String, ByVal ano As Integer, ByVal inscricao As DALDTOs.DTOAvaliacaoInscricoesERecuperacao)
        ''' <summary>
        ''' Returns an untyped DataTable rather than a DTO list, so callers read its columns by
        ''' name.
        ''' </summary>
        Function CarregaAlunosMatriculadosEpoca(ByVal nomeEpoca As String, ByVal ano As Integer) As DataTable
    End Interface
End Namespace
