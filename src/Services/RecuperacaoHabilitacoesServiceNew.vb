' Imports enrolment results into per-student qualification records (HabilitacoesRecorrente) as a
' job meant to run once. CallStuff takes a process-wide lock and uses a Log row, keyed by a fixed
' progress GUID, as a marker so the job runs only once. It then calls Recupera, Recupera2 and
' finally TransitaCursos. Recupera starts from enrolments referenced by Habilitacao, builds the
' curriculum for students with no record yet and copies final and module grades into it. Recupera2
' reads one wide join and reapplies grades per student and course, creating missing records
' through DaHabilitacao. Both fill DTOs from HabilitacoesServiceNew and write them back with its
' Guarda methods, modules before disciplines.
Imports System.ServiceModel
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.SubSonicHelper
Imports InovarRecorrenteDAL.SubSonicHelper.ConnString
Imports RecorrenteService.DALDTOs
Imports SubSonic
Imports InovarMais.Core.Extensions
Imports System.Web.Util
Imports InovarServices

Namespace Services
    Public Class RecuperacaoHabilitacoesServiceNew
        ''' <summary>
        ''' Shared by every instance, so only one CallStuff body runs at a time; the lock serialises
        ''' callers within one process only.
        ''' </summary>
        Shared Semaforo As New Object

        Public Sub CallStuff(ByVal user As String)
            SyncLock Semaforo

                ' Loads the Log row whose ProgressKey is the fixed GUID; IsNew is False when that
                ' row already exists, meaning the import already ran, so the method returns at
                ' once.
                Dim objLog As New Log(Log.Columns.ProgressKey, "0984d6fe-0490-42cb-9cff-69a92e03cc21")

                If objLog.IsNew = False Then Exit Sub

                objLog.Data = DateTime.Now
                objLog.Assuntos = "Importação Hab. e Cursos"
                objLog.ProgressKey = "0984d6fe-0490-42cb-9cff-69a92e03cc21"
                ' The marker is saved before any import step, so if a later step throws, the next
                ' call still finds the row and exits without retrying.
                objLog.Save()

                Dim srv As New TransferenciaDeCursosServiceNew
                ' The steps run in this fixed order under the lock: Recupera2 reapplies grades to
                ' records Recupera may have just created, and TransitaCursos runs last.
                Recupera(user)
                Recupera2(user)
                srv.TransitaCursos()

            End SyncLock
        End Sub

