' Builds the list of calendar events shown for a class (turma) over a date range. There are four
' kinds: absences, behaviour records, agenda entries and a teacher's notifications. DaEventos is
' the only public entry point. It either returns one kind from its private builder or concatenates
' all four and re-sorts them. Each builder runs its own SQL, mostly hand-built strings, through
' UtilService.GetDataSet. It then turns every row into a DTOEvento whose short title is assembled
' from times, the event kind's description, a student or sender name and a discipline name.
' Absences and behaviour records share one step: a single batched UtilService.DaIdentAlunos call
' resolves student names from the distinct Fk_Aluno values.
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs

Namespace Services

    Public Class EventosService


#Region "Métodos públicos"

        ''' <summary>
        ''' Dispatches on tipo. A single kind comes back in its builder's own order: absences by
        ''' date ascending, behaviour newest first, agenda by date and period descending,
        ''' notifications in query order. Any tipo other than the four named kinds returns all of
        ''' them merged and sorted with ComparadorDTOEventoDecrescenteDataTempo. pkAluno and
        ''' PkOfertaCurricular act as optional filters when non-zero. pkProfessor only selects the
        ''' notification recipient.
        ''' </summary>
        Public Function DaEventos(ByVal IDEscola As Integer, ByVal pkTurma As Integer, ByVal pkProfessor As Integer, ByVal AnoLectivo As Integer, ByVal tipo As UtilService.ClassesEventos, ByVal dataInicio As Date, ByVal dataTermo As Date, ByVal pkAluno As Integer, ByVal PkOfertaCurricular As Integer, ByVal ConfigTotalFaltasPorAnoLectivo As Boolean) As List(Of DTOEvento)
            If tipo = UtilService.ClassesEventos.Falta Then
                Return DaListaFaltas(IDEscola, pkTurma, AnoLectivo, dataInicio, dataTermo, pkAluno, PkOfertaCurricular, ConfigTotalFaltasPorAnoLectivo)
            ElseIf tipo = UtilService.ClassesEventos.Comportamento Then
                Return DaListaComportamentos(pkTurma, dataInicio, dataTermo, pkAluno, PkOfertaCurricular)
            ElseIf tipo = UtilService.ClassesEventos.Agenda Then
                Return DaAgenda(pkTurma, dataInicio, dataTermo, PkOfertaCurricular)
            ElseIf tipo = UtilService.ClassesEventos.Notificacoes Then
                Return DaNotificacoes(dataInicio, dataTermo, pkProfessor)
            Else
                ' The merged list depends on the comparer for a consistent order, because each
                ' builder returns rows in a different order.
                Dim eventos As New List(Of DTOEvento)
                eventos.AddRange(DaListaFaltas(IDEscola, pkTurma, AnoLectivo, dataInicio, dataTermo, pkAluno, PkOfertaCurricular, ConfigTotalFaltasPorAnoLectivo))
                eventos.AddRange(DaListaComportamentos(pkTurma, dataInicio, dataTermo, pkAluno, PkOfertaCurricular))
                eventos.AddRange(DaAgenda(pkTurma, dataInicio, dataTermo, PkOfertaCurricular))
                eventos.AddRange(DaNotificacoes(dataInicio, dataTermo, pkProfessor))
                eventos.Sort(New ComparadorDTOEventoDecrescenteDataTempo)
                Return eventos
            End If
        End Function

#End Region

#Region "Métodos privados"
#Region "Calendário académico"

        ''' <summary>
        ''' Produces one event per absence record of the class within the date range. It uses three
        ''' queries: the school year's periods (for clock times), every absence of the class (for
        ''' running counts), and the filtered absences to display. Each title ends with per-type
        ''' counts for the same student and curricular matrix.
        ''' </summary>
        Private Function DaListaFaltas(ByVal IDEscola As Integer, ByVal pkTurma As Integer, ByVal AnoLectivo As Integer, ByVal dataInicio As Date, ByVal dataTermo As Date, ByVal pkAluno As Integer, ByVal PkOfertaCurricular As Integer, ByVal ConfigTotalFaltasPorAnoLectivo As Boolean) As List(Of DTOEvento)
            Dim faltas As New List(Of DTOEvento)
            Dim ds As DataSet
            Dim dsTempos As DataSet
            Dim dsFaltas As DataSet
            Dim util As New UtilService

            Dim turmaService As New TurmaService

            Dim pkAlunos As List(Of Integer)
            Dim identAlunos As Dictionary(Of Integer, DALIDENT.IdentAluno)

