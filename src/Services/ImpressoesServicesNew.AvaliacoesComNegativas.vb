' Builds one discipline's report table for a school year, optionally for a single class, giving
' each student a grade or status code, an absence count and a stage number. First, one query loads
' the enrolment lines. Then the related module entries, recurrent habilitations with their
' disciplines and modules, student identities and all alineas are bulk-loaded in batches of IN
' queries from UtilService.GetSplitList. One grouped SQL statement counts absence slots per
' enrolment. Each enrolment line is then matched in memory through predicate methods of a
' FiltroAvaliacaoAluno holding that line's values, and the class year, the period and the
' habilitation module count decide which predicate set supplies the grade, alinea, note date and
' situation. Rows are then filtered by situation and date, labelled, given a shared legend and
' sorted by number or name.
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs

Namespace Services
    Partial Public Class ImpressoesServicesNew

        ''' <summary>
        ''' Returns a table with Numero, Nome, Classificacao, Faltas and Modulo, plus the Legenda
        ''' column added at the end. lSit is the caller's list of accepted situation ids, and it is
        ''' changed in place. porTurma only adds the class filter to the enrolment query, but
        ''' idTurma is always used to load the class whose Fk_Ano steers the branch chain. inicio
        ''' and fim bound the absence count and the note-date check, and fim also bounds the
        ''' situation-date checks. nOrdem picks the sort column.
        ''' </summary>
        Public Function DaListaAvaliacoesAlunosComNegativas(disc As DTODisciplinaParaImpressao, idTurma As Integer, porTurma As Boolean, periodo As Integer, anoLectivo As Integer, inicio As Date, fim As Date, nOrdem As Boolean, lSit As List(Of Integer)) As DataTable

            ' An instance is needed only for GetDataSet on the absence query; the split and IN
            ' helpers are called as shared members.
            Dim servicoUtil As New UtilService
            ' Appending 4 makes situation 4 always pass the lSit.Contains filter further down, so
            ' those rows can reach the "EF" label. Calling twice with the same list appends 4
            ' twice, which Contains does not mind.
            lSit.Add(4)
            ' This is the result table. Faltas receives the counted absence slots and Modulo
            ' receives the variable ano set by the branch chain, so a row that matched no branch
            ' could never reach it.
            Dim dtFaltasSum = New DataTable
            dtFaltasSum.Columns.Add("Numero", GetType(Integer))
            dtFaltasSum.Columns.Add("Nome", GetType(String))
            dtFaltasSum.Columns.Add("Classificacao", GetType(String))
            dtFaltasSum.Columns.Add("Faltas", GetType(Integer))
            dtFaltasSum.Columns.Add("Modulo", GetType(Integer))

            dtFaltasSum.AcceptChanges()


            ' Loaded from idTurma whether porTurma is set or not. Its Fk_Ano (14, 15 or 16 in the
            ' branches) is applied to every enrolment row, including rows from other classes when
            ' porTurma is False.
            Dim turmaAtual = New Turma(idTurma)

            ' This is still a SubSonic query object, not a table. It joins each enrolment to its
            ' lines, and through the shift offer and curricular offer to the class and the
            ' curricular matrix. It keeps only lines of disc's matrix in anoLectivo, so a student
            ' with several lines in the matrix yields several rows.
            Dim dtLinhasMatricula = _
            DAL.DB.Select(Matricula.Columns.Pk_Matricula,
                               Matricula.Columns.Fk_Aluno,
                               Matricula.Columns.NumeroOrdemTurma,
                LinhaMatricula.Columns.Fk_SituacaoMatricula,
                LinhaMatricula.DataSituacaoColumn.QualifiedName,
                LinhaMatricula.Columns.Pk_LinhaMatricula) _
                    .From(Matricula.Schema) _
                    .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                    .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                    .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                    .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                    .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                    .Where(MatrizCurricular.Columns.Pk_MatrizCurricular).IsEqualTo(disc.IDMatriz) _
                    .And(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo)
            ' The extra condition is appended to the same query object before it runs, so the
            ' class filter applies only when porTurma is True.
            If porTurma Then dtLinhasMatricula.And(Turma.Columns.Pk_Turma).IsEqualTo(idTurma)

            ' Executing here fixes the row set; every later load is keyed on ids taken from this
            ' table.
            Dim dtLinhasMatFinal As DataTable = dtLinhasMatricula.ExecuteDataSet().Tables(0)
            ' Distinct line ids keep the IN lists of the module-entry load free of repeats.
            Dim listIdsLinhaDisciplina = DataTables.Distinct(dtLinhasMatFinal, LinhaMatricula.Columns.Pk_LinhaMatricula)

            ' All module entries for the selected lines are loaded once per sublist from
            ' GetSplitList, like the student ids below.
            Dim lModulosLinha As New List(Of LinhaMatriculaModulo)
            For Each splLinList As List(Of Integer) In UtilService.GetSplitList(listIdsLinhaDisciplina.ToList())
                ' Load runs the IN query for one sublist; the LINQ Select only copies the loaded
                ' collection into a list, which is appended.
                lModulosLinha.AddRange((From f In
                                                               (
                                                                   New LinhaMatriculaModuloCollection()).Where _
                                                                           (LinhaMatriculaModulo.Columns.Fk_LinhaMatricula, SubSonic.Comparison.In,
                                                                             splLinList).Load()
                                                               Select f).ToList())
            Next

            ' Student ids are split once, and the same sublists drive both the habilitation load
            ' and the identity load.
            Dim splAlunos = UtilService.GetSplitList(DataTables.Distinct(dtLinhasMatFinal, Matricula.Columns.Fk_Aluno).ToList())
            ' Enrolment ids feed the IN list of the absence query through UtilService.BuildIN.
            Dim idsMatricula = DataTables.Distinct(dtLinhasMatFinal, Matricula.Columns.Pk_Matricula)

            ' This empty table is replaced by the result of the absence query.
            Dim datatableTemposFalta = New Data.DataTable()
            ' This counts TempoTipoFalta rows, one per absent time slot, for each enrolment within
            ' this matrix, with both inicio and fim included. For example, two absence records
            ' covering three slots give 3. The dates are written as dd-MM-yyyy, the form SQL style
            ' 105 reads.
            Dim strQueryFaltas As String = DAL.DB.Select(LinhaMatricula.Columns.Fk_Matricula,
                                                         "COUNT(" & TempoTipoFaltum.Columns.Pk_TempoTipoFalta & ")") _
                                 .From(LinhaMatricula.Schema) _
                                 .InnerJoin(LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
                                 .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                                 .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                 .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                 .BuildSqlStatement() &
                                 " Where " & LinhaMatricula.Columns.Fk_Matricula & " IN " & UtilService.BuildIN(idsMatricula, "") &
                                 " AND " & LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & inicio.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105) AND " &
                                  LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & fim.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105) AND " &
                                  OfertaCurricular.Columns.Fk_MatrizCurricular & " = " & disc.IDMatriz &
                                        " GROUP BY " & LinhaMatricula.Columns.Fk_Matricula
            ' Runs the hand-built statement on the Recorrente connection. Column 0 of the result
            ' holds the enrolment id and column 1 the slot count; an enrolment with no absence in
            ' range has no row at all.
            datatableTemposFalta = servicoUtil.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, strQueryFaltas).Tables(0)


            ' Habilitations are loaded by student, then their disciplines by habilitation id, then
            ' their modules by habilitation-discipline id. Each level needs the ids gathered from
            ' the level before, so these three loops must run in this order.
            Dim habrec = New List(Of HabilitacoesRecorrente)()
            For Each splAluList As List(Of Integer) In splAlunos
                habrec.AddRange((From f In (New DAL.HabilitacoesRecorrenteCollection()).Where _
                               (DAL.HabilitacoesRecorrente.Columns.Fk_Aluno, SubSonic.Comparison.In, splAluList).Load() _
                                Select f).ToList())
            Next

            Dim splHabRec As New List(Of List(Of Integer))
            ' Distinct habilitation ids taken from the loaded objects are split for the discipline
            ' load.
            splHabRec = UtilService.GetSplitList(Lists.Distinct(habrec, HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente).ToList())

            Dim habrecdisc = New List(Of HabilitacoesRecorrenteDisciplina)()
            For Each splAluList As List(Of Integer) In splHabRec
                habrecdisc.AddRange((From f In (New DAL.HabilitacoesRecorrenteDisciplinaCollection()).Where _
                               (DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, SubSonic.Comparison.In, splAluList).Load() _
                                Select f).ToList())
            Next

            Dim splHabRecDisc As New List(Of List(Of Integer))
            ' Distinct habilitation-discipline ids are split the same way for the module load.
            splHabRecDisc = UtilService.GetSplitList(Lists.Distinct(habrecdisc, HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas).ToList())

            Dim habmod = New List(Of HabilitacoesRecorrenteDisciplinasModulo)()
            For Each splAluList As List(Of Integer) In splHabRecDisc
                ' The modules of all loaded habilitation disciplines end up in one list; the
                ' per-row FindAll narrows them back down.
                habmod.AddRange((From f In (New DAL.HabilitacoesRecorrenteDisciplinasModuloCollection()).Where _
                               (DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, SubSonic.Comparison.In, splAluList).Load() _
                                Select f).ToList())
            Next

            ' IdentAluno rows are matched on their primary key against the student ids, so a
            ' student is found only when its Fk_Aluno equals its IdentAluno key.
            Dim ident = New List(Of DALIDENT.IdentAluno)()
            For Each splAluList As List(Of Integer) In splAlunos
                ident.AddRange((From f In (New DALIDENT.IdentAlunoCollection()).Where _
                               (DALIDENT.IdentAluno.Columns.Pk_IdentAluno, SubSonic.Comparison.In, splAluList).Load() _
                                Select f).ToList())
            Next

            ' Every Alinea is loaded, unfiltered, since any of them can be referenced through a
            ' module's Fk_Alinea.
            Dim alineas = (From f In (New DAL.AlineaCollection()).Load() Select f).ToList()

            ' Collects each alinea whose sigla is shown, for the legend. The same object can be
            ' added many times because Find returns instances from the single alineas list.
            Dim listAlinea = New List(Of DAL.Alinea)
            Dim aluNovo As Integer
            ' Declared outside the loop, so it is reset for each row before the branch chain runs.
            Dim dataNota As Date
            ' Each enrolment line can give at most one report row; a line that fails any check is
            ' left out with Continue For.
            For Each Row As DataRow In dtLinhasMatFinal.Rows

                ' A new filter object per row carries disc, periodo, the student id and the line
                ' id, and later the habilitation, the habilitation discipline and the alinea id.
                ' Its methods are passed to Find and FindAll as predicates, so each field is set
                ' before the calls that follow it.
                Dim novo = New FiltroAvaliacaoAluno
                novo.disc = disc
                novo.periodo = periodo

                aluNovo = Row(Matricula.Columns.Fk_Aluno)
                novo.idAluno = aluNovo
                Dim mat As Integer = Row(Matricula.Columns.Pk_Matricula)
                Dim numAluno As Integer = Row(Matricula.Columns.NumeroOrdemTurma)
                Dim sit As Integer = Row(LinhaMatricula.Columns.Fk_SituacaoMatricula)

                ' Row.Try is given 1 Jan 1900 as its fallback. With that date, every dataSit <=
                ' fim check below is true.
                Dim dataSit As Date = Row.Try(Of Date)(LinhaMatricula.Columns.DataSituacao, New Date(1900, 1, 1)).Date

                novo.linhaMatId = Row(LinhaMatricula.Columns.Pk_LinhaMatricula)
                ' Lines already in situation 10 on or before fim are left out. For example, sit 10
                ' with a situation date of 15 Jan and fim on 31 Mar skips the row, while the same
                ' line dated 10 Apr is kept. With the 1900 fallback date, a situation-10 line is
                ' always skipped.
                If Not (sit = 10 AndAlso dataSit.Date <= fim.Date) Then
                    Dim identAluno As DALIDENT.IdentAluno = ident.Find(AddressOf novo.filtroIdentAluno)
                    ' A student with no habilitation found gets no report row.
                    Dim habilitacao = habrec.Find(AddressOf novo.filtroPorHabilitacao)
                    novo.habilitacao = habilitacao
                    If habilitacao Is Nothing Then
                        Continue For
                    End If
                    ' This lookup comes after the habilitation lookup because novo.habilitacao has
                    ' just been assigned.
                    Dim habiliaDisc = habrecdisc.Find(AddressOf novo.filtroPorDisciplinaHabilitacao)
                    novo.habilitacaoDisciplina = habiliaDisc
                    If habiliaDisc Is Nothing Then
                        Continue For
                    End If
                    ' FindAll gives an empty list when nothing matches. That list, or any count
                    ' other than 3, 6 or 9, matches no branch, so dataNota stays Nothing
                    ' (Date.MinValue) and the check against inicio drops the row.
                    Dim habilitacoesMod = habmod.FindAll(AddressOf novo.filtroPorModuloRecorrente)
                    If habilitacoesMod Is Nothing Then
                        Continue For
                    Else

                        ' Per-row defaults: grade code "0" and stage 0.
                        Dim codSitEntrada As String = "0"
                        Dim ano As Integer = 0
                        ' Without this reset, a row that matched no branch would carry the
                        ' previous row's note date into the inicio check.
                        dataNota = Nothing
                        ' With three habilitation modules, the report period alone selects the
                        ' module, and ano becomes periodo.
                        If (habilitacoesMod.Count = 3) = True Then
                            ' A module entry found for this line supplies the grade as text. When
                            ' there is no entry, or the grade converts to "0", the code stays "0".
                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinha)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            ' With no usable grade, the module's Fk_Alinea is used instead. A
                            ' nonzero id is looked up among all alineas, its Sigla replaces "0",
                            ' and the alinea is kept for the legend; an id of 0 leaves "0" as the
                            ' shown value.
                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetId).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlinea)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            ' The transition module gives the note date that is tested against
                            ' inicio after the branch chain.
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicao).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSit).Fk_Situacao
                            ' Situations 8 and 9 on the enrolment line are replaced by the
                            ' situation stored on the habilitation module, so the lSit filter and
                            ' the status labels see the replaced value. Example: sit 9 with a
                            ' module situation of 3 gives sit 3, which is later shown as "TR" when
                            ' dataSit <= fim.
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ' In the three-module case the stage number equals the period, 1 to 3.
                            ano = periodo

                        ElseIf (habilitacoesMod.Count = 6 And turmaAtual.Fk_Ano = 14 And periodo = 1) = True Then
                            'esta no primeiro periodo do 8º ano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaOitPer1)
                            ' The six-module branches repeat the three-module steps with one
                            ' predicate set per class year and period; they differ only in the
                            ' predicates and in the stage assigned.
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdOitPer1).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaOitPer1)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoOitPer1).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitOitPer1).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ' Six-module stages: Fk_Ano 14 gives 1 to 3 by period, and Fk_Ano 15
                            ' and 16 both give 4 to 6.
                            ano = 1
                        ElseIf (habilitacoesMod.Count = 6 And turmaAtual.Fk_Ano = 14 And periodo = 2) = True Then
                            'esta no segundo periodo do 8ª ano
                            'Esta regra tambem verifica se nao existe uma entrada para aquele periodo
                            'entao neste caso atribuo aqui a si na transicao com criterio rec
                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaOitPer2)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdOitPer2).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaOitPer2)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoOitPer2).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitOitPer2).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ano = 2


                        ElseIf (habilitacoesMod.Count = 6 And turmaAtual.Fk_Ano = 14 And periodo = 3) = True Then
                            'esta no terceiro periodo do 8ª ano
                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaOitPer3)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdOitPer3).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaOitPer3)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoOitPer3).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitOitPer3).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ano = 3

                        ElseIf (habilitacoesMod.Count = 6 And turmaAtual.Fk_Ano = 15 And periodo = 1) = True Then
                            'esta no primeiro periodo do 9ºano
                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaNovPer1)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdNovPer1).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaNovPer1)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoNovPer1).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitNovPer1).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ' Fk_Ano 15 starts the second group of six-module stages at 4.
                            ano = 4

                        ElseIf (habilitacoesMod.Count = 6 And turmaAtual.Fk_Ano = 15 And periodo = 2) = True Then
                            'esta no segundo periodo do 9ªano
                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaNovPer2)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdNovPer2).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaNovPer2)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoNovPer2).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitNovPer2).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ano = 5

                        ElseIf (habilitacoesMod.Count = 6 And turmaAtual.Fk_Ano = 15 And periodo = 3) = True Then
                            'esta no terceiro periodo do 9ºano
                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaNovPer3)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdNovPer3).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaNovPer3)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoNovPer3).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitNovPer3).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ano = 6

                        ElseIf (habilitacoesMod.Count = 6 And turmaAtual.Fk_Ano = 16 And periodo = 1) = True Then
                            'esta no primeiro periodo do 10ºano
                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaDecPer1)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdDecPer1).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaDecPer1)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoDecPer1).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitDecPer1).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ' For Fk_Ano 16 with six modules the stages again run 4 to 6, the same
                            ' numbers as Fk_Ano 15.
                            ano = 4


                        ElseIf (habilitacoesMod.Count = 6 And turmaAtual.Fk_Ano = 16 And periodo = 2) = True Then
                            'esta no segundo periodo do 10ºano
                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaDecPer2)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdDecPer2).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaDecPer2)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoDecPer2).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitDecPer2).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ano = 5

                        ElseIf (habilitacoesMod.Count = 6 And turmaAtual.Fk_Ano = 16 And periodo = 3) = True Then
                            'esta no terceiro periodo do 10ºano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaDecPer3)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdDecPer3).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaDecPer3)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoDecPer3).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitDecPer3).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If
                            ano = 6

                        ElseIf (habilitacoesMod.Count = 9 And turmaAtual.Fk_Ano = 14 And periodo = 1) = True Then
                            ' esta no primeiro periodo do 8ª ano


                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaOit1Per1)
                            ' The nine-module branches follow the same steps, with their own
                            ' predicate set for each class year and period.
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdOit1Per1).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaOit1Per1)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoOit1Per1).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitOit1Per1).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If

                            ' Nine-module stages run 1 to 3 for Fk_Ano 14, 4 to 6 for 15 and 7 to
                            ' 9 for 16, so period 2 with Fk_Ano 16 gives 8.
                            ano = 1

                        ElseIf (habilitacoesMod.Count = 9 And turmaAtual.Fk_Ano = 14 And periodo = 2) = True Then
                            'esta no segundo periodo do 8ª ano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaOit1Per2)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdOit1Per2).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaOit1Per2)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoOit1Per2).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitOit1Per2).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If

                            ano = 2

                        ElseIf (habilitacoesMod.Count = 9 And turmaAtual.Fk_Ano = 14 And periodo = 3) = True Then
                            'esta no terceiro periodo do 8ª ano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaOit1Per3)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdOit1Per3).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaOit1Per3)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If
                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoOit1Per3).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitOit1Per3).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If

                            ano = 3

                        ElseIf (habilitacoesMod.Count = 9 And turmaAtual.Fk_Ano = 15 And periodo = 1) = True Then

                            ' esta no primeiro periodo do 9ºano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaNov1Per1)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdNov1Per1).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaNov1Per1)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If

                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoNov1Per1).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitNov1Per1).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If

                            ano = 4

                        ElseIf (habilitacoesMod.Count = 9 And turmaAtual.Fk_Ano = 15 And periodo = 2) = True Then
                            ' esta no segundo periodo do 9ºano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaNov1Per2)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdNov1Per2).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaNov1Per2)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If

                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoNov1Per2).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitNov1Per2).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If

                            ano = 5

                        ElseIf (habilitacoesMod.Count = 9 And turmaAtual.Fk_Ano = 15 And periodo = 3) = True Then
                            ' esta no terceiro periodo do 9ºano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaNov1Per3)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdNov1Per3).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaNov1Per3)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If

                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoNov1Per3).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitNov1Per3).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If

                            ano = 6

                        ElseIf (habilitacoesMod.Count = 9 And turmaAtual.Fk_Ano = 16 And periodo = 1) = True Then
                            'esta no primeiro periodo do 10ºano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaDec1Per1)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdDec1Per1).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaDec1Per1)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If

                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoDec1Per1).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitDec1Per1).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If

                            ' Only the nine-module case reaches stages 7 to 9, here for Fk_Ano 16.
                            ano = 7

                        ElseIf (habilitacoesMod.Count = 9 And turmaAtual.Fk_Ano = 16 And periodo = 2) = True Then
                            ' esta no segundo periodo do 10ºano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaDec1Per2)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdDec1Per2).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaDec1Per2)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If

                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoDec1Per2).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitDec1Per2).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If

                            ano = 8

                        ElseIf (habilitacoesMod.Count = 9 And turmaAtual.Fk_Ano = 16 And periodo = 3) = True Then
                            'esta no terceiro periodo do 10ºano

                            Dim ent = lModulosLinha.Find(AddressOf novo.filtroModuloLinhaDec1Per3)
                            codSitEntrada = If(ent Is Nothing, "0", CStr(ent.Nota))

                            If codSitEntrada = "0" Then
                                novo.idAlinea = habilitacoesMod.Find(AddressOf novo.GetIdDec1Per3).Fk_Alinea
                                If novo.idAlinea <> 0 Then
                                    Dim alin As DAL.Alinea = alineas.Find(AddressOf novo.GetIdAlineaDec1Per3)
                                    listAlinea.Add(alin)
                                    codSitEntrada = alin.Sigla
                                End If
                            End If

                            dataNota = habilitacoesMod.Find(AddressOf novo.filtroTransicaoDec1Per3).DataNota
                            Dim tSitHabRec As Integer = habilitacoesMod.Find(AddressOf novo.filtroTransSitDec1Per3).Fk_Situacao
                            If sit.IsIn({8, 9}) Then
                                sit = tSitHabRec
                            End If

                            ano = 9

                        End If

                        ' This runs after situations 8 and 9 were replaced. A situation not in
                        ' lSit drops the row, while situation 4 always passes because it was
                        ' appended on entry.
                        If lSit.Contains(sit) = False Then Continue For

                        ' 1 Jan 1900 is treated as "no date" and passes. Example: with inicio on 1
                        ' Sep, a note dated 30 Jun of that year drops the row, while a note dated
                        ' 1 Jan 1900, or on or after 1 Sep, keeps it.
                        If dataNota < inicio AndAlso dataNota <> New Date(1900, 1, 1) Then
                            Continue For
                        End If

                        ' Looks up the enrolment id in the counted table. Several lines of the
                        ' same enrolment get the same total, because the query groups by enrolment
                        ' and not by line.
                        Dim rows() As DataRow = datatableTemposFalta.Select(DAL.LinhaMatricula.Columns.Fk_Matricula _
                           & " = " & mat)

                        Dim totalFaltasDisc As Integer = 0
                        If rows.Length > 0 Then
                            ' Column 1 holds the COUNT; without a matching row the total stays 0.
                            totalFaltasDisc = CInt(rows(0).Item(1))
                        End If

                        ' Status labels replace the grade or alinea sigla when the situation took
                        ' effect on or before fim. Only one label can apply, since sit holds one
                        ' value. dataSit is the line's own date, even when sit came from the
                        ' habilitation module.
                        If sit = 2 AndAlso dataSit.Date <= fim.Date Then
                            codSitEntrada = "AM"
                        End If

                        If sit = 3 AndAlso dataSit.Date <= fim.Date Then 'Transferidos
                            codSitEntrada = "TR"
                        End If

                        ' Situation 4 rows always pass the lSit filter, so they show "EF" whenever
                        ' their date is on or before fim, and their grade otherwise.
                        If sit = 4 AndAlso dataSit.Date <= fim.Date Then
                            codSitEntrada = "EF"
                        End If

                        ' Only a sit that became 10 through the 8/9 replacement can get here with
                        ' dataSit <= fim, because lines originally in 10 with such a date were
                        ' skipped earlier.
                        If sit = 10 AndAlso dataSit.Date <= fim.Date Then 'Matriculado
                            codSitEntrada = "MT"
                        End If

                        ' identAluno comes from the lookup made before the habilitation checks;
                        ' Modulo receives the stage number from the branch chain.
                        dtFaltasSum.Rows.Add(numAluno, identAluno.Nome, codSitEntrada, totalFaltasDisc, ano)

                    End If
                End If
            Next

            ' Commits the added rows before the legend column is added and the table is sorted.
            dtFaltasSum.AcceptChanges()
            ' The legend is one string shared by the whole table, built from every alinea whose
            ' sigla was shown.
            Dim legenda As String = ""
            ' Distinct collapses the repeated references to the same alinea, and ordering follows
            ' each alinea's ToString. Example: three students shown with the same alinea give a
            ' single "Sigla - Descricao; " entry.
            For Each row As DAL.Alinea In listAlinea.Distinct().OrderBy(Function(f) f.ToString())
                legenda = legenda & row.Sigla & " - " & row.Descricao & "; "
            Next
            ' AddColumn is given the column name Legenda and the finished legend string.
            dtFaltasSum.AddColumn("Legenda", legenda)

            ' nOrdem True orders the output by Numero, the class order number; otherwise it is
            ' ordered by Nome.
            If nOrdem = True Then
                Return dtFaltasSum.Sort("Numero", True).ToTable
            Else
                Return dtFaltasSum.Sort("Nome", True).ToTable
            End If

        End Function

    End Class
End Namespace
