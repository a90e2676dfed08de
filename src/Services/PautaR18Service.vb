' Builds a grade sheet table for one class and one period. Each row is one enrolment, and for each
' subject in lDisc it holds justified absences, unjustified absences and a grade or status code,
' followed by a status note and the student's process number. DaCenas loads everything first
' through the private query helpers: enrolment lines with modules, absence counts, habilitação
' modules and student identities. It then filters those in-memory tables per enrolment and per
' subject. The grade comes from the enrolment module, or else from the habilitação module chosen
' by comparing row counts. Alíneas that stand in for a zero grade are gathered into a legend
' column.
Option Explicit On
Imports InovarRecorrenteDAL
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections

Namespace Services
Public Class PautaR18Service
    ''' <summary>
    ''' Cells are placed by position: two identity values, then three per subject in lDisc order
    ''' (FJ, FI, CF), then the note and the process number. A subject shows "--" in all three cells
    ''' when the enrolment has no line for it, when the line is in situation 10 by the period end,
    ''' when no module matches, when an equivalence grade is suppressed, or when the fallback grade
    ''' is dated before inicio.
    ''' </summary>
    Public Function DaCenas(lDisc As List(Of RecorrenteService.DALDTOs.DTODisciplinasDaTurma), idTurma As Integer, periodo As Integer, anoLectivo As Integer, inicio As DateTime, termo As DateTime, nOrdem As Boolean, faltasacumuladas As Boolean, semNotasEquivalencia As Boolean, podeLancarNegativas As Boolean, Optional soPresenciais As Boolean = False) As DataTable

        Dim DAT As New DataTable
        With DAT
            ' Num_Matricula receives NumeroOrdemTurma (the order number in the class), not the
            ' enrolment key. It arrives as text from lc and is converted by the DataTable on
            ' Rows.Add.
            .Columns.Add("Num_Matricula", GetType(Integer)) : .Columns.Add("Nome", GetType(String))
            For i = 1 To 10
                .Columns.Add("FJ" & i, GetType(String))
                .Columns.Add("FI" & i, GetType(String))
                .Columns.Add("CF" & i, GetType(String))
            Next
            .Columns.Add("Averbamentos", GetType(String))
            .Columns.Add("Num_Processo", GetType(String))
            .AcceptChanges()
        End With
        Dim us As New UtilService
        ' Every per-student and per-subject lookup below filters these preloaded tables, so cells
        ' cost no extra queries. Only the three averbamento checks query again, once per
        ' enrolment.
        Dim dtMatriculas As DataTable = Matriculas(idTurma)
        Dim lMatriculas As List(Of Integer) = dtMatriculas.Distinct(DAL.Matricula.Columns.Pk_Matricula).ToList()
        Dim lAlunos As List(Of Integer) = dtMatriculas.Distinct(DAL.Matricula.Columns.Fk_Aluno).ToList()
        Dim dtFaltas As DataTable = Faltas(faltasacumuladas, lMatriculas, inicio, termo)
        Dim dtHabilitacoes As DataTable = Habilitacoes(lAlunos, semNotasEquivalencia)
        Dim l As List(Of DALIDENT.IdentAluno) = Identificacao(lAlunos)
        Dim t As New DAL.Turma(idTurma), t2 As New DAL.AnoLectivo(DAL.AnoLectivo.Columns.Ano, t.AnoLectivo)
        Dim dataFimPeriodo As New DateTime()

        ' Period 1 ends where period 2 starts, period 2 where period 3 starts, and period 3 at its
        ' own end. Any other value leaves the DateTime default (year 1), so the "on or before the
        ' period end" tests below will not pass for real dates.
        Select Case periodo
            Case 1 : dataFimPeriodo = t2.P2DataInicio
            Case 2 : dataFimPeriodo = t2.P3DataInicio
            Case 3 : dataFimPeriodo = t2.P3DataFim
        End Select
        ' lalineasAuxNota gathers the alíneas shown instead of a zero grade, for the legend built
        ' after the loop.
        Dim lAlineas = New AlineasService().ListAlineas()
        Dim lalineasAuxNota As List(Of DAL.Alinea) = New List(Of DAL.Alinea)()
        For Each id As Integer In lMatriculas
            ' dtMatriculas holds one row per enrolment line and module, so several rows share one
            ' enrolment; the first of them gives the student.
            Dim idAluno = dtMatriculas.Select(DAL.Matricula.Columns.Pk_Matricula & " = " & id)(0)(DAL.Matricula.Columns.Fk_Aluno)
            Dim lc As New List(Of String)
            Dim dtlinhaM As DataRow() = dtMatriculas.Select(DAL.Matricula.Columns.Pk_Matricula & " = " & id)
            If dtlinhaM.Length = 0 Then Continue For
            Dim idM As Integer = id, nOrdem2 As Integer = dtlinhaM.First.Try(DAL.Matricula.Columns.NumeroOrdemTurma, 0)
            Dim dtHabs As DataRow() = dtHabilitacoes.Select(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno & " = " & idAluno)
            ' A student with no habilitação rows is skipped entirely unless podeLancarNegativas is
            ' set, in which case grades can still come from the enrolment modules.
            If dtHabs.Length = 0 And Not podeLancarNegativas Then Continue For

            Dim aluno As DALIDENT.IdentAluno = l.Find(Function(x) x.Pk_IdentAluno = idAluno)
            lc.Add(nOrdem2)
            lc.Add(aluno.Nome)
            ' Both values persist across the subject loop. A transfer on any subject flags the
            ' student, and the last subject in situation 2, 3 or 4 sets the date shown in the
            ' note.
            Dim possiveisaverbamentos As Boolean = False
            Dim dataDesvinculacao As New DateTime(1900, 1, 1)
            For Each dm As RecorrenteService.DALDTOs.DTODisciplinasDaTurma In lDisc
                Dim fkDisc As Integer = dm.FK_Disciplina, fkGo As Integer = dm.FK_GrupoOpcaoDisciplinar, nota As String = ""
                Dim moduloLinhaNotas As Integer = 0
                ' These are this enrolment's rows for the current subject and option group, one
                ' per module, or one with no module when the left outer join found none.
                Dim lLinhas As IEnumerable(Of DataRow) = dtlinhaM.Where(Function(x) x.Try(DAL.MatrizCurricular.Columns.Fk_Disciplina, 0) = fkDisc And x.Try(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0) = fkGo)

                If Not lLinhas.Any Then
                    lc.AddRange({"--", "--", "--"})
                    Continue For
                End If

                Dim lhr As IEnumerable(Of DataRow) = dtHabs.Where(Function(x) x.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, 0) = fkDisc And x.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, 0) = fkGo)
                Dim fkSitHab As Integer = lLinhas.First.Try(DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)
                Dim dataSitHab As DateTime = lLinhas.First.Try(Of DateTime)(DAL.LinhaMatricula.Columns.DataSituacao)

                ' An enrolment line in situation 10 dated on or before the period end shows "--"
                ' in every cell for this subject. Situation 10 is the same code EMTAverbamento tests for
                ' the class-change note.
                If fkSitHab = 10 AndAlso dataSitHab <= dataFimPeriodo Then lc.AddRange({"--", "--", "--"}) : Continue For
                Dim lh As IEnumerable(Of DataRow) = lhr.Where(Function(x) x.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, 0) = fkDisc And x.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, 0) = fkGo)

                ' lLinhas cannot be empty here because of the check above, so the Else branch is
                ' the one that picks the module.
                If lh.Count = 0 And lLinhas.Count = 0 Then
                    lc.AddRange({"--", "--", "--"})
                    Continue For
                Else
                    ' The module is picked by how many more habilitação rows than enrolment rows
                    ' the subject has, together with the class's Fk_Ano. Example: 3 enrolment
                    ' rows, 6 habilitação rows, Fk_Ano 15 and periodo 2 hit Case lLinhas.Count + 3
                    ' and give module 5. With 9 habilitação rows and Fk_Ano 16 the result is
                    ' module 8. Any other difference leaves 0.
                    Select Case lh.Count
                        Case lLinhas.Count
                            moduloLinhaNotas = periodo
                        Case lLinhas.Count + 3
                            Select Case t.Fk_Ano
                                Case 14 : moduloLinhaNotas = periodo
                                Case 15, 16 : moduloLinhaNotas = periodo + 3
                            End Select
                        Case lLinhas.Count + 6
                            Select Case t.Fk_Ano
                                Case 14 : moduloLinhaNotas = periodo
                                Case 15 : moduloLinhaNotas = periodo + 3
                                Case 16 : moduloLinhaNotas = periodo + 6
                            End Select
                    End Select
                End If
                ' 0 means no rule matched, either a count mismatch or an Fk_Ano outside 14 to 16.
                ' The subject then shows "--" and its absences are not listed.
                If moduloLinhaNotas = 0 Then
                    lc.AddRange({"--", "--", "--"})
                    Continue For
                End If

                ' lhPeriodo is the enrolment's own row for the chosen module, and lhPeriodo2 is
                ' the habilitação row for the same module number.
                Dim lhPeriodo As IEnumerable(Of DataRow) = lLinhas.Where(Function(x) x.Try(DAL.LinhaMatriculaModulo.Columns.Fk_Modulo, 0) = moduloLinhaNotas)
                Dim lhPeriodo2 As IEnumerable(Of DataRow) = lh.Where(Function(x) x.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo, 0) = moduloLinhaNotas)

                ' With semNotasEquivalencia, a habilitação module flagged NotaEquivalencia hides
                ' all three cells, absences included.
                If semNotasEquivalencia And lhPeriodo2.Count > 0 Then
                    Dim semNotaC As Boolean = lhPeriodo2.First.Try(Of Boolean)(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.NotaEquivalencia)
                    If semNotaC Then
                        lc.AddRange({"--", "--", "--"}) : Continue For
                    End If
                End If
                Dim d1 As DateTime = New DateTime(1900, 1, 1)
                ' The enrolment module grade is read only with podeLancarNegativas; otherwise nota
                ' stays "" and falls through to the habilitação grade. The Integer becomes text,
                ' so the default 0 reads as "0".
                If podeLancarNegativas AndAlso lhPeriodo.Count > 0 Then nota = lhPeriodo.First.Try(Of Integer)(DAL.LinhaMatriculaModulo.Columns.Nota, 0)
                ' Only a "" or "0" from the enrolment falls back to the habilitação grade, and
                ' only in that case is d1 taken from its DataNota.
                If lhPeriodo2.Count > 0 And nota.IsIn("", "0") Then nota = lhPeriodo2.First.Try(Of Integer)(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0) : d1 = lhPeriodo2.First.Try(Of DateTime)(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota, New DateTime(1900, 1, 1))
                ' A fallback grade dated before inicio hides the subject; for example, a DataNota
                ' three days before inicio shows "--". The 1900-01-01 value means no date was
                ' read, and it never hides anything.
                If d1 <> New DateTime(1900, 1, 1) AndAlso d1 < inicio Then lc.AddRange({"--", "--", "--"}) : Continue For
                If lhPeriodo2.Count > 0 Then
                    ' A zero grade that carries an alínea is replaced by the alínea's Sigla. The
                    ' same instance from lAlineas is added each time, so the Distinct before the
                    ' legend collapses repeats.
                    Dim ah As New With {.fkalinea = lhPeriodo2.First.Try(Of Integer)(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea, 0)}
                    If nota = "0" And ah.fkalinea <> 0 Then
                        Dim aa As DAL.Alinea = lAlineas.Find(Function(x) x.Pk_Alineas = ah.fkalinea)
                        nota = aa.Sigla
                        lalineasAuxNota.Add(aa)
                    End If
                End If

                Dim idLinhaMatricula As Integer = 0
                ' Situation codes 2, 3 and 4 override any grade with AM, TR or EF and record the
                ' date used in the note. Code 3 also flags a transfer note.
                If lLinhas.Count > 0 Then
                    idLinhaMatricula = lLinhas.First.Try(DAL.LinhaMatricula.Columns.Pk_LinhaMatricula, 0)
                    Dim tipoalteracao As Integer = lLinhas.First.Try(DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)
                    If tipoalteracao.IsIn(2, 3, 4) Then
                        dataDesvinculacao = lLinhas.First.Try(DAL.LinhaMatricula.Columns.DataSituacao, New DateTime(1900, 1, 1))
                    End If

                    Select Case tipoalteracao
                        Case 2 : nota = "AM"
                        Case 3 : nota = "TR" : possiveisaverbamentos = True
                        Case 4 : nota = "EF"
                    End Select
                End If
                ' Type 1 counts go to FI and type 4 counts go to FJ. Column 2 is the COUNT that
                ' Faltas returns per enrolment line and type. idLinhaMatricula stays 0 only when no
                ' line exists, which matches no row.
                Dim fis As DataRow() = dtFaltas.Select(DAL.LinhaMatricula.Columns.Pk_LinhaMatricula & " = " & idLinhaMatricula & " AND " & DAL.TempoTipoFaltum.Columns.Fk_TipoFalta & " = 1")
                Dim fjs As DataRow() = dtFaltas.Select(DAL.LinhaMatricula.Columns.Pk_LinhaMatricula & " = " & idLinhaMatricula & " AND " & DAL.TempoTipoFaltum.Columns.Fk_TipoFalta & " = 4")

                Dim fi As Integer = 0, fj As Integer = 0
                ' The GROUP BY in Faltas yields at most one row per line and type, so reading only
                ' the first row loses no count.
                If fis.Length > 0 Then fi = fis(0)(2)
                If fjs.Length > 0 Then fj = fjs(0)(2)
                ' FJ is added before FI to match the column order FJ, FI, CF.
                lc.Add(us.IfZeroReturnVal(fj, "--"))
                lc.Add(us.IfZeroReturnVal(fi, "--"))
                ' With soPresenciais, situation 7 shows NP. fkSitHab is taken from the habilitação
                ' module when one exists; otherwise it keeps the enrolment line's situation read
                ' above.
                If soPresenciais And lLinhas.Count > 0 Then
                    If lhPeriodo2.Count > 0 Then fkSitHab = lhPeriodo2.First.Try(Of Integer)(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Situacao)
                    If fkSitHab = 7 Then lc.Add("NP") : Continue For
                    If IsNumeric(nota) Then lc.Add(us.IfZeroReturnVal(nota, "--")) : Continue For
                    lc.Add(nota) : Continue For
                End If

                ' Numeric grades go through IfZeroReturnVal with "--", while codes such as AM, TR,
                ' EF or a Sigla are written as they are.
                If IsNumeric(nota) Then lc.Add(us.IfZeroReturnVal(nota, "--")) : Continue For
                lc.Add(nota)
            Next
            ' Each check loads all lines of the enrolment and is true only when every line has the
            ' given situation. An empty list would also give true, but each id here comes from an
            ' inner join on LinhaMatricula, so at least one line exists.
            Dim excluidoFaltas As Boolean = EExcluidoPorFaltasAverbamento(idM)
            Dim anulou As Boolean = EAnulacaoAverbamento(idM)
            Dim mudouTurma As Boolean = EMTAverbamento(idM)

            ' The note's date comes from the desvinculação date set in the subject loop. When that
            ' is empty, the enrolment's first-row DataSituacao is used instead.
            Dim dataAverbamento As String = New UtilService().IfDefaultDataReturnVal(dataDesvinculacao, "")
            Dim aux As String = If(dataAverbamento <> "", " - " & dataAverbamento, "")
            Dim dataSituacao As String = dtlinhaM.First.Try(Of DateTime)(DAL.LinhaMatricula.Columns.DataSituacao, New DateTime(1900, 1, 1)).To_ddmmyyyy_ZeroPadded
            ' The notes are exclusive and checked in order: transfer, annulment, exclusion, class
            ' change. Each applies only when the first row's DataSituacao is on or before the
            ' period end; otherwise Averbamentos is left empty.
            If possiveisaverbamentos AndAlso CDate(dataSituacao) <= dataFimPeriodo Then

                If aux = "" Then aux = " - " & dataSituacao
                lc.Add("Transferido " & aux)
            Else
                If anulou AndAlso CDate(dataSituacao) <= dataFimPeriodo Then
                    If aux = "" Then aux = " - " & dataSituacao
                    lc.Add("Anulou Matricula " & aux)
                Else
                    If excluidoFaltas AndAlso CDate(dataSituacao) <= dataFimPeriodo Then
                        If aux = "" Then aux = " - " & dataSituacao
                        lc.Add("Excluido Por Faltas " & aux)
                    Else
                        If mudouTurma AndAlso CDate(dataSituacao) <= dataFimPeriodo Then 'Essa parte foi adicionada para funcionar essa pauta nos mudou de turma
                            If aux = "" Then aux = " - " & dataSituacao
                            lc.Add("Mudou de Turma " & aux)
                        Else
                            lc.Add("")
                        End If
                    End If
                End If
            End If
            ' Rows.Add assigns lc's values to the columns in order, so the number of values added
            ' per subject must stay at three.
            lc.Add(CStr(aluno.NumeroProcesso))
            DAT.Rows.Add(lc.ToArray)
        Next


        Dim legenda As String = ""
        ' The legend lists each alínea used once, ordered by Sigla, as "Sigla - Descricao; "
        ' pairs, and is passed as one string for the whole table.
        For Each alinea In lalineasAuxNota.Distinct.OrderBy(Function(x) x.Sigla)
            legenda = legenda & alinea.Sigla & " - " & alinea.Descricao & "; "
        Next
        Extensions.AddColumn(DAT, "Legenda", legenda)
        ' When nOrdem is set, rows sort by the class order number stored in Num_Matricula;
        ' otherwise they sort by name.
        Dim dv As DataView = DAT.Sort(If(nOrdem, "Num_Matricula", "Nome"), True)
        Return dv.ToTable
    End Function

    ''' <summary>
    ''' Counts absences per enrolment line and absence type for the given enrolments. Each row holds
    ''' the line key, the type and the count, in that column order.
    ''' </summary>
    Private Function Faltas(faltasAcumuladas As Boolean, lIdMatricula As List(Of Integer), inicio As DateTime, termo As DateTime) As DataTable

        Dim query As String = DAL.DB.Select(DAL.LinhaMatricula.Columns.Pk_LinhaMatricula, DAL.TempoTipoFaltum.Columns.Fk_TipoFalta, "COUNT(" & DAL.LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta & ")").From(DAL.LinhaMatricula.Schema) _
            .InnerJoin(DAL.LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, DAL.LinhaMatricula.Pk_LinhaMatriculaColumn) _
            .InnerJoin(DAL.TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, DAL.LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn).BuildSqlStatement() &
            " Where " & DAL.LinhaMatricula.Columns.Fk_Matricula & " IN " & UtilService.BuildIN(lIdMatricula, "")
        ' Without accumulation, only absences between inicio and termo count, with both ends
        ' included. Style 105 reads dd-mm-yyyy, the form the dates are sent in.
        If Not faltasAcumuladas Then query &= " AND " & DAL.LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & inicio.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105) AND " & DAL.LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & termo.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105)"
        ' Restricting to types 1 and 4 before grouping leaves one row per line and type, which
        ' DaCenas reads by index.
        query &= " AND " & DAL.TempoTipoFaltum.Columns.Fk_TipoFalta & " IN (1, 4) GROUP BY " & DAL.LinhaMatricula.Columns.Pk_LinhaMatricula & ", " & DAL.TempoTipoFaltum.Columns.Fk_TipoFalta
        Return InovarMais.Core.SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, query)
    End Function

    ''' <summary>
    ''' Returns one row per enrolment line and module for each enrolment that has a line offered in
    ''' the class. The left outer join keeps lines that have no module yet, leaving Fk_Modulo and
    ''' Nota empty. The inner joins up to MatrizCurricular bring in the subject and option group
    ''' matched against lDisc.
    ''' </summary>
    Private Function Matriculas(idTurma As Integer) As DataTable

        Dim dt As DataTable = DAL.DB.Select(DAL.Matricula.Columns.Pk_Matricula, DAL.Matricula.Columns.Fk_Aluno, DAL.Matricula.Columns.NumeroOrdemTurma, DAL.MatrizCurricular.Columns.Fk_Disciplina, DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, DAL.LinhaMatricula.Columns.Pk_LinhaMatricula, DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula, DAL.LinhaMatricula.Columns.DataSituacao, DAL.LinhaMatriculaModulo.Columns.Fk_Modulo, DAL.LinhaMatriculaModulo.Columns.Nota).From(DAL.Matricula.Schema) _
            .InnerJoin(DAL.LinhaMatricula.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn) _
            .LeftOuterJoin(DAL.LinhaMatriculaModulo.Fk_LinhaMatriculaColumn, DAL.LinhaMatricula.Pk_LinhaMatriculaColumn) _
            .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
            .InnerJoin(DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn) _
            .Where(DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).ExecuteDataSet().Tables(0)
        Return dt
    End Function
    ''' <summary>
    ''' Returns one row per habilitação module of the listed students: subject, option group,
    ''' component, module, alínea, grade, date, equivalence flag and situation. DaCenas filters
    ''' these rows by subject, module and equivalence in memory.
    ''' </summary>
    Private Function Habilitacoes(lIdAlunos As List(Of Integer), semEquivalencias As Boolean) As DataTable
        Dim query As String = DAL.DB.Select(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno, DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_Componente, DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo, DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea, DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota, DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.NotaEquivalencia, DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Situacao).From(DAL.HabilitacoesRecorrente.Schema).InnerJoin(DAL.HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, DAL.HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn).InnerJoin(DAL.HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, DAL.HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn).BuildSqlStatement() &
            " Where " & DAL.HabilitacoesRecorrente.Columns.Fk_Aluno & " In (-1," & lIdAlunos.ToCsv & ") "
        Dim dt As DataTable = InovarMais.Core.SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, query)
        Return dt
    End Function
    ''' <summary>
    ''' DaCenas matches these records by Pk_IdentAluno against the enrolment's Fk_Aluno to get the
    ''' name and process number.
    ''' </summary>
    Private Function Identificacao(lIdAlunos As List(Of Integer)) As List(Of DALIDENT.IdentAluno)
        Return New DALIDENT.IdentAlunoCollection().Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno, SubSonic.Comparison.In, lIdAlunos).Load().GetList()
    End Function
    ''' <summary>
    ''' True when every line of the enrolment is in the Excluido state.
    ''' </summary>
    Private Function EExcluidoPorFaltasAverbamento(idMatricula As Integer) As Boolean
        Dim lltemp As New DAL.LinhaMatriculaCollection()
        Dim lMatriculaMaster As List(Of DAL.LinhaMatricula) = lltemp.Where(DAL.LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load().GetList()
        Dim lall As List(Of DAL.LinhaMatricula) = lMatriculaMaster.FindAll(Function(x) x.Fk_SituacaoMatricula = InovarServices.Utils.EnumsNS.EstadosMatricula.Excluido)

        Return lMatriculaMaster.Count = lall.Count
    End Function
    ''' <summary>
    ''' Same rule as the exclusion check, using the Anulado state.
    ''' </summary>
    Private Function EAnulacaoAverbamento(idMatricula As Integer) As Boolean
        Dim lltemp As New DAL.LinhaMatriculaCollection()
        Dim lMatriculaMaster As List(Of DAL.LinhaMatricula) = lltemp.Where(DAL.LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load().GetList()
        Dim lall As List(Of DAL.LinhaMatricula) = lMatriculaMaster.FindAll(Function(x) x.Fk_SituacaoMatricula = InovarServices.Utils.EnumsNS.EstadosMatricula.Anulado)

        Return lMatriculaMaster.Count = lall.Count
    End Function
    ''' <summary>
    ''' Same rule using situation 10, the code DaCenas also uses to blank a subject.
    ''' </summary>
    Private Function EMTAverbamento(idMatricula As Integer) As Boolean
        Dim lltemp As New DAL.LinhaMatriculaCollection()
        Dim lMatriculaMaster As List(Of DAL.LinhaMatricula) = lltemp.Where(DAL.LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load().GetList()
        Dim lall As List(Of DAL.LinhaMatricula) = lMatriculaMaster.FindAll(Function(x) x.Fk_SituacaoMatricula = 10)

        Return lMatriculaMaster.Count = lall.Count
    End Function
End Class
End Namespace