#Region "Buscar as horas de aula"
            'Este tópico foi modificado para incluir o campo PK_AnoLectivoTempoLectivo
            dsTempos = DB.Select(AnoLectivoTempoLectivo.Columns.Pk_AnoLectivoTempoLectivo, _
                               AnoLectivoTempoLectivo.Columns.Tempo, _
                               AnoLectivoTempoLectivo.Columns.HoraInicio, _
                               AnoLectivoTempoLectivo.Columns.HoraTermo) _
                     .From(InovarRecorrenteDAL.DAL.AnoLectivo.Schema) _
                     .InnerJoin(AnoLectivoTempoLectivo.Fk_AnoLectivoColumn, InovarRecorrenteDAL.DAL.AnoLectivo.Pk_AnoLectivoColumn) _
                     .Where(InovarRecorrenteDAL.DAL.AnoLectivo.Columns.Ano).IsEqualTo(AnoLectivo) _
                     .OrderAsc(AnoLectivoTempoLectivo.Columns.Tempo) _
                     .ExecuteDataSet
#End Region


            ' Unlike the display query below, this one is filtered only by class. The counts taken
            ' from it therefore cover all of the class's absences for a student and matrix,
            ' whatever the date range or the pkAluno and PkOfertaCurricular filters.
            dsFaltas = DB.Select(LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta, _
                                   LinhaMatricula.Columns.Pk_LinhaMatricula, _
                                   Matricula.Columns.Fk_Aluno, _
                                   LinhaMatriculaFaltum.Columns.DataFalta, _
                                   TempoTipoFaltum.Columns.Tempo, _
                                   TipoFaltum.Columns.TipoFalta, _
                                   TipoFaltum.Columns.Letra, _
                                   Disciplina.Columns.NomeExtenso, _
                                   OfertaCurricular.Columns.NumMaxFaltInjustificadas, _
                                       OfertaCurricular.Columns.NumMaximoFaltas, _
                                   MatrizCurricular.Columns.Pk_MatrizCurricular) _
                        .From(LinhaMatriculaFaltum.Schema) _
                        .InnerJoin(LinhaMatricula.Pk_LinhaMatriculaColumn, LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn) _
                        .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                        .InnerJoin(TipoFaltum.Pk_TipoFaltaColumn, TempoTipoFaltum.Fk_TipoFaltaColumn) _
                        .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                        .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                        .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                        .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                        .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(pkTurma) _
                        .ExecuteDataSet

            Dim faltaMaterial As Integer
            Dim faltaInjust As Integer
            Dim faltaJust As Integer
            Dim faltaDisciplinar As Integer

            Dim tempoInicio As String = ""
            Dim tempoFim As String = ""
            Dim pkTempoLectivo As Integer = 0

            Dim tituloCurto As String = ""

            Dim identAluno As String


            ' The same joins as dsFaltas, plus Fk_GrupoOpcaoDisciplinar, are emitted as SQL text
            ' without a WHERE clause so the date and optional filters can be appended as raw SQL
            ' below.
            Dim sel As String = DB.Select(LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta, _
                                   LinhaMatricula.Columns.Pk_LinhaMatricula, _
                                   Matricula.Columns.Fk_Aluno, _
                                   LinhaMatriculaFaltum.Columns.DataFalta, _
                                   TempoTipoFaltum.Columns.Tempo, _
                                   TipoFaltum.Columns.TipoFalta, _
                                   TipoFaltum.Columns.Letra, _
                                   Disciplina.Columns.NomeExtenso, _
                                   OfertaCurricular.Columns.NumMaxFaltInjustificadas, _
                                   OfertaCurricular.Columns.NumMaximoFaltas, _
                                   MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, _
                                   MatrizCurricular.Columns.Pk_MatrizCurricular) _
                        .From(LinhaMatriculaFaltum.Schema) _
                        .InnerJoin(LinhaMatricula.Pk_LinhaMatriculaColumn, LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn) _
                        .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                        .InnerJoin(TipoFaltum.Pk_TipoFaltaColumn, TempoTipoFaltum.Fk_TipoFaltaColumn) _
                        .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                        .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                        .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                        .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                        .BuildSqlStatement()

            ' The dates are written as dd-MM-yyyy and parsed with SQL Server style 105, which
            ' reads that same day-month-year layout. The order of the two date parts therefore
            ' does not depend on the server language.
            sel += "WHERE (" & OfertaCurricular.Columns.Fk_Turma & " = " & pkTurma & ") AND (" & LinhaMatriculaFaltum.Columns.DataFalta & " BETWEEN CONVERT(DATETIME,'" & dataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & dataTermo.ToString("dd-MM-yyyy") & "',105)) "
            If pkAluno <> 0 Then
                sel += "AND (" & Matricula.Columns.Fk_Aluno & " = " & pkAluno & ") "
            End If
            If PkOfertaCurricular <> 0 Then
                sel += "AND (" & OfertaCurricular.Columns.Pk_OfertaCurricular & " = " & PkOfertaCurricular & ") "
            End If

            ' The GROUP BY lists every selected column, so identical rows produced by the joins
            ' collapse into one, just as DISTINCT would.
            sel += "GROUP BY " & LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta & ", " & LinhaMatricula.Columns.Pk_LinhaMatricula & ", " & Matricula.Columns.Fk_Aluno & ", " & LinhaMatriculaFaltum.Columns.DataFalta & ", " & TempoTipoFaltum.Columns.Tempo & ", " & TipoFaltum.Columns.TipoFalta & ", " & TipoFaltum.Columns.Letra & ", " & Disciplina.Columns.NomeExtenso & ", " & OfertaCurricular.Columns.NumMaxFaltInjustificadas & ", " & OfertaCurricular.Columns.NumMaximoFaltas & ", " & MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & "," & MatrizCurricular.Columns.Pk_MatrizCurricular & " "
            sel += "ORDER BY " & LinhaMatriculaFaltum.Columns.DataFalta & " "



            ' Runs on the Recorrente connection. Table 0 holds one row per absence record and
            ' period, ordered by DataFalta ascending.
            ds = util.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sel)

            ' Names are fetched once for all distinct students in the result rather than once per
            ' row. Any Fk_Aluno not returned in the dictionary makes the later indexer throw.
            pkAlunos = DataTables.Distinct(Of Integer)(ds.Tables(0), "Fk_Aluno")
            identAlunos = UtilService.DaIdentAlunos(pkAlunos)

            For Each r As DataRow In ds.Tables(0).Rows
                ' These are reset on every row so a period with no matching entry in dsTempos
                ' gives empty times and 0, instead of the previous row's values.
                tempoInicio = ""
                tempoFim = ""
                pkTempoLectivo = 0

                tituloCurto = r("NomeExtenso")

                ' Matches the absence's Tempo number against the year's periods. If several rows
                ' share that Tempo, the last non-null value of each column wins.
                Dim linhasTempo() As DataRow = dsTempos.Tables(0).Select("Tempo = " & CInt(r("Tempo")) & "")
                For Each l As DataRow In linhasTempo
                    If l("HoraInicio") IsNot DBNull.Value Then
                        tempoInicio = l("HoraInicio")
                    End If
                    If l("HoraTermo") IsNot DBNull.Value Then
                        tempoFim = l("HoraTermo")
                    End If
                    If l("Pk_AnoLectivoTempoLectivo") IsNot DBNull.Value Then
                        pkTempoLectivo = l("Pk_AnoLectivoTempoLectivo")
                    End If
                Next


                ' tituloCurto held the discipline name until here, and it is reused as the last
                ' part of the composed title.
                identAluno = identAlunos(r("Fk_Aluno")).Nome

                ' For example, period 08:30–09:20, student Ana, discipline Matemática and letter F
                ' give "08:30 / 09:20 - <Falta description> - Ana - Matemática (F)".
                tituloCurto = tempoInicio & " / " & tempoFim & " - " & UtilService.ClassesEventos.Falta.GetDescription & " - " & identAluno & " - " & tituloCurto & " (" & r("Letra") & ")"

                'Deixou se ser anual
                Dim tiposFaltaAAnalisar As DataRow()
                ' Picks every absence row of this student in this curricular matrix from the
                ' unfiltered class set. The counts below are recomputed for each displayed row, so
                ' the same student and matrix repeat the same suffix.
                tiposFaltaAAnalisar = dsFaltas.Tables(0).Select("Fk_Aluno = " & CInt(r("Fk_Aluno")) & " AND PK_MatrizCurricular = " & CInt(r("PK_MatrizCurricular")))

                faltaInjust = (From x As DataRow In tiposFaltaAAnalisar Where CInt(x("TipoFalta")) = 1).Count
                faltaJust = (From x As DataRow In tiposFaltaAAnalisar Where CInt(x("TipoFalta")) = 4).Count
                faltaMaterial = (From x As DataRow In tiposFaltaAAnalisar Where CInt(x("TipoFalta")) = 2).Count
                faltaDisciplinar = (From x As DataRow In tiposFaltaAAnalisar Where CInt(x("TipoFalta")) = 3).Count

                ' For example, 2 unjustified (type 1), 0 justified (type 4), 3 material (type 2) and
                ' 1 disciplinary (type 3) absences with NumMaximoFaltas 30 give " (2I - 0J - 3M - 1D - 30MX)".
                tituloCurto = tituloCurto & " (" & faltaInjust & "I - " & faltaJust & "J - " & faltaMaterial & "M - " & faltaDisciplinar & "D - " & r("NumMaximoFaltas") & "MX)"

                ' The period key from dsTempos is passed as the event's second value, or 0 when no
                ' period matched. The date goes through UtilService.CDateMinha.
                Dim e As New DTOEvento(UtilService.CDateMinha(r("DataFalta")), pkTempoLectivo, tituloCurto, UtilService.ClassesEventos.Falta, "")
                faltas.Add(e)

            Next

            Return faltas
        End Function

        ''' <summary>
        ''' Lists behaviour records for the class in the range, newest first, with one event per
        ''' record carrying the Comportamento text as its detail.
        ''' </summary>
        Private Function DaListaComportamentos(ByVal pkTurma As Integer, ByVal dataInicio As Date, ByVal dataTermo As Date, ByVal pkAluno As Integer, ByVal PkOfertaCurricular As Integer) As List(Of DTOEvento)
            Dim comportamentos As New List(Of DTOEvento)
            Dim identAlunos As Dictionary(Of Integer, DALIDENT.IdentAluno)
            Dim ds As DataSet
            Dim pkAlunos As List(Of Integer)
            Dim util As New UtilService

            Dim cursoService As New CursoService

            ' The dates are concatenated in their default string form and read by SQL Server with
            ' style 105 (dd-mm-yyyy). The empty TempoLectivo column is selected but never read.
            Dim sel As String = "SELECT " & Matricula.Columns.Fk_Aluno & " AS Fk_Aluno, " & _
                                        MatriculaComportamentoAluno.Columns.Comportamento & " AS Comportamento, " & _
                                        Disciplina.Columns.NomeExtenso & " AS NomeExtenso, " & _
                                        MatriculaComportamentoAluno.Columns.Grau & " AS Grau, " & _
                                        MatriculaComportamentoAluno.Columns.Data & " AS Data, " & _
                                        "'' AS TempoLectivo " & _
                                "FROM " & Tables.MatriculaComportamentoAluno & _
                                " INNER JOIN " & Tables.Matricula & " ON " & MatriculaComportamentoAluno.Columns.Fk_Matricula & " = " & Matricula.Columns.Pk_Matricula & _
                                " INNER JOIN " & Tables.Disciplina & " ON " & MatriculaComportamentoAluno.Columns.Fk_Disciplina & " = " & Disciplina.Columns.Pk_Disciplina & _
                                    " WHERE " & MatriculaComportamentoAluno.Columns.Data & " BETWEEN CONVERT(DATETIME, '" & dataInicio & "', 105) AND CONVERT(DATETIME, '" & dataTermo & "', 105) " & _
                                        "AND " & MatriculaComportamentoAluno.Columns.Fk_Turma & " = " & pkTurma

            ' A pkAluno or PkOfertaCurricular of 0 or less leaves that filter off. An offer is
            ' narrowed through the discipline id that CursoService maps it to, not by the offer
            ' itself.
            If pkAluno > 0 Then
                sel += " AND " & Matricula.Columns.Fk_Aluno & " = " & pkAluno
            End If

            If PkOfertaCurricular > 0 Then
                sel += " AND " & Disciplina.Columns.Pk_Disciplina & " = " & cursoService.DaIDDisciplinaPelaOfertaCurricular(PkOfertaCurricular)
            End If


            sel += " ORDER BY " & MatriculaComportamentoAluno.Columns.Data & " DESC"

            ds = util.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sel)
            pkAlunos = DataTables.Distinct(Of Integer)(ds.Tables(0), "Fk_Aluno")
            ' Name lookup is batched exactly as in the absences query.
            identAlunos = UtilService.DaIdentAlunos(pkAlunos)

            For Each r As DataRow In ds.Tables(0).Rows
                ' Despite its name, tempoIni holds the student's name.
                Dim tempoIni As String = identAlunos(r("Fk_Aluno")).Nome
                Dim tempo As String = ""
                ' The record's Data is split on spaces to extract a clock time. A value whose
                ' string form has a time part "10:15:00" yields "10:15 - ". A value that does not
                ' split into exactly two parts gets no time prefix.
                Dim tempos() As String = Split(r("Data"), " ")

                If tempos.Length = 2 Then
                    tempo = Mid(tempos(1), 1, 5) & " - "
                End If

                Dim tituloCurto As String = tempo & UtilService.ClassesEventos.Comportamento.GetDescription & " - " & tempoIni & " - Grau " & r("Grau") & " - " & r("NomeExtenso")
                ' Behaviour events carry 0 as their second value. The Comportamento text travels
                ' as the event detail.
                Dim c As New DTOEvento(UtilService.CDateMinha(r("Data")), 0, tituloCurto, UtilService.ClassesEventos.Comportamento, r("Comportamento"))
                comportamentos.Add(c)

            Next

            Return comportamentos
        End Function

        ''' <summary>
        ''' Lists agenda entries for the class in the range with one event per distinct row, ordered
        ''' by date and then period, both descending.
        ''' </summary>
        Private Function DaAgenda(ByVal pkTurma As Integer, ByVal dataInicio As Date, ByVal dataTermo As Date, ByVal PkOfertaCurricular As Integer) As List(Of DTOEvento)
            Dim agenda As New List(Of DTOEvento)
            Dim ds As DataSet
            Dim util As New UtilService
            Dim cursoService As New CursoService
            Dim sel As String

            ' DISTINCT applies across all selected columns, so entries that differ only in
            ' Fk_Professor still appear separately.
            sel = "SELECT DISTINCT " & ProfessorAgenda.Columns.Fk_Professor & " AS Fk_Professor, " & _
                                    "'' AS Descricao, " & _
                                    Disciplina.Columns.NomeExtenso & " AS NomeExtenso, " & _
                                    ProfessorAgenda.Columns.Fk_AnoLectivoTempoLectivo & " AS Fk_TempoLectivo, " & _
                                    ProfessorAgenda.Columns.Data & " AS Data, " & _
                                    ProfessorAgenda.Columns.HoraInicio & " AS HoraInicio, " & _
                                    ProfessorAgenda.Columns.HoraTermo & " AS HoraTermo" & _
                                " FROM " & Tables.ProfessorAgenda & _
                                " INNER JOIN " & Tables.Disciplina & " ON " & ProfessorAgenda.Columns.Fk_Disciplina & " = " & Disciplina.Columns.Pk_Disciplina & _
                                " WHERE " & ProfessorAgenda.Columns.Data & " BETWEEN CONVERT(DATETIME, '" & dataInicio & "', 105) AND CONVERT(DATETIME, '" & dataTermo & "', 105) " & _
                                    "AND " & ProfessorAgenda.Columns.Fk_Turma & " = " & pkTurma
            ' As with behaviour records, an offer filter becomes a discipline filter through
            ' CursoService.
            If PkOfertaCurricular > 0 Then
                sel += " AND " & Disciplina.Columns.Pk_Disciplina & " = " & cursoService.DaIDDisciplinaPelaOfertaCurricular(PkOfertaCurricular)
            End If
            sel += " ORDER BY " & ProfessorAgenda.Columns.Data & " DESC, " & ProfessorAgenda.Columns.Fk_AnoLectivoTempoLectivo & " DESC"
            ds = util.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sel)

            For Each r As DataRow In ds.Tables(0).Rows
                ' The title reads start / end time, the agenda description, then the discipline
                ' name. The DTO gets Data as returned by the query, without CDateMinha.
                Dim tituloCurto As String = r("HoraInicio") & " / " & r("HoraTermo") & " - " & UtilService.ClassesEventos.Agenda.GetDescription & " - " & r("NomeExtenso")
                agenda.Add(New DTOEvento(r("Data"), 0, tituloCurto, UtilService.ClassesEventos.Agenda, ""))
            Next

            Return agenda
        End Function

        ''' <summary>
        ''' Lists notifications addressed to idProfessor in the range that neither the sender nor
        ''' the recipient has deleted. It reads from the Ident connection, not the Recorrente one.
        ''' </summary>
        Private Function DaNotificacoes(ByVal dataInicio As Date, ByVal dataTermo As Date, ByVal idProfessor As Integer) As List(Of DTOEvento)
            Dim notificacoes As New List(Of DTOEvento)
            Dim dtNotif As DataTable
            Dim sel As String
            sel = "SELECT *"
            sel &= " FROM P_NotificacaoProfessor "
            sel &= " WHERE " & DALIDENT.NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioProfissional & " = " & idProfessor
            ' Only the date parts of the range bounds are used. Their default string form is
            ' parsed with style 105.
            sel &= " AND " & DALIDENT.NotificacaoProfessor.Columns.Data & " BETWEEN CONVERT(DATETIME, '" & dataInicio.Date & "', 105)"
            sel &= " AND CONVERT(DATETIME, '" & dataTermo.Date & "', 105) "
            sel &= " AND " & DALIDENT.NotificacaoProfessor.Columns.Apagado & " = 0 "
            sel &= " AND " & DALIDENT.NotificacaoProfessor.Columns.ApagadoDestinatario & " = 0 "

            Dim ds As DataSet
            ds = New UtilService().GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, sel)

            dtNotif = ds.Tables(0)
            For Each r As DataRow In dtNotif.Rows

                Dim assunto As String
                Dim corpo As String

                Dim quemEnvio As String

                Dim idEnviador As Integer
                Dim idEnviadorAlunos As Integer

                ' A notification carries one of two sender references. A non-zero
                ' Fk_ProfessorProfissional is read first, and Fk_ProfessorAlunos serves as the
                ' fallback when it is 0.
                idEnviador = r(InovarRecorrenteDAL.DALIDENT.NotificacaoProfessor.Columns.Fk_ProfessorProfissional)
                idEnviadorAlunos = r(InovarRecorrenteDAL.DALIDENT.NotificacaoProfessor.Columns.Fk_ProfessorAlunos)
                assunto = r(InovarRecorrenteDAL.DALIDENT.NotificacaoProfessor.Columns.Assunto)
                corpo = r(InovarRecorrenteDAL.DALIDENT.NotificacaoProfessor.Columns.Notificacao)
                quemEnvio = ""

                If idEnviador <> 0 Then
                    ' Loads the professor entity by id just to read its name.
                    quemEnvio = New InovarRecorrenteDAL.DALIDENT.Professor(idEnviador).Nome
                Else
                    'Professor de alunos

                    sel = "SELECT Nome FROM P_Professor Nome WHERE PK_Professor = " & idEnviadorAlunos
                    Dim ds2 As DataSet
                    ds2 = New UtilService().GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, sel)

                    Dim dt As DataTable
                    dt = ds2.Tables(0)
                    If dt.Rows.Count <> 0 Then
                        quemEnvio = dt.Rows(0)("Nome")
                    End If

                End If


                ' The title is "Notificação - sender - subject". The notification body is passed
                ' as the event detail, and the event date is the stored Data value itself.
                notificacoes.Add(New DTOEvento(r(InovarRecorrenteDAL.DALIDENT.NotificacaoProfessor.Columns.Data), 0, "Notificação - " & quemEnvio & " - " & assunto, UtilService.ClassesEventos.Notificacoes, corpo))

            Next

            Return notificacoes
        End Function

#End Region

#End Region
    End Class
End Namespace