#Region "NOVO MODELO"
        Public Sub Recupera(user As String)

            Dim srvH As New HabilitacoesServiceNew
            Dim ut As New UtilService

            ' EXTRAIR HABILITACOES E TRANSFORMARLAS EM HABILITACOESDOALUNO
            Dim oColHab As HabilitacaoCollection = New HabilitacaoCollection().Load()

            ' Unique enrolment IDs; each Da... helper below builds its result for exactly this
            ' list.
            Dim lIDsMatricula As List(Of Integer) = oColHab.Distinct(Habilitacao.Columns.Fk_Matricula).ToList

            Dim oColMat As List(Of Matricula) = DaListaMatriculas(lIDsMatricula)

            Dim lIDsAluno As IEnumerable(Of Integer) = oColMat.Distinct(Matricula.Columns.Fk_Aluno)

            ' Existing records for these students are fetched once, before the loop, so records
            ' created by CriaCurriculoNasHabilitacoes inside the loop never appear in this list.
            Dim lHab As List(Of HabilitacoesRecorrente) = DB.Select.From(HabilitacoesRecorrente.Schema).Where(HabilitacoesRecorrente.Columns.Fk_Aluno).In(lIDsAluno).ExecuteAsCollection(Of HabilitacoesRecorrenteCollection).GetList

            Dim dCursoDaMatricula As Dictionary(Of Integer, Integer) = DaCursoDaMatricula(lIDsMatricula)

            Dim dDisciplinasDaMatricula As Dictionary(Of Integer, DataRow()) = DaDisciplinasDaMatricula(lIDsMatricula)

            Dim dModulosDasMatriculas As Dictionary(Of Integer, DataRow()) = DaModulosDasMatriculas(lIDsMatricula)

            For Each objMat As Matricula In oColMat
                Dim nAl As Integer = objMat.Fk_Aluno
                ' An enrolment with no line joining through to a course is skipped.
                Dim nCt As Integer
                If Not dCursoDaMatricula.TryGetValue(objMat.Pk_Matricula, nCt) Then Continue For
                ' The match is on student only, not course, so a student with a record for any
                ' course skips this enrolment entirely.
                Dim objHabAluno = lHab.Find(Function(x) x.Fk_Aluno = nAl)

                If objHabAluno IsNot Nothing Then Continue For

                ' Builds the curriculum for the course, then re-reads all of the student's
                ' qualifications to pick the one for this course. For example, enrolment 10 of
                ' student 7 resolving to course 3 builds the course-3 structure, and that DTO is
                ' the one edited.
                srvH.CriaCurriculoNasHabilitacoes(nCt, nAl)

                Dim lHabAlunos As List(Of DTOHabilitacaoDoAluno) = srvH.DaListaHabilitacoesDoAluno(nAl)

                Dim objHab As DTOHabilitacaoDoAluno = lHabAlunos.Find(Function(x) x.FK_Curso = nCt)

                ' Direct indexing works because the helper adds an entry for every ID in
                ' lIDsMatricula, possibly an empty array, and that list covers every Pk_Matricula
                ' in oColMat.
                Dim RowsMatricula() As DataRow = dDisciplinasDaMatricula(objMat.Pk_Matricula)

                Dim RowsModulos() As DataRow = dModulosDasMatriculas(objMat.Pk_Matricula)

                For Each row As DataRow In RowsMatricula

                    Dim nDisc As Integer = ut.TryGetValue(row.Item(Disciplina.Columns.Pk_Disciplina), 0)

                    Dim nGrupo As Integer = ut.TryGetValue(row.Item(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar), 0)
                    ' A row matches a curriculum discipline only when both discipline and option
                    ' group agree; the fallback for an unreadable value is 0.
                    Dim objDisc = objHab.ListaDisciplinasHabilitacao.Find(Function(x) x.FK_Disciplina = nDisc And x.FK_GrupoOpcaoDisciplinar = nGrupo)

                    If objDisc Is Nothing Then Continue For

                    objDisc.ClassificacaoFinal = ut.TryGetValue(row.Item(LinhaMatricula.Columns.ClassificacaoFinal), 0.0)

                    ' The line key is read as a Double and compared with the module rows' key, and
                    ' the 0 fallback serves as the no-line case. The final grade above is already
                    ' set even when the line is skipped here.
                    Dim nLinha As Double = ut.TryGetValue(row.Item(LinhaMatricula.Columns.Pk_LinhaMatricula), 0.0)

                    If nLinha = 0 Then Continue For
                    ' Module rows are narrowed from the whole enrolment to this enrolment line,
                    ' since one enrolment can carry several lines.
                    Dim RowsModulosDaLinha As IEnumerable(Of DataRow) = RowsModulos.Where(Function(x) x.Try(LinhaMatricula.Columns.Pk_LinhaMatricula, 0) = nLinha)

                    For Each rowModulo As DataRow In RowsModulosDaLinha
                        Dim nModu As Integer = ut.TryGetValue(rowModulo.Item("Fk_ModuloCurricular"), 0)
                        Dim objModCron = objDisc.ListaModulos.Find(Function(x) x.FK_Modulo = nModu)

                        If objModCron Is Nothing Then Continue For

                        objModCron.Nota = ut.TryGetValue(rowModulo.Item("Nota"), 0.0)
                        ' Se não for uma data são 01-01-1900
                        Dim outVar As DateTime
                        ' Values IsDate rejects, DBNull included, get 1900-01-01 as a sentinel
                        ' rather than leaving the field unset.
                        If Not IsDate(rowModulo.Item("DataNota")) Then
                            outVar = New DateTime(1900, 1, 1)
                        Else
                            outVar = CDate(rowModulo.Item("DataNota"))
                        End If
                        objModCron.DataNota = outVar
                        objModCron.NotaEquivalencia = ut.TryGetValue(rowModulo.Item("NotaPorEquivalencia"), False)

                        ' Every module given a grade here gets situation 6, the same value
                        ' Recupera2 writes.
                        objModCron.FK_Situacao = 6
                    Next

                    ' Modules are saved per discipline inside the loop; disciplines and the
                    ' qualification are saved only after it.
                    srvH.GuardaModulos(objDisc.ListaModulos, user)

                Next

                ' Disciplines are saved even when no row matched any of them. GuardaHabilitacao
                ' then persists the qualification, a step Recupera2 does not take.
                srvH.GuardaDisciplinas(objHab.ListaDisciplinasHabilitacao, user)

                ' Grava a configuração do curso !!
                srvH.GuardaHabilitacao(objHab, user)

            Next

        End Sub


        Private Function DaListaMatriculas(lIDsMatricula As List(Of Integer)) As List(Of Matricula)
            Dim lMatriculas As List(Of Matricula) = DB.Select.From(Matricula.Schema).Where(Matricula.Columns.Pk_Matricula).In(lIDsMatricula).ExecuteAsCollection(Of MatriculaCollection).GetList
            Return lMatriculas
        End Function

        Private Function DaCursoDaMatricula(lIDsMatriculas As List(Of Integer)) As Dictionary(Of Integer, Integer)

            ' Maps enrolment to course through line, shift offer, curricular offer, matrix and
            ' course, with DISTINCT collapsing per-line duplicates. If one enrolment reaches two
            ' courses, the later row overwrites the earlier in the dictionary. Enrolments with no
            ' lines are absent, which is how Recupera skips them.
            Dim dt As DataTable = DB.Select("DISTINCT " & Matricula.Columns.Pk_Matricula, Curso.Columns.Pk_Curso) _
                .From(Matricula.Schema) _
                .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
            .Where(Matricula.Columns.Pk_Matricula).In(lIDsMatriculas).ExecuteDataSet.Tables(0)

            Dim d As New Dictionary(Of Integer, Integer)
            For Each row As DataRow In dt.Rows
                d(row.Try(Matricula.Columns.Pk_Matricula, 0)) = row.Try(Curso.Columns.Pk_Curso, 0)
            Next
            Return d

        End Function


        Private Function DaDisciplinasDaMatricula(lIDsMatriculas As List(Of Integer)) As Dictionary(Of Integer, DataRow())
            Dim dRet As New Dictionary(Of Integer, DataRow())

            ' Returns one row per enrolment line and subject, with its option group and final
            ' grade.
            Dim dt As DataTable = DB.Select("DISTINCT " & LinhaMatricula.Columns.Fk_Matricula, LinhaMatricula.Columns.Pk_LinhaMatricula, Disciplina.Columns.Pk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, LinhaMatricula.Columns.ClassificacaoFinal) _
                .From(LinhaMatricula.Schema) _
          .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
          .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
          .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
          .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
          .Where(LinhaMatricula.Columns.Fk_Matricula).In(lIDsMatriculas) _
          .ExecuteDataSet.Tables(0)

            ' Splits the single result table per enrolment with DataTable.Select. Every requested
            ' ID gets an entry; for example, ID 42 with no lines maps to a zero-length array.
            For Each i As Integer In lIDsMatriculas
                Dim oData As DataRow() = dt.Select(LinhaMatricula.Columns.Fk_Matricula & " = " & i)
                dRet(i) = oData
            Next

            Return dRet

        End Function

        Private Function DaModulosDasMatriculas(lIDsMatriculas As List(Of Integer)) As Dictionary(Of Integer, DataRow())
            Dim dRet As New Dictionary(Of Integer, DataRow())
            ' Raw SQL reading the _tmp module tables; each row carries both the enrolment and line
            ' keys so Recupera can filter modules by line.
            Dim sSql As String = "select Fk_Matricula,Pk_LinhaMatricula,Nota,DataNota,NotaPorEquivalencia,Fk_ModuloCurricular "
            sSql += "From m_LinhaMatricula "
            sSql += "join m_LinhaMatriculaModulo_tmp on pk_linhamatricula = Fk_LinhaMatricula "
            sSql += "join m_DistribuicaoModulo_tmp on fk_distribuicaomodulo = Pk_DistribuicaoModulo "
            sSql += "Where Fk_Matricula In " & UtilService.BuildIN(lIDsMatriculas, "")
            ' Runs on the Recorrente provider, and the result is then split per enrolment the same
            ' way as in DaDisciplinasDaMatricula.
            Dim dt As DataTable = New UtilService().GetDataSet(SubsonicProviderHelpers.Recorrente, sSql).Tables(0)

            For Each i As Integer In lIDsMatriculas
                Dim oData As DataRow() = dt.Select(LinhaMatricula.Columns.Fk_Matricula & " = " & i)
                dRet(i) = oData
            Next

            Return dRet

        End Function


