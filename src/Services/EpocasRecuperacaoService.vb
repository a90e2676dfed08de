' Reads and maintains recovery periods through the data-layer entities and query builder.
' CarregaEpocasAnoLectivo maps one year's rows to DTOs. When GravaEpocaActiva saves an active
' period, it first clears the active flag on every stored period, and CarregaEpocaActiva depends
' on that. ApagaEpoca refuses to delete a period that still has exams, and two further checks look
' up a professor's exam assignments and class directorships.
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL.DAL
Namespace Services
Public Class EpocasRecuperacaoService
    Implements IEpocasDeRecuperacao

    ''' <summary>
    ''' Carrega das épocas de recuperação para um dado ano lectivo
    ''' </summary>
    Public Function CarregaEpocasAnoLectivo(ByVal anoLectivo As Integer) As List(Of RecorrenteService.DALDTOs.DTOEpocaRecuperacao) Implements IEpocasDeRecuperacao.CarregaEpocasAnoLectivo
        Dim lEpocas As New List(Of DTOEpocaRecuperacao)
        Dim ePocasRecuperaco As EpocaRecuperacaoCollection
        ' Only rows whose Ano equals the given year are loaded; if there are none, an empty list
        ' is returned.
        ePocasRecuperaco = New EpocaRecuperacaoCollection().Where(EpocaRecuperacao.Columns.Ano, anoLectivo).Load()

        For Each epoca As EpocaRecuperacao In ePocasRecuperaco
            ' Only the name and the active and blocked flags are copied, so the DTO carries
            ' neither the year nor the key.
            Dim novaEpoca As New DTOEpocaRecuperacao(epoca.NomeEpoca, epoca.Activo, epoca.Bloqueado)
            lEpocas.Add(novaEpoca)
        Next

        Return lEpocas

    End Function

    ''' <summary>
    ''' Método que grava uma época de recuperação para o ano lectivo passado por parametro
    ''' </summary>
    Public Sub GravaEpocaActiva(ByVal anoLectivo As Integer, ByVal novaEpoca As DTOEpocaRecuperacao) Implements IEpocasDeRecuperacao.GravaEpocaActiva
        'Carrega todas as épocas
        Dim lEpocas As List(Of EpocaRecuperacao) = (New EpocaRecuperacaoCollection()).Load.GetList
        ' The loaded list is not filtered by year, so activating a period clears the active flag
        ' on every period of every year, saved in one batch.
        If novaEpoca.EpocaActiva Then
            Dim updCollect As New EpocaRecuperacaoCollection
            For Each ep As EpocaRecuperacao In lEpocas
                ep.Activo = False
                updCollect.Add(ep)
            Next
            updCollect.BatchSave()
        End If
        ' Searches the list loaded above, so a match is the same object the loop may already have
        ' set inactive; it is reactivated below.
        Dim eAl As EpocaRecuperacao = lEpocas.Find(Function(x) x.Ano = anoLectivo AndAlso x.NomeEpoca = novaEpoca.NomeEpoca)
        If eAl Is Nothing Then
            Dim newEAl As New EpocaRecuperacao
            newEAl.Activo = novaEpoca.EpocaActiva
            newEAl.Ano = anoLectivo
            ' For example, year 2015 gives "2015/2016".
            newEAl.AnoLectivo = String.Concat(anoLectivo, "/", (anoLectivo + 1))
            newEAl.Fk_Escola = 1
            newEAl.NomeEpoca = novaEpoca.NomeEpoca
            newEAl.Bloqueado = novaEpoca.EpocaBloqueada
            newEAl.Save()
        Else
            ' An existing period keeps its name and year; only the two flags change.
            eAl.Activo = novaEpoca.EpocaActiva
            eAl.Bloqueado = novaEpoca.EpocaBloqueada
            eAl.Save()
        End If

    End Sub


    Public Function CarregaEpocaActiva() As EpocaRecuperacao Implements IEpocasDeRecuperacao.CarregaEpocaActiva
        ' Loads the record whose Activo is True, relying on GravaEpocaActiva to leave at most one
        ' such record.
        Return New EpocaRecuperacao(EpocaRecuperacao.Columns.Activo, True)
    End Function

    ''' <summary>
    ''' Apaga uma época dos recurso e retorna mensagem de que não a pode apagar caso existe exames na época a apagar
    ''' </summary>
    Public Function ApagaEpoca(ByVal designacao As String, ByVal anoletivo As Integer) As String Implements IEpocasDeRecuperacao.ApagaEpoca
        ' Matches on name and year and takes the first row, or Nothing if there is none.
        Dim epoca As EpocaRecuperacao = DB.Select().From(EpocaRecuperacao.Schema).Where(EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(designacao).And(EpocaRecuperacao.Columns.Ano).IsEqualTo(anoletivo) _
                        .ExecuteAsCollection(Of EpocaRecuperacaoCollection)().FirstOrDefault()
        If epoca Is Nothing Then
            ' An empty string means no message, both here when nothing matches and after a
            ' successful delete.
            Return ""
        End If

        ' Any exam linked to the period's key blocks the delete, and the message is returned
        ' instead.
        Dim exames As ExameRecuperacaoCollection = New ExameRecuperacaoCollection().Where(ExameRecuperacao.Columns.Fk_EpocaRecuperacao, epoca.Pk_EpocaRecuperacao).Load()
        If exames.Count > 0 Then
            Return "Não pode apagar a época pois existem exames."
        End If
        EpocaRecuperacao.Delete(epoca.Pk_EpocaRecuperacao)
        Return ""
    End Function

    Public Function VerificaSeEDocenteDeExames(ByVal idProfessor As Integer) As Boolean
        ' Finds this professor's exam assignments, joined through each exam to its period,
        ' counting only active periods.
        Dim lDocentes As DataTable = DB.Select(ProfessorExameRecuperacao.Columns.Pk_ProfessorExameRecuperacao) _
                            .From(EpocaRecuperacao.Schema) _
                            .InnerJoin(ExameRecuperacao.Fk_EpocaRecuperacaoColumn, EpocaRecuperacao.Pk_EpocaRecuperacaoColumn) _
                            .InnerJoin(ProfessorExameRecuperacao.Fk_ExameRecuperacaoColumn, ExameRecuperacao.Pk_ExameRecuperacaoColumn) _
                            .Where(ProfessorExameRecuperacao.Columns.Fk_Professor).IsEqualTo(idProfessor) _
                            .And(EpocaRecuperacao.Columns.Activo).IsEqualTo(True) _
                            .ExecuteDataSet().Tables(0)
        Dim configBD As New Configuracao(Configuracao.Columns.Fk_Escola, 1)
        ' True only when such an assignment exists and the configuration row with Fk_Escola 1 has
        ' DocenteLancaNotasExames set.
        Return (lDocentes.Rows.Count > 0 AndAlso configBD.DocenteLancaNotasExames)
    End Function

    Public Function VerificaDT(ByVal idProfessor As Integer, ByVal anoLetivo As Integer) As Boolean
        Dim dsResult As DataTable = DB.Select().From(Turma.Schema) _
            .Where(Turma.Columns.AnoLectivo).IsEqualTo(anoLetivo) _
            .And(Turma.Columns.Fk_ProfessorDirectorTurma).IsEqualTo(idProfessor) _
            .ExecuteDataSet().Tables(0)
        ' True when the professor directs at least one Turma in the given year.
        Return dsResult.Rows.Count > 0

    End Function
End Class
End Namespace
