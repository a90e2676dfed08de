' Builds DataTables and lists for printed listings of students, subjects, modules and grade dates.
' DaListaAlunosPorRegime is the largest. It finds the students enrolled in classes of a given year
' and academic year, and gathers their module records that have a given situation and no grade or
' a low one. It then splits the subjects into pages of 23 columns, each returned as a
' DTOListagemAlunosRegime. The other three functions are independent queries for selection lists:
' the subjects of a class, optionally limited to one teacher; numbered module entries derived from
' a subject's curricular years; and the distinct dates on which grades exist for a subject and
' module.
Imports System.Data.SqlClient
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.DTOs
Imports InovarRecorrenteDAL.DAL
Imports DALIDENT = InovarRecorrenteDAL.DALIDENT
Imports InovarRecorrenteDAL.SubSonicHelper
Imports InovarRecorrenteDAL.RulesException
Imports System.Data.OleDb
Imports InovarServices

Imports SubSonic
Imports SubSonic.Query
Imports SubSonic.Utilities
Imports System.Data
Imports SubSonic.SqlGeneration
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data

Imports System.Security
Imports System.Security.Cryptography


Namespace Services


    Partial Public Class ImpressoesServicesNew

        ''' <summary>
        ''' Returns one entry per page of up to 23 subjects, each pairing a student table with the
        ''' subject abbreviations that head its Disc columns. If no module record or curricular
        ''' matrix matches, no page is produced and the list is empty.
        ''' </summary>
        Public Function DaListaAlunosPorRegime(idSituacao As Integer, idAno As Integer, anolectivo As Integer) As List(Of DALDTOs.DTOListagemAlunosRegime)
            Dim res As New List(Of DTOListagemAlunosRegime)
            Dim dtAlunos As New DataTable
            ' The template has 25 columns: student number, name and 23 subject slots, which is why
            ' the paging below works in blocks of 23.
            dtAlunos.Columns.Add("NumInterno", GetType(String))
            dtAlunos.Columns.Add("Nome", GetType(String))
            For i = 1 To 23
                dtAlunos.Columns.Add("Disc" & i, GetType(String))
            Next
            dtAlunos.AcceptChanges()

            ' Collects the students with an enrolment line in any offer of a class of the given
            ' year and academic year; these IDs bound every later query.
            Dim sql2 = DB.Select("DISTINCT " & Matricula.Columns.Fk_Aluno).From(Matricula.Schema) _
                        .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                        .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                        .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                        .Where(Turma.Columns.Fk_Ano).IsEqualTo(idAno) _
                        .And(Turma.Columns.AnoLectivo).IsEqualTo(anolectivo) _
                        .ExecuteDataSet.Tables(0)

            Dim lista = sql2.Distinct(Matricula.Columns.Fk_Aluno)

            Dim sql As String = DB.Select(HabilitacoesRecorrente.Columns.Fk_Aluno, _
                    HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, _
                    HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, _
                    HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo).From(HabilitacoesRecorrente.Schema) _
                        .InnerJoin(HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn) _
                        .InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn).BuildSqlStatement()
            ' The filters are appended to the built SQL text rather than added through the query
            ' builder; the IN list comes from UtilService.BuildIN over the student IDs.
            sql = sql & " WHERE " & HabilitacoesRecorrente.Columns.Fk_Aluno & " IN " & UtilService.BuildIN(lista, "") & " AND " & HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Situacao & " = " & idSituacao

            ' Keeps only modules with no grade or a grade below 10, so a module graded 12 is left
            ' out while one graded 0 or 9 stays.
            sql = sql & " AND (" & HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota & " IS NULL OR " & HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota & " = 0 OR " & HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota & " < 10)"

            Dim dt = (New UtilService).GetDataSet(ConnString.SubsonicProviderHelpers.Recorrente, sql).Tables(0)

            Dim dv As New DataView(dt)
            ' Distinct (subject, option group) pairs; each pair becomes at most one column in the
            ' printed pages.
            Dim tabelaAlunosDisciplinas = dv.ToTable(True, HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina)

            Dim listaIDDisciplinas = dt.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina)

            ' Loaded once so that each page can look up a subject's abbreviation without another
            ' query.
            Dim listaDisciplinas = DB.Select().From(Disciplina.Schema) _
                .Where(Disciplina.Columns.Pk_Disciplina).In(listaIDDisciplinas) _
                .ExecuteAsCollection(Of DisciplinaCollection)().GetList()

            Dim listaGrupoDisciplinaIsc As New List(Of MatrizCurricular)

            For Each dr As DataRow In tabelaAlunosDisciplinas.Rows
                Dim disc = CInt(dr.Item(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina))
                Dim grupopcao = CInt(dr.Item(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina))
                ' Only the first curricular matrix matching the pair is used. Pairs with no matrix
                ' are dropped and never get a column, even if students have modules in them.
                Dim matriz = DB.Select().From(MatrizCurricular.Schema).Where(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(disc) _
                                .And(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(grupopcao) _
                                 .ExecuteAsCollection(Of MatrizCurricularCollection)().FirstOrDefault
                If Not matriz Is Nothing Then
                    listaGrupoDisciplinaIsc.Add(matriz)
                End If
            Next

            'não podiamos fazer order by numa das tabelas
            Dim listaOrdenadaDisc = listaGrupoDisciplinaIsc.OrderBy(Of Integer)(AddressOf GetOrdem).ToList

            ' Student identities come from the DALIDENT database, ordered by name, which sets the
            ' row order on every page.
            Dim listaAlunosIDENT = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema) _
                    .Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(lista) _
                           .OrderAsc(DALIDENT.IdentAluno.Columns.Nome) _
                        .ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection).GetList()

            ' The bound is the number of pages, rounded up, less one. For
            ' example, 50 subjects give Ceiling(50 / 23) = 3, so j takes 0, 1 and 2, which makes three
            ' pages of 23, 23 and 4.
            Dim tamAux As Double = Math.Ceiling(listaOrdenadaDisc.Count / 23)

            For j = 0 To tamAux - 1
                Dim listaAuxDisc As New List(Of MatrizCurricular)
                ' Takes the next block of subjects and removes it from the sorted list, so each
                ' pass consumes the head of the list and pages never overlap.
                listaAuxDisc = listaOrdenadaDisc.Take(Math.Min(23, listaOrdenadaDisc.Count)).ToList
                listaOrdenadaDisc.RemoveRange(0, Math.Min(23, listaOrdenadaDisc.Count))

                ' The copy gives each page its own table with the template's columns and no shared
                ' rows.
                Dim dtAux = dtAlunos.Copy

                Dim tabDicAux As New List(Of String)
                For Each _mt As MatrizCurricular In listaAuxDisc
                    Dim iddisc = _mt.Fk_Disciplina
                    ' Headers follow listaAuxDisc's order, which is the same order in which values
                    ' are added to each student row.
                    tabDicAux.Add(listaDisciplinas.Find(Function(f) f.Pk_Disciplina = iddisc).Sigla)
                Next

                For Each ia As DALIDENT.IdentAluno In listaAlunosIDENT
                    ' Filters the module rows already fetched; a student with no matching rows
                    ' gets no line on any page.
                    Dim disciplinas = dt.Select(HabilitacoesRecorrente.Columns.Fk_Aluno & " = " & ia.Pk_IdentAluno)
                    If disciplinas.Length = 0 Then
                        Continue For
                    End If

                    Dim listaAuxAluno As New List(Of String)
                    listaAuxAluno.Add(ia.NumeroProcesso)
                    listaAuxAluno.Add(ia.Nome)
                    For Each _mt As MatrizCurricular In listaAuxDisc

                        Dim disc = _mt.Fk_Disciplina
                        Dim grupoopcao = _mt.Fk_GrupoOpcaoDisciplinar

                        Dim modNovaAux = disciplinas.Where(Function(f) f(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina) = disc And f(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina) = grupoopcao)

                        Dim auxNotas As String = ""
                        ' Module IDs are joined in ascending order with no separator, so modules 2
                        ' and 5 give "25". A subject where the student has no listed module yields
                        ' an empty cell.
                        For Each reg In modNovaAux.OrderBy(Function(f) f(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo))
                            auxNotas = auxNotas & reg.Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo)
                        Next

                        listaAuxAluno.Add(auxNotas)
                    Next

                    ' On a short page, such as the last one with 4 subjects, the array holds 6
                    ' values and the remaining Disc columns keep their default values.
                    dtAux.Rows.Add(listaAuxAluno.ToArray)
                Next

                dtAux.AcceptChanges()
                res.Add(New DTOListagemAlunosRegime(dtAux, tabDicAux))

            Next

            Return res
        End Function


        ''' <summary>
        ''' Returns the distinct subject ID and full name for the curricular offers of the class. A
        ''' teacher ID of 0, or the ID of the class director, gives every subject of the class; any
        ''' other ID limits the result to subjects where that teacher is assigned to a shift offer.
        ''' </summary>
        Public Function DaListaDisciplinasImp(idTurma As Integer, idProf As Integer) As DataTable

            Dim t As New Turma(idTurma)
            Dim diretorcurso As Boolean = False
            If idProf = t.Fk_ProfessorDirectorTurma Then diretorcurso = True

            Dim tab As SqlQuery
            tab = DB.Select("DISTINCT " & Disciplina.Columns.Pk_Disciplina, Disciplina.Columns.NomeExtenso) _
                        .From(Disciplina.Schema) _
                        .InnerJoin(MatrizCurricular.Fk_DisciplinaColumn, Disciplina.Pk_DisciplinaColumn) _
                        .InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn)

            If (idProf <> 0 And diretorcurso = False) Then
                ' The extra joins reach ProfessorTurno through the shift offer; the base query
                ' only joins subject, matrix and curricular offer.
                Return tab.InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
                .And(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(idProf) _
                .ExecuteDataSet.Tables(0)
            Else
                Return tab.Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).ExecuteDataSet.Tables(0)

            End If

        End Function


        Public Function DaListaModulosDisciplina(idDisciplina As Integer) As DataTable

            ' Counts the distinct years across which the subject's curricular matrices are
            ' distributed.
            Dim tabSql = DB.Select("DISTINCT " & DistribuicaoCurricular.Columns.Ano).From(MatrizCurricular.Schema) _
                        .InnerJoin(DistribuicaoCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn) _
                        .Where(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(idDisciplina) _
                        .ExecuteDataSet.Tables(0)

            Dim tab As New DataTable
            tab.Columns.Add("IDMod", GetType(Integer))
            tab.Columns.Add("Mod", GetType(String))
            tab.AcceptChanges()

            ' Three module entries per year: two years give rows 1 to 6, labelled "Mod. 1" to
            ' "Mod. 6", and no years give an empty table.
            For i = 1 To tabSql.Rows.Count * 3
                tab.Rows.Add(i, "Mod. " & i)
            Next

            tab.AcceptChanges()

            Return tab
        End Function

        ''' <summary>
        ''' Returns the distinct grade dates recorded for the subject and module number across all
        ''' students' records, oldest first.
        ''' </summary>
        Public Function DaListaDatasComAvaliacoes(idDisciplina As Integer, idMod As Integer) As DataTable
            Dim tab As SqlQuery
            tab = DB.Select("DISTINCT " & HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota) _
            .From(HabilitacoesRecorrenteDisciplina.Schema) _
            .InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn) _
            .Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina).IsEqualTo(idDisciplina) _
            .And(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo).IsEqualTo(idMod)

            Return tab.OrderAsc(HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota).ExecuteDataSet.Tables(0)
        End Function


    End Class

End Namespace
