' Records before-and-after snapshots of a professor's summary in a log row, and offers lookups and
' small updates on summaries and professors. RegistaLogSumarioInicial creates the log row with the
' summary's starting values and returns its key. That key must be passed to RegistaLogSumarioFinal
' after the edit, which reopens the same row and fills in the final values. The remaining methods
' each run one query or update on their own. They read the latest summary text, move a summary to
' another module distribution, check for a taxpayer number, list professors and look for a class's
' summary on a given day.
Namespace Services
Partial Public Class ProfessorService

    ''' <summary>
    ''' Takes the starting snapshot of a summary before it is changed. When IDSumario is 0 there is
    ''' no stored summary to read, so every initial field is set to 0 or an empty string and the
    ''' date is marked as having no value. Otherwise each initial field is copied from the stored
    ''' summary. The caller keeps the returned log key for RegistaLogSumarioFinal.
    ''' </summary>
    Public Function RegistaLogSumarioInicial(ByVal IDSumario As Integer, ByVal IDUtilizador As Integer, ByVal TipoUtilizador As String, ByVal EnderecoIP As String) As Integer
        Dim aProfessorSL As New InovarRecorrenteDAL.DAL.ProfessorSumarioLog
        aProfessorSL.Fk_Sumario = IDSumario
        If IDSumario = 0 Then
            aProfessorSL.Fk_ProfessorInicial = 0
            aProfessorSL.DataSumarioInicialHasValue = False
            aProfessorSL.Fk_TempoLectivoInicial = 0
            aProfessorSL.Fk_TurmaInicial = 0
            aProfessorSL.Fk_OfertaTurnoInicial = 0
            aProfessorSL.Fk_DisciplinaInicial = 0
            aProfessorSL.NumeroSumarioInicial = 0
            aProfessorSL.DescricaoInicial = ""
            aProfessorSL.Fk_DistribuicaoModuloInicial = 0
            aProfessorSL.HoraInicioInicial = ""
            aProfessorSL.HoraFimInicial = ""
        Else
            Dim aProfessorSInicial As New InovarRecorrenteDAL.DAL.ProfessorSumario(IDSumario)
            aProfessorSL.Fk_ProfessorInicial = aProfessorSInicial.Fk_Professor
            aProfessorSL.DataSumarioInicial = aProfessorSInicial.DataSumario
            aProfessorSL.Fk_TempoLectivoInicial = aProfessorSInicial.Fk_TempoLectivo
            aProfessorSL.Fk_TurmaInicial = aProfessorSInicial.Fk_Turma
            aProfessorSL.Fk_OfertaTurnoInicial = aProfessorSInicial.Fk_OfertaTurno
            aProfessorSL.Fk_DisciplinaInicial = aProfessorSInicial.Fk_Disciplina
            aProfessorSL.NumeroSumarioInicial = aProfessorSInicial.NumeroSumario
            aProfessorSL.DescricaoInicial = aProfessorSInicial.DescricaoSumario
            aProfessorSL.Fk_DistribuicaoModuloInicial = aProfessorSInicial.Fk_DistribuicaoModulo
            aProfessorSL.HoraInicioInicial = aProfessorSInicial.HoraInicio
            aProfessorSL.HoraFimInicial = aProfessorSInicial.HoraFim

        End If
        aProfessorSL.Fk_Utilizador = IDUtilizador
        aProfessorSL.TipoUtilizador = TipoUtilizador
        aProfessorSL.EnderecoIP = EnderecoIP
        aProfessorSL.Save()

        ' The key is read only after Save, from the row that was just written.
        Return aProfessorSL.Pk_ProfessorSumarioLog
    End Function

    ''' <summary>
    ''' Reopens the log row by IDSumarioLog and copies the summary's current values into the final
    ''' fields, leaving the initial fields as written before. Fk_Sumario is written again here, so a
    ''' log started with IDSumario 0 for a summary not yet created ends up pointing at the saved
    ''' summary.
    ''' </summary>
    Public Sub RegistaLogSumarioFinal(ByVal IDSumarioLog As Integer, ByVal IDSumario As Integer)
        Dim aProfessorSFinal As New InovarRecorrenteDAL.DAL.ProfessorSumario(IDSumario)

        Dim aProfessorSL As New InovarRecorrenteDAL.DAL.ProfessorSumarioLog(IDSumarioLog)
        aProfessorSL.Fk_Sumario = IDSumario
        aProfessorSL.Fk_Professor = aProfessorSFinal.Fk_Professor
        aProfessorSL.DataSumario = aProfessorSFinal.DataSumario
        aProfessorSL.Fk_TempoLectivo = aProfessorSFinal.Fk_TempoLectivo
        aProfessorSL.Fk_Turma = aProfessorSFinal.Fk_Turma
        aProfessorSL.Fk_OfertaTurno = aProfessorSFinal.Fk_OfertaTurno
        aProfessorSL.Fk_Disciplina = aProfessorSFinal.Fk_Disciplina
        aProfessorSL.NumeroSumario = aProfessorSFinal.NumeroSumario
        aProfessorSL.Descricao = aProfessorSFinal.DescricaoSumario
        aProfessorSL.Fk_DistribuicaoModulo = aProfessorSFinal.Fk_DistribuicaoModulo
        aProfessorSL.HoraInicio = aProfessorSFinal.HoraInicio
        aProfessorSL.HoraFim = aProfessorSFinal.HoraFim
        aProfessorSL.Save()

    End Sub
    ''' <summary>
    ''' Returns the description of the matching summary with the highest NumeroSumario. A summary
    ''' matches only if the professor, shift offer, class, subject and module distribution all
    ''' match. The result is an empty string when no row matches or when that top row's description
    ''' is null.
    ''' </summary>
    Public Function RecuperaTextoUltimoSumario(ByVal IDProfessor As Integer, ByVal IDOfertaTurno As Integer, _
                                                   ByVal IDTurma As Integer, ByVal IDDisciplina As Integer, _
                                                   ByVal IDDistribuicaoModulo As Integer) As String
        Dim strSumario As String = ""
        Dim sql As String = ""

        sql = "SELECT "
        sql += InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.DescricaoSumario + ", "
        sql += InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.DataSumario + " "

        sql += "FROM " + InovarRecorrenteDAL.DAL.Tables.ProfessorSumario + " "

        sql += "WHERE (" + InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.Fk_OfertaTurno + " = " + CStr(IDOfertaTurno) + ") AND ("
        sql += InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.Fk_Disciplina + " = " + CStr(IDDisciplina) + ") AND ("
        sql += InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.Fk_Turma + " = " + CStr(IDTurma) + ") AND ("
        sql += InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.Fk_Professor + " = " + CStr(IDProfessor) + ") AND ("
        ' A summary with no module distribution counts as distribution 0.
        sql += "ISNULL(" + InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.Fk_DistribuicaoModulo + ", 0) = " + CStr(IDDistribuicaoModulo) + ") "

        ' Sorting by NumeroSumario descending puts the most recent summary first, so only row 0 is
        ' needed. For example, numbers 12, 11 and 10 give the text of number 12.
        sql += "ORDER BY " + InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.NumeroSumario + " DESC "

        Dim ds As DataSet = New UtilService().GetDataSet(InovarRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sql)

        If ds.Tables(0).Rows.Count > 0 Then
            ' Column 0 is DescricaoSumario because it is selected first; a null there leaves the
            ' empty default.
            If ds.Tables(0).Rows(0)(0) Is DBNull.Value = False Then
                strSumario = CStr(ds.Tables(0).Rows(0)(0))
            End If
        End If

        Return strSumario
    End Function


    ''' <summary>
    ''' Does nothing when no summary exists with idSumario, because IsNew is then True. This keeps
    ''' Save from creating a new summary row.
    ''' </summary>
    Public Sub AlteraDistribuicaoModuloDoSumario(ByVal idSumario As Integer, ByVal IDDistribuicaoModulo As Integer)
        Dim aProfessorSumario As New InovarRecorrenteDAL.DAL.ProfessorSumario(idSumario)
        If aProfessorSumario.IsNew = False Then
            aProfessorSumario.Fk_DistribuicaoModulo = IDDistribuicaoModulo
            aProfessorSumario.Save()
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one professor row has NumeroContribuinte equal to NIF. Rows
    ''' marked deleted are not excluded.
    ''' </summary>
    Public Function VerificaSeNIFDocenteExiste(ByVal NIF As String) As Boolean

        Dim sql As SubSonic.SqlQuery = InovarRecorrenteDAL.DALIDENT.DB.Select(InovarRecorrenteDAL.DALIDENT.Professor.Columns.Pk_Professor).From(InovarRecorrenteDAL.DALIDENT.Professor.Schema).Where(InovarRecorrenteDAL.DALIDENT.Professor.Columns.NumeroContribuinte).IsEqualTo(NIF)
        Dim ds As DataSet = sql.ExecuteDataSet
        Return (ds.Tables(0).Rows.Count > 0)

    End Function

    ''' <summary>
    ''' Only professors whose Apagado flag is False are loaded. The collection is returned as a
    ''' list.
    ''' </summary>
    Public Function DaListaProfessores() As List(Of InovarRecorrenteDAL.DALIDENT.Professor)

        Dim aProfessorCollection As New InovarRecorrenteDAL.DALIDENT.ProfessorCollection
        aProfessorCollection.Where(InovarRecorrenteDAL.DALIDENT.Professor.Columns.Apagado, False)
        aProfessorCollection.Load()

        Return aProfessorCollection.GetList

    End Function

    ''' <summary>
    ''' Returns True when any summary exists for the class on that day. The date is formatted as
    ''' dd-MM-yyyy and parsed by SQL Server CONVERT with style 105, which is that same
    ''' day-month-year layout. This keeps the day and month from being swapped regardless of server
    ''' settings.
    ''' </summary>
    Public Function VerificaJaExisteSumarioTurma_Dia(ByVal Dia As Date, ByVal IDTurma As Integer) As Boolean

        Dim sql As String

        sql = InovarRecorrenteDAL.DAL.DB.Select(InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.Pk_ProfessorSumario).From(InovarRecorrenteDAL.DAL.ProfessorSumario.Schema).BuildSqlStatement
        sql += "WHERE" & " " & "(" + InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ")"
        sql += " AND " & "(" & InovarRecorrenteDAL.DAL.ProfessorSumario.Columns.DataSumario & " = CONVERT(DATETIME,'" & Dia.ToString("dd-MM-yyyy") & "',105)) "

        Dim ds As DataSet = New UtilService().GetDataSet(InovarRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sql)
        Return (ds.Tables(0).Rows.Count > 0)

    End Function

End Class
End Namespace
