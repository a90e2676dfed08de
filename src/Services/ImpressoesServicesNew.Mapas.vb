' Builds two report tables for printing, both with fixed string columns filled from queries made
' with the DB.Select query builder. ImprimirMapa34 finds one oral recovery exam from the epoch,
' subject, module and subject-group suffix. It then lists each admitted student with process
' number, name, class plus situation text, and the exam's oral room. ImprimirMapa008 lists the
' subjects and year-prefixed class names of one enrolment. Both methods return the empty,
' column-shaped table when nothing matches, so callers always get the same schema.
Imports System.Data.SqlClient
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Modelos

Namespace Services
Partial Public Class ImpressoesServicesNew

    ''' <summary>
    ''' Returns rows with Numero, Nome, Turma and Sala; Turma holds "designation##situation
    ''' description", or "--##--" when no enrolment in the year matches.
    ''' </summary>
    Public Function ImprimirMapa34(ByVal pkEpoca As Integer, ByVal nomeDisciplina As String, ByVal modulo As String, ByVal sala As String, ByVal anolectivo As Integer, ByVal periodo As Integer) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("Numero", GetType(String))
        dt.Columns.Add("Nome", GetType(String))
        dt.Columns.Add("Turma", GetType(String))
        dt.Columns.Add("Sala", GetType(String))
        dt.AcceptChanges()

        Dim grupodisciplinar = 0

        ' The suffix tests run in order, so a later matching suffix overwrites the group; with no
        ' suffix the group stays 0 and only exams with group 0 match. Example: "Matemática (Esp.
        ' 12)" becomes "Matemática" with group 43.
        If nomeDisciplina.Contains(" (Geral 10/11)") Then
            nomeDisciplina = nomeDisciplina.Replace(" (Geral 10/11)", "")
            grupodisciplinar = 21
        End If
        If nomeDisciplina.Contains(" (Esp. 10/11)") Then
            nomeDisciplina = nomeDisciplina.Replace(" (Esp. 10/11)", "")
            grupodisciplinar = 24
        End If
        If nomeDisciplina.Contains(" (Esp. 12)") Then
            nomeDisciplina = nomeDisciplina.Replace(" (Esp. 12)", "")
            grupodisciplinar = 43
        End If

        ' Loads the subject by its full name after trimming, so the stripped name must equal
        ' NomeExtenso exactly.
        Dim discip As New Disciplina(Disciplina.Columns.NomeExtenso, Trim(nomeDisciplina))

        ' Only the first exam that requires an oral and matches all filters is used; modulo is
        ' compared as a whole string against IDsModulos.
        Dim exame = DB.Select().From(ExameRecuperacao.Schema).Where(ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(pkEpoca).And(ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(discip.Pk_Disciplina).And(ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo).And(ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(grupodisciplinar).And(ExameRecuperacao.Columns.SujeitoExameOral).IsNotEqualTo(0).ExecuteAsCollection(Of ExameRecuperacaoCollection)().FirstOrDefault()

        If exame Is Nothing OrElse exame.Pk_ExameRecuperacao = Nothing Then
            Return dt
        End If
        Dim inscricoes = DB.Select().From(InscricaoExame.Schema).Where(InscricaoExame.Columns.Fk_ExameRecuperacao).IsEqualTo(exame.Pk_ExameRecuperacao).And(InscricaoExame.Columns.AdmitidoExameOral).IsNotEqualTo(0).ExecuteAsCollection(Of InscricaoExameCollection)()

        ' Distinct student ids of admitted registrations, used both for the identity lookup and
        ' the In filter below.
        Dim idsquery = inscricoes.Distinct(InscricaoExame.Columns.Fk_Aluno)

        ' No admitted students means no identities to fetch and no ids for the In filter.
        If idsquery.Count() = 0 Then Return dt

        Dim danomes = UtilService.DaIdentAlunos(idsquery.ToList())

        ' Situation descriptions are loaded once so the loop can resolve ids without extra
        ' queries.
        Dim sitmat = (New SituacaoMatriculaCollection).Load().GetList()
        ' Buscar os alunos admitidos oral
        Dim alunos = DB.Select(String.Concat("DISTINCT ", Matricula.Columns.Fk_Aluno, " Fk_Aluno"), LinhaMatricula.Columns.Fk_SituacaoMatricula, String.Concat(Turma.Columns.Designacao, " Designacao"), Turma.Columns.Fk_Ano).From(Matricula.Schema).InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).Where(Turma.Columns.AnoLectivo).IsEqualTo(anolectivo).And(LinhaMatricula.Columns.Fk_SituacaoMatricula).NotIn(2, 3, 5).And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(discip.Pk_Disciplina).And(Matricula.Columns.Fk_Aluno).In(idsquery).ExecuteDataSet().Tables(0)

        ' Every identity except key 0 yields one row, even when no enrolment row is found for that
        ' student.
        For Each alunoadm In danomes.Where(Function(a) a.Key <> 0)
            'Encontrar turma
            Dim drs = alunos.Select(String.Concat("Fk_Aluno = ", alunoadm.Key))
            Dim turmaTexto = "--##--"
            If drs.Count() > 0 Then

                ' The class year feeds the module-situation lookup; a missing value becomes 0.
                Dim fkano = drs.First().Try(Of Integer)(Turma.Columns.Fk_Ano, 0)
                ' Testar se no periodo em exame tinha módulos

                Dim idSituacaoModulo = SituacaoModuloService.GetSitacao(alunoadm.Key, discip.Pk_Disciplina, grupodisciplinar, fkano, periodo)
                ' A zero result falls back to the enrolment line's situation; otherwise the
                ' returned module situation id supplies the description. Example: designation "B"
                ' gives "B##" followed by that description.
                If idSituacaoModulo = 0 Then
                    Dim fksituacao = drs(0).Try(Of Integer)(LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)
                    turmaTexto = String.Concat(drs(0).Try(Of String)("Designacao", ""), "##", sitmat.Find(Function(x) x.Pk_SituacaoMatricula = fksituacao).Descricao)
                Else
                    turmaTexto = String.Concat(drs(0).Try(Of String)("Designacao", ""), "##", sitmat.Find(Function(x) x.Pk_SituacaoMatricula = idSituacaoModulo).Descricao)
                End If
            End If

            ' The oral-exam room comes from the single exam, so every row shares it.
            dt.Rows.Add(alunoadm.Value.NumeroProcesso, alunoadm.Value.Nome, turmaTexto, exame.SalaExOral)

        Next

        dt.AcceptChanges()

        Return dt
    End Function


    ''' <summary>
    ''' Returns one Disciplinas/Turma row per enrolment line of this enrolment whose situation is 6
    ''' or 7.
    ''' </summary>
    Public Function ImprimirMapa008(ByVal idMatricula As Integer) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("Disciplinas", GetType(String))
        dt.Columns.Add("Turma", GetType(String))
        dt.AcceptChanges()

        ' Joins the enrolment through its lines, shift offers and curricular offers to reach the
        ' class and the subject.
        Dim dsturma = DB.Select(Turma.Fk_AnoColumn.QualifiedName, Turma.DesignacaoColumn.QualifiedName, Disciplina.NomeExtensoColumn.QualifiedName).From(Matricula.Schema).InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).Where(Matricula.Columns.Pk_Matricula).IsEqualTo(idMatricula).And(LinhaMatricula.Columns.Fk_SituacaoMatricula).In(6, 7).ExecuteDataSet()

        For Each drow As DataRow In dsturma.Tables(0).Rows

            Dim fkano = CInt(drow(Turma.Columns.Fk_Ano))
            Dim designacao = CStr(drow(Turma.Columns.Designacao))
            Dim disci = CStr(drow(Disciplina.Columns.NomeExtenso))
            Dim ano = ""

            ' Only years 14, 15 and 16 get a prefix; any other year leaves the class designation
            ' alone. Example: year 15 with designation "B" gives "11º B".
            Select Case fkano

                Case 14
                    ano = "10º "
                Case 15
                    ano = "11º "
                Case 16
                    ano = "12º "

            End Select

            dt.Rows.Add(disci, String.Concat(ano, designacao))

        Next

        Return dt
    End Function


End Class
End Namespace
