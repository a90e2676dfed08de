Imports InovarRecorrenteDAL

Namespace Services
    ''' <summary>
    ''' Contract for the exam calendar of a season, identified by nomeEpoca and ano.
    ''' DTOExameCalendario carries one exam in and out.
    ''' </summary>
    Public Interface ICalendarioER
        Function CarregaExamesDaEpoca(ByVal nomeEpoca As String, ByVal ano As Integer) As List(Of DALDTOs.DTOExameCalendario)
        Sub GuardaAlteracoesExame(ByVal nomeDisciplina As String, ByVal exame As DALDTOs.DTOExameCalendario, ByVal nomeEpoca As String, ByVal ano As Integer)
        ''' <summary>
        ''' Takes no season or year, unlike the other members.
        ''' </summary>
        Sub ApagaExamesSemInscricoes()
        ''' <summary>
        ''' Receives the new module ids packed into a single string and answers with a string.
        ''' </summary>
        Function AlteraCodigoExame(ByVal exame As DALDTOs.DTOExameCalendario, ByVal nomeEpoca As String, ByVal ano As Integer, ByVal newIDsModulos As String) As String
        Function CarregaAlunosDoExame(ByVal nomeDisciplina As String, exame As DALDTOs.DTOExameCalendario, ByVal nomeEpoca As String, ByVal ano As Integer) As List(Of InovarRecorrenteDAL.DALIDENT.IdentAluno)
    End Interface
End Namespace
