' Builds a printable list of one discipline's students, each with a grade, an absence count and a
' module number, for a given period, school year and optional class. It first reads the enrolment
' lines for the discipline's curricular matrix and counts each enrolment's absences in the date
' window. It then fetches the students' habilitations, their discipline and module records and
' their identity records in batches of ids. A per-student pass picks one module record from the
' module count, the class year and the period, and filters by situation and grade date. It
' overrides some grades with situation codes and appends a legend of the grade letters used before
' sorting.
Imports System.Collections.Generic
Imports System.Linq

Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.DAL.Extensions
Imports InovarRecorrenteDAL.DALIDENT
Imports InovarRecorrenteDAL.DALIDENT.Extensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Formatting
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services.ResultadosParciaisServicesNEW.RelatorioType
Imports InovarMais.Core
Imports SubSonic

Namespace Services
    Partial Public Class ImpressoesServicesNew

        ''' <summary>
        ''' Returns a table with columns Numero, Nome, Classificacao, Faltas, Modulo and Legenda,
        ''' sorted by class number when nOrdem is True and by name otherwise. lSit is the set of
        ''' situation ids a student must end up with to be listed. The caller's list is changed,
        ''' because situation 4 is appended to it on every call. Students with no habilitation, or
        ''' no habilitation for disc.IDDisc, are left out.
        ''' </summary>
        Public Function DaListaAvaliacoesAlunos(disc As DTODisciplinaParaImpressao, idTurma As Integer, porTurma As Boolean, periodo As Integer, anoLectivo As Integer, inicio As DateTime, fim As DateTime, nOrdem As Boolean, lSit As List(Of Integer)) As DataTable
            ' Instance used only to run the hand-built absence SQL below against the Recorrente
            ' connection.
            Dim util As New UtilService

            ' Situation 4 always passes the filter further down, so such students are listed with
            ' "EF" when their situation date falls on or before fim. Calling again with the same
            ' list adds another 4, which does not change the Contains check.
            lSit.Add(4)
            ' The column order here is the order of the values passed to Rows.Add at the end of
            ' the loop.
            Dim dtReturn As New DataTable()
            dtReturn.Columns.Add("Numero", GetType(Integer))
            dtReturn.Columns.Add("Nome", GetType(String))
            dtReturn.Columns.Add("Classificacao", GetType(String))
            dtReturn.Columns.Add("Faltas", GetType(Integer))
            dtReturn.Columns.Add("Modulo", GetType(Integer))

            dtReturn.AcceptChanges()

            ' The class is loaded even when porTurma is False. Its Fk_Ano then chooses the module
            ' for every student in the school year, not only for that class.
            Dim objTurma As New DAL.Turma(idTurma)

            Dim query As SqlQuery
            Dim sql As String


            'obter alunos
            Dim dtAlunos As DataTable
            ' Yields one row per enrolment line reached through shift and curricular offer to this
            ' matrix and school year. An enrolment with several such lines appears several times,
            ' and each of those rows is processed and can be added to the output.
            query = DAL.DB.Select(DAL.Matricula.Columns.Pk_Matricula, DAL.Matricula.Columns.Fk_Aluno, DAL.Matricula.Columns.NumeroOrdemTurma, DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula, DAL.LinhaMatricula.DataSituacaoColumn.QualifiedName) _
                            .From(DAL.Matricula.Schema) _
                            .InnerJoin(DAL.LinhaMatricula.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn) _
                            .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
                            .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                            .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn) _
                            .InnerJoin(DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn) _
                            .Where(DAL.MatrizCurricular.Columns.Pk_MatrizCurricular).IsEqualTo(disc.IDMatriz) _
                            .And(DAL.Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo)

            ' Without porTurma the list covers every class of the school year that uses this
            ' matrix.
            If porTurma Then query.And(DAL.Turma.Columns.Pk_Turma).IsEqualTo(idTurma)

            dtAlunos = query.ExecuteDataSet.Tables(0)

            ' GetSplitList turns the distinct student ids into a list of id lists. Each inner list
            ' feeds one IN query in the loops below.
            Dim lldAl As List(Of List(Of Integer)) = UtilService.GetSplitList(dtAlunos.Distinct(DAL.Matricula.Columns.Fk_Aluno).ToList())
            ' Enrolment ids are not split; all of them go into the single IN list of the absence
            ' query.
            Dim lldMa As List(Of Integer) = dtAlunos.Distinct(DAL.Matricula.Columns.Pk_Matricula)

            ' Each enrolment's absences are the number of TempoTipoFalta rows joined to its
            ' absence records for this matrix within the range. The dates are written as
            ' dd-MM-yyyy and parsed with style 105 (dd-mm-yyyy). Both bounds are whole days at
            ' midnight.
            sql = DAL.DB.Select(DAL.LinhaMatricula.Columns.Fk_Matricula, "COUNT(" & DAL.TempoTipoFaltum.Columns.Pk_TempoTipoFalta & ")") _
                            .From(DAL.LinhaMatricula.Schema) _
                            .InnerJoin(DAL.LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, DAL.LinhaMatricula.Pk_LinhaMatriculaColumn) _
                            .InnerJoin(DAL.TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, DAL.LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                            .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
                            .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                            .BuildSqlStatement _
                        & " Where " & DAL.LinhaMatricula.Columns.Fk_Matricula _
                        & " IN " & UtilService.BuildIN(lldMa, "") _
                        & " AND " & DAL.LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & inicio.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105)" _
                        & " AND " & DAL.LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & fim.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105)" _
                        & " AND " & DAL.OfertaCurricular.Columns.Fk_MatrizCurricular & " = " & disc.IDMatriz _
                        & " GROUP BY " & DAL.LinhaMatricula.Columns.Fk_Matricula

            ' Enrolments with no absences in the window have no row here, and the lookup further
            ' down then yields zero.
            Dim dtFaltas As DataTable = util.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sql).Tables(0)


            ' A student may have more than one habilitation record. The main loop uses only the
            ' first one Find returns.
            Dim ldHab As New List(Of HabilitacoesRecorrente)
            For Each l As List(Of Integer) In lldAl
                ldHab.AddRange(DAL.DB.Select().From(HabilitacoesRecorrente.Schema) _
                                .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).In(l) _
                                .ExecuteAsCollection(Of HabilitacoesRecorrenteCollection)().GetList())
            Next
            ' Only the habilitations found here are used to look up discipline records, so later
            ' lookups cannot reach records of other students.
            Dim lldHa As List(Of List(Of Integer)) = UtilService.GetSplitList(ldHab.Distinct(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente).ToList())

            Dim ldHabDisc As New List(Of HabilitacoesRecorrenteDisciplina)
            For Each l As List(Of Integer) In lldHa
                ldHabDisc.AddRange(DAL.DB.Select().From(HabilitacoesRecorrenteDisciplina.Schema) _
                                .Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).In(l) _
                                .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection)().GetList())
            Next
            ' The module records are fetched per discipline habilitation. The number found for a
            ' discipline later decides which branch of the Select Case applies.
            Dim lldHD As List(Of List(Of Integer)) = UtilService.GetSplitList(ldHabDisc.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas).ToList())

            Dim ldHabModulo As New List(Of HabilitacoesRecorrenteDisciplinasModulo)
            For Each l As List(Of Integer) In lldHD
                ldHabModulo.AddRange(DAL.DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
                                      .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(l) _
                                      .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection)().GetList())

            Next

            ' Identity records come from the separate DALIDENT database, matched by Pk_IdentAluno
            ' against the enrolment's Fk_Aluno.
            Dim ldAlunos As New List(Of IdentAluno)

            For Each l As List(Of Integer) In lldAl
                ldAlunos.AddRange(DALIDENT.DB.Select().From(IdentAluno.Schema) _
                                   .Where(IdentAluno.Columns.Pk_IdentAluno).In(l) _
                                   .ExecuteAsCollection(Of IdentAlunoCollection)().GetList())
            Next


            ' All alineas are loaded once. lAlineasFim collects those actually used, to build the
            ' legend after the loop.
            Dim listaAlineas As List(Of Alinea) = New AlineaCollection().Load.GetList()
            Dim lAlineasFim As New List(Of Alinea)
            ' Each iteration works on one enrolment line from dtAlunos and adds at most one output
            ' row.
            For Each rowM As DataRow In dtAlunos.Rows

                Dim fkAluno As Integer = rowM(DAL.Matricula.Columns.Fk_Aluno)
                Dim idMatricula As Integer = rowM(DAL.Matricula.Columns.Pk_Matricula)
                Dim nrMatricula As Integer = rowM(DAL.Matricula.Columns.NumeroOrdemTurma)
                Dim idSitMatr As Integer = rowM(DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula)
                ' DataSituacao is read with 1900-01-01 as the fallback and truncated to the day. A
                ' missing date therefore always counts as on or before fim in the checks below.
                Dim dtSituacao As Date = DataRows.Try((rowM), DAL.LinhaMatricula.Columns.DataSituacao, New Date(1900, 1, 1)).Date
                ' Situation 10 dated on or before fim excludes the line. The same situation dated
                ' after fim keeps the student in the list.
                If idSitMatr = 10 AndAlso dtSituacao.Date <= fim.Date Then
                    Continue For
                End If

                Dim aluno As IdentAluno = ldAlunos.Find(Function(c) c.Pk_IdentAluno = fkAluno)
                Dim habGeral As HabilitacoesRecorrente = ldHab.Find(Function(c) c.Fk_Aluno = fkAluno)
                If habGeral Is Nothing Then Continue For

                ' Picks the habilitation for the printed discipline. A student habilitated only in
                ' other disciplines is skipped.
                Dim hab As HabilitacoesRecorrenteDisciplina = ldHabDisc.Find(Function(h) h.Fk_HabilitacoesRecorrente = habGeral.Pk_HabilitacoesRecorrente AndAlso h.Fk_DisciplinaDisciplina = disc.IDDisc)
                If hab Is Nothing Then Continue For
                ' FindAll returns every module record of this discipline habilitation. Its Count,
                ' together with the class year and period, selects the branch below.
                Dim habMods As List(Of HabilitacoesRecorrenteDisciplinasModulo) = ldHabModulo.FindAll(Function(l) l.Fk_HabilitacoesRecorrenteDisciplinas = hab.Pk_HabilitacoesRecorrenteDisciplinas)
                If habMods Is Nothing Then Continue For

                ' Defaults that remain when no Case matches: grade "0", module 0 and an undated
                ' grade, which is Date.MinValue.
                Dim nota As String = "0"
                Dim imod As Integer = 0
                Dim dtNota As Date = Nothing
                ' Select Case True runs only the first Case whose condition is True. Each branch
                ' reads one module record's Nota, alinea, DataNota and Fk_Situacao, and sets imod.
                Select Case True
                    ' With three module records the grade always comes from module 12, and the
                    ' reported module number is the period itself. For example, periodo 2 gives
                    ' imod 2.
                    Case habMods.Count = 3
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 12).Nota
                        ' A grade of "0" with a nonzero alinea is shown as that alinea's Sigla,
                        ' and the alinea is kept for the legend. A "0" with no alinea is printed
                        ' as "0".
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 12).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If

                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 12).DataNota
                        ' A nonzero situation on the module record replaces the enrolment line's
                        ' situation for the filter and overrides below.
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 12).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = periodo


                    ' With six module records the module is 13 + 3 × (Fk_Ano − 14) + (periodo −
                    ' 1). For example, year 15 and period 2 gives module 17, which this chain
                    ' assigns imod 5.
                    Case habMods.Count = 6 And objTurma.Fk_Ano = 14 And periodo = 1
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 13).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 13).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If


                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 13).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 13).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 1
                    ' Year 14 with six records maps periods 1 to 3 onto modules 13 to 15 and imod
                    ' 1 to 3.
                    Case habMods.Count = 6 And objTurma.Fk_Ano = 14 And periodo = 2
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 14).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 14).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 14).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 14).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 2
                    Case habMods.Count = 6 And objTurma.Fk_Ano = 14 And periodo = 3
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 15).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 15).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 15).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 15).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 3
                    ' Year 15 with six records uses modules 16 to 18 and imod 4 to 6.
                    Case habMods.Count = 6 And objTurma.Fk_Ano = 15 And periodo = 1
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 16).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 16).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 16).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 16).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 4
                    Case habMods.Count = 6 And objTurma.Fk_Ano = 15 And periodo = 2
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 17).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 17).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 17).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 17).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 5
                    Case habMods.Count = 6 And objTurma.Fk_Ano = 15 And periodo = 3
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 18).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 18).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 18).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 18).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 6
                    ' Year 16 with six records uses modules 19 to 21. The imod values assigned are
                    ' 4 to 6, the same numbers as year 15.
                    Case habMods.Count = 6 And objTurma.Fk_Ano = 16 And periodo = 1
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 19).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 19).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 19).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 19).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 4
                    Case habMods.Count = 6 And objTurma.Fk_Ano = 16 And periodo = 2
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 20).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 20).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 20).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 20).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 5
                    Case habMods.Count = 6 And objTurma.Fk_Ano = 16 And periodo = 3
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 21).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 21).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 21).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 21).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 6
                    ' With nine module records the module is 22 + 3 × (Fk_Ano − 14) + (periodo −
                    ' 1), and imod is 3 × (Fk_Ano − 14) + periodo. For example, year 16 and period
                    ' 2 gives module 29 and imod 8.
                    Case habMods.Count = 9 And objTurma.Fk_Ano = 14 And periodo = 1
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 22).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 22).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 22).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 22).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 1
                    Case habMods.Count = 9 And objTurma.Fk_Ano = 14 And periodo = 2
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 23).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 23).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 23).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 23).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 2
                    Case habMods.Count = 9 And objTurma.Fk_Ano = 14 And periodo = 3
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 24).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 24).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 24).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 24).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 3
                    ' Year 15 with nine records uses modules 25 to 27 and imod 4 to 6.
                    Case habMods.Count = 9 And objTurma.Fk_Ano = 15 And periodo = 1
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 25).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 25).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 25).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 25).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 4
                    Case habMods.Count = 9 And objTurma.Fk_Ano = 15 And periodo = 2
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 26).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 26).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 26).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 26).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 5
                    Case habMods.Count = 9 And objTurma.Fk_Ano = 15 And periodo = 3
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 27).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 27).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 27).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 27).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 6
                    ' Year 16 with nine records uses modules 28 to 30 and imod 7 to 9.
                    Case habMods.Count = 9 And objTurma.Fk_Ano = 16 And periodo = 1
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 28).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 28).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 28).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 28).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 7
                    Case habMods.Count = 9 And objTurma.Fk_Ano = 16 And periodo = 2
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 29).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 29).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 29).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 29).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 8
                    Case habMods.Count = 9 And objTurma.Fk_Ano = 16 And periodo = 3
                        nota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 30).Nota
                        If nota = "0" Then
                            Dim idAlinea As Integer = habMods.Find(Function(a) a.Fk_ModuloDisciplina = 30).Fk_Alinea
                            If idAlinea <> 0 Then
                                Dim objAlinea As Alinea = listaAlineas.Find(Function(a) a.Pk_Alinea = idAlinea)
                                lAlineasFim.Add(objAlinea)
                                nota = objAlinea.Sigla
                            End If
                        End If
                        dtNota = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 30).DataNota
                        Dim idSit As Integer = habMods.Find(Function(n) n.Fk_ModuloDisciplina = 30).Fk_Situacao
                        If idSit <> 0 Then
                            idSitMatr = idSit
                        End If
                        imod = 9
                End Select

                ' The situation tested here is the module's own situation when it is nonzero,
                ' otherwise the enrolment line's.
                If Not lSit.Contains(idSitMatr) Then
                    Continue For
                End If

                ' A grade dated before inicio is dropped unless it carries the 1900-01-01
                ' placeholder, and there is no upper bound at fim. When no Case matched, dtNota is
                ' Date.MinValue, which is earlier than any later inicio, so such students are
                ' normally dropped here.
                If dtNota < inicio And Not dtNota = New Date(1900, 1, 1) Then
                    Continue For
                End If

                ' DataTable.Select filters the absence counts by the enrolment id of this line.
                ' The filter is built as an expression string with the numeric id appended.
                Dim resFaltas = dtFaltas.Select(DAL.LinhaMatricula.Columns.Fk_Matricula & " = " & idMatricula)
                Dim numFaltas As Integer = 0

                If resFaltas.Length > 0 Then
                    ' Column 1 is the COUNT from the grouped query. Only the first match is read,
                    ' and the GROUP BY yields at most one row per enrolment.
                    numFaltas = resFaltas(0)(1)
                End If

                ' Situations 2, 3 and 4 replace the grade with a code, but only when the enrolment
                ' line's situation date is on or before fim. The date is always the line's, even
                ' when the situation came from the module record. Example: situation 4 with no
                ' date gives "EF", because the fallback 1900-01-01 is before any fim.
                If idSitMatr = 2 AndAlso dtSituacao.Date <= fim.Date Then nota = "AM"
                If idSitMatr = 3 AndAlso dtSituacao.Date <= fim.Date Then nota = "TR"
                If idSitMatr = 4 AndAlso dtSituacao.Date <= fim.Date Then nota = "EF"

                ' Values go in column order: class number, student name from the identity
                ' database, grade or code, absences and module number.
                dtReturn.Rows.Add(nrMatricula, aluno.Nome, nota, numFaltas, imod)

            Next
            dtReturn.AcceptChanges()
            ' The legend lists each alinea used once, sorted by Sigla, as "Sigla - Descricao; "
            ' pieces. For example, two alineas A and B give "A - first; B - second; ".
            Dim finalString As String = ""

            ' Every entry in lAlineasFim is an instance taken from listaAlineas, so repeated use
            ' of the same alinea adds the same object again, and Distinct collapses those repeats.
            For Each da As DAL.Alinea In lAlineasFim.Distinct.OrderBy(Function(a) a.Sigla)
                finalString = finalString & da.Sigla & " - " & da.Descricao & "; "
            Next

            ' The legend string is passed to AddColumn under the name Legenda after all rows
            ' exist.
            dtReturn.AddColumn("Legenda", finalString)

            ' Sort returns a DataView ordered by the chosen column, and ToTable copies its rows
            ' into a new table in that order. This new table is what the caller receives.
            Dim dvOrdenada As DataView
            If nOrdem Then
                dvOrdenada = dtReturn.Sort("Numero", True)
            Else
                dvOrdenada = dtReturn.Sort("Nome", True)
            End If
            Return dvOrdenada.ToTable

        End Function

    End Class
End Namespace
