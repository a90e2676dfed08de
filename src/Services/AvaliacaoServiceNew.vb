' Reads and writes module grades for the students on one offering shift, pairing each
' enrolment-line grade with the grade stored on the student's recurrent habilitation.
' DaModulosAvaliarNaTurmaDisciplina lists the modules that apply to a class.
' DaRegistoParaAvaliacao builds one DTO per qualifying enrolment line for a chosen module and
' saves any missing enrolment-module row along the way. GuardaAvaliacoes takes those DTOs back and
' writes grades to both records. It then recomputes the final classification of each habilitation
' discipline whose modules are all graded.
Imports SubSonic
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL


Namespace Services

    Public Class AvaliacaoServiceNew

        ''' <summary>
        ''' Reaches the curriculum entry through OfertaTurno, then OfertaCurricular, then
        ''' MatrizCurricular; the class only decides which year argument or arguments are passed.
        ''' </summary>
        Public Function DaModulosAvaliarNaTurmaDisciplina(idTurma As Integer, idOTurno As Integer) As IList(Of Integer)
            Dim tservice As New TurmaService
            Dim turma As New Turma(idTurma)
            Dim oturno As New OfertaTurno(idOTurno)
            Dim ocur As New OfertaCurricular(oturno.Fk_OfertaCurricular)
            Dim mcur As New MatrizCurricular(ocur.Fk_MatrizCurricular)
            ' When GlobalX is set, the lists for year arguments 14, 15 and 16 are concatenated
            ' without removing duplicates; otherwise only the class's own Fk_Ano is used.
            If turma.GlobalX Then
                Dim result = tservice.DaListaModulosParaAnoMatricula(mcur.Fk_Disciplina, mcur.Fk_GrupoOpcaoDisciplinar, mcur.Fk_Curso, 14)
                result.AddRange(tservice.DaListaModulosParaAnoMatricula(mcur.Fk_Disciplina, mcur.Fk_GrupoOpcaoDisciplinar, mcur.Fk_Curso, 15))
                result.AddRange(tservice.DaListaModulosParaAnoMatricula(mcur.Fk_Disciplina, mcur.Fk_GrupoOpcaoDisciplinar, mcur.Fk_Curso, 16))
                Return result
            Else
                Return tservice.DaListaModulosParaAnoMatricula(mcur.Fk_Disciplina, mcur.Fk_GrupoOpcaoDisciplinar, mcur.Fk_Curso, turma.Fk_Ano)
            End If
        End Function

        ''' <summary>
        ''' Only enrolment lines whose student has a habilitation module row for this module,
        ''' discipline and option group produce a DTO; all other lines are skipped.
        ''' </summary>
        Public Function DaRegistoParaAvaliacao(ByVal idOfertaTurno As Integer, ByVal nModulo As Integer) As List(Of DALDTOs.DTOAvaliacaoNew)
            Dim listreturn As New List(Of DALDTOs.DTOAvaliacaoNew)
            ''matriculas na ot
            Dim matrs As List(Of LinhaMatricula) = (New LinhaMatriculaCollection).Where(LinhaMatricula.Columns.Fk_OfertaTurno, idOfertaTurno).Load().GetList().FindAll(Function(x) {6, 7}.Contains(x.Fk_SituacaoMatricula))
            'matriculas/nota nos modulos
            Dim modsXmats As List(Of LinhaMatriculaModulo) = DB.Select.From(LinhaMatriculaModulo.Schema).Where(LinhaMatriculaModulo.Columns.Fk_LinhaMatricula).In(matrs.Select(Function(x) x.Pk_LinhaMatricula).Distinct).And(LinhaMatriculaModulo.Columns.Fk_Modulo).IsEqualTo(nModulo).ExecuteAsCollection(Of LinhaMatriculaModuloCollection).GetList

            ' Resolves the discipline and option group behind the shift, which then narrow the
            ' habilitation query.
            Dim dtMatriz As DataTable = DB.Select(MatrizCurricular.Columns.Pk_MatrizCurricular, MatrizCurricular.Columns.Fk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar).From(OfertaTurno.Schema).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).Where(OfertaTurno.Columns.Pk_OfertaTurno).IsEqualTo(idOfertaTurno).ExecuteDataSet.Tables(0)
            ' Returns Nothing rather than an empty list here, so callers must test for it.
            If dtMatriz.Rows.Count = 0 Then Return Nothing

            Dim idDisciplina As Integer = CInt(dtMatriz.Rows(0)(MatrizCurricular.Columns.Fk_Disciplina))
            Dim idGrupo As Integer = dtMatriz.Rows(0).Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
            Dim idMatriz As Integer = CInt(dtMatriz.Rows(0)(MatrizCurricular.Columns.Pk_MatrizCurricular))

            ''matriculas do aluno
            Dim idmats As IEnumerable(Of Integer) = matrs.Distinct(LinhaMatricula.Columns.Fk_Matricula)
            Dim mts As List(Of Matricula) = DB.Select.From(Matricula.Schema).Where(Matricula.Columns.Pk_Matricula).In(idmats).ExecuteAsCollection(Of MatriculaCollection).GetList
            Dim idalus As IEnumerable(Of Integer) = mts.Distinct(Matricula.Columns.Fk_Aluno)
            ' Fetches habilitation module rows for all the shift's students in one query, so the
            ' loop can filter them in memory instead of querying per line.
            Dim drsH As DataTable = DB.Select(HabilitacoesRecorrente.Columns.Fk_Aluno, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, HabilitacoesRecorrenteDisciplinasModulo.Columns.Pk_HabilitacoesRecorrenteDisciplinasModulos, HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea).From(HabilitacoesRecorrente.Schema).InnerJoin(HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn).InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo).IsEqualTo(nModulo).And(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina).IsEqualTo(idDisciplina).And(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina).IsEqualTo(idGrupo).And(HabilitacoesRecorrente.Columns.Fk_Aluno).In(idalus).ExecuteDataSet.Tables(0)

            Dim allunos As List(Of DALIDENT.IdentAluno) = DALIDENT.DB.Select.From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(idalus).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection).GetList
            'idmatricula/data/nota
            For Each ml As LinhaMatricula In matrs
                Dim mt As Matricula = mts.Find(Function(x) x.Pk_Matricula = ml.Fk_Matricula)
                Dim idAluno As Integer = mt.Fk_Aluno
                ' Filters the cached rows by student; if a student has several matching rows, only
                ' the first one is used below.
                Dim drs = drsH.Select(HabilitacoesRecorrente.Columns.Fk_Aluno & " = " & idAluno)
                If drs.Length = 0 Then Continue For

                Dim alu As DALIDENT.IdentAluno = allunos.Find(Function(x) x.Pk_IdentAluno = idAluno)

                Dim modxmat As LinhaMatriculaModulo = modsXmats.Find(Function(x) x.Fk_LinhaMatricula = ml.Pk_LinhaMatricula)
                ' A line with no row for this module gets one saved with grade 0, so every DTO
                ' carries a real LinhaMatriculaModulo key that GuardaAvaliacoes can reload.
                If modxmat Is Nothing Then
                    modxmat = New LinhaMatriculaModulo With {.Fk_LinhaMatricula = ml.Pk_LinhaMatricula, .Nota = 0, .Fk_Modulo = nModulo}
                    modxmat.Save()
                End If


                Dim pkhabdiscmodule As Integer = CInt(drs(0)(HabilitacoesRecorrenteDisciplinasModulo.Columns.Pk_HabilitacoesRecorrenteDisciplinasModulos))
                Dim idhabdisc As Integer = CInt(drs(0)(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas))
                Dim notahab As Integer = drs(0).Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0)
                ' A missing or non-date DataNota becomes 1 Jan 1900, the same value that
                ' GuardaAvaliacoes treats as having no date.
                Dim dtnota As DateTime = If(Not IsDate(drs(0)(HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota)), New DateTime(1900, 1, 1), CDate(drs(0)(HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota)))
                Dim alinea As Integer = drs(0).Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea, 0)

                listreturn.Add(New DALDTOs.DTOAvaliacaoNew(pkhabdiscmodule, idAluno, alu.Nome, alu.NumeroProcesso, mt.NumeroOrdemTurma, modxmat.Nota, modxmat.Data, idhabdisc, alinea, modxmat.Pk_LinhaMatriculaModulo, notahab, dtnota))

            Next
            Return listreturn

        End Function

        ''' <summary>
        ''' Saves each DTO to two records, then recalculates the final classification of every
        ''' habilitation discipline the DTOs touch.
        ''' </summary>
        Public Sub GuardaAvaliacoes(lista As List(Of DALDTOs.DTOAvaliacaoNew), utilizador As String)
            ' Gathers the distinct habilitation-discipline keys up front, so the recalculation
            ' step knows which disciplines to recheck.
            Dim pklist As IEnumerable(Of Integer) = lista.Distinct("Fk_HabDisciplina")

            Dim modulosHab As New HabilitacoesRecorrenteDisciplinasModuloCollection
            Dim cmod As New LinhaMatriculaModuloCollection
            For Each item As DALDTOs.DTOAvaliacaoNew In lista
                Dim hab As New HabilitacoesRecorrenteDisciplinasModulo(item.Pk_HabilitacaoModulo)
                ' The habilitation grade only ever rises, and only to 10 or above: with 12 stored,
                ' a new 11 keeps 12 and a new 14 replaces it. The date is copied only when it is
                ' not the 1900 placeholder.
                If item.Nota > 9 And item.Nota > hab.Nota Then
                    hab.Nota = item.Nota
                    If Not item.DataNota = New Date(1900, 1, 1) Then hab.DataNota = item.DataNota
                End If
                ' The alinea is copied regardless of the grade, so it can change even when the
                ' stored grade is kept.
                If Not item.Fk_Alinea = hab.Fk_Alinea Then hab.Fk_Alinea = item.Fk_Alinea
                modulosHab.Add(hab)

                ' The enrolment-line module takes the DTO grade and date as they are, including
                ' grades below 10 and the 1900 placeholder.
                Dim linSubMat As New LinhaMatriculaModulo(item.Fk_LinhaMatriculaModulo)
                linSubMat.Data = item.DataNota
                linSubMat.Nota = item.Nota
                cmod.Add(linSubMat)
            Next

            ' Both collections are saved before the recalculation query runs, so that query reads
            ' the grades just written.
            modulosHab.BatchSave(utilizador)
            cmod.BatchSave(utilizador)
            cmod.BatchSave()

            'fazer update da classificação final
            Dim hmods As List(Of HabilitacoesRecorrenteDisciplinasModulo) = DB.Select.From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(pklist).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList
            Dim hdisc As New HabilitacoesRecorrenteDisciplinaCollection
            For Each disc As Integer In pklist
                Dim lmhs As List(Of HabilitacoesRecorrenteDisciplinasModulo) = hmods.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = disc)
                ' A final classification is set only when no module grade is 0. The mean is
                ' rounded half away from zero: grades 12 and 13 average 12.5, which rounds to 13.
                Dim countcomp As Integer = lmhs.FindAll(Function(x) Not x.Nota = 0).Count
                If lmhs.Count = countcomp Then
                    Dim soma As Double = lmhs.Sum(Function(x) x.Nota)
                    Dim calfinal As Double = Math.Round(soma / lmhs.Count, 0, MidpointRounding.AwayFromZero)
                    ' Each discipline row is loaded by its key, and only ClassificacaoFinal is
                    ' changed before the single batch save.
                    Dim habDisciplina As New HabilitacoesRecorrenteDisciplina(disc)
                    habDisciplina.ClassificacaoFinal = calfinal
                    hdisc.Add(habDisciplina)
                End If
            Next
            hdisc.BatchSave(utilizador)
        End Sub
    End Class
End Namespace
