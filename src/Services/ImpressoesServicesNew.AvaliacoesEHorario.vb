' Builds DataTables for two printed reports, each method standing alone with no shared state.
' ListaAvaliacoesParaImpresso reads the grades recorded for a discipline, module and grade date,
' counts matching absence rows for the same students, and returns one row per student with a
' legend of the alinea codes used. ImprimirHorario asks HorariosService for a class's weekly
' timetable and turns each element into a grid row: a time range plus discipline and room columns
' for Monday to Saturday. AnoLectivoService supplies each row's time range, and rows without a
' start time are dropped.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DALIDENT
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data

Namespace Services

    Partial Public Class ImpressoesServicesNew

        ''' <summary>
        ''' Returns one row per student (number, name, grade, absence count) plus a Legenda column.
        ''' Students come only from the first query's results, so a student with no grade row on
        ''' that exact date is never listed.
        ''' </summary>
        Public Function ListaAvaliacoesParaImpresso(idDisciplina As Integer, idMod As Integer, data As Date, dataInicioPeriodo As Date, idTurma As Integer) As DataTable
            Dim dt As DataTable = New DataTable()

            dt.Columns.Add("Numero", GetType(Integer))
            dt.Columns.Add("Nome", GetType(String))
            dt.Columns.Add("Classificacao", GetType(String))
            dt.Columns.Add("Faltas", GetType(Integer))


            ' Marks the empty schema as unchanged, so every row added later is the only pending
            ' change.
            dt.AcceptChanges()

            Dim sql As String = ""
            '' guarda todos os alunos do curso que já colocaram habilitação na disciplina
            sql = _
            InovarRecorrenteDAL.DAL.DB.Select(HabilitacoesRecorrente.Columns.Fk_Aluno, _
                                       HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, _
                                       HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota, _
                                       HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, _
                                       HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea) _
                .From(HabilitacoesRecorrente.Schema) _
                .InnerJoin(HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn) _
                .InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn) _
                .BuildSqlStatement() _
                & " WHERE " & HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina & " = " & idDisciplina & " AND " & HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo & " = " & idMod & " AND " & HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota & " = CONVERT(DATETIME, '" & data.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105)"
            ' Style 105 reads the date as dd-mm-yyyy, the form it is written in.
            Dim dtHabRec As DataTable = New UtilService().GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sql).Tables(0)

            Dim alunosSql As String = ""
            ' Distinct student ids that have a grade row; they restrict both the absence query and
            ' the student lookup.
            Dim listaIds As List(Of Integer) = dtHabRec.Distinct(HabilitacoesRecorrente.Columns.Fk_Aluno)
            ' One row per absence-time record of the discipline for those students. Left joins
            ' keep enrolments without absences, but the Fk_TipoFalta IN filter then needs an
            ' absence-type value. The parenthesised OR makes the inclusive date window (period
            ' start to the grade date) or a NULL absence date satisfy only the date condition, not
            ' the whole WHERE clause.
            alunosSql = InovarRecorrenteDAL.DAL.DB.Select(Matricula.Columns.Fk_Aluno, MatrizCurricular.Columns.Fk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, LinhaMatriculaFaltum.Columns.DataFalta, _
                                                    TempoTipoFaltum.Columns.Fk_TipoFalta).From(Turma.Schema) _
                        .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                        .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                        .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                        .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                        .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                        .LeftOuterJoin(LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
                        .LeftOuterJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                        .BuildSqlStatement() & " WHERE " & MatrizCurricular.Columns.Fk_Disciplina & " = " & idDisciplina & " AND " & TempoTipoFaltum.Columns.Fk_TipoFalta & " IN (1, 4) AND " _
                & Matricula.Columns.Fk_Aluno & " IN " & UtilService.BuildIN(listaIds, "") & " AND (" & LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & dataInicioPeriodo.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105) AND " & _
                LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & data.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105)  OR " & LinhaMatriculaFaltum.Columns.DataFalta & " IS NULL)"

            ' Zero means no class filter, so absences from every class offering the discipline are
            ' counted.
            If Not idTurma = 0 Then
                alunosSql = alunosSql & " AND " & Turma.Columns.Pk_Turma & " = " & idTurma
            End If

            Dim dtAlunosDisc As DataTable = New UtilService().GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, alunosSql).Tables(0)

            ' Loads the listed students from the identity database, ordered by name, which sets
            ' the report's row order.
            Dim listaAlunos As List(Of IdentAluno) = InovarRecorrenteDAL.DALIDENT.DB.Select().From(IdentAluno.Schema).Where(IdentAluno.Columns.Pk_IdentAluno).In(listaIds).OrderAsc(IdentAluno.Columns.Nome).ExecuteAsCollection(Of IdentAlunoCollection)().GetList()
            ' All alineas are loaded once and then searched in memory for each student.
            Dim listaAlineas As List(Of Alinea) = New AlineaCollection().Load().GetList()
            Dim listaAlineasSelect As List(Of Alinea) = New List(Of Alinea)

            ' Each student id here comes from dtHabRec, so linhasHab always has at least one row
            ' and index 0 is safe; only that first row's grade is used when there are several.
            For Each m In listaAlunos
                '' vamos ver se o aluno já tem habilitação de alguma classificação. Assim temos de nos certificar
                '' se a data de nota é da data actual ou de outra
                Dim linhasHab As DataRow() = dtHabRec.Select(HabilitacoesRecorrente.Columns.Fk_Aluno & " = " & m.Pk_IdentAluno)
                ' Each returned row counts as one absence: a student with three matching
                ' absence-time rows gets 3, and one with no rows gets 0.
                Dim nFaltas As Integer = dtAlunosDisc.Select(Matricula.Columns.Fk_Aluno & " = " & m.Pk_IdentAluno).Count()
                ' Try returns the fallback when the column value is missing, so a NULL grade
                ' becomes "" and a NULL alinea becomes 0.
                Dim classif As String = linhasHab(0).Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, "")
                Dim idAlinea = linhasHab(0).Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea, 0)

                ' A grade of "0" is shown as the alinea's code, for example an alinea with id 5
                ' and code "X" turns "0" into "X". If no alinea matches, "0" is printed unchanged
                ' and nothing is added to the legend.
                If classif = "0" Then
                    Dim classifAlinea As Alinea = listaAlineas.Find(Function(x) x.Pk_Alinea = idAlinea)
                    If classifAlinea IsNot Nothing Then
                        classif = classifAlinea.Sigla
                        listaAlineasSelect.Add(classifAlinea)
                    End If
                End If

                dt.Rows.Add(m.NumeroProcesso, m.Nome, classif, nFaltas)

            Next


            Dim legenda As String = ""
            ' Entries are the same objects taken from listaAlineas, so Distinct merges repeats and
            ' the legend lists each code once, sorted by code.
            For Each al As Alinea In listaAlineasSelect.Distinct().OrderBy(Function(x) x.Sigla)
                ' Builds text such as "A - desc1; B - desc2; ", keeping the trailing separator; it
                ' stays "" when no alinea was used.
                legenda = legenda & al.Sigla & " - " & al.Descricao & "; "
            Next

            ' The single legend string is attached through the AddColumn extension, so the report
            ' can print it from the table.
            dt.AddColumn("Legenda", legenda)


            Return dt
        End Function


        ''' <summary>
        ''' Returns one row per time slot with at least one start time, holding the time range and,
        ''' for each weekday, newline-separated discipline codes and room abbreviations. The inner
        ''' loops read datasDaSemana, InicioAnoLect and FimAnoLect only through HorariosService.
        ''' </summary>
        Public Function ImprimirHorario(IDEscola As Integer, IDTurma As Integer, datasDaSemana As List(Of Date), InicioAnoLect As Date, FimAnoLect As Date) As DataTable
            Dim _HorariosService As New HorariosService()
            Dim _AnoLectivoService As New AnoLectivoService()

            Dim tbl As DataTable = New DataTable()
            Dim listaHorariosDatas As List(Of DTOHorarioSemanal)
            Dim disciplinasTempo As String = ""

            tbl.Columns.Add("Horas_Intervalo", GetType(String))
            tbl.Columns.Add("Disciplina_2Feira", GetType(String))
            tbl.Columns.Add("Sala_2Feira", GetType(String))
            tbl.Columns.Add("Disciplina_3Feira", GetType(String))
            tbl.Columns.Add("Sala_3Feira", GetType(String))
            tbl.Columns.Add("Disciplina_4Feira", GetType(String))
            tbl.Columns.Add("Sala_4Feira", GetType(String))
            tbl.Columns.Add("Disciplina_5Feira", GetType(String))
            tbl.Columns.Add("Sala_5Feira", GetType(String))
            tbl.Columns.Add("Disciplina_6Feira", GetType(String))
            tbl.Columns.Add("Sala_6Feira", GetType(String))
            tbl.Columns.Add("Disciplina_Sabado", GetType(String))
            tbl.Columns.Add("Sala_Sabado", GetType(String))

            tbl.AcceptChanges()

            ' The class's school year is needed by both the timetable query and the time-slot
            ' lookup.
            Dim turmaobj As New Turma(IDTurma)
            listaHorariosDatas = _HorariosService.DaListaHorario(turmaobj.AnoLectivo, IDTurma, datasDaSemana, InicioAnoLect, FimAnoLect)

            For Each elem As DTOHorarioSemanal In listaHorariosDatas

                Dim linhadisciplinas = ""
                Dim linhasalas = ""
                ' Joins every detail of the day with CR-LF, the first without a separator: details
                ' "MAT"/"S1" and "POR"/"S2" give "MAT\r\nPOR" and "S1\r\nS2". Room text takes the
                ' same branch as the discipline text, so the two cells stay aligned line by line.
                ' A blank first code makes the next detail restart both strings.
                For Each h In elem.Segunda.DetalhesHorario.FindAll(Function(p) True)
                    If Trim(linhadisciplinas) = "" Then
                        linhadisciplinas = h.SiglaDisciplina
                        linhasalas = h.AbreviaturaSala
                    Else
                        linhadisciplinas = linhadisciplinas & vbCrLf & h.SiglaDisciplina
                        linhasalas = linhasalas & vbCrLf & h.AbreviaturaSala
                    End If
                Next

                Dim linhadisciplinas3f = ""
                Dim linhasalas3f = ""
                ' Same joining as for Monday, applied to Tuesday.
                For Each h In elem.Terca.DetalhesHorario.FindAll(Function(p) True)
                    If Trim(linhadisciplinas3f) = "" Then
                        linhadisciplinas3f = h.SiglaDisciplina
                        linhasalas3f = h.AbreviaturaSala
                    Else
                        linhadisciplinas3f = linhadisciplinas3f & vbCrLf & h.SiglaDisciplina
                        linhasalas3f = linhasalas3f & vbCrLf & h.AbreviaturaSala
                    End If
                Next

                Dim linhadisciplinas4f = ""
                Dim linhasalas4f = ""
                ' Same joining, applied to Wednesday.
                For Each h In elem.Quarta.DetalhesHorario.FindAll(Function(p) True)
                    If Trim(linhadisciplinas4f) = "" Then
                        linhadisciplinas4f = h.SiglaDisciplina
                        linhasalas4f = h.AbreviaturaSala
                    Else
                        linhadisciplinas4f = linhadisciplinas4f & vbCrLf & h.SiglaDisciplina
                        linhasalas4f = linhasalas4f & vbCrLf & h.AbreviaturaSala
                    End If
                Next
                Dim linhadisciplinas5f = ""
                Dim linhasalas5f = ""
                ' Same joining, applied to Thursday.
                For Each h In elem.Quinta.DetalhesHorario.FindAll(Function(p) True)
                    If Trim(linhadisciplinas5f) = "" Then
                        linhadisciplinas5f = h.SiglaDisciplina
                        linhasalas5f = h.AbreviaturaSala
                    Else
                        linhadisciplinas5f = linhadisciplinas5f & vbCrLf & h.SiglaDisciplina
                        linhasalas5f = linhasalas5f & vbCrLf & h.AbreviaturaSala
                    End If
                Next
                Dim linhadisciplinas6f = ""
                Dim linhasalas6f = ""
                ' Same joining, applied to Friday.
                For Each h In elem.Sexta.DetalhesHorario.FindAll(Function(p) True)
                    If Trim(linhadisciplinas6f) = "" Then
                        linhadisciplinas6f = h.SiglaDisciplina
                        linhasalas6f = h.AbreviaturaSala
                    Else
                        linhadisciplinas6f = linhadisciplinas6f & vbCrLf & h.SiglaDisciplina
                        linhasalas6f = linhasalas6f & vbCrLf & h.AbreviaturaSala
                    End If
                Next
                Dim linhadisciplinasSab = ""
                Dim linhasalasSab = ""
                ' Same joining, applied to Saturday.
                For Each h In elem.Sabado.DetalhesHorario.FindAll(Function(p) True)
                    If Trim(linhadisciplinasSab) = "" Then
                        linhadisciplinasSab = h.SiglaDisciplina
                        linhasalasSab = h.AbreviaturaSala
                    Else
                        linhadisciplinasSab = linhadisciplinasSab & vbCrLf & h.SiglaDisciplina
                        linhasalasSab = linhasalasSab & vbCrLf & h.AbreviaturaSala
                    End If
                Next

                ' Index 0 holds the slot's start time and index 1 its end time for this school,
                ' school year and slot number.
                Dim hora As List(Of String) = _AnoLectivoService.DaHoraInicioFimTempoLectivo(IDEscola, turmaobj.AnoLectivo, elem.Tempo)

                ' A slot whose start is "00:00" or blank is dropped with all its day cells.
                ' Otherwise the first cell stacks start and end, for example "08:00\r\n08:50".
                If Not hora(0) = "00:00" And Not Trim(hora(0)) = "" Then
                    tbl.Rows.Add(hora(0) & vbCrLf & hora(1), linhadisciplinas, linhasalas, linhadisciplinas3f, linhasalas3f, linhadisciplinas4f, linhasalas4f, linhadisciplinas5f, linhasalas5f, linhadisciplinas6f, linhasalas6f, linhadisciplinasSab, linhasalasSab)
                    tbl.AcceptChanges()
                End If
            Next

            Return tbl
        End Function

    End Class
End Namespace
