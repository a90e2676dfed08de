' Lists a class's subjects, a school year's classes and a class's students, moves students and
' their lesson summaries from one class to another, creates qualification records from
' enrollments, and merges duplicate qualification records. FazMudanca is the only method that
' fills the dadosDE and dadosPARA fields, and the two private pass methods read those fields, so
' they must run after it and in its order: summaries first, then enrollment lines. Both passes
' match a source row to a destination row by subject plus option group and take the first
' destination match. CriaHabilitacoesDisciplinas hands each student's work to
' HabilitacoesServiceNew and MatriculaService, while Unificacao merges records through direct
' saves and deletes.
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports RecorrenteService.DALDTOs

Namespace Services
Public Class AuxilioService

    ''' <summary>
    ''' Source class's rows from DaDTDisciplinas, one per subject, option group, turno offer and
    ''' active or missing teacher. FazMudanca sets it, and both pass methods read it. It keeps the
    ''' last call's data until the next FazMudanca.
    ''' </summary>
    Private dadosDE As DataTable
    ''' <summary>
    ''' Destination class's rows, in the same shape as dadosDE and with the same lifetime. The pass
    ''' methods search it for the counterpart of each source row.
    ''' </summary>
    Private dadosPARA As DataTable

    ''' <summary>
    ''' Returns one row per curriculum matrix offered to the class, with the matrix key as ID and
    ''' the subject's full name. DISTINCT removes repeats when several offers point at the same
    ''' matrix.
    ''' </summary>
    Public Function DaListaDisciplinasDaTurma(ByVal idTurma As Integer) As DataTable

        Return DB.Select("DISTINCT " & MatrizCurricular.Columns.Pk_MatrizCurricular & " AS ID", _
                         Disciplina.Columns.NomeExtenso & " AS Disciplina") _
                .From(MatrizCurricular.Schema) _
                .InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn) _
                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
                .ExecuteDataSet().Tables(0)

    End Function

    ''' <summary>
    ''' Builds a Key/Value table of the classes of one school year, with the class key as Key and
    ''' the display text as Value.
    ''' </summary>
    Public Function DaTurmaParaAuxilioMT(ByVal anoLectivo As Integer) As DataTable
        Dim lTurmas As TurmaCollection

        lTurmas = New TurmaCollection().Where(Turma.Columns.AnoLectivo, anoLectivo).Load()

        Dim tAux As New DataTable

        tAux.Columns.Add("Key", GetType(Integer))
        tAux.Columns.Add("Value", GetType(String))

        tAux.AcceptChanges()

        Dim anoExtenso As String

        For Each oTurma As Turma In lTurmas

            anoExtenso = ""

            ' Only Fk_Ano values 14, 15 and 16 get a prefix; any other year leaves the text as the
            ' bare designation. For example, year 15 with designation "B" gives "11º B".
            Select Case oTurma.Fk_Ano
                Case 14
                    anoExtenso = "10º "
                Case 15
                    anoExtenso = "11º "
                Case 16
                    anoExtenso = "12º "
            End Select

            tAux.Rows.Add(oTurma.Pk_Turma, anoExtenso & oTurma.Designacao)

        Next

        Return tAux

    End Function

    ''' <summary>
    ''' Returns one row per enrollment that has a line in any of the class's turno offers, paired
    ''' with the student's name.
    ''' </summary>
    Public Function DaListaAlunos(ByVal idTurma As Integer) As DataTable
        Dim tAux As New DataTable

        tAux.Columns.Add("IDMatricula", GetType(Integer))
        tAux.Columns.Add("Nome", GetType(String))

        tAux.AcceptChanges()

        Dim dadosCriteria As List(Of Integer)

        ' DISTINCT over enrollment key and student keeps one row per enrollment, even when the
        ' enrollment has lines in several of the class's offers.
        Dim DtMatriculasTurma As DataTable = DB.Select("DISTINCT " & InovarRecorrenteDAL.DAL.Matricula.Columns.Pk_Matricula, _
                                    InovarRecorrenteDAL.DAL.Matricula.Columns.Fk_Aluno) _
                     .From(InovarRecorrenteDAL.DAL.Matricula.Schema) _
                     .InnerJoin(InovarRecorrenteDAL.DAL.LinhaMatricula.Fk_MatriculaColumn, InovarRecorrenteDAL.DAL.Matricula.Pk_MatriculaColumn) _
                     .InnerJoin(InovarRecorrenteDAL.DAL.OfertaTurno.Pk_OfertaTurnoColumn, InovarRecorrenteDAL.DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
                     .InnerJoin(InovarRecorrenteDAL.DAL.OfertaCurricular.Pk_OfertaCurricularColumn, InovarRecorrenteDAL.DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                     .Where(InovarRecorrenteDAL.DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
                     .ExecuteDataSet().Tables(0)


        ' The distinct student ids feed a single IN query against the identity data, so names are
        ' fetched in one round trip and not once per row.
        dadosCriteria = DtMatriculasTurma.Distinct(Of Integer)(InovarRecorrenteDAL.DAL.Matricula.Columns.Fk_Aluno)

        Dim lAlunos As List(Of InovarRecorrenteDAL.DALIDENT.IdentAluno) = InovarRecorrenteDAL.DALIDENT.DB.Select() _
                                               .From(InovarRecorrenteDAL.DALIDENT.IdentAluno.Schema) _
                                               .Where(InovarRecorrenteDAL.DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(dadosCriteria) _
                                               .ExecuteAsCollection(Of InovarRecorrenteDAL.DALIDENT.IdentAlunoCollection).GetList()

        Dim alu As Integer

        For Each daMatricula As DataRow In DtMatriculasTurma.Rows

            alu = CType(daMatricula(InovarRecorrenteDAL.DAL.Matricula.Columns.Fk_Aluno), Integer)

            ' Matches each enrollment to its already loaded student in memory by the identity key.
            Dim aluno As InovarRecorrenteDAL.DALIDENT.IdentAluno = lAlunos.Find(Function(x) x.Pk_IdentAluno = alu)

            tAux.Rows.Add(daMatricula(InovarRecorrenteDAL.DAL.Matricula.Columns.Pk_Matricula), aluno.Nome)

        Next

        tAux.AcceptChanges()

        Return tAux
    End Function

    ''' <summary>
    ''' Moves the chosen enrollments and the summaries of the chosen matrices from class idTurmaDe
    ''' to class idTurmaPara. Only lMatrizes limits the summary pass; the enrollment pass moves
    ''' every line of the listed enrollments whose offer belongs to the source class.
    ''' </summary>
    Public Sub FazMudanca(ByVal lMatriculas As List(Of Integer), _
                          ByVal idTurmaDe As Integer, _
                          ByVal idTurmaPara As Integer, _
                          ByVal lMatrizes As List(Of Integer), _
                          ByVal user As String)


        ' The log entry is saved before any data moves, so it exists even if a later step throws.
        Dim registoLog As New Log

        registoLog.Assuntos = "Mudança de Turma de:" & idTurmaDe & " para " & idTurmaPara
        registoLog.Data = Date.Now
        registoLog.Save(user)


        ' Both tables must be loaded before the pass methods run, because those methods read only
        ' the fields and never query the class structure themselves.
        dadosDE = DaDTDisciplinas(idTurmaDe)
        dadosPARA = DaDTDisciplinas(idTurmaPara)


        ' Summaries are moved while the enrollment lines still point at the source offers; the
        ' enrollment pass then uses the same two tables.
        PassaSumariosDeUmaTurmaParaOutra(idTurmaDe, idTurmaPara, lMatrizes)
        PassaMatriculasDeUmaTurmaParaOutra(lMatriculas)

    End Sub

    ''' <summary>
    ''' Copies each summary of a selected source offer into the matching destination offer and
    ''' deletes the original. Summaries with no destination counterpart, or with no teacher that
    ''' fits, stay in the source class.
    ''' </summary>
    Private Sub PassaSumariosDeUmaTurmaParaOutra(ByVal idTurmaDe As Integer, _
                                                 ByVal idTurmaPara As Integer, _
                                                 ByVal lMatrizes As List(Of Integer))
        ' All summaries of the source class are loaded once; later steps filter this list in
        ' memory by offer.
        Dim lSumarios As List(Of ProfessorSumario) = New ProfessorSumarioCollection() _
                                                             .Where(ProfessorSumario.Columns.Fk_Turma, idTurmaDe) _
                                                             .Load().GetList()

        Dim prevIdDisciplina, prevIdComponente, prevIdMatriz, prevIdOt, prevIdProfTurno As Integer
        Dim daMatrizes As DataRow()
        Dim lSumariosDe As List(Of ProfessorSumario)
        Dim sumNew As ProfessorSumario
        Dim criteria As IEnumerable(Of DataRow)

        For Each daMatriz As DataRow In dadosDE.Rows


            prevIdDisciplina = daMatriz(MatrizCurricular.Columns.Fk_Disciplina)
            prevIdComponente = daMatriz(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)
            prevIdOt = daMatriz(OfertaTurno.Columns.Pk_OfertaTurno)
            ' The teacher column comes from a left join, so offers without a teacher appear here
            ' as well.
            prevIdProfTurno = CType(daMatriz(ProfessorTurno.Columns.Fk_Professor), Integer)

            prevIdMatriz = daMatriz(MatrizCurricular.Columns.Pk_MatrizCurricular)


            ' Rows for matrices not chosen by the caller are skipped, so their summaries stay put.
            If lMatrizes.Contains(prevIdMatriz) = False Then
                Continue For
            End If

            'apanha matriz equivalente na outra turma
            daMatrizes = dadosPARA.Select(MatrizCurricular.Columns.Fk_Disciplina & " = " & prevIdDisciplina & _
                                 " AND " & MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " = " & prevIdComponente)

            ' No destination subject with the same subject and option group means nothing can be
            ' moved for this row.
            If daMatrizes.Length = 0 Then
                Continue For
            End If

            ' Only the first destination row is used for the target offer. When that offer has
            ' several active teachers, the table holds one row per teacher.
            Dim nextIdDisciplina As Integer = daMatrizes(0)(MatrizCurricular.Columns.Fk_Disciplina)
            Dim nextIdComponente As Integer = daMatrizes(0)(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)
            Dim nextIdOt As Integer = daMatrizes(0)(OfertaTurno.Columns.Pk_OfertaTurno)
            Dim nextIdProfTurno As Integer = daMatrizes(0)(ProfessorTurno.Columns.Fk_Professor)

            ' A destination offer with teacher 0 is skipped, so its summaries remain in the source
            ' class.
            If nextIdProfTurno = 0 Then
                Continue For
            End If

            ' FindAll returns a new list, so removing from lSumarios inside the loop does not
            ' disturb this iteration. A source offer with several teacher rows reaches here once
            ' per row, and the removal keeps summaries already moved from being copied again.
            lSumariosDe = lSumarios.FindAll(Function(x) x.Fk_OfertaTurno = prevIdOt)

            For Each sumDe As ProfessorSumario In lSumariosDe

                sumNew = New ProfessorSumario

                sumNew.DataGravacao = sumDe.DataGravacao
                sumNew.DataSumario = sumDe.DataSumario
                sumNew.DescricaoSumario = sumDe.DescricaoSumario
                sumNew.Fk_Disciplina = sumDe.Fk_Disciplina
                ' The module distribution link is reset to 0 and not copied, because it belonged
                ' to the source class.
                sumNew.Fk_DistribuicaoModulo = 0
                sumNew.Fk_OfertaTurno = nextIdOt
                sumNew.Fk_TempoLectivo = sumDe.Fk_TempoLectivo
                sumNew.Fk_Turma = idTurmaPara
                sumNew.HoraFim = sumDe.HoraFim
                sumNew.HoraInicio = sumDe.HoraInicio
                sumNew.NumeroSumario = sumDe.NumeroSumario
                sumNew.SumarioAulasConjuntas = sumDe.SumarioAulasConjuntas

                ' When both sides have the same teacher, that teacher is kept. Otherwise the
                ' summary keeps its source teacher only if some destination row for this subject
                ' lists that teacher. For example, source teacher 7 with destination rows for
                ' teachers 9 and 7 keeps 7. With only teacher 9, the summary is skipped and
                ' neither saved nor deleted.
                If prevIdProfTurno = nextIdProfTurno Then
                    sumNew.Fk_Professor = nextIdProfTurno
                Else

                    ' Try reads the teacher column with 0 as the fallback. The offer saved stays
                    ' the one from the first match, even when the teacher is found on another row.
                    criteria = daMatrizes.Where(Function(x) (x.Try(Of Integer)(ProfessorTurno.Columns.Fk_Professor, 0) = prevIdProfTurno))

                    If criteria.Count = 0 Then
                        Continue For
                    End If

                    sumNew.Fk_Professor = prevIdProfTurno

                End If

                ' The copy is saved before the original is deleted, so a failed save leaves the
                ' source summary in place.
                sumNew.Save()

                'apaga sumario antigo
                ProfessorSumario.Delete(sumDe.Pk_ProfessorSumario)
                lSumarios.Remove(sumDe)

            Next

        Next

    End Sub


    ''' <summary>
    ''' Repoints the enrollment lines of each given enrollment from source offers to the matching
    ''' destination offers, one batch save per enrollment.
    ''' </summary>
    Private Sub PassaMatriculasDeUmaTurmaParaOutra(ByVal lMatriculas As List(Of Integer))
        ' Lines of all the enrollments are fetched in one IN query and then split per enrollment
        ' in memory.
        Dim lLms As List(Of LinhaMatricula) = DB.Select() _
                             .From(LinhaMatricula.Schema) _
                             .Where(LinhaMatricula.Columns.Fk_Matricula).In(lMatriculas) _
                             .ExecuteAsCollection(Of LinhaMatriculaCollection).GetList()

        Dim prevIdDisc As Integer
        Dim prevIdComp As Integer
        Dim prevIdOt As Integer


        For Each idMatricula As Integer In lMatriculas

            ' Copying the loop variable into a local gives the lambda below its own value for this
            ' iteration.
            Dim otm As Integer = idMatricula

            Dim nextIdOt As Integer
            Dim lms As List(Of LinhaMatricula) = lLms.FindAll(Function(x) x.Fk_Matricula = otm)

            Dim coll As New LinhaMatriculaCollection

            Dim daOferta As DataRow()

            For Each lm As LinhaMatricula In lms

                ' The line's current offer is looked up in the source table. Lines on offers of
                ' other classes find no row and are left unchanged.
                daOferta = dadosDE.Select(OfertaTurno.Columns.Pk_OfertaTurno & " = " & lm.Fk_OfertaTurno)

                If daOferta.Length = 0 Then
                    Continue For
                End If

                prevIdDisc = daOferta(0)(MatrizCurricular.Columns.Fk_Disciplina)
                prevIdComp = daOferta(0)(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)

                ' Subject and option group of the source row select the destination counterpart,
                ' and the first match's offer becomes the new offer.
                daOferta = dadosPARA.Select(MatrizCurricular.Columns.Fk_Disciplina & " = " & prevIdDisc & _
                                 " AND " & MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " = " & prevIdComp)

                If daOferta.Length = 0 Then
                    Continue For
                End If

                nextIdOt = daOferta(0)(OfertaTurno.Columns.Pk_OfertaTurno)

                lm.Fk_OfertaTurno = nextIdOt

                ' Only lines that were repointed enter the collection, so BatchSave writes no
                ' untouched lines; an enrollment with none saves an empty batch.
                coll.Add(lm)

            Next

            'ira passar a linha de matricula para a oferta turno (nova oferta da outra turma)
            coll.BatchSave()

        Next

    End Sub

    ''' <summary>
    ''' Loads, for one class, each subject, option group, turno offer, teacher and matrix. Through
    ''' the left join, a teacher row is kept only when it is active or when the offer has no teacher
    ''' row at all.
    ''' </summary>
    Private Function DaDTDisciplinas(ByVal idTurma As Integer) As DataTable
        Dim tDa As DataTable

        tDa = DB.Select("DISTINCT " & MatrizCurricular.Columns.Fk_Disciplina, _
                        MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, _
                        OfertaTurno.Columns.Pk_OfertaTurno, _
                        ProfessorTurno.Columns.Fk_Professor, _
                        MatrizCurricular.Columns.Pk_MatrizCurricular) _
           .From(MatrizCurricular.Schema) _
           .InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn) _
           .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
           .LeftOuterJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
           .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
           .AndExpression(ProfessorTurno.Columns.Activo).IsNotEqualTo(0) _
           .Or(ProfessorTurno.Columns.Pk_ProfessorTurno).IsNull() _
           .CloseExpression() _
           .ExecuteDataSet().Tables(0)

        ' Both pass methods cast these columns straight to Integer, so the table goes through
        ' UnNullify before it is returned.
        tDa.UnNullify()

        Return tDa
    End Function


    ''' <summary>
    ''' For every enrollment line of the school year, creates the student's qualification record for
    ''' the official course whose internal code matches the enrolled course, unless one already
    ''' exists. It then fills the record from the lines of that enrollment.
    ''' </summary>
    Public Sub CriaHabilitacoesDisciplinas(ByVal anoLectivo As Integer, _
                                           ByVal user As String)
        Dim tAux As DataTable

        ' There is no DISTINCT here, so an enrollment appears once per line. The duplicates are
        ' absorbed by the lHs check below.
        tAux = DB.Select(Matricula.Columns.Pk_Matricula, _
                        Matricula.Columns.Fk_Aluno, _
                        Curso.Columns.CodigoInterno) _
           .From(Matricula.Schema) _
           .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
           .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
           .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
           .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
           .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
           .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
           .Where(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo) _
           .ExecuteDataSet().Tables(0)

        ' Existing qualification records of every student in the year are loaded once for the
        ' in-memory existence check.
        Dim lHs As List(Of HabilitacoesRecorrente) = DB.Select() _
                                    .From(HabilitacoesRecorrente.Schema) _
                                    .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).In(tAux.Distinct(Matricula.Columns.Fk_Aluno)) _
                                    .ExecuteAsCollection(Of HabilitacoesRecorrenteCollection).GetList()


        For Each daAluno As DataRow In tAux.Rows

            Dim idAl As Integer = CType(daAluno(Matricula.Columns.Fk_Aluno), Integer)

            Dim IdMat As Integer = CType(daAluno(Matricula.Columns.Pk_Matricula), Integer)
            Dim codInterno As Integer = CType(daAluno(Curso.Columns.CodigoInterno), Integer)
            ' The enrolled course is mapped to the course with the same internal code whose
            ' CursoOficial is not 0, and records are kept against that official course.
            ' ExecuteSingle yields a single course, so its key is read directly.
            Dim idCurso As Integer = DB.Select().From(Curso.Schema) _
                                          .Where(Curso.Columns.CodigoInterno).IsEqualTo(codInterno) _
                                          .And(Curso.Columns.CursoOficial).IsNotEqualTo(0) _
                                          .ExecuteSingle(Of Curso)().Pk_Curso

            Dim h As HabilitacoesRecorrente = lHs.Find(Function(x) x.Fk_Aluno = idAl And x.Fk_Curso = idCurso)

            ' A student who already holds a record for this official course is skipped. This also
            ' covers the repeated rows of the same enrollment once hNew has been added to lHs.
            If h IsNot Nothing Then
                Continue For
            End If

            ' Reads every line of this enrollment with its subject, option group, training
            ' component, offer, status, final grade and class year.
            Dim tDisciplinas As DataTable = DB.Select(Curso.Columns.CodigoInterno, _
                                                      MatrizCurricular.Columns.Fk_Disciplina, _
                                                      MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, _
                                                      MatrizCurricular.Columns.Fk_ComponenteFormacao, _
                                                      LinhaMatricula.Columns.Pk_LinhaMatricula, _
                                                      OfertaTurno.Columns.Pk_OfertaTurno, _
                                                      LinhaMatricula.Columns.Fk_SituacaoMatricula, _
                                                      LinhaMatricula.Columns.ClassificacaoFinal, _
                                                      Turma.Columns.Fk_Ano) _
                                             .From(LinhaMatricula.Schema) _
                                             .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                             .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                             .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                             .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                                             .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                                             .Where(LinhaMatricula.Columns.Fk_Matricula).IsEqualTo(daAluno(Matricula.Columns.Pk_Matricula)) _
                                             .ExecuteDataSet().Tables(0)

            Dim cursoCodigo As Integer = CType(tDisciplinas.Rows(0)(Curso.Columns.CodigoInterno), Integer)
            ' The class year of the first line is passed to ActualizaHabilitacoes. A row exists
            ' because the enrollment came from a join on its lines.
            Dim codAno As Integer = CType(tDisciplinas.Rows(0)(Turma.Columns.Fk_Ano), Integer)

            Dim hServ As New HabilitacoesServiceNew()

            ' Creates the course curriculum in the student's qualification record before the
            ' subject data is applied.
            hServ.CriaCurriculoNasHabilitacoes(idCurso, idAl)

            Dim ld As New List(Of DTODisciplinasMatriculaNew)

            Dim fkd As Integer
            Dim fkgod As Integer
            Dim daId As Integer
            Dim fkot As Integer
            Dim fkestado As Integer
            Dim notaf As Integer
            Dim fkcf As Integer

            For Each daDisciplina As DataRow In tDisciplinas.Rows


                fkd = CType(daDisciplina(MatrizCurricular.Columns.Fk_Disciplina), Integer)
                fkgod = CType(daDisciplina(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar), Integer)
                daId = CType(daDisciplina(LinhaMatricula.Columns.Pk_LinhaMatricula), Integer)
                fkot = CType(daDisciplina(OfertaTurno.Columns.Pk_OfertaTurno), Integer)
                fkestado = CType(daDisciplina(LinhaMatricula.Columns.Fk_SituacaoMatricula), Integer)
                notaf = CType(daDisciplina(LinhaMatricula.Columns.ClassificacaoFinal), Integer)
                fkcf = CType(daDisciplina(MatrizCurricular.Columns.Fk_ComponenteFormacao), Integer)

                ' Each line becomes a DTO with its own ids, status and final grade, plus a fixed
                ' date of 1 January 1900, an empty text and 0 for the remaining fields.
                ld.Add(New DTODisciplinasMatriculaNew(fkd, fkgod, daId, fkot, fkestado, New Date(1900, 1, 1), notaf, "", 0, fkcf))

            Next

            ' The record is looked up by student and official course after CriaCurriculoNasHabilitacoes
            ' has run, so a record saved by that call is found here.
            Dim hNew As HabilitacoesRecorrente = DB.Select().From(HabilitacoesRecorrente.Schema) _
                                                   .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAl) _
                                                   .And(HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(idCurso) _
                                                   .ExecuteSingle(Of HabilitacoesRecorrente)()
            ' Adding the new record makes later rows for the same student and course hit the check
            ' at the top and skip.
            lHs.Add(hNew)

            Dim matServ As New MatriculaService

            ' Writes the collected subject data for the enrollment into the new record under the
            ' class year found above.
            matServ.ActualizaHabilitacoes(idAl, hNew.Pk_HabilitacoesRecorrente, ld, codAno, user)

        Next

    End Sub

    ''' <summary>
    ''' Merges qualification records. For each student enrolled in classes 38, 39 or 40 who has a
    ''' course-20 record, that record is kept. Every other course-3 record of the student is folded
    ''' into it and then deleted.
    ''' </summary>
    Public Sub Unificacao()


        Dim tAux As DataTable = DB.Select("DISTINCT " & Matricula.Columns.Fk_Aluno) _
                                            .From(Matricula.Schema) _
                                            .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                                            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                            .Where(OfertaCurricular.Columns.Fk_Turma).In(38, 39, 40) _
                .ExecuteDataSet().Tables(0)

        ' All course-20 records are loaded, along with their subjects and modules, so the kept
        ' side can be searched in memory.
        Dim lHabRec As List(Of HabilitacoesRecorrente) = New HabilitacoesRecorrenteCollection() _
                                                                 .Where(HabilitacoesRecorrente.Columns.Fk_Curso, 20) _
                                                                 .Load().GetList()


        Dim ids As IEnumerable(Of Integer) = lHabRec.Distinct(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente)

        Dim lDisc As List(Of HabilitacoesRecorrenteDisciplina) = DB.Select() _
                                   .From(HabilitacoesRecorrenteDisciplina.Schema) _
                                   .Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).In(ids) _
                                   .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection).GetList()

        ' ToList yields a list that RemoveRange can shrink below, while the chunks are taken off
        ' its front.
        Dim idsd As List(Of Integer) = lDisc.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas).ToList 'IMPORTANTE!

        Dim lDModful As New List(Of HabilitacoesRecorrenteDisciplinasModulo)

        ' The module query is split into IN lists of at most 1000 ids. For example, 2500 ids give
        ' tot = 3 and batches of 1000, 1000 and 500, with the list empty after the last one.
        If idsd.Count > 1000 Then

            Dim tot As Double = Math.Ceiling(idsd.Count / 1000)
            Dim act As Double = 1

            Dim qtf As Integer
            Dim lAux As List(Of Integer)

            While (act <= tot)

                qtf = 1000
                If idsd.Count < 1000 Then
                    qtf = idsd.Count
                End If

                lAux = New List(Of Integer)

                lAux.AddRange(idsd.Take(qtf))
                idsd.RemoveRange(0, qtf)

                lDModful.AddRange(DB.Select() _
                                  .From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
                                  .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(lAux) _
                                  .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection) _
                                  .GetList())
                act += 1
            End While

        Else

            lDModful = DB.Select() _
                       .From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
                       .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(idsd) _
                       .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection) _
                       .GetList()

        End If

        Dim lHabRecN As HabilitacoesRecorrenteCollection
        Dim lDiscN As List(Of HabilitacoesRecorrenteDisciplina)
        Dim lDModN As List(Of HabilitacoesRecorrenteDisciplinasModulo)

        For Each rowAluno As DataRow In tAux.Rows

            Dim oida = CType(rowAluno(Matricula.Columns.Fk_Aluno), Integer)
            ' Only the first course-20 record of the student is kept. Students without one are
            ' skipped and nothing of theirs is touched.
            Dim oHb = lHabRec.FindAll(Function(x) x.Fk_Aluno = oida).FirstOrDefault()

            If oHb Is Nothing Then
                Continue For
            End If

            lDiscN = lDisc.FindAll(Function(x) x.Fk_HabilitacoesRecorrente = oHb.Pk_HabilitacoesRecorrente)

            Dim idsdn As IEnumerable(Of Integer) = lDiscN.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)

            ' These are the kept record's modules, taken from the preloaded list and filtered to
            ' this record's subjects.
            lDModN = lDModful.FindAll(Function(x) idsdn.Contains(x.Fk_HabilitacoesRecorrenteDisciplinas))

            ' Every other record of the student with course 3 is merged; records for other courses
            ' are left alone.
            lHabRecN = DB.Select() _
                       .From(HabilitacoesRecorrente.Schema) _
                       .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(oida) _
                       .And(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente).IsNotEqualTo(oHb.Pk_HabilitacoesRecorrente) _
                       .And(HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(3) _
                       .ExecuteAsCollection(Of HabilitacoesRecorrenteCollection)()


            For Each oHrN As HabilitacoesRecorrente In lHabRecN

                Dim lDiscnN As HabilitacoesRecorrenteDisciplinaCollection = New HabilitacoesRecorrenteDisciplinaCollection() _
                                                                                .Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, oHrN.Pk_HabilitacoesRecorrente) _
                                                                                .Load()

                Dim fkdd As Integer
                Dim fkgodd As Integer
                Dim fkcd As Integer
                Dim oDiscN2 As HabilitacoesRecorrenteDisciplina
                Dim lDIsnN2mod As HabilitacoesRecorrenteDisciplinasModuloCollection
                Dim lmods As List(Of Double)

                For Each dn As HabilitacoesRecorrenteDisciplina In lDiscnN

                    fkdd = dn.Fk_Disciplina
                    fkgodd = dn.Fk_GrupoOpcaoDisciplina
                    fkcd = dn.Fk_Componente

                    ' The source subject's modules are read fresh from the database for each
                    ' subject, not from the preloaded list.
                    lDIsnN2mod = DB.Select() _
                                 .From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
                                 .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).IsEqualTo(dn.Pk_HabilitacoesRecorrenteDisciplinas) _
                                 .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection)

                    ' A subject matches on discipline, option group and component together.
                    ' Subjects created in this pass are not added to lDiscN, so a later record is
                    ' matched only against the subjects loaded at the start.
                    oDiscN2 = lDiscN.Find(Function(x) x.Fk_Disciplina = fkdd And x.Fk_GrupoOpcaoDisciplina = fkgodd And x.Fk_Componente = fkcd)

                    If oDiscN2 Is Nothing Then

                        ' Distinct grades with the single 0 entry removed show whether any module
                        ' has a real grade. For example, grades 0, 0 and 12 leave one value, so
                        ' the subject is carried over.
                        lmods = lDIsnN2mod.Distinct(Of Double)(HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota).ToList
                        lmods.Remove(0)

                        ' A subject with no final grade and no nonzero module grade is not copied;
                        ' its modules are only deleted.
                        If dn.ClassificacaoFinal <> 0 Or lmods.Count > 0 Then

                            Dim ndisc As New HabilitacoesRecorrenteDisciplina
                            ndisc.Fk_Componente = dn.Fk_Componente
                            ndisc.Fk_Disciplina = dn.Fk_Disciplina
                            ndisc.Fk_GrupoOpcaoDisciplina = dn.Fk_GrupoOpcaoDisciplina
                            ndisc.Fk_HabilitacoesRecorrente = oHb.Pk_HabilitacoesRecorrente
                            ndisc.NomeDisciplina = dn.NomeDisciplina
                            ndisc.ClassificacaoFinal = dn.ClassificacaoFinal
                            ndisc.Save()

                            For Each ms As HabilitacoesRecorrenteDisciplinasModulo In lDIsnN2mod

                                Dim nmd As New HabilitacoesRecorrenteDisciplinasModulo
                                nmd.DataNota = ms.DataNota
                                ' The new module is tied to the subject just saved, so ndisc.Save
                                ' must run first to give it a key.
                                nmd.Fk_HabilitacoesRecorrenteDisciplinas = ndisc.Pk_HabilitacoesRecorrenteDisciplinas
                                nmd.Fk_Modulo = ms.Fk_Modulo
                                nmd.Fk_Situacao = ms.Fk_Situacao
                                nmd.Nota = ms.Nota
                                nmd.NotaEquivalencia = ms.NotaEquivalencia
                                nmd.ProvaRecuperacao = ms.ProvaRecuperacao
                                nmd.Save()

                                HabilitacoesRecorrenteDisciplinasModulo.Delete(ms.Pk_HabilitacoesRecorrenteDisciplinasModulos)

                            Next

                        Else

                            For Each ms As HabilitacoesRecorrenteDisciplinasModulo In lDIsnN2mod
                                HabilitacoesRecorrenteDisciplinasModulo.Delete(ms.Pk_HabilitacoesRecorrenteDisciplinasModulos)
                            Next

                        End If


                    Else

                        ' This reads from lDModful, which also gains the modules copied in below,
                        ' so later source records see them.
                        Dim lMndN As List(Of HabilitacoesRecorrenteDisciplinasModulo) = lDModful.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = oDiscN2.Pk_HabilitacoesRecorrenteDisciplinas)
                        Dim ohmN As HabilitacoesRecorrenteDisciplinasModulo

                        ' When both subjects have the module, the higher grade wins and a tie
                        ' keeps the kept record's grade. Source modules are deleted in every case;
                        ' those with no counterpart in the kept record are first copied into it.
                        For Each ms As HabilitacoesRecorrenteDisciplinasModulo In lDIsnN2mod

                            ohmN = lMndN.Find(Function(x) x.Fk_Modulo = ms.Fk_Modulo)

                            If ohmN IsNot Nothing Then
                                ' Only grade, date, equivalence grade and status move to the kept
                                ' module when the source grade is higher; ProvaRecuperacao stays
                                ' as it was.
                                If ms.Nota > ohmN.Nota Then

                                    ohmN.Nota = ms.Nota
                                    ohmN.DataNota = ms.DataNota
                                    ohmN.NotaEquivalencia = ms.NotaEquivalencia
                                    ohmN.Fk_Situacao = ms.Fk_Situacao
                                    ohmN.Save()

                                End If

                            Else

                                Dim nmd As New HabilitacoesRecorrenteDisciplinasModulo
                                nmd.DataNota = ms.DataNota
                                nmd.Fk_HabilitacoesRecorrenteDisciplinas = oDiscN2.Pk_HabilitacoesRecorrenteDisciplinas
                                nmd.Fk_Modulo = ms.Fk_Modulo
                                nmd.Fk_Situacao = ms.Fk_Situacao
                                nmd.Nota = ms.Nota
                                nmd.NotaEquivalencia = ms.NotaEquivalencia
                                nmd.ProvaRecuperacao = ms.ProvaRecuperacao
                                nmd.Save()
                                lDModful.Add(nmd)

                            End If

                            HabilitacoesRecorrenteDisciplinasModulo.Delete(ms.Pk_HabilitacoesRecorrenteDisciplinasModulos)

                        Next

                        ' The kept subject's final grade becomes the higher of the two.
                        If dn.ClassificacaoFinal > oDiscN2.ClassificacaoFinal Then
                            oDiscN2.ClassificacaoFinal = dn.ClassificacaoFinal
                            oDiscN2.Save()
                        End If

                    End If

                    ' The source subject is deleted in every branch, after its modules have been
                    ' moved or deleted.
                    HabilitacoesRecorrenteDisciplina.Delete(dn.Pk_HabilitacoesRecorrenteDisciplinas)

                Next

                ' The source record goes last, once all its subjects have been handled.
                HabilitacoesRecorrente.Delete(oHrN.Pk_HabilitacoesRecorrente)

            Next

        Next

    End Sub

End Class
End Namespace
