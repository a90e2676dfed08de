Imports InovarRecorrenteDAL

Namespace Services
    ''' <summary>
    ''' Contract for recovery seasons per school year: listing them, saving the active one, reading
    ''' it back as a DAL entity, and deleting one by designation and year.
    ''' </summary>
    Public Interface IEpocasDeRecuperacao
        Function CarregaEpocasAnoLectivo(ByVal anoLectivo As Integer) As List(Of DALDTOs.DTOEpocaRecuperacao)
        Sub GravaEpocaActiva(ByVal anoLectivo As Integer, ByVal novaEpoca As DALDTOs.DTOEpocaRecuperacao)
        Function CarregaEpocaActiva() As DAL.EpocaRecuperacao
        Function ApagaEpoca(ByVal designacao As String, ByVal anoletivo As Integer) As String
    End Interface
End Namespace