#End Region

        Public Sub Recupera2(user As String)

            Dim srvUtil As New UtilService
            Dim srvH As New HabilitacoesServiceNew

            ' There is no WHERE clause, so this reads every enrolment line in the database that
            ' joins through to a module grade, not only the enrolments Recupera handled. The final
            ' ON binds C_ModuloCurricular to the whole nested join chain. The module's Designacao
            ' is aliased so it stays distinct from M_Turma.Designacao.
            Dim sSQL = "SELECT C_Curso.PK_Curso, C_Curso.Nome, C_Disciplina.PK_Disciplina, C_Disciplina.NomeExtenso, " _
                & "C_MatrizCurricular.FK_GrupoOpcaoDisciplinar, M_Turma.PK_Turma, M_Turma.FK_Ano, M_Turma.AnoLectivo, " _
                & "M_Turma.Designacao, M_LinhaMatricula.ClassificacaoFinal, M_Matricula.FK_Aluno, C_ModuloCurricular.PK_ModuloCurricular, " _
                & "C_ModuloCurricular.Numero, C_ModuloCurricular.Codigo, C_ModuloCurricular.Designacao AS Expr1, M_LinhaMatriculaModulo_tmp.Nota, " _
                & "M_LinhaMatriculaModulo_tmp.DataNota, M_LinhaMatriculaModulo_tmp.ProvaRecuperacao, M_LinhaMatriculaModulo_tmp.NotaPorEquivalencia, C_MatrizCurricular.Fk_ComponenteFormacao " _
                & "FROM C_ModuloCurricular INNER JOIN " _
                & "C_Curso INNER JOIN " _
                & "C_MatrizCurricular ON C_Curso.PK_Curso = C_MatrizCurricular.FK_Curso INNER JOIN " _
                & "C_DistribuicaoCurricular ON C_MatrizCurricular.PK_MatrizCurricular = C_DistribuicaoCurricular.FK_MatrizCurricular INNER JOIN " _
                & "C_Disciplina ON C_MatrizCurricular.FK_Disciplina = C_Disciplina.PK_Disciplina INNER JOIN " _
                & "M_OfertaCurricular ON C_MatrizCurricular.PK_MatrizCurricular = M_OfertaCurricular.FK_MatrizCurricular INNER JOIN " _
                & "M_OfertaTurno ON M_OfertaCurricular.PK_OfertaCurricular = M_OfertaTurno.FK_OfertaCurricular INNER JOIN " _
                & "M_Turma ON M_OfertaCurricular.FK_Turma = M_Turma.PK_Turma INNER JOIN " _
                & "M_LinhaMatricula ON M_OfertaTurno.PK_OfertaTurno = M_LinhaMatricula.FK_OfertaTurno INNER JOIN " _
                & "M_Matricula ON M_LinhaMatricula.FK_Matricula = M_Matricula.PK_Matricula INNER JOIN " _
                & "M_LinhaMatriculaModulo_tmp ON M_LinhaMatricula.PK_LinhaMatricula = M_LinhaMatriculaModulo_tmp.FK_LinhaMatricula INNER JOIN " _
                & "M_DistribuicaoModulo_tmp ON M_LinhaMatriculaModulo_tmp.FK_DistribuicaoModulo = M_DistribuicaoModulo_tmp.PK_DistribuicaoModulo ON " _
                & "C_ModuloCurricular.PK_ModuloCurricular = M_DistribuicaoModulo_tmp.FK_ModuloCurricular"

            Dim tArq As DataTable = New UtilService().GetDataSet(SubsonicProviderHelpers.Recorrente, sSQL).Tables(0)

            tArq.UnNullify()

            ' ToTable with distinct set to True yields one row per student and course pair; for
            ' example, three module rows for student 7 in course 3 collapse to one pair.
            Dim tAluCur As DataTable = tArq.DefaultView.ToTable(True, Matricula.Columns.Fk_Aluno, Curso.Columns.Pk_Curso)

            For Each rowAC As DataRow In tAluCur.Rows
                Dim idAluno As Integer = rowAC.Item(Matricula.Columns.Fk_Aluno)
                Dim idCurso As Integer = rowAC.Item(Curso.Columns.Pk_Curso)

                ' All module rows for this pair are selected with a filter expression; both IDs
                ' are integers, so no quoting is needed.
                Dim RowsDisAvulso = tArq.Select(Matricula.Columns.Fk_Aluno & " = " & idAluno & " AND " & Curso.Columns.Pk_Curso & " = " & idCurso)

                ' Gets the existing record for the pair or creates it, and the DTO is then loaded
                ' by that record's primary key.
                Dim curObj = DaHabilitacao(idAluno, idCurso)

                Dim habilitacaoAluno As DTOHabilitacaoDoAluno = srvH.DaHabilitacaoDoAluno(curObj.Pk_HabilitacoesRecorrente)

                For Each dis As DTOHabilitacaoDisciplina In habilitacaoAluno.ListaDisciplinasHabilitacao
                    ' linha da matricula, tem mais do que uma cadeira no mesmo turma/curso.

                    Dim lista As List(Of DataRow) = RowsDisAvulso.Where(Function(x) x.Try(Disciplina.Columns.Pk_Disciplina, 0) = dis.FK_Disciplina And x.Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0) = dis.FK_GrupoOpcaoDisciplinar).ToList

                    If lista.Count = 0 Then Continue For

                    ' Only the first matching row's final grade is used; any other matching rows
                    ' serve only for module grades below.
                    dis.ClassificacaoFinal = srvUtil.TryGetValue(lista(0).Item(LinhaMatricula.Columns.ClassificacaoFinal), 0)

                    For Each objModCron As DTOHabilitacaoDisciplinaModulo In dis.ListaModulos
                        ' Takes the first row for this module; later duplicates for the same
                        ' module are ignored.
                        Dim row = lista.Find(Function(x) x.Try(ModuloCurricular.Columns.Pk_ModuloCurricular, 0) = objModCron.FK_Modulo)

                        If row Is Nothing Then Continue For

                        objModCron.Nota = srvUtil.TryGetValue(row.Item("Nota"), 0)
                        ' Unlike Recupera, the date goes through TryGetValue with 1900-01-01 as
                        ' the fallback, and ProvaRecuperacao is copied as well.
                        objModCron.DataNota = srvUtil.TryGetValue(row.Item("DataNota"), New DateTime(1900, 1, 1))
                        objModCron.NotaEquivalencia = srvUtil.TryGetValue(row.Item("NotaPorEquivalencia"), False)
                        objModCron.ProvaRecuperacao = srvUtil.TryGetValue(row.Item("ProvaRecuperacao"), False)
                        objModCron.FK_Situacao = 6

                    Next

                    ' Grava os modulos da disciplina
                    srvH.GuardaModulos(dis.ListaModulos, user)

                Next

                ' Grava as disciplinas
                srvH.GuardaDisciplinas(habilitacaoAluno.ListaDisciplinasHabilitacao, user)

            Next

        End Sub

        ''' <summary>
        ''' Looks up the record by student and course. When none is found or its key is 0, it builds
        ''' the curriculum and queries again. The result can still be Nothing if creation produced
        ''' no row for that pair.
        ''' </summary>
        Private Function DaHabilitacao(ByVal idAluno As Integer, ByVal idCurso As Integer) As HabilitacoesRecorrente

            Dim srvH As New HabilitacoesServiceNew
            Dim obj As HabilitacoesRecorrente

            obj = DB.Select.From(HabilitacoesRecorrente.Schema).Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAluno).And(HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(idCurso).ExecuteSingle(Of HabilitacoesRecorrente)()

            If obj Is Nothing OrElse obj.Pk_HabilitacoesRecorrente = 0 Then

                'gera
                srvH.CriaCurriculoNasHabilitacoes(idCurso, idAluno)

                obj = DB.Select.From(HabilitacoesRecorrente.Schema).Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAluno).And(HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(idCurso).ExecuteSingle(Of HabilitacoesRecorrente)()

            End If

            Return obj

        End Function

    End Class
End Namespace
