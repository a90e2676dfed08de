' Reads and writes student enrolments (Matricula) and their per-subject enrolment lines
' (LinhaMatricula), shapes them into DTOs for the enrolment screens, and keeps the student's
' habilitações record, with its disciplines and modules, in step with what is enrolled. Most
' readers join Matricula, LinhaMatricula, OfertaTurno, OfertaCurricular and MatrizCurricular or
' Turma in one query, then fetch student identities from the separate DALIDENT database with an IN
' list and match them in memory. CriaMatriculaNaTurma is the main write path: it saves the
' enrolment and its lines, attaches a guardian, and calls ActualizaOuCriaDisciplinaHabilitacoes,
' which creates module rows and hands off to GeraSituacoesMatricula to stamp the situation on the
' modules of the class year. The class keeps no state between calls, and each method saves records
' one by one as it goes, so work saved before a failure stays in the database.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.DALIDENT
Imports RecorrenteService.DALDTOs
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports InovarRecorrenteDAL.DALHelpersNEW
Imports SubSonic
Imports DB = InovarRecorrenteDAL.DAL.DB

Namespace Services
''' <summary>
''' Every method works directly on the SubSonic active records and query builder, and a key of 0 is
''' used throughout to mean "none" for guardians, courses, enrolment lines and habilitações.
''' </summary>
Public Class MatriculaService

#Region "LeitoresDeDados"

    'Cria lista DTO de matriculas da turma (para usar no menu de matricula)
    Public Function DaMatriculasDaTurma(ByVal turma As DTOTurmaNew) As List(Of DTOMatriculaNew)
        ' Builds one DTO per enrolment of the turma, carrying the student's name, age and process
        ' number, the guardian and the subject list. Where the student's habilitação for the
        ' official course already holds a subject, that subject's grade is taken from the
        ' habilitação. Two bulk queries and two IN lookups pull all the data up front, and
        ' everything after that is matched in memory, so the number of queries does not grow with
        ' the size of the turma.
        Dim uts As New UtilService
        Dim idTurma As Integer = turma.PK_Turma
        ' idCurso is the official course that shares the turma's CodigoInterno. When no such
        ' course exists it stays 0, and the habilitações query below then matches only records
        ' whose Fk_Curso is 0.
        Dim idCurso As Integer = 0
        Dim cursoService As New CursoServiceNew
        Dim oCurso As Curso = cursoService.DaCursoOficial(turma.CodigoInterno)
        If oCurso IsNot Nothing Then idCurso = oCurso.Pk_Curso

        ' Returns one row per enrolment line of every enrolment in the turma, so an enrolment with
        ' five subjects contributes five rows. The enrolment's own columns repeat on each of those
        ' rows, which is why the header fields are later read from the first row only.
        Dim dt As DataTable = DB.Select(Matricula.Columns.Pk_Matricula, _
                                Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma, _
                                Matricula.Columns.EncarregadoEducacao, _
                                Matricula.Columns.Presencial, _
                                Disciplina.Columns.Pk_Disciplina, Disciplina.Columns.NomeExtenso, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, MatrizCurricular.Columns.Fk_ComponenteFormacao, MatrizCurricular.OrdemColumn.QualifiedName, _
                                OfertaTurno.Columns.Pk_OfertaTurno, _
                                LinhaMatricula.Columns.Pk_LinhaMatricula, LinhaMatricula.Columns.ClassificacaoFinal, LinhaMatricula.Columns.Fk_SituacaoMatricula, LinhaMatricula.Columns.DataSituacao, _
                                OfertaCurricular.Columns.Fk_Turma, Matricula.Columns.DataMatricula, Matricula.Columns.DataInicioContrato) _
                        .From(Matricula.Schema) _
                        .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                        .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                        .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                        .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                        .Where(OfertaCurricular.Columns.Fk_Turma) _
                        .IsEqualTo(idTurma) _
                        .ExecuteDataSet().Tables(0)
        ' The cells are cast straight to Integer and String further down, so this call must run
        ' before any row is read.
        dt.UnNullify()

        Dim pkMatrics As List(Of Integer) = dt.Distinct(Matricula.Columns.Pk_Matricula)
        Dim pkLinhas As List(Of Integer) = dt.Distinct(LinhaMatricula.Columns.Pk_LinhaMatricula)
        ' Student and guardian keys are collected once, so each lookup below is a single IN query
        ' instead of one query per enrolment.
        Dim pkAlunos As List(Of Integer) = dt.Distinct(Matricula.Columns.Fk_Aluno)
        Dim pkEncEdus As List(Of Integer) = dt.Distinct(Matricula.Columns.EncarregadoEducacao)

        ' Students are stored in the DALIDENT database, reached through its own DB class. They
        ' cannot be joined into the query above, so they are matched to enrolments in memory
        ' instead.
        Dim listaDeAlunos As List(Of IdentAluno) = _
            InovarRecorrenteDAL.DALIDENT.DB.Select().From(IdentAluno.Schema).Where(IdentAluno.Columns.Pk_IdentAluno).In(pkAlunos).ExecuteAsCollection(Of IdentAlunoCollection).GetList
        ' Guardians live in the main database but are still fetched as one list, so each enrolment
        ' can find its guardian in memory.
        Dim listaEE As List(Of EncarregadoEducacao) = _
            DB.Select().From(EncarregadoEducacao.Schema).Where(EncarregadoEducacao.Columns.Pk_EncarregadoEducacao).In(pkEncEdus).ExecuteAsCollection(Of EncarregadoEducacaoCollection).GetList

        ' Loads the habilitações of this course for every student in the turma, joined down to
        ' modules, so each discipline appears once per module row. Its ClassificacaoFinal repeats
        ' on each of those rows, and only the first matching row is used for it later.
        Dim dtHabilitacao As DataTable = DB.Select(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente, _
                                HabilitacoesRecorrente.Columns.Fk_Aluno, _
                                HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas, _
                                HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, _
                                HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, _
                                HabilitacoesRecorrenteDisciplina.Columns.Fk_Componente, _
                                HabilitacoesRecorrenteDisciplina.Columns.ClassificacaoFinal, _
                                HabilitacoesRecorrenteDisciplinasModulo.Columns.Pk_HabilitacoesRecorrenteDisciplinasModulos, _
                                HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo) _
                        .From(HabilitacoesRecorrente.Schema) _
                        .InnerJoin(HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn) _
                        .InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn) _
                        .Where(HabilitacoesRecorrente.Columns.Fk_Curso) _
                        .IsEqualTo(idCurso) _
                        .And(HabilitacoesRecorrente.Columns.Fk_Aluno) _
                        .In(pkAlunos) _
                        .ExecuteDataSet().Tables(0)

        ' This must run before the habilitação rows are read, for the same reason as the enrolment
        ' table.
        dtHabilitacao.UnNullify()

        Dim listaAlunosMatric As New List(Of DTOMatriculaNew)
        ' Builds one DTO per distinct enrolment. DataTable.Select filters the rows in memory with
        ' a string expression made of the column name, " = " and the key.
        For Each pk As Integer In pkMatrics
            Dim linhas As DataRow() = dt.Select(Matricula.Columns.Pk_Matricula & " = " & pk)
            ' The keys come from dt itself, so each one finds at least one row here.
            If linhas.Length = 0 Then
                Continue For
            End If
            ' Enrolment-level values are the same on every row of the enrolment, so reading the
            ' first row is enough.
            Dim fkAluno As Integer = linhas(0)(Matricula.Columns.Fk_Aluno)
            Dim numOrdemTurma As Integer = linhas(0)(Matricula.Columns.NumeroOrdemTurma)
            Dim fkEncEdu As Integer = linhas(0)(Matricula.Columns.EncarregadoEducacao)
            Dim presencial As Boolean = linhas(0).Try(Of Boolean)(Matricula.Columns.Presencial, False)
            Dim idTurmaMat As Integer = linhas(0)(OfertaCurricular.Columns.Fk_Turma)
            ' A value that is not a date becomes 1 January 1900. That is the placeholder date this
            ' class uses for "no date" in every DTO it builds.
            Dim dataMatricula As Date = If(IsDate(linhas(0)(Matricula.Columns.DataMatricula)), linhas(0)(Matricula.Columns.DataMatricula), New Date(1900, 1, 1))
            Dim dataInicioContrato As Date = If(IsDate(linhas(0)(Matricula.Columns.DataInicioContrato)), linhas(0)(Matricula.Columns.DataInicioContrato), New Date(1900, 1, 1))

            Dim dadosAluno As IdentAluno = listaDeAlunos.Find(Function(x) x.Pk_IdentAluno = fkAluno)
            ' An enrolment whose student is not found in the identity database is left out of the
            ' result altogether.
            If dadosAluno Is Nothing Then
                Continue For
            End If

            ' A guardian key of 0, or one that matches no loaded record, gives an empty name and
            ' key 0 rather than an error.
            Dim ee As EncarregadoEducacao = listaEE.Find(Function(x) x.Pk_EncarregadoEducacao = fkEncEdu)
            Dim nomeEE As String = If(ee Is Nothing, "", ee.Nome)
            Dim pkEE As Integer = If(ee Is Nothing, 0, ee.Pk_EncarregadoEducacao)

            ' Age is computed against today's date, so the same stored data yields a different age
            ' once the student's birthday passes.
            Dim idade As Integer = uts.CalculaIdade(dadosAluno.Nascimento, Now.Date)
            ' These are this student's habilitação rows, used below to override each subject's
            ' grade.
            Dim linhasHabilitacao As DataRow() = dtHabilitacao.Select(HabilitacoesRecorrente.Columns.Fk_Aluno & " = " & fkAluno)
            Dim pkHabilitacao As Integer = 0
            If linhasHabilitacao.Length > 0 Then
                pkHabilitacao = linhasHabilitacao(0).Try(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente, 0)
            End If

            Dim listaDisciplinas As New List(Of DTODisciplinasMatriculaNew)
            For Each linha As DataRow In linhas
                ' Subject-level values differ from row to row, so they are read from each row
                ' rather than from the first.
                Dim pkDisc As Integer = linha(Disciplina.Columns.Pk_Disciplina)
                Dim nomeDisc As String = linha(Disciplina.Columns.NomeExtenso)
                Dim pkGrupo As Integer = linha(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)
                Dim ordem As Integer = linha(MatrizCurricular.Columns.Ordem)
                Dim pkOfTurno As Integer = linha(OfertaTurno.Columns.Pk_OfertaTurno)
                Dim pkLinha As Integer = linha(LinhaMatricula.Columns.Pk_LinhaMatricula)
                Dim classifFinal As Integer = linha(LinhaMatricula.Columns.ClassificacaoFinal)
                Dim situacao As Integer = linha(LinhaMatricula.Columns.Fk_SituacaoMatricula)
                ' Uses the same 1900 placeholder rule as the enrolment dates.
                Dim dataSit As Date = If(IsDate(linha(LinhaMatricula.Columns.DataSituacao)), linha(LinhaMatricula.Columns.DataSituacao), New Date(1900, 1, 1))
                Dim pkCompDisc As Integer = linha(MatrizCurricular.Columns.Fk_ComponenteFormacao)

                Dim linhasHabDisciplina As IEnumerable(Of DataRow) = linhasHabilitacao.Where(Function(x) x.Try(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, 0) = pkDisc And _
                                                                                                        x.Try(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, 0) = pkGrupo)
                ' When the student's habilitações already hold this discipline and option group,
                ' their ClassificacaoFinal replaces the one on the enrolment line. For example, a
                ' line holding 0 and a habilitação holding 14 shows 14 in the DTO.
                If linhasHabDisciplina.Count > 0 Then
                    classifFinal = linhasHabDisciplina(0).Item(HabilitacoesRecorrenteDisciplina.Columns.ClassificacaoFinal)
                End If
                ' The arguments are, in order: discipline, option group, enrolment line,
                ' OfertaTurno, situation, situation date, grade, name, order in the matrix and
                ' training component.
                listaDisciplinas.Add(New DTODisciplinasMatriculaNew(pkDisc, pkGrupo, pkLinha, pkOfTurno, situacao, dataSit, classifFinal, nomeDisc, ordem, pkCompDisc))
            Next

            ' The turma id stored in the DTO comes from the enrolment line's OfertaCurricular
            ' rather than from the turma argument.
            listaAlunosMatric.Add(New DTOMatriculaNew(pk, fkAluno, dadosAluno.Nome, numOrdemTurma, presencial, idade, dadosAluno.NumeroProcesso, nomeEE, pkEE, idTurmaMat, listaDisciplinas, dataMatricula, dataInicioContrato))
        Next
        ' A turma with no enrolments yields an empty list, not Nothing.
        Return listaAlunosMatric

    End Function

    'Apaga a matricula
    Public Sub ApagaMatricula(ByVal matric As DTOMatriculaNew, ByVal utilizador As String)
        ' Deletes the enrolment and its listed lines after writing an audit entry that names the
        ' user. The entry does not record which enrolment was removed.
        Dim oLog As New Log
        oLog.Assuntos = "Matricula Apagada"
        oLog.Descricao = "Matricula apagada por " & utilizador
        oLog.Save()
        ' The enrolment row goes first, then each enrolment line listed in the DTO. Lines present
        ' in the database but absent from ListaDisciplinasMatricula are not touched here.
        Matricula.Delete(matric.PK_Matricula)
        For Each disc As DTODisciplinasMatriculaNew In matric.ListaDisciplinasMatricula
            LinhaMatricula.Delete(disc.FK_LinhaMatricula)
        Next
    End Sub

    ''' <summary>
    ''' Ensures the enrolment has a guardian and returns its key. An existing non-zero guardian is
    ''' returned untouched. Otherwise the guardian is taken from another enrolment of the same
    ''' student in the same school year, then from an earlier school year, and failing both it is
    ''' built from the student's own data. In the first two cases the source guardian is copied into
    ''' a new record, so each enrolment ends up with its own guardian row that later edits change
    ''' independently.
    ''' </summary>
    Public Function TentaCriarEE(ByVal idMatricula As Integer, ByVal anoLetivo As Integer) As Integer
        Dim matric As New Matricula(idMatricula)
        Dim aluno As New IdentAluno(matric.Fk_Aluno)
        ' Returns before any query runs whenever a guardian is already set.
        If matric.EncarregadoEducacao <> 0 Then
            Return matric.EncarregadoEducacao
        End If
        'Verificar se aluno já tem EE
        Dim dtEE As DataTable = _
            SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, _
                  "SELECT DISTINCT " & Matricula.Columns.EncarregadoEducacao & " FROM M_Matricula JOIN M_LinhaMatricula ON pk_matricula = fk_matricula JOIN m_ofertaturno " & _
                  "ON fk_ofertaturno = pk_ofertaturno JOIN m_ofertacurricular ON fk_ofertacurricular = pk_ofertacurricular JOIN m_turma ON fk_turma = pk_turma WHERE FK_Aluno = " & _
                  matric.Fk_Aluno & " AND AnoLectivo = " & anoLetivo & " AND ISNULL(" & Matricula.Columns.EncarregadoEducacao & ", 0) <> 0")
        ' The same query for school years strictly before anoLetivo, consulted only when the
        ' current year yields no guardian.
        Dim dtEEAnosAnteriores As DataTable = _
            SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, _
                  "SELECT DISTINCT " & Matricula.Columns.EncarregadoEducacao & " FROM M_Matricula JOIN M_LinhaMatricula ON pk_matricula = fk_matricula JOIN m_ofertaturno " & _
                  "ON fk_ofertaturno = pk_ofertaturno JOIN m_ofertacurricular ON fk_ofertacurricular = pk_ofertacurricular JOIN m_turma ON fk_turma = pk_turma WHERE FK_Aluno = " & _
                  matric.Fk_Aluno & " AND AnoLectivo < " & anoLetivo & " AND ISNULL(" & Matricula.Columns.EncarregadoEducacao & ", 0) <> 0")
        Dim nome As String = ""
        ' With no ORDER BY the database decides which row comes first, so when the student has
        ' several distinct guardians any one of them may be copied.
        If dtEE.Rows.Count > 0 Then
            'tem EE. Carregar e associar à matricula
            Dim pk As Integer = dtEE.FirstCell(Of Integer)(0)
            ' Loads the source guardian and copies each of its fields into a fresh record, rather
            ' than pointing the enrolment at the same key.
            Dim ee As New EncarregadoEducacao(pk)
            Dim novoEE As New EncarregadoEducacao
            novoEE.Email = ee.Email
            novoEE.Fax = ee.Fax
            novoEE.Fk_CodigoPostal = ee.Fk_CodigoPostal
            novoEE.Fk_Concelho = ee.Fk_Concelho
            novoEE.Fk_Distrito = ee.Fk_Distrito
            novoEE.Fk_FormacaoProfissional = ee.Fk_FormacaoProfissional
            novoEE.Fk_Freguesia = ee.Fk_Freguesia
            novoEE.Fk_Nacionalidade = ee.Fk_Nacionalidade
            novoEE.Fk_Naturalidade = ee.Fk_Naturalidade
            novoEE.Fk_Profissao = ee.Fk_Profissao
            novoEE.Fk_SituacaoEmprego = ee.Fk_SituacaoEmprego
            novoEE.Nif = ee.Nif
            novoEE.Nome = ee.Nome
            novoEE.Residencia = ee.Residencia
            novoEE.Telefone = ee.Telefone
            novoEE.Telemovel = ee.Telemovel
            novoEE.Tipo = ee.Tipo
            ' Saving assigns the new key, which the enrolment reads two statements later.
            novoEE.Save()
            nome = novoEE.Nome
            ' The new record's key exists only after Save, so the enrolment is linked and saved
            ' afterwards.
            matric.EncarregadoEducacao = novoEE.Pk_EncarregadoEducacao
            matric.Save()
            Return novoEE.Pk_EncarregadoEducacao
        ElseIf dtEEAnosAnteriores.Rows.Count > 0 Then
            'tem EE. Carregar e associar à matricula
            Dim pk As Integer = dtEEAnosAnteriores.FirstCell(Of Integer)(0)
            ' Same copy as the branch above, sourced from an earlier school year.
            Dim ee As New EncarregadoEducacao(pk)
            Dim novoEE As New EncarregadoEducacao
            novoEE.Email = ee.Email
            novoEE.Fax = ee.Fax
            novoEE.Fk_CodigoPostal = ee.Fk_CodigoPostal
            novoEE.Fk_Concelho = ee.Fk_Concelho
            novoEE.Fk_Distrito = ee.Fk_Distrito
            novoEE.Fk_FormacaoProfissional = ee.Fk_FormacaoProfissional
            novoEE.Fk_Freguesia = ee.Fk_Freguesia
            novoEE.Fk_Nacionalidade = ee.Fk_Nacionalidade
            novoEE.Fk_Naturalidade = ee.Fk_Naturalidade
            novoEE.Fk_Profissao = ee.Fk_Profissao
            novoEE.Fk_SituacaoEmprego = ee.Fk_SituacaoEmprego
            novoEE.Nif = ee.Nif
            novoEE.Nome = ee.Nome
            novoEE.Residencia = ee.Residencia
            novoEE.Telefone = ee.Telefone
            novoEE.Telemovel = ee.Telemovel
            novoEE.Tipo = ee.Tipo
            novoEE.Save()
            nome = novoEE.Nome
            matric.EncarregadoEducacao = novoEE.Pk_EncarregadoEducacao
            matric.Save()
            Return novoEE.Pk_EncarregadoEducacao
        Else
            'não tem EE. Criar um novo com base nos dados do aluno
            Dim novoEE As New EncarregadoEducacao
            novoEE.Email = aluno.Email
            novoEE.Fax = aluno.Fax
            novoEE.Fk_CodigoPostal = aluno.Id_Codigo_Postal
            Dim uts As New UtilService
            ' The parish code is looked up from the student's parish id. Its first four characters
            ' give the municipality code and its first two the district code, so a six-character
            ' code "ABCDEF" yields "ABCD" and "AB". An empty code leaves municipality and district
            ' unset.
            Dim codFreguesia As String = uts.DaCodFreguesia(aluno.Id_Freguesia_Residencia)
            Dim cod As String
            Dim dist As String
            If codFreguesia <> "" Then
                cod = Mid(codFreguesia, 1, 4)
                dist = Mid(codFreguesia, 1, 2)
                novoEE.Fk_Concelho = uts.DaIDConcelho(cod)
                novoEE.Fk_Distrito = uts.DaIDDistrito(dist)
            End If

            ' Fields with no counterpart in the student record are set to 0 here.
            ' CriaMatriculaNaTurma fills the same fields with 13, 9998 and 8, and takes
            ' Naturalidade from Id_NaturalidadePais instead of Id_Naturalidade.
            novoEE.Fk_FormacaoProfissional = 0
            novoEE.Fk_Freguesia = aluno.Id_Freguesia_Residencia
            novoEE.Fk_Nacionalidade = aluno.Id_Nacionalidade
            novoEE.Fk_Naturalidade = aluno.Id_Naturalidade
            novoEE.Fk_Profissao = 0
            novoEE.Fk_SituacaoEmprego = 0
            novoEE.Nif = aluno.NFiscal
            novoEE.Nome = aluno.Nome
            novoEE.Residencia = aluno.Residencia
            novoEE.Telefone = aluno.TELEFONE1
            novoEE.Telemovel = aluno.Telemovel
            ' Tipo is fixed at 9 whenever the guardian is built from the student's data, in this
            ' method and in CriaMatriculaNaTurma.
            novoEE.Tipo = 9
            novoEE.Save()
            nome = novoEE.Nome
            matric.EncarregadoEducacao = novoEE.Pk_EncarregadoEducacao
            matric.Save()
            Return novoEE.Pk_EncarregadoEducacao
        End If


    End Function

    ''' <summary>
    ''' When matricula is Nothing, creates an enrolment for the student in the turma; otherwise
    ''' applies the submitted subject list to the existing enrolment DTO. Either way it returns the
    ''' resulting DTO. Only subjects in situation 6 or 7 produce enrolment lines and habilitação
    ''' disciplines. In the update path, a subject that is already enrolled and now marked 0 has its
    ''' line deleted and logged. Every subject that gets or keeps a line also has its habilitação
    ''' discipline and module situations created or refreshed through
    ''' ActualizaOuCriaDisciplinaHabilitacoes.
    ''' </summary>
    Public Function CriaMatriculaNaTurma(ByVal turma As DTOTurmaNew, ByVal pkAluno As Integer, ByVal disciplinas As List(Of DTODisciplinasMatriculaNew), ByVal matricula As DTOMatriculaNew, ByVal nomeUtilizador As String) As DTOMatriculaNew
        Dim uts As New UtilService
        'Verificar se aluno tem currículo de habilitações
        Dim habsAluno As HabilitacoesRecorrenteCollection = New HabilitacoesRecorrenteCollection() _
                                                .Where(HabilitacoesRecorrente.Columns.Fk_Aluno, pkAluno) _
                                                .Load()
        Dim idCurso As Integer = 0
        ' A first enrolment creates the habilitações curriculum for the official course that
        ' shares the turma course's CodigoInterno, seeded only with subjects in situation 6 or 7.
        If habsAluno.Count = 0 Then
            'Como é que aqui não há currículo é a primeira matrícula do aluno e primeira vez que entramos no ecrã
            Dim curs As New Curso(turma.FK_Curso)
            ' FirstOrDefault takes the first official course with that code, and its key is read
            ' at once on the next statement.
            Dim oCurso As Curso = DB.Select().From(Curso.Schema) _
                                    .Where(Curso.Columns.CodigoInterno).IsEqualTo(curs.CodigoInterno) _
                                    .And(Curso.Columns.CursoOficial).IsNotEqualTo(0) _
                                    .ExecuteAsCollection(Of CursoCollection)().FirstOrDefault
            idCurso = oCurso.Pk_Curso
            ' The curriculum is seeded with the same 6-or-7 filter the line loop applies below, so
            ' curriculum and lines start with the same subjects.
            Dim hr As HabilitacoesServiceNew = New HabilitacoesServiceNew
            hr.CriaCurriculoNasHabilitacoesComListaDisciplinas(oCurso.Pk_Curso, pkAluno, disciplinas.FindAll(Function(x) x.FK_Situacao.IsIn(6, 7)))
        Else
            ' With existing habilitações the turma's own course id is used. This value later
            ' selects the DistribuicaoCurricular rows when modules are created.
            idCurso = turma.FK_Curso
        End If
        ' Loaded only after the curriculum may have been created above, so any disciplines just
        ' created are included. The create branch below takes the habilitação key from the first
        ' entry of this list.
        Dim editHabDisciplina As List(Of HabilitacoesRecorrenteDisciplina) = DB.Select().From(HabilitacoesRecorrenteDisciplina.Schema) _
                                            .InnerJoin(HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn) _
                                            .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(pkAluno) _
                                            .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection)().GetList

        ' The student record supplies the process number, the guardian fallback data and the
        ' fields of the returned DTO.
        Dim aluno As New IdentAluno(pkAluno)
        'Criar Matrícula caso esta seja nula a lista
        If matricula Is Nothing Then
            ' A new enrolment starts with guardian 0, no contract or cooperation dates, presence
            ' on, export on and the active flag off. NumeroOrdemTurma is seeded from the student's
            ' process number until OrdenaAlfabeticamente or GuardaOrdemNaTurma replaces it.
            Dim matric As New Matricula
            matric.Fk_Aluno = pkAluno
            matric.NumeroOrdemTurma = aluno.NumeroProcesso
            matric.EncarregadoEducacao = 0
            matric.Observacoes = ""
            matric.AutorizaSairLivre = False
            matric.AutorizaSairAlmoco = False
            matric.AutorizaSairTempo = False
            matric.TrabalhadorEstudante = False
            matric.UsaTransporte = False
            matric.Fk_ContratoME = 0
            matric.Zona = 0
            matric.TemComputador = False
            matric.TemInternet = False
            matric.HorasApoio = 0
            matric.AbandonouApoio = False
            matric.ActividadeOrientacao = False
            matric.HorasActividade = 0
            matric.DataInicioContratoHasValue = False
            matric.EscalaoEIniciativas = ""
            matric.IDRegime_Patrocinio = 0
            matric.EscolaEnsinoRegular_Patrocinio = ""
            matric.Grau_Patrocinio = ""
            matric.Capitacao_Desenvolvimento = 0
            matric.Encaminhamento_Cooperacao = ""
            matric.Inicio_CooperacaoHasValue = False
            matric.Validade_CooperacaoHasValue = False
            matric.Despacho50_2005 = 0
            matric.EscalaoAbonoFamilia = 0
            matric.MatriculaActiva = False
            matric.AlunoComNEE = False
            ' DataMatricula defaults to today; GuardaDatasMatricula and GuardaAnulacaoMatricula
            ' can change it later.
            matric.DataMatricula = Now.Date
            matric.Presencial = True
            matric.ExportarAlunoMISI = True
            ' Saved before the subject loop, because each new enrolment line needs the generated
            ' Pk_Matricula.
            matric.Save()
            For Each disc As DTODisciplinasMatriculaNew In disciplinas
                'Só as situações 6 e 7 passam linha e são colocadas nas habilitações
                If disc.FK_Situacao.IsIn(6, 7) Then
                    Dim pkDisciplina As Integer = disc.PK_Disciplina
                    Dim pkGrupo As Integer = disc.FK_GrupoOpcaoDisciplinar
                    ' Finds the existing habilitação discipline for the same discipline and option
                    ' group. It is Nothing when the subject is new to the student's record.
                    Dim hDisc As HabilitacoesRecorrenteDisciplina = editHabDisciplina.Find(Function(x) x.Fk_Disciplina = pkDisciplina And x.Fk_GrupoOpcaoDisciplina = pkGrupo)
                    ' The turno is reloaded by key, and its key is written back into the DTO
                    ' below.
                    Dim offerta As New OfertaTurno(disc.FK_OfertaTurno)
                    'Criar LinhaMatricula
                    Dim linhaMat As New LinhaMatricula
                    linhaMat.Fk_Matricula = matric.Pk_Matricula
                    linhaMat.Fk_OfertaTurno = disc.FK_OfertaTurno
                    linhaMat.Fk_SituacaoMatricula = disc.FK_Situacao
                    ' New lines start without a situation date. RefreshDataSit, PassaAMT or
                    ' GuardaSituacoesMatricula set it later.
                    linhaMat.DataSituacaoHasValue = False
                    linhaMat.ClassificacaoFinal = disc.ClassificacaoFinal
                    linhaMat.Save()
                    ' The new line's key is written back into the caller's DTO, so the list
                    ' returned at the end points at saved lines.
                    disc.FK_LinhaMatricula = linhaMat.Pk_LinhaMatricula
                    'Criar Disciplina nas habilitações caso não exista
                    disc.FK_OfertaTurno = offerta.Pk_OfertaTurno
                    ' The grade is truncated to Integer for the habilitação, and turma.FK_Ano
                    ' decides which three modules receive the situation.
                    ActualizaOuCriaDisciplinaHabilitacoes(hDisc, editHabDisciplina(0).Fk_HabilitacoesRecorrente, pkDisciplina, pkGrupo, disc.FK_Componente, CInt(disc.ClassificacaoFinal), disc.NomeDisciplina, disc.FK_Situacao, turma.FK_Ano, idCurso)
                End If
            Next
            ' Same guardian resolution as TentaCriarEE, run after the new lines exist. The new
            ' enrolment therefore appears in the join, but its guardian is still 0, so the ISNULL
            ' filter keeps it out of the result.
            Dim dtEE As DataTable = _
                SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, _
                      "SELECT DISTINCT " & InovarRecorrenteDAL.DAL.Matricula.Columns.EncarregadoEducacao & " FROM M_Matricula JOIN M_LinhaMatricula ON pk_matricula = fk_matricula JOIN m_ofertaturno " & _
                      "ON fk_ofertaturno = pk_ofertaturno JOIN m_ofertacurricular ON fk_ofertacurricular = pk_ofertacurricular JOIN m_turma ON fk_turma = pk_turma WHERE FK_Aluno = " & _
                      aluno.Pk_IdentAluno & " AND AnoLectivo = " & turma.AnoLetivo & " AND ISNULL(" & InovarRecorrenteDAL.DAL.Matricula.Columns.EncarregadoEducacao & ", 0) <> 0")
            ' Fallback query over earlier school years, used only when the current year finds no
            ' guardian.
            Dim dtEEAnosAnteriores As DataTable = _
                SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, _
                      "SELECT DISTINCT " & InovarRecorrenteDAL.DAL.Matricula.Columns.EncarregadoEducacao & " FROM M_Matricula JOIN M_LinhaMatricula ON pk_matricula = fk_matricula JOIN m_ofertaturno " & _
                      "ON fk_ofertaturno = pk_ofertaturno JOIN m_ofertacurricular ON fk_ofertacurricular = pk_ofertacurricular JOIN m_turma ON fk_turma = pk_turma WHERE FK_Aluno = " & _
                      aluno.Pk_IdentAluno & " AND AnoLectivo < " & turma.AnoLetivo & " AND ISNULL(" & InovarRecorrenteDAL.DAL.Matricula.Columns.EncarregadoEducacao & ", 0) <> 0")
            Dim nome As String = ""
            ' When a guardian is found, the new enrolment receives a copy of it, never the shared
            ' key.
            If dtEE.Rows.Count > 0 Then
                'tem EE. Carregar e associar à matricula
                Dim pk As Integer = dtEE.FirstCell(Of Integer)(0)
                Dim ee As New EncarregadoEducacao(pk)
                Dim novoEE As New EncarregadoEducacao
                novoEE.Email = ee.Email
                novoEE.Fax = ee.Fax
                novoEE.Fk_CodigoPostal = ee.Fk_CodigoPostal
                novoEE.Fk_Concelho = ee.Fk_Concelho
                novoEE.Fk_Distrito = ee.Fk_Distrito
                novoEE.Fk_FormacaoProfissional = ee.Fk_FormacaoProfissional
                novoEE.Fk_Freguesia = ee.Fk_Freguesia
                novoEE.Fk_Nacionalidade = ee.Fk_Nacionalidade
                novoEE.Fk_Naturalidade = ee.Fk_Naturalidade
                novoEE.Fk_Profissao = ee.Fk_Profissao
                novoEE.Fk_SituacaoEmprego = ee.Fk_SituacaoEmprego
                novoEE.Nif = ee.Nif
                novoEE.Nome = ee.Nome
                novoEE.Residencia = ee.Residencia
                novoEE.Telefone = ee.Telefone
                novoEE.Telemovel = ee.Telemovel
                novoEE.Tipo = ee.Tipo
                novoEE.Save()
                nome = novoEE.Nome
                matric.EncarregadoEducacao = novoEE.Pk_EncarregadoEducacao
                matric.Save()
            ElseIf dtEEAnosAnteriores.Rows.Count > 0 Then
                'tem EE. Carregar e associar à matricula
                Dim pk As Integer = dtEEAnosAnteriores.FirstCell(Of Integer)(0)
                Dim ee As New EncarregadoEducacao(pk)
                Dim novoEE As New EncarregadoEducacao
                novoEE.Email = ee.Email
                novoEE.Fax = ee.Fax
                novoEE.Fk_CodigoPostal = ee.Fk_CodigoPostal
                novoEE.Fk_Concelho = ee.Fk_Concelho
                novoEE.Fk_Distrito = ee.Fk_Distrito
                novoEE.Fk_FormacaoProfissional = ee.Fk_FormacaoProfissional
                novoEE.Fk_Freguesia = ee.Fk_Freguesia
                novoEE.Fk_Nacionalidade = ee.Fk_Nacionalidade
                novoEE.Fk_Naturalidade = ee.Fk_Naturalidade
                novoEE.Fk_Profissao = ee.Fk_Profissao
                novoEE.Fk_SituacaoEmprego = ee.Fk_SituacaoEmprego
                novoEE.Nif = ee.Nif
                novoEE.Nome = ee.Nome
                novoEE.Residencia = ee.Residencia
                novoEE.Telefone = ee.Telefone
                novoEE.Telemovel = ee.Telemovel
                novoEE.Tipo = ee.Tipo
                novoEE.Save()
                nome = novoEE.Nome
                matric.EncarregadoEducacao = novoEE.Pk_EncarregadoEducacao
                matric.Save()
            Else
                'não tem EE. Criar um novo com base nos dados do aluno
                Dim novoEE As New EncarregadoEducacao
                novoEE.Email = aluno.Email
                novoEE.Fax = aluno.Fax
                novoEE.Fk_CodigoPostal = aluno.Id_Codigo_Postal
                ' A separate UtilService instance serves these lookups; the outer one is used only
                ' for the age.
                Dim utsFreguesia As New UtilService
                Dim codFreguesia As String = utsFreguesia.DaCodFreguesia(aluno.Id_Freguesia_Residencia)
                Dim cod As String
                Dim dist As String
                If codFreguesia <> "" Then
                    cod = Mid(codFreguesia, 1, 4)
                    dist = Mid(codFreguesia, 1, 2)
                    novoEE.Fk_Concelho = utsFreguesia.DaIDConcelho(cod)
                    novoEE.Fk_Distrito = utsFreguesia.DaIDDistrito(dist)
                End If
                ' The student-based guardian built here uses the fixed codes 13, 9998 and 8 for
                ' education, profession and employment situation.
                novoEE.Fk_FormacaoProfissional = 13
                novoEE.Fk_Freguesia = aluno.Id_Freguesia_Residencia
                novoEE.Fk_Nacionalidade = aluno.Id_Nacionalidade
                novoEE.Fk_Naturalidade = aluno.Id_NaturalidadePais
                novoEE.Fk_Profissao = 9998
                novoEE.Fk_SituacaoEmprego = 8
                novoEE.Nif = aluno.NFiscal
                novoEE.Nome = aluno.Nome
                novoEE.Residencia = aluno.Residencia
                novoEE.Telefone = aluno.TELEFONE1
                novoEE.Telemovel = aluno.Telemovel
                novoEE.Tipo = 9
                novoEE.Save()
                nome = novoEE.Nome
                matric.EncarregadoEducacao = novoEE.Pk_EncarregadoEducacao
                matric.Save()
            End If
            ' The returned DTO carries the caller's whole subject list, including subjects outside
            ' situations 6 and 7 that got no line, together with the new guardian's name and key.
            Dim matrDTOPrint As DTOMatriculaNew = New DTOMatriculaNew(matric.Pk_Matricula, matric.Fk_Aluno, aluno.Nome, matric.NumeroOrdemTurma, matric.Presencial, _
                                                           uts.CalculaIdade(aluno.Nascimento, Now.Date), aluno.NumeroProcesso, nome, matric.EncarregadoEducacao, _
                                                           turma.PK_Turma, disciplinas, matric.DataMatricula, matric.DataInicioContrato)
            Return matrDTOPrint
        Else
            'Guarda as disciplinas caso já exista
            For Each disc As DTODisciplinasMatriculaNew In disciplinas
                Dim pkOferta As Integer = disc.FK_OfertaTurno
                Dim pkDisc As Integer = disc.PK_Disciplina
                Dim pkGrupo As Integer = disc.FK_GrupoOpcaoDisciplinar
                ' Matching is by OfertaTurno key only, so a subject moved to a different turno is
                ' treated as a new subject here.
                Dim disMat As DTODisciplinasMatriculaNew = matricula.ListaDisciplinasMatricula.Find(Function(x) x.FK_OfertaTurno = pkOferta)
                Dim hDisc As HabilitacoesRecorrenteDisciplina = editHabDisciplina.Find(Function(x) x.Fk_Disciplina = pkDisc And x.Fk_GrupoOpcaoDisciplina = pkGrupo)
                ' A subject not yet enrolled and in situation 6 or 7 gets a new line, and is
                ' appended to the caller's DTO.
                If disMat Is Nothing AndAlso disc.FK_Situacao.IsIn(6, 7) Then
                    Dim offer As New OfertaTurno(disc.FK_OfertaTurno)
                    Dim linhaMat As New LinhaMatricula
                    linhaMat.Fk_Matricula = matricula.PK_Matricula
                    linhaMat.Fk_OfertaTurno = disc.FK_OfertaTurno
                    linhaMat.Fk_SituacaoMatricula = disc.FK_Situacao
                    linhaMat.DataSituacaoHasValue = False
                    linhaMat.ClassificacaoFinal = disc.ClassificacaoFinal
                    linhaMat.Save()
                    ' The new line key is written into the submitted DTO before it is added, so
                    ' the returned enrolment refers to the saved line.
                    disc.FK_LinhaMatricula = linhaMat.Pk_LinhaMatricula
                    matricula.ListaDisciplinasMatricula.Add(disc)
                    ' The habilitação key comes from the student's first habilitação discipline,
                    ' or else from the first habilitação record. When both are missing the line is
                    ' kept but the habilitações are left untouched.
                    Dim idHabilitacao As Integer = If(editHabDisciplina.Count > 0, editHabDisciplina.First.Fk_HabilitacoesRecorrente, 0)
                    If idHabilitacao = 0 AndAlso habsAluno.First Is Nothing = False Then idHabilitacao = habsAluno.First.Pk_HabilitacoesRecorrente
                    If idHabilitacao = 0 Then
                        Continue For
                    End If
                    ActualizaOuCriaDisciplinaHabilitacoes(hDisc, idHabilitacao, pkDisc, pkGrupo, disc.FK_Componente, CInt(disc.ClassificacaoFinal), disc.NomeDisciplina, disc.FK_Situacao, turma.FK_Ano, idCurso)
                Else
                    ' A subject already enrolled and still in situation 6 or 7 has its existing
                    ' line updated with the new situation and grade, and its situation date
                    ' cleared. The DTO entry is then swapped for the submitted one.
                    If disMat Is Nothing = False AndAlso disc.FK_Situacao.IsIn(6, 7) Then
                        ' The existing line is reloaded by the key held in the current DTO entry,
                        ' not in the submitted one.
                        Dim linhaMat As New LinhaMatricula(disMat.FK_LinhaMatricula)
                        linhaMat.Fk_SituacaoMatricula = disc.FK_Situacao
                        linhaMat.DataSituacaoHasValue = False
                        linhaMat.ClassificacaoFinal = disc.ClassificacaoFinal
                        linhaMat.Save()
                        ' The entry found is the first one holding that line key, normally disMat
                        ' itself. It is replaced by the submitted subject at the end of the list.
                        Dim discApagada As DTODisciplinasMatriculaNew = matricula.ListaDisciplinasMatricula.Find(Function(x) x.FK_LinhaMatricula = disMat.FK_LinhaMatricula)
                        matricula.ListaDisciplinasMatricula.Remove(discApagada)
                        matricula.ListaDisciplinasMatricula.Add(disc)
                        Dim idHabilitacao As Integer = If(editHabDisciplina.Count > 0, editHabDisciplina.First.Fk_HabilitacoesRecorrente, 0)
                        If idHabilitacao = 0 AndAlso (habsAluno.First Is Nothing = False) Then idHabilitacao = habsAluno.First.Pk_HabilitacoesRecorrente
                        If idHabilitacao = 0 Then
                            Continue For
                        End If
                        ActualizaOuCriaDisciplinaHabilitacoes(hDisc, idHabilitacao, pkDisc, pkGrupo, disc.FK_Componente, CInt(disc.ClassificacaoFinal), disc.NomeDisciplina, disc.FK_Situacao, turma.FK_Ano, idCurso)
                    ElseIf disMat Is Nothing = False AndAlso disc.FK_Situacao = 0 Then 'É uma matricula marcada para anulação
                        ' The line is deleted before the log is written. The log text uses the
                        ' values held in the existing DTO entry (subject, line, student,
                        ' discipline, group, previous situation and date), not the submitted ones.
                        LinhaMatricula.Delete(disMat.FK_LinhaMatricula)
                        Dim oLog As New Log
                        oLog.Assuntos = "Disciplina Apagada Da Matricula - " & nomeUtilizador
                        oLog.Descricao = "NomeDisciplina:" & disMat.NomeDisciplina & "; IDLinhaMatricula:" & disMat.FK_LinhaMatricula & "; IDAluno:" & aluno.Pk_IdentAluno & "; IDDisciplina:" & disMat.PK_Disciplina & "; IDGrupo:" & disMat.FK_GrupoOpcaoDisciplinar & "; IDSituacao:" & disMat.FK_Situacao & "; DataSituacao:" & disMat.DataSituacao.ToShortDateString & ";"
                        oLog.Data = DateTime.Now
                        oLog.ProgressKey = "0"
                        oLog.Save()
                        Dim discApagada As DTODisciplinasMatriculaNew = matricula.ListaDisciplinasMatricula.Find(Function(x) x.FK_LinhaMatricula = disMat.FK_LinhaMatricula)
                        ' Removing the entry keeps the returned DTO consistent with the lines left
                        ' in the database.
                        matricula.ListaDisciplinasMatricula.Remove(discApagada)
                    End If


                End If
            Next
            ' Returns the same DTO instance that was passed in, changed in place.
            Return matricula
        End If

    End Function

    'ecrã matrículas
    Private Sub ActualizaOuCriaDisciplinaHabilitacoes(ByVal hDisc As HabilitacoesRecorrenteDisciplina, ByVal idHab As Integer, ByVal idDisc As Integer, ByVal idGrupo As Integer, ByVal idComp As Integer, ByVal classificacao As Integer, ByVal nome As String, ByVal idSituacao As Integer, ByVal idAnoMatricula As Integer, ByVal idCurso As Integer)
        ' When hDisc is Nothing, creates the habilitação discipline with its module rows;
        ' otherwise raises the stored grade if the new one is higher. In both cases
        ' GeraSituacoesMatricula then stamps the situation on the modules of the class year.
        If hDisc Is Nothing Then
            ' The new habilitação discipline carries the subject's component, the truncated grade
            ' and the display name.
            Dim discHab As New HabilitacoesRecorrenteDisciplina
            discHab.Fk_HabilitacoesRecorrente = idHab
            discHab.Fk_Disciplina = idDisc
            discHab.Fk_GrupoOpcaoDisciplina = idGrupo
            discHab.Fk_Componente = idComp
            discHab.ClassificacaoFinal = classificacao
            discHab.NomeDisciplina = nome
            discHab.Save()
            ' ------ Cria Modulos ------
            Dim dt As DataTable = DB.Select(DistribuicaoCurricular.Columns.Pk_DistribuicaoCurricular) _
                                                  .From(DistribuicaoCurricular.Schema) _
                                                  .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, DistribuicaoCurricular.Fk_MatrizCurricularColumn) _
                                                  .Where(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(idCurso) _
                                                  .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(idDisc) _
                                                  .And(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(idGrupo) _
                                                  .ExecuteDataSet().Tables(0)
            ' Creates three modules per DistribuicaoCurricular row of the course, discipline and
            ' option group. Two rows give six modules numbered 1 to 6. No rows give no modules,
            ' and GeraSituacoesMatricula then has nothing to update.
            Dim numNecessarios As Integer = dt.Rows.Count * 3
            For index = 1 To numNecessarios
                Dim hModulo As New HabilitacoesRecorrenteDisciplinasModulo
                ' Each module starts empty: the 1900 placeholder date, grade 0, situation 0, and
                ' no equivalence or recovery exam.
                hModulo.DataNota = New Date(1900, 1, 1)
                ' The discipline's key exists only after its Save above, so the modules must be
                ' created afterwards.
                hModulo.Fk_HabilitacoesRecorrenteDisciplinas = discHab.Pk_HabilitacoesRecorrenteDisciplinas
                ' Fk_Modulo is the position from 1 to n, and that is the value
                ' GeraSituacoesMatricula and ActualizaHabilitacoes select on.
                hModulo.Fk_Modulo = index
                hModulo.Fk_Situacao = 0
                hModulo.NotaEquivalencia = False
                hModulo.Nota = 0
                hModulo.ProvaRecuperacao = False
                hModulo.Save()
            Next
            ' Runs after all modules exist, so the year's three modules are present to receive the
            ' situation.
            GeraSituacoesMatricula(discHab.Pk_HabilitacoesRecorrenteDisciplinas, idSituacao, idAnoMatricula)
        Else
            Dim discHab As New HabilitacoesRecorrenteDisciplina(hDisc.Pk_HabilitacoesRecorrenteDisciplinas)
            ' The grade here can only rise: a stored 12 with an incoming 10 stays 12, while an
            ' incoming 15 replaces it. The record is reloaded by key, so the comparison uses the
            ' database value.
            If classificacao > discHab.ClassificacaoFinal Then
                discHab.ClassificacaoFinal = classificacao
                discHab.Save()
            End If
            GeraSituacoesMatricula(discHab.Pk_HabilitacoesRecorrenteDisciplinas, idSituacao, idAnoMatricula)
        End If
    End Sub

    ''' <summary>
    ''' Sets idSituacao on the three modules that belong to class year idAno, chosen from the
    ''' discipline's module count. Year 14 always takes modules 1 to 3. Year 15 takes 1 to 3 when
    ''' there are three modules, and 4 to 6 when there are six or nine. Year 16 takes 1 to 3, 4 to 6
    ''' or 7 to 9 for three, six or nine modules respectively. Any other year or count selects
    ''' nothing, and no module is saved. For example, nine modules in year 16 update modules 7, 8
    ''' and 9.
    ''' </summary>
    Private Sub GeraSituacoesMatricula(ByVal idHabDisciplina As Integer, ByVal idSituacao As Integer, ByVal idAno As Integer)
        ' Loads all modules of the discipline, whatever their year.
        Dim lModulos As List(Of HabilitacoesRecorrenteDisciplinasModulo) = New HabilitacoesRecorrenteDisciplinasModuloCollection() _
                                                        .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, idHabDisciplina) _
                                                        .Load().GetList
        ' Empty by default, so an unmatched case falls through to a loop that saves nothing.
        Dim lFinal As New List(Of HabilitacoesRecorrenteDisciplinasModulo)
        Select Case idAno
            Case 14
                lFinal = lModulos.FindAll(Function(x) x.Fk_Modulo.IsIn(1, 2, 3))
            Case 15
                ' The count decides how modules map to years: six modules hold two years and nine
                ' hold three. That is why year 15 uses the second block whenever there are six or
                ' nine modules.
                Select Case lModulos.Count
                    Case 3
                        lFinal = lModulos.FindAll(Function(x) x.Fk_Modulo.IsIn(1, 2, 3))
                    Case 6
                        lFinal = lModulos.FindAll(Function(x) x.Fk_Modulo.IsIn(4, 5, 6))
                    Case 9
                        lFinal = lModulos.FindAll(Function(x) x.Fk_Modulo.IsIn(4, 5, 6))
                End Select
            Case 16
                Select Case lModulos.Count
                    Case 3
                        lFinal = lModulos.FindAll(Function(x) x.Fk_Modulo.IsIn(1, 2, 3))
                    Case 6
                        lFinal = lModulos.FindAll(Function(x) x.Fk_Modulo.IsIn(4, 5, 6))
                    Case 9
                        lFinal = lModulos.FindAll(Function(x) x.Fk_Modulo.IsIn(7, 8, 9))
                End Select
        End Select
        ' Each selected module is saved one at a time.
        For Each mod1 As HabilitacoesRecorrenteDisciplinasModulo In lFinal
            mod1.Fk_Situacao = idSituacao
            mod1.Save()
        Next
    End Sub

    ''' <summary>
    ''' Pushes the enrolment's grades and situations into one habilitação record of the student.
    ''' Non-zero grades are copied onto the matching habilitação disciplines, and all of those
    ''' disciplines are saved. Then, discipline by discipline, the modules of class year idAnoTurma
    ''' receive the situation of the matching enrolment subject, and the discipline's full module
    ''' list is saved.
    ''' </summary>
    Public Sub ActualizaHabilitacoes(ByVal idAluno As Integer, ByVal idHabDoCurso As Integer, ByVal lDisciplinas As List(Of DTODisciplinasMatriculaNew), ByVal idAnoTurma As Integer, ByVal user As String)
        Dim hServ As New HabilitacoesServiceNew
        ' All habilitações of the student come back as DTOs with their disciplines and modules.
        Dim lHab As List(Of DTOHabilitacaoDoAluno) = hServ.DaListaHabilitacoesDoAluno(idAluno)
        ' The habilitação is chosen by key from among all of the student's habilitações.
        Dim hab As DTOHabilitacaoDoAluno = lHab.Find(Function(x) x.PK_HabilitacoesRecorrente = idHabDoCurso)
        For Each d As DTODisciplinasMatriculaNew In lDisciplinas
            Dim pkDisciplina As Integer = d.PK_Disciplina
            Dim pkGrupo As Integer = d.FK_GrupoOpcaoDisciplinar
            ' Finds the habilitação discipline that matches the enrolment subject by discipline
            ' and option group. Subjects the habilitação does not hold are skipped.
            Dim disDTO As DTOHabilitacaoDisciplina = hab.ListaDisciplinasHabilitacao.Find(Function(x) x.FK_Disciplina = pkDisciplina And x.FK_GrupoOpcaoDisciplinar = pkGrupo)
            If disDTO Is Nothing Then
                Continue For
            End If
            ' A grade of 0 never overwrites, so this method cannot clear a stored grade.
            If d.ClassificacaoFinal <> 0 Then
                disDTO.ClassificacaoFinal = d.ClassificacaoFinal
            End If
        Next
        ' Disciplines are saved before the module pass, and the module pass changes only
        ' situations, not grades.
        hServ.GuardaDisciplinas(hab.ListaDisciplinasHabilitacao, user)
        For Each disDTO As DTOHabilitacaoDisciplina In hab.ListaDisciplinasHabilitacao
            Dim pkDisciplina As Integer = disDTO.FK_Disciplina
            Dim pkGrupo As Integer = disDTO.FK_GrupoOpcaoDisciplinar
            Dim pkComp As Integer = disDTO.FK_Componente
            'Verificar os módulos da disciplina
            Dim lModulos As New List(Of DTOHabilitacaoDisciplinaModulo)
            ' Uses the same year-and-count selection as GeraSituacoesMatricula, applied here to
            ' the DTO modules.
            Select Case idAnoTurma
                Case 14
                    lModulos = disDTO.ListaModulos.FindAll(Function(x) x.FK_Modulo.IsIn(1, 2, 3))
                Case 15
                    Select Case disDTO.ListaModulos.Count
                        Case 3
                            lModulos = disDTO.ListaModulos.FindAll(Function(x) x.FK_Modulo.IsIn(1, 2, 3))
                        Case 6
                            lModulos = disDTO.ListaModulos.FindAll(Function(x) x.FK_Modulo.IsIn(4, 5, 6))
                        Case 9
                            lModulos = disDTO.ListaModulos.FindAll(Function(x) x.FK_Modulo.IsIn(4, 5, 6))
                    End Select
                Case 16
                    Select Case disDTO.ListaModulos.Count
                        Case 3
                            lModulos = disDTO.ListaModulos.FindAll(Function(x) x.FK_Modulo.IsIn(1, 2, 3))
                        Case 6
                            lModulos = disDTO.ListaModulos.FindAll(Function(x) x.FK_Modulo.IsIn(4, 5, 6))
                        Case 9
                            lModulos = disDTO.ListaModulos.FindAll(Function(x) x.FK_Modulo.IsIn(7, 8, 9))
                    End Select
            End Select
            'percorre os módulos que compõem o ano. Sabe-se que estão ordenaods por k_modulo pois virão do acesso a dados
            For Each modulo As DTOHabilitacaoDisciplinaModulo In lModulos
                ' Looked up by discipline and option group. A discipline with no enrolment
                ' counterpart keeps its module situations, although its modules are still saved.
                Dim disDtoMatric As DTODisciplinasMatriculaNew = lDisciplinas.Find(Function(x) x.PK_Disciplina = pkDisciplina And x.FK_GrupoOpcaoDisciplinar = pkGrupo)
                If disDtoMatric Is Nothing Then Continue For
                modulo.FK_Situacao = disDtoMatric.FK_Situacao
            Next
            ' The whole module list is passed, not only the year's three.
            hServ.GuardaModulos(disDTO.ListaModulos, user)
        Next
    End Sub

    ''' <summary>
    ''' Finds a student by process number when eProcesso is True, or by NArquivoMorto otherwise. A
    ''' blank or whitespace-only text returns Nothing, and so does a value that matches no record;
    ''' an IsNew record means the lookup loaded no row.
    ''' </summary>
    Public Function DaIDPorProcesso(ByVal txtProcesso As String, ByVal eProcesso As Boolean) As IdentAluno

        ' Trim turns Nothing into an empty string, so a Nothing argument also returns Nothing
        ' here.
        If Trim(txtProcesso) = "" Then Return Nothing
        Dim aluno As IdentAluno

        If eProcesso Then
            aluno = New IdentAluno(IdentAluno.Columns.NumeroProcesso, txtProcesso)
        Else
            aluno = New IdentAluno(IdentAluno.Columns.NArquivoMorto, txtProcesso)
        End If

        If aluno Is Nothing OrElse aluno.IsNew Then
            Return Nothing
        Else
            Return aluno
        End If

    End Function

    'Método que converte as disciplinas de uma turma em novas disciplinas para o aluno na sua matrícula (forma das disciplinas fornecided na DTOTurmaOBJ)
    Public Function ConverteDisciplinasTurmaParaMatricula(ByVal turma As DTOTurmaNew, ByVal idAluno As Integer, ByVal anoLectivo As Integer) As List(Of DTODisciplinasMatriculaNew)
        ' Builds a fresh enrolment subject list from the turma's disciplines. Each entry has no
        ' line (0), situation 0 and the 1900 placeholder date, and is placed in the first turno
        ' (Numero 1) of its curricular offer. It also carries the grade already held in the
        ' student's habilitação for the official course, or 0 when there is none.
        Dim listaConv As New List(Of DTODisciplinasMatriculaNew)
        Dim mat As Matricula = DB.Select().From(Matricula.Schema) _
                                        .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                                        .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                        .InnerJoin(InovarRecorrenteDAL.DAL.Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                                        .Where(InovarRecorrenteDAL.DAL.Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo) _
                                        .And(Matricula.Columns.Fk_Aluno).IsEqualTo(idAluno) _
                                        .ExecuteAsCollection(Of MatriculaCollection)().FirstOrDefault
        Dim idMatricula As Integer = 0
        If mat Is Nothing = False Then
            idMatricula = mat.Pk_Matricula
        End If
        Dim eMatriculado As Boolean = idMatricula > 0
        ' The official course is the one with the turma's CodigoInterno and a non-zero
        ' CursoOficial. Without one, idCurso stays 0 and no habilitação is found.
        Dim oCurso As Curso = DB.Select().From(Curso.Schema) _
                            .Where(Curso.Columns.CodigoInterno).IsEqualTo(turma.CodigoInterno) _
                            .And(Curso.Columns.CursoOficial).IsNotEqualTo(0) _
                            .ExecuteSingle(Of Curso)()
        Dim idCurso As Integer = 0
        If oCurso Is Nothing = False Then
            idCurso = oCurso.Pk_Curso
        End If
        Dim habCollecrtion As HabilitacoesRecorrenteCollection = DB.Select().From(HabilitacoesRecorrente.Schema) _
                                        .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAluno) _
                                        .And(HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(idCurso) _
                                        .ExecuteAsCollection(Of HabilitacoesRecorrenteCollection)()
        Dim hab As DTOHabilitacaoDoAluno = Nothing
        ' Only the first habilitação for that student and course is consulted.
        If habCollecrtion.Count > 0 Then
            Dim hServ As New HabilitacoesServiceNew
            hab = hServ.DaHabilitacaoDoAluno(habCollecrtion(0).Pk_HabilitacoesRecorrente)
        End If

        ' Produces one entry per discipline of the turma, in the order of turma.ListaDisciplina.
        For Each dt As DTODisciplinasDaTurma In turma.ListaDisciplina
            Dim idDisciplina As Integer = dt.FK_Disciplina
            Dim idGrupo As Integer = dt.FK_GrupoOpcaoDisciplinar
            Dim pkComp As Integer = dt.FK_Componente
            Dim discHab As DTOHabilitacaoDisciplina = Nothing
            Dim classificacao As Integer = 0
            ' Without a habilitação every grade stays 0.
            If hab Is Nothing = False Then
                discHab = hab.ListaDisciplinasHabilitacao.Find(Function(x) x.FK_Disciplina = idDisciplina And x.FK_GrupoOpcaoDisciplinar = idGrupo)
                If discHab Is Nothing = False Then
                    classificacao = discHab.ClassificacaoFinal
                End If
            End If
            ' Every converted subject is placed in turno number 1 of its OfertaCurricular;
            ' GuardaTurnoMatricula can move it afterwards.
            Dim oferta As OfertaTurno = DB.Select().From(OfertaTurno.Schema) _
                                                .Where(OfertaTurno.Columns.Fk_OfertaCurricular).IsEqualTo(dt.PK_OfertaCurricular) _
                                                .And(OfertaTurno.Columns.Numero).IsEqualTo(1) _
                                                .ExecuteSingle(Of OfertaTurno)()
            ' For example, a discipline whose habilitação grade is 15 yields an entry with grade
            ' 15 and situation 0, so the caller must set a situation of 6 or 7 before
            ' CriaMatriculaNaTurma will create a line for it.
            listaConv.Add(New DTODisciplinasMatriculaNew(dt.FK_Disciplina, dt.FK_GrupoOpcaoDisciplinar, 0, oferta.Pk_OfertaTurno, 0, New Date(1900, 1, 1), classificacao, dt.NomeDisciplina, dt.Ordem, dt.FK_Componente))
        Next
        Return listaConv
    End Function

    ' DISCIPLINA
    Public Function DaListaMatriculasNaDisciplina(ByVal idOfertaCurricular As Integer) As List(Of DTOMatriculaDisciplinaTurno)
        ' Lists every enrolment line in any turno of the given curricular offer, with the turno
        ' number and the student's process number and name taken from the identity database. One
        ' DTO is produced per line, and the fixed 0 argument is passed for every entry.
        Dim dt As DataTable = DB.Select(LinhaMatricula.Columns.Pk_LinhaMatricula, OfertaTurno.Columns.Numero, OfertaTurno.Columns.Pk_OfertaTurno, _
                                  Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma, Matricula.Columns.Pk_Matricula) _
                                  .From(OfertaTurno.Schema) _
                                  .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                  .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                  .Where(OfertaTurno.Columns.Fk_OfertaCurricular).IsEqualTo(idOfertaCurricular) _
                                  .ExecuteDataSet().Tables(0)

        ' Collects the student keys for a single identity-database query.
        Dim idsAlunos As List(Of Integer) = dt.Distinct(Of Integer)(Matricula.Columns.Fk_Aluno)

        Dim listaAlunos As List(Of IdentAluno) = InovarRecorrenteDAL.DALIDENT.DB.Select().From(IdentAluno.Schema) _
                                                            .Where(IdentAluno.Columns.Pk_IdentAluno) _
                                                            .In(idsAlunos) _
                                                            .ExecuteAsCollection(Of IdentAlunoCollection)().GetList

        Dim listaLinhasMatricula As New List(Of DTOMatriculaDisciplinaTurno)
        For Each linhaDt As DataRow In dt.Rows
            Dim pkLinha As Integer = linhaDt(LinhaMatricula.Columns.Pk_LinhaMatricula)
            Dim turno As Integer = linhaDt(OfertaTurno.Columns.Numero)
            Dim pkTurno As Integer = linhaDt(OfertaTurno.Columns.Pk_OfertaTurno)
            Dim pkAluno As Integer = linhaDt(Matricula.Columns.Fk_Aluno)
            Dim numOrd As Integer = linhaDt(Matricula.Columns.NumeroOrdemTurma)
            Dim pkMatricula As Integer = linhaDt(Matricula.Columns.Pk_Matricula)
            ' The student is matched in memory against the list from the single IN query above,
            ' rather than queried for each row.
            Dim aluno As IdentAluno = listaAlunos.Find(Function(x) x.Pk_IdentAluno = pkAluno)
            listaLinhasMatricula.Add(New DTOMatriculaDisciplinaTurno(pkLinha, pkMatricula, turno, aluno.NumeroProcesso, numOrd, pkTurno, 0, aluno.Nome))
        Next
        Return listaLinhasMatricula
    End Function

    ''' <summary>
    ''' Moves an enrolment line to the turno with number turno in the same curricular offer.
    ''' </summary>
    Public Sub GuardaTurnoMatricula(ByVal idLM As Integer, ByVal idOfertaC As Integer, ByVal turno As Integer)
        Dim ota As OfertaTurno = DB.Select().From(OfertaTurno.Schema) _
                                            .Where(OfertaTurno.Columns.Fk_OfertaCurricular).IsEqualTo(idOfertaC) _
                                            .And(OfertaTurno.Columns.Numero).IsEqualTo(turno) _
                                            .ExecuteSingle(Of OfertaTurno)()

        ' When no turno has that number, the method returns before the line is loaded, so the line
        ' is left unchanged.
        If ota Is Nothing Then
            Exit Sub
        End If
        Dim lm As New LinhaMatricula(idLM)
        lm.Fk_OfertaTurno = ota.Pk_OfertaTurno
        lm.Save()
    End Sub

#End Region

#Region "Matriculas"
    'Retorna listas de turmas nas quais o aluno está matriculado
    'A query devolve a designação da turma. Ex.: 10C
    Public Function DaTurmasAlunoDoAno(ByVal idAluno As Integer, ByVal anoLectivo As Integer) As List(Of String)

        ' Returns the distinct class designations of the student's enrolments in the school year,
        ' excluding lines in situation 10, the value PassaAMT writes. The joins to
        ' MatrizCurricular and Curso also drop offers that lack a curriculum matrix or a course.
        ' DISTINCT is written into the first selected column's text.
        Dim dt As DataTable = DB.Select("DISTINCT " & Turma.Columns.Designacao) _
                                    .From(Turma.Schema) _
                                    .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                    .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                    .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                    .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                    .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                    .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                                    .Where(Matricula.Columns.Fk_Aluno).IsEqualTo(idAluno) _
                                    .And(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo) _
                                    .And(LinhaMatricula.Columns.Fk_SituacaoMatricula).IsNotEqualTo(10) _
                                    .ExecuteDataSet().Tables(0)

        ' Distinct is applied again in memory, on top of the SQL DISTINCT.
        Dim listaTurmas As List(Of String) = dt.Distinct(Of String)(Turma.Columns.Designacao)

        Return listaTurmas
    End Function

    ''' <summary>
    ''' Returns a two-column table, PKMatricula and a display label, with one row per distinct
    ''' combination of enrolment, class year, class and course for the student in the school year.
    ''' The label starts with 10º, 11º or 12º for Fk_Ano 14, 15 or 16, and with nothing for any
    ''' other value. For example, Fk_Ano 15, class "B" and course "X" give "11º B - X".
    ''' </summary>
    Public Function DaMatriculasAlunoAno(ByVal idAluno As Integer, ByVal anoLectivo As Integer) As DataTable
        Dim dt As DataTable = DB.Select("DISTINCT " & Matricula.Columns.Pk_Matricula, Turma.Columns.Fk_Ano, Turma.Columns.Designacao, Curso.Columns.Nome) _
                                    .From(Turma.Schema) _
                                    .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                    .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                    .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                    .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                    .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                    .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                                    .Where(Matricula.Columns.Fk_Aluno).IsEqualTo(idAluno) _
                                    .And(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo) _
                                    .ExecuteDataSet().Tables(0)

        Dim dtFinal As New DataTable
        dtFinal.Columns.Add("PKMatricula", GetType(Integer))
        dtFinal.Columns.Add("Nome", GetType(String))
        dtFinal.AcceptChanges()

        For Each linha As DataRow In dt.Rows
            Dim designacao As String = ""
            ' Despite its name, fkLetra holds the class-year code Fk_Ano.
            Dim fkLetra As Integer = linha(Turma.Columns.Fk_Ano)
            Dim nomeTurma As String = linha(Turma.Columns.Designacao)
            Dim nomeCurso As String = linha(Curso.Columns.Nome)
            Select Case fkLetra
                Case 14
                    designacao = designacao & "10º "
                Case 15
                    designacao = designacao & "11º "
                Case 16
                    designacao = designacao & "12º "
            End Select
            designacao = designacao & nomeTurma & " - " & nomeCurso
            dtFinal.Rows.Add(linha(Matricula.Columns.Pk_Matricula), designacao)
        Next

        Return dtFinal
    End Function

    'Cria histórico da matricula
    Public Function DaRegistosDaMatriculaHabilitacao(ByVal matricula As DTOMatriculaNew) As List(Of DTOMenuMatriculaNew)

        ' Builds the enrolment screen rows from the student's habilitação for the official course
        ' of the enrolment's turma. There is one row per habilitação discipline, flagged as
        ' enrolled when the enrolment has the same discipline and option group, and carrying its
        ' line key, turno number, grade and up to nine module slots. Any missing link (no course
        ' on the turma, no official course, or no habilitação) returns an empty list.
        Dim listaNova As New List(Of DTOMenuMatriculaNew)

        Dim idTurma As Integer = matricula.FK_Turma
        ' Reads the course code of the turma through its curricular offers and matrices.
        Dim dtCurso As DataTable = DB.Select("DISTINCT " & Curso.Columns.CodigoInterno) _
                                        .From(OfertaCurricular.Schema) _
                                        .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                        .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                                        .Where(OfertaCurricular.Fk_TurmaColumn).IsEqualTo(idTurma) _
                                        .ExecuteDataSet().Tables(0)
        If dtCurso.Rows.Count = 0 Then
            Return listaNova
        End If

        ' Despite its name, idCurso holds the CodigoInterno from the first row, and it is this
        ' code that selects the official course next.
        Dim idCurso As Integer = dtCurso.Rows(0)(0)
        Dim oCurso As Curso = DB.Select().From(Curso.Schema) _
                                        .Where(Curso.Columns.CodigoInterno).IsEqualTo(idCurso) _
                                        .And(Curso.Columns.CursoOficial).IsNotEqualTo(0) _
                                        .ExecuteSingle(Of Curso)()

        ' With no official course for that code there is no record to show.
        If oCurso Is Nothing Then Return listaNova
        ' Loads the student's habilitação for that official course.
        Dim habCurso As HabilitacoesRecorrente = DB.Select().From(HabilitacoesRecorrente.Schema) _
                                                            .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(matricula.FK_Aluno) _
                                                            .And(HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(oCurso.Pk_Curso) _
                                                            .ExecuteSingle(Of HabilitacoesRecorrente)()

        If habCurso Is Nothing Then Return listaNova

        ' Loads every discipline of that habilitação; each one becomes one screen row.
        Dim lDisc As List(Of HabilitacoesRecorrenteDisciplina) = New HabilitacoesRecorrenteDisciplinaCollection() _
                                                            .Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, habCurso.Pk_HabilitacoesRecorrente) _
                                                            .Load().GetList

        ' These keys feed a single module query, so the modules of all disciplines are fetched at
        ' once and split in memory.
        Dim idsHabDisciplinas As IEnumerable(Of Integer) = lDisc.Distinct(Of Integer)(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)

        Dim lMod As List(Of HabilitacoesRecorrenteDisciplinasModulo) = DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
                                                                .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas) _
                                                                .In(idsHabDisciplinas) _
                                                                .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection)().GetList

        For Each hdisc As HabilitacoesRecorrenteDisciplina In lDisc
            Dim idDisciplina As Integer = hdisc.Fk_Disciplina
            Dim idGrupo As Integer = hdisc.Fk_GrupoOpcaoDisciplina
            Dim idHabDisc As Integer = hdisc.Pk_HabilitacoesRecorrenteDisciplinas
            ' Matches on discipline and option group together.
            Dim disDTO As DTODisciplinasMatriculaNew = matricula.ListaDisciplinasMatricula.Find(Function(x) x.PK_Disciplina = idDisciplina _
                                                                                             And x.FK_GrupoOpcaoDisciplinar = idGrupo)
            ' primeiro tenta encontrar o DTODisciplina correspondente 
            Dim eMatriculado As Boolean = True
            Dim turno As Integer = 0
            Dim pkLinha As Integer = 0
            If disDTO Is Nothing Then
                eMatriculado = False
            Else
                pkLinha = disDTO.FK_LinhaMatricula
                ' The turno number shown is read from the enrolment's OfertaTurno.
                Dim oferta As New OfertaTurno(disDTO.FK_OfertaTurno)
                turno = oferta.Numero
            End If
            ' Keeps only this discipline's modules, in the order they appear in lMod.
            Dim lModulosDisciplina As List(Of HabilitacoesRecorrenteDisciplinasModulo) = lMod.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = idHabDisc)
            ' Every slot starts as an empty module built from the same template.
            Dim modVazio As New DTOMenuMatriculaModuloNew(0, 0, 0, New Date(1900, 1, 1), 0, "", False)
            Dim mod1 As DTOMenuMatriculaModuloNew = modVazio.Clone
            Dim mod2 As DTOMenuMatriculaModuloNew = modVazio.Clone
            Dim mod3 As DTOMenuMatriculaModuloNew = modVazio.Clone
            Dim mod4 As DTOMenuMatriculaModuloNew = modVazio.Clone
            Dim mod5 As DTOMenuMatriculaModuloNew = modVazio.Clone
            Dim mod6 As DTOMenuMatriculaModuloNew = modVazio.Clone
            Dim mod7 As DTOMenuMatriculaModuloNew = modVazio.Clone
            Dim mod8 As DTOMenuMatriculaModuloNew = modVazio.Clone
            Dim mod9 As DTOMenuMatriculaModuloNew = modVazio.Clone
            ' Modules are placed by their position in the list, not by Fk_Modulo. Three modules
            ' fill slots 7 to 9, six fill slots 1 to 6 and nine fill slots 1 to 9; any other count
            ' leaves all nine slots empty. For example, with three modules the second one lands in
            ' mod8.
            Dim ultimoIndice As Integer = lModulosDisciplina.Count - 1
            For index = 0 To ultimoIndice
                Dim modmat As New DTOMenuMatriculaModuloNew(lModulosDisciplina(index).Pk_HabilitacoesRecorrenteDisciplinasModulos, _
                                                            lModulosDisciplina(index).Fk_Modulo, CInt(lModulosDisciplina(index).Nota), _
                                                            lModulosDisciplina(index).DataNota, lModulosDisciplina(index).Fk_Situacao, "", lModulosDisciplina(index).NotaEquivalencia)
                ' Select Case True runs the first Case whose expression is True, which here is the
                ' single matching combination of count and position.
                Select Case True
                    Case ultimoIndice = 2 And index = 0
                        mod7 = modmat
                    Case ultimoIndice = 2 And index = 1
                        mod8 = modmat
                    Case ultimoIndice = 2 And index = 2
                        mod9 = modmat
                    Case ultimoIndice = 5 And index = 0
                        mod1 = modmat
                    Case ultimoIndice = 5 And index = 1
                        mod2 = modmat
                    Case ultimoIndice = 5 And index = 2
                        mod3 = modmat
                    Case ultimoIndice = 5 And index = 3
                        mod4 = modmat
                    Case ultimoIndice = 5 And index = 4
                        mod5 = modmat
                    Case ultimoIndice = 5 And index = 5
                        mod6 = modmat
                    Case ultimoIndice = 8 And index = 0
                        mod1 = modmat
                    Case ultimoIndice = 8 And index = 1
                        mod2 = modmat
                    Case ultimoIndice = 8 And index = 2
                        mod3 = modmat
                    Case ultimoIndice = 8 And index = 3
                        mod4 = modmat
                    Case ultimoIndice = 8 And index = 4
                        mod5 = modmat
                    Case ultimoIndice = 8 And index = 5
                        mod6 = modmat
                    Case ultimoIndice = 8 And index = 6
                        mod7 = modmat
                    Case ultimoIndice = 8 And index = 7
                        mod8 = modmat
                    Case ultimoIndice = 8 And index = 8
                        mod9 = modmat
                End Select
            Next
            ' The grade is truncated to Integer. The row's line key is the enrolment line, or 0
            ' when the subject is not enrolled.
            listaNova.Add(New DTOMenuMatriculaNew(pkLinha, matricula.PK_Matricula, hdisc.Fk_Disciplina, hdisc.Fk_GrupoOpcaoDisciplina, hdisc.Fk_Componente, hdisc.NomeDisciplina, turno, eMatriculado, _
                                                  CInt(hdisc.ClassificacaoFinal), mod1, mod2, mod3, mod4, mod5, mod6, mod7, mod8, mod9))
        Next
        Return listaNova
    End Function

    'Cria matricula com dto de aluno por árvores de cada linha de matricula
    Public Function DaMatriculasAluno(ByVal idMatricula As Integer) As DTOMatriculaNew

        ' Builds the enrolment DTO for a single enrolment from its lines, ordered by
        ' curriculum-matrix order. It carries the student's name, age and process number and the
        ' guardian's name and key, and returns Nothing when the enrolment has no lines. The
        ' subject grades are the enrolment lines' own values.
        Dim uts As New UtilService
        ' Loaded for the student and guardian keys; the subject data come from the query below.
        Dim matri As New Matricula(idMatricula)
        'apanhar a linha depois, para obter a turma

        Dim dt As DataTable = DB.Select(Matricula.Columns.Pk_Matricula, _
                                Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma, _
                                Matricula.Columns.EncarregadoEducacao, _
                                Matricula.Columns.Presencial, _
                                Disciplina.Columns.Pk_Disciplina, Disciplina.Columns.NomeExtenso, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, MatrizCurricular.Columns.Fk_ComponenteFormacao, MatrizCurricular.OrdemColumn.QualifiedName, _
                                OfertaTurno.Columns.Pk_OfertaTurno, _
                                LinhaMatricula.Columns.Pk_LinhaMatricula, LinhaMatricula.Columns.ClassificacaoFinal, LinhaMatricula.Columns.Fk_SituacaoMatricula, LinhaMatricula.Columns.DataSituacao, _
                                OfertaCurricular.Columns.Fk_Turma, Matricula.Columns.DataMatricula, Matricula.Columns.DataInicioContrato) _
                        .From(Matricula.Schema) _
                        .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                        .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                        .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                        .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                        .Where(LinhaMatricula.Columns.Fk_Matricula) _
                        .IsEqualTo(idMatricula) _
                        .OrderAsc(MatrizCurricular.OrdemColumn.QualifiedName) _
                        .ExecuteDataSet().Tables(0)
        ' Must run before the rows are cast below.
        dt.UnNullify()
        If dt.Rows.Count = 0 Then
            Return Nothing
        End If

        ' The turma is taken from the first line, and the official course is found from it through
        ' its CodigoInterno.
        Dim idTurmaMat As Integer = dt(0)(OfertaCurricular.Columns.Fk_Turma)
        Dim cur As Curso = (New CursoServiceNew).DaCursoDaTurma(idTurmaMat)
        Dim oCurso As Curso = (New CursoServiceNew).DaCursoOficial(cur.CodigoInterno)
        Dim idCurso As Integer = 0
        If oCurso IsNot Nothing Then idCurso = oCurso.Pk_Curso

        ' Uses the same course filter as DaMatriculasDaTurma, limited to this enrolment's student.
        Dim dtHabilitacao As DataTable = DB.Select(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente, _
                                    HabilitacoesRecorrente.Columns.Fk_Aluno, _
                                    HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas, _
                                    HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, _
                                    HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, _
                                    HabilitacoesRecorrenteDisciplina.Columns.Fk_Componente, _
                                    HabilitacoesRecorrenteDisciplinasModulo.Columns.Pk_HabilitacoesRecorrenteDisciplinasModulos, _
                                    HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo) _
                            .From(HabilitacoesRecorrente.Schema) _
                            .InnerJoin(HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn) _
                            .InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn) _
                            .Where(HabilitacoesRecorrente.Columns.Fk_Curso) _
                            .IsEqualTo(idCurso) _
                            .And(HabilitacoesRecorrente.Columns.Fk_Aluno) _
                            .IsEqualTo(matri.Fk_Aluno) _
                            .ExecuteDataSet().Tables(0)
        dtHabilitacao.UnNullify()

        Dim lisOfertas As List(Of Integer) = dt.Distinct(LinhaMatricula.Columns.Pk_LinhaMatricula)

        Dim aluno As New IdentAluno(matri.Fk_Aluno)
        ' The guardian is loaded by the stored key, which is 0 when no guardian was ever assigned.
        Dim ee As New EncarregadoEducacao(matri.EncarregadoEducacao)
        Dim dtMatric As DataTable = dt
        If dt.Rows.Count = 0 Then
            Return Nothing
        End If
        ' The enrolment dates are the same on every row, so only the first row is read; invalid
        ' values become the 1900 placeholder.
        Dim dataMatricula As Date = If(IsDate(dt.Rows(0)(Matricula.Columns.DataMatricula)), dt.Rows(0)(Matricula.Columns.DataMatricula), New Date(1900, 1, 1))
        Dim dataInicioContrato As Date = If(IsDate(dt.Rows(0)(Matricula.Columns.DataInicioContrato)), dt.Rows(0)(Matricula.Columns.DataInicioContrato), New Date(1900, 1, 1))

        Dim nomeEE As String = If(ee Is Nothing, "", ee.Nome)
        Dim pkEE As Integer = If(ee Is Nothing, 0, ee.Pk_EncarregadoEducacao)
        Dim idade As Integer = uts.CalculaIdade(aluno.Nascimento, Now.Date)
        ' Selects the student's habilitação rows for this course.
        Dim linhasHabilitacao As DataRow() = dtHabilitacao.Select(HabilitacoesRecorrente.Columns.Fk_Aluno & " = " & matri.Fk_Aluno)
        Dim pkHabilitacao As Integer = 0
        If linhasHabilitacao.Length > 0 Then
            pkHabilitacao = linhasHabilitacao(0).Try(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente, 0)
        End If

        Dim lDisciplinas As New List(Of DTODisciplinasMatriculaNew)
        ' Produces one subject DTO per row, kept in matrix order by OrderAsc.
        For Each l As DataRow In dt.Rows
            Dim idDisciplina As Integer = CInt(l(Disciplina.Columns.Pk_Disciplina))
            Dim nomeDisciplina As String = CStr(l(Disciplina.Columns.NomeExtenso))
            Dim idGrupo As Integer = CInt(l(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar))
            Dim ordem As Integer = CInt(l(MatrizCurricular.Columns.Ordem))
            Dim pkOferta As Integer = CInt(l(OfertaTurno.Columns.Pk_OfertaTurno))
            Dim pkLinha As Integer = CInt(l(LinhaMatricula.Columns.Pk_LinhaMatricula))
            Dim classifFinal As Integer = CInt(l(LinhaMatricula.Columns.ClassificacaoFinal))
            Dim situacao As Integer = CInt(l(LinhaMatricula.Columns.Fk_SituacaoMatricula))
            Dim dataSit As Date = If(IsDate(l(LinhaMatricula.Columns.DataSituacao)), l(LinhaMatricula.Columns.DataSituacao), New Date(1900, 1, 1))
            Dim pkComp As Integer = CInt(l(MatrizCurricular.Columns.Fk_ComponenteFormacao))

            lDisciplinas.Add(New DTODisciplinasMatriculaNew(idDisciplina, idGrupo, pkLinha, pkOferta, situacao, dataSit, classifFinal, nomeDisciplina, ordem, pkComp))

        Next

        ' The turma id comes from the first line's OfertaCurricular.
        Dim m As New DTOMatriculaNew(idMatricula, matri.Fk_Aluno, aluno.Nome, matri.NumeroOrdemTurma, matri.Presencial, _
            idade, aluno.NumeroProcesso, nomeEE, pkEE, idTurmaMat, lDisciplinas, dataMatricula, dataInicioContrato)
        Return m

    End Function

    ''' <summary>
    ''' Stores the enrolment date from text. A string that IsDate rejects, including an empty one,
    ''' clears the date instead of raising an error.
    ''' </summary>
    Public Sub GuardaDatasMatricula(ByVal idMatricula As Integer, ByVal dataMatricula As String)
        Dim mat As New Matricula(idMatricula)
        If IsDate(dataMatricula) Then
            mat.DataMatricula = dataMatricula
        Else
            mat.DataMatriculaHasValue = False
        End If
        mat.Save()
    End Sub

    ''' <summary>
    ''' Sets the same situation date on all lines of the enrolment and writes them in one BatchSave.
    ''' </summary>
    Public Sub RefreshDataSit(ByVal idMatricula As Integer, ByVal data As Date)
        Dim ls As LinhaMatriculaCollection = New LinhaMatriculaCollection() _
                                                     .Where(LinhaMatricula.Columns.Fk_Matricula, idMatricula) _
                                                     .Load()
        For Each l As LinhaMatricula In ls
            l.DataSituacao = data
        Next
        ' An enrolment with no lines loads an empty collection, and nothing is saved.
        ls.BatchSave()
    End Sub

    'Coloca a matricula de um aluno como transferido
    Public Sub PassaAMT(ByVal idMatricula As Integer, ByVal data As Date)
        ' Marks every line of the enrolment with situation 10 and the given date;
        ' DaTurmasAlunoDoAno skips lines in that situation.
        Dim ls As LinhaMatriculaCollection = New LinhaMatriculaCollection() _
                                                     .Where(LinhaMatricula.Columns.Fk_Matricula, idMatricula) _
                                                     .Load()
        For Each l As LinhaMatricula In ls
            l.Fk_SituacaoMatricula = 10
            l.DataSituacao = data
        Next
        ls.BatchSave()
    End Sub
    'Retira todas as linhas ao estado de em matricula
    Public Sub LimpaMT(ByVal idMatricula As Integer)
        ' Every line ends in situation 6 with no situation date, whatever it held before, so a
        ' PassaAMT on the same enrolment is reversed on all of its lines.
        Dim mat As New Matricula(idMatricula)
        Dim ls As LinhaMatriculaCollection = New LinhaMatriculaCollection() _
                                                     .Where(LinhaMatricula.Columns.Fk_Matricula, mat.Pk_Matricula) _
                                                     .Load()
        For Each l As LinhaMatricula In ls
            l.Fk_SituacaoMatricula = 6
            l.DataSituacaoHasValue = False
        Next
        ls.BatchSave()
    End Sub

    'Guarda situações das matrículas
    Public Sub GuardaSituacoesMatricula(ByVal lista As List(Of DTODisciplinasMatriculaNew))
        ' Writes the situation and situation date of each listed line by key. Unlike
        ' GuardaAnulacaoMatricula, it leaves habilitação modules unchanged.
        For Each disc As DTODisciplinasMatriculaNew In lista
            Dim lMatricula As New LinhaMatricula(disc.FK_LinhaMatricula)
            lMatricula.Fk_SituacaoMatricula = disc.FK_Situacao
            lMatricula.DataSituacao = disc.DataSituacao
            lMatricula.Save()
        Next
    End Sub

    'Carrega a matrícula transferida caso haja
    Public Function CarregaTransicao(ByVal pkMatricula As Integer) As MatriculaTransferida
        ' Loads the transfer by enrolment key. The object is returned even when no row matched,
        ' and callers can tell which case they have by IsNew.
        Dim mt As New MatriculaTransferida(MatriculaTransferida.Columns.Fk_Matricula, pkMatricula)
        Return mt
    End Function

    'Apaga a transferencia
    Public Sub ApagaTransferencia(ByVal idTranferencia As Integer)
        ' Deletes by the transfer's own key, not the enrolment's; the enrolment lines keep their
        ' situation.
        MatriculaTransferida.Delete(idTranferencia)
    End Sub

    'Guarda a transferencia da matrícula
    Public Sub GuardaTransferencia(ByVal pkMatriculaTransferida As Integer, ByVal pkMatricula As Integer, ByVal pkTipoEscola As Integer, ByVal codigoEscola As Integer, _
                                   ByVal nomeEscola As String)
        ' Updates the transfer with this key, or inserts a new one when the key matches no row. It
        ' then sets every line of the enrolment to situation 3 in one batch, leaving the situation
        ' date as it was.
        Dim mt As New MatriculaTransferida(pkMatriculaTransferida)
        ' Fk_Matricula is set on every call, so an existing transfer can be reassigned to another
        ' enrolment key.
        mt.Fk_Matricula = pkMatricula
        mt.Fk_TipologiaEscolaMISI = pkTipoEscola
        mt.CodigoEscola = codigoEscola
        mt.NomeEscola = nomeEscola
        mt.Save()
        Dim ls As LinhaMatriculaCollection = New LinhaMatriculaCollection() _
                                                     .Where(LinhaMatricula.Columns.Fk_Matricula, pkMatricula) _
                                                     .Load()
        For Each l As LinhaMatricula In ls
            l.Fk_SituacaoMatricula = 3
        Next
        ls.BatchSave()
    End Sub

    'ordem na turma
    Public Sub GuardaOrdemNaTurma(ByVal ordem As Integer, ByVal idMatricula As Integer)
        ' Stores the class order number; nothing here checks whether another enrolment in the
        ' turma already holds the same number.
        Dim mat As New Matricula(idMatricula)
        mat.NumeroOrdemTurma = ordem
        mat.Save()

    End Sub

    'Guarda anulação da matrícula na BD
    Public Sub GuardaAnulacaoMatricula(ByVal lMatrics As List(Of DTODisciplinasMatriculaNew), ByVal matric As DTOMatriculaNew)
        ' For each line, writes its situation and date, then copies that situation onto every
        ' habilitação module of the same discipline and option group for the student, across all
        ' of the student's habilitação records. The enrolment date is saved first, from the DTO.
        Dim tur As New Turma(matric.FK_Turma)
        Dim mat As New Matricula(matric.PK_Matricula)
        mat.DataMatricula = matric.DataMatricula
        mat.Save()
        For Each disc As DTODisciplinasMatriculaNew In lMatrics
            Dim lMatric As New LinhaMatricula(disc.FK_LinhaMatricula)
            lMatric.Fk_SituacaoMatricula = disc.FK_Situacao
            lMatric.DataSituacao = disc.DataSituacao
            lMatric.Save()
            ' The module query joins up to HabilitacoesRecorrente in order to filter by student,
            ' since modules only point at their discipline.
            Dim lModulos As HabilitacoesRecorrenteDisciplinasModuloCollection = DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
                                                           .InnerJoin(HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn) _
                                                           .InnerJoin(HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn) _
                                                           .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(matric.FK_Aluno) _
                                                           .And(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina).IsEqualTo(disc.PK_Disciplina) _
                                                           .And(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina).IsEqualTo(disc.FK_GrupoOpcaoDisciplinar) _
                                                           .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection)()
            For Each m1 As HabilitacoesRecorrenteDisciplinasModulo In lModulos
                m1.Fk_Situacao = disc.FK_Situacao
            Next
            ' Saves the changed modules of this subject in one batch before moving on to the next
            ' subject.
            lModulos.BatchSave()
        Next
    End Sub
#End Region

    'ordena a turma alfabeticamente. No próprio método coloca as ordens na BD (alfabéticamente)
    Public Sub OrdenaAlfabeticamente(ByVal turma As DTOTurmaNew)
        'primeiro obter os ids alunos já alfabeticamente ordenados
        'depois oferta turno e linha matricula
        'depois todos os dias obter as linhas e dar as ordens
        Dim dt As DataTable = DB.Select("DISTINCT " & Matricula.Columns.Pk_Matricula, Matricula.Columns.Fk_Aluno) _
                                .From(Matricula.Schema) _
                                .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                                .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(turma.PK_Turma) _
                                .ExecuteDataSet().Tables(0)
        ' Numbers the students of the turma 1, 2, 3 and so on in name order, and stores each
        ' number on the student's enrolment. Names live in the identity database, so they are
        ' sorted there and mapped back to enrolments through dt.
        Dim lAlunos As List(Of Integer) = dt.Distinct(Matricula.Columns.Fk_Aluno)
        ' The query is built first and the ordering added next, so the sort by Nome happens in the
        ' identity database.
        Dim q As SqlQuery = InovarRecorrenteDAL.DALIDENT.DB.Select() _
                            .From(IdentAluno.Schema) _
                        .Where(IdentAluno.Columns.Pk_IdentAluno).In(lAlunos)
        Dim ls As IdentAlunoCollection = q.OrderAsc(IdentAluno.Columns.Nome).ExecuteAsCollection(Of IdentAlunoCollection)()
        ' index starts at 1 because it is the order number itself; with names Ana and Bruno, Ana's
        ' enrolment gets 1 and Bruno's gets 2. A student with two enrolments in the turma gets the
        ' number only on the first one that dt.Select returns, and students missing from the
        ' identity database get no number.
        For index = 1 To ls.Count
            Dim idMatric As Integer = CInt(dt.Select(Matricula.Columns.Fk_Aluno & " = " & ls(index - 1).Pk_IdentAluno)(0)(Matricula.Columns.Pk_Matricula))
            Dim mat As New Matricula(idMatric)
            mat.NumeroOrdemTurma = index
            mat.Save()
        Next
    End Sub

    'Guarda dados do EncEdu
    Public Sub GravaDadosMatriculaEncEdu(ByVal IDMatricula As Integer, ByVal TipoEncEdu As Integer, ByVal Nome As String, _
                                         ByVal Residencia As String, ByVal IDCodPostal As Integer, ByVal Telefone As String, _
                                         ByVal Telemovel As String, ByVal Fax As String, ByVal Email As String, _
                                         ByVal NIF As Integer, ByVal IDNacionalidade As Integer, ByVal IDNaturalidade As Integer, _
                                         ByVal IDDistrito As Integer, ByVal IDConcelho As Integer, ByVal IDFreguesia As Integer, _
                                         ByVal IDFormacaoProfissional As Integer, ByVal IDProfissao As Integer, _
                                         ByVal IDSituacaoEmprego As Integer)

        ' Overwrites every guardian field of the enrolment's guardian. When the enrolment has no
        ' guardian yet, the loaded record is new, so Save inserts it and the enrolment is then
        ' linked to the new key.
        Dim guardaEE As Boolean = False
        Dim mat As New Matricula(IDMatricula)
        Dim ee As New EncarregadoEducacao(mat.EncarregadoEducacao)
        ' IsNew is read before Save, because saving clears it. It is true when the stored key is 0
        ' or points at no record.
        If ee.IsNew Then guardaEE = True
        ee.Tipo = TipoEncEdu
        ee.Nome = Nome
        ee.Residencia = Residencia
        ee.Fk_CodigoPostal = IDCodPostal
        ee.Telefone = Telefone
        ee.Telemovel = Telemovel
        ee.Fax = Fax
        ee.Email = Email
        ee.Nif = NIF
        ee.Fk_Nacionalidade = IDNacionalidade
        ee.Fk_Naturalidade = IDNaturalidade
        ee.Fk_Distrito = IDDistrito
        ee.Fk_Concelho = IDConcelho
        ee.Fk_Freguesia = IDFreguesia
        ee.Fk_FormacaoProfissional = IDFormacaoProfissional
        ee.Fk_Profissao = IDProfissao
        ee.Fk_SituacaoEmprego = IDSituacaoEmprego
        ee.Save()
        ' Only a newly inserted guardian needs linking; an existing one is already the enrolment's
        ' guardian.
        If guardaEE Then
            mat.EncarregadoEducacao = ee.Pk_EncarregadoEducacao
            mat.Save()
        End If

    End Sub

    'Guarda dados dos observações
    Public Sub GravaDadosMatriculaObservacoes(ByVal IDMatricula As Integer, ByVal Observacoes As String)
        ' Replaces the observation text as given, including with an empty string.
        Dim mat As New Matricula(IDMatricula)
        mat.Observacoes = Observacoes
        mat.Save()

    End Sub

    'Guarda dados suplementares
    Public Sub GravaDadosMatriculaSuplementar(
                                         ByVal IDMatricula As Integer,
                                         ByVal SairLivre As Integer,
                                         ByVal SairAlmoco As Integer,
                                         ByVal SairTempo As Integer,
                                         ByVal Trabalhador As Boolean,
                                         ByVal AlunoNEE As Boolean,
                                         ByVal EscalaoASe As String,
                                         ByVal EscalaoEIniciativas As String,
                                         ByVal Transporte As Integer,
                                         ByVal Zona As Integer,
                                         ByVal ContratoME As Integer,
                                         ByVal IDRegime_Patrocinio As Integer,
                                         ByVal Escola_Patrocinio As String,
                                         ByVal Grau_Patrocinio As Integer,
                                         ByVal Capitacao_Desenvol As Double,
                                         ByVal Encaminhamento_Cooperacao As String,
                                         ByVal Inicio_Cooperacao As String,
                                         ByVal Validade_Cooperacao As String,
                                         ByVal EscalaoAbono As Integer,
                                         ByVal ExpMISI As Boolean,
                                         ByVal reduzTurma As Integer,
                                         ByVal Acompanhado As Integer,
                                         ByVal Furos As Integer,
                                         ByVal Intervalos As Integer)

        ' Integer flags become True only when they equal exactly 1, so 0, 2 or -1 all store False;
        ' Boolean arguments are stored as they come.
        Dim mat As New Matricula(IDMatricula)
        mat.AutorizaSairLivre = SairLivre = 1
        mat.AutorizaSairAlmoco = SairAlmoco = 1
        mat.AutorizaSairTempo = SairTempo = 1
        mat.AutorizaSairAcompanhado = Acompanhado = 1
        mat.AutorizaSairFuros = Furos = 1
        mat.AutorizaSairIntervalos = Intervalos = 1

        mat.UsaTransporte = Transporte = 1
        ' ReduzTurma is stored as the integer given, unlike the flags above.
        mat.ReduzTurma = reduzTurma
        mat.TrabalhadorEstudante = Trabalhador
        mat.AlunoComNEE = AlunoNEE
        mat.EscalaoAse = EscalaoASe
        mat.EscalaoEIniciativas = EscalaoEIniciativas
        mat.EscalaoAbonoFamilia = EscalaoAbono
        mat.Zona = Zona
        mat.Fk_ContratoME = ContratoME
        mat.IDRegime_Patrocinio = IDRegime_Patrocinio
        mat.EscolaEnsinoRegular_Patrocinio = Escola_Patrocinio
        mat.Grau_Patrocinio = Grau_Patrocinio
        mat.Capitacao_Desenvolvimento = Capitacao_Desenvol
        mat.Encaminhamento_Cooperacao = Encaminhamento_Cooperacao

        mat.ExportarAlunoMISI = ExpMISI

        ' For the cooperation dates, blank or whitespace text clears the date; any other text is
        ' parsed by UtilService.CDateMinha and stored without its time part.
        If Trim(Inicio_Cooperacao) <> "" Then
            mat.Inicio_Cooperacao = UtilService.CDateMinha(Inicio_Cooperacao).Date
        Else
            mat.Inicio_CooperacaoHasValue = False
        End If
        If Trim(Validade_Cooperacao) <> "" Then
            mat.Validade_Cooperacao = UtilService.CDateMinha(Validade_Cooperacao).Date
        Else
            mat.Validade_CooperacaoHasValue = False
        End If
        mat.Save()

    End Sub

    Public Sub GravaDadosMatriculaEstatistico(ByVal IDMatricula As Integer, ByVal TemComputador As Integer, _
                                              ByVal TemInternet As Integer, ByVal HorasApoio As Double, _
                                              ByVal AbandonouApoio As Boolean, ByVal Actividade As Boolean, _
                                              ByVal HorasActividade As Integer, ByVal Despacho50_2005 As Integer,
                                              ByVal dataTrabEstudante As String)
        Dim mat As New Matricula(IDMatricula)
        ' Same rule as the supplementary data: only 1 means True.
        mat.TemComputador = TemComputador = 1
        mat.TemInternet = TemInternet = 1
        mat.HorasApoio = HorasApoio
        mat.AbandonouApoio = AbandonouApoio
        mat.ActividadeOrientacao = Actividade
        mat.HorasActividade = HorasActividade
        mat.Despacho50_2005 = Despacho50_2005
        ' A student-worker date that IsDate rejects clears the field.
        If IsDate(dataTrabEstudante) Then
            mat.DataTrabalhadorEstudante = dataTrabEstudante
        Else
            mat.DataTrabalhadorEstudanteHasValue = False
        End If
        mat.Save()

    End Sub

    'Carrega dados do EE
    Public Function DaDadosEncarregadoEducacao(ByVal IDEncEdu As Integer) As List(Of String)

        ' Returns the guardian's data as twenty strings in a fixed order: type, name, residence,
        ' postal-code key, postal code, CP3, locality, telephone, mobile, fax, email, NIF,
        ' nationality, naturalidade, district, municipality, parish, education, profession and
        ' employment situation. Position is each value's only label, so the order of the Add calls
        ' must be kept.
        Dim lista As New List(Of String)

        ' The inner join on ParentescoMISI drops a guardian whose Tipo has no matching row, which
        ' yields an empty list. The left join keeps guardians that have no postal code.
        Dim dt As DataTable = _
            DB.Select(EncarregadoEducacao.Columns.Tipo, EncarregadoEducacao.Columns.Nome, EncarregadoEducacao.Columns.Residencia, _
                      EncarregadoEducacao.Columns.Fk_CodigoPostal, T_Codigos_Postai.Columns.Codigo, T_Codigos_Postai.Columns.CP3, _
                      T_Codigos_Postai.Columns.Localidade, EncarregadoEducacao.Columns.Telefone, EncarregadoEducacao.Columns.Telemovel, _
                      EncarregadoEducacao.Columns.Fax, EncarregadoEducacao.Columns.Email, _
                      EncarregadoEducacao.Columns.Nif, EncarregadoEducacao.Columns.Fk_Nacionalidade, EncarregadoEducacao.Columns.Fk_Naturalidade, _
                      EncarregadoEducacao.Columns.Fk_Distrito, EncarregadoEducacao.Columns.Fk_Concelho, EncarregadoEducacao.Columns.Fk_Freguesia, _
                      EncarregadoEducacao.Columns.Fk_FormacaoProfissional, EncarregadoEducacao.Columns.Fk_Profissao, _
                      EncarregadoEducacao.Columns.Fk_SituacaoEmprego) _
                .From(EncarregadoEducacao.Schema) _
                .InnerJoin(ParentescoMISI.IdColumn, EncarregadoEducacao.TipoColumn) _
                .LeftOuterJoin(T_Codigos_Postai.IdColumn, EncarregadoEducacao.Fk_CodigoPostalColumn) _
                .Where(EncarregadoEducacao.Columns.Pk_EncarregadoEducacao).IsEqualTo(IDEncEdu) _
                .ExecuteDataSet.Tables(0)
        ' Must run before Try reads the cells.
        dt.UnNullify()

        ' At most one row is expected, since the filter is on the guardian's key.
        For Each r As DataRow In dt.Rows
            lista.Add(r.Try(EncarregadoEducacao.Columns.Tipo))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Nome))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Residencia))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fk_CodigoPostal))
            lista.Add(r.Try(T_Codigos_Postai.Columns.Codigo))
            lista.Add(r.Try(T_Codigos_Postai.Columns.CP3))
            lista.Add(r.Try(T_Codigos_Postai.Columns.Localidade))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Telefone))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Telemovel))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fax))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Email))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Nif))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fk_Nacionalidade))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fk_Naturalidade))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fk_Distrito))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fk_Concelho))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fk_Freguesia))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fk_FormacaoProfissional))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fk_Profissao))
            lista.Add(r.Try(EncarregadoEducacao.Columns.Fk_SituacaoEmprego))
        Next

        Return lista
    End Function

    'NOVO PARA EDIÇÃO DE MATRÍCULAS

    Public Function DaListaIDLinhasMatriculasCursoAluno(ByVal PKAluno As Integer, ByVal IDTurma As Integer, ByVal IDLinhaMatricula As Integer, ByVal IDMatricula As Integer, ByVal IDDisciplina As Integer, ByVal AnoLectivo As Integer) As List(Of Integer)
        ' Returns the given enrolment line key, followed by the student's enrolment lines for the
        ' same discipline, course and NumeroOfertaCurso in earlier class years of other school
        ' years. The turma's class-year designation decides how far back to look. For 12 the years
        ' 11 and then 10 are searched; for 11 only 10 is searched; for 10 or any other designation
        ' only the given key is returned.
        Dim ID10 As Integer = 0
        Dim dt As New DataSet
        Dim IDCurso As Integer
        Dim lista As New List(Of Integer)
        Dim numeroOfertaCurso As Integer = 0
        ' The given line key is always first in the result, even when no earlier lines exist.
        lista.Add(IDLinhaMatricula)

        ' dt is reused for three different result sets in turn.
        dt = DB.Select(Tables.NomeAnoEscolar & "." & NomeAnoEscolar.Columns.Designacao, _
                                 Turma.Columns.Designacao,
                                 Turma.Columns.NumeroOfertaCurso) _
                        .From(Turma.Schema) _
                        .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
                        .Where(Turma.Columns.Pk_Turma) _
                        .IsEqualTo(IDTurma) _
                        .ExecuteDataSet

        For Each r As DataRow In dt.Tables(0).Rows
            ' NumeroOfertaCurso is kept from the turma to restrict the search to the same course
            ' offer.
            numeroOfertaCurso = r("NumeroOfertaCurso")
            ' The first column is the NomeAnoEscolar designation, read as a number. Values other
            ' than 10, 11 and 12 leave ID10 at 0, and the loop below then runs no iterations.
            Select Case CInt(r(0))
                Case 10
                    ID10 = 10
                Case 11
                    ID10 = 11
                Case 12
                    ID10 = 12
            End Select
        Next

        If ID10 <> 10 Then

            ' The course comes from the first row of the turma's grouped OfertaCurricular and
            ' MatrizCurricular pairs.
            dt = DB.Select(New SubSonic.Aggregate(MatrizCurricular.Fk_CursoColumn, "IDCurso", AggregateFunction.GroupBy),
                           New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy)) _
                    .From(OfertaCurricular.Schema) _
                    .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                    .Where(OfertaCurricular.Columns.Fk_Turma) _
                    .IsEqualTo(IDTurma) _
                    .ExecuteDataSet()

            IDCurso = dt.Tables(0).Rows(0)(0)

            ' Walks back one class year at a time, matching index against
            ' NomeAnoEscolar.Designacao in the subquery; from year 12, index takes 11 and then 10.
            For index = ID10 - 1 To 10 Step -1
                ' Grouping by every selected column returns each line once. Excluding the current
                ' AnoLectivo keeps this school year's lines out of the result.
                dt = DB.Select(New SubSonic.Aggregate(LinhaMatricula.Pk_LinhaMatriculaColumn, "IDLinhaMatricula", AggregateFunction.GroupBy),
                               New SubSonic.Aggregate(Turma.DesignacaoColumn, "NomeTurma", AggregateFunction.GroupBy),
                               New SubSonic.Aggregate(MatrizCurricular.Fk_CursoColumn, "IDCurso", AggregateFunction.GroupBy),
                               New SubSonic.Aggregate(Matricula.Fk_AlunoColumn, AggregateFunction.GroupBy),
                               New SubSonic.Aggregate(Turma.AnoLectivoColumn, AggregateFunction.GroupBy),
                               New SubSonic.Aggregate(Turma.Fk_AnoColumn, AggregateFunction.GroupBy),
                               New SubSonic.Aggregate(MatrizCurricular.Fk_DisciplinaColumn, AggregateFunction.GroupBy)) _
                        .From(Turma.Schema) _
                        .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                        .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                        .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                        .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                        .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                        .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                        .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
                        .Where(Matricula.Columns.Fk_Aluno).IsEqualTo(PKAluno) _
                        .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina) _
                        .And(Turma.Columns.Fk_Ano).In(DB.Select(NomeAnoEscolar.Columns.Pk_NomeAnoEscolar).From(NomeAnoEscolar.Schema).Where(NomeAnoEscolar.Columns.Designacao).IsEqualTo(index)) _
                        .And(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(IDCurso) _
                        .And(Turma.Columns.AnoLectivo).IsNotEqualTo(AnoLectivo) _
                        .And(Turma.Columns.NumeroOfertaCurso).IsEqualTo(numeroOfertaCurso) _
                        .ExecuteDataSet()
                ' Lines of each class year are appended after those of later years, so from year
                ' 12 the list reads: the given key, then year-11 lines, then year-10 lines.
                For Each r As DataRow In dt.Tables(0).Rows
                    lista.Add(r("IDLinhaMatricula"))
                Next
            Next

        End If

        Return lista

    End Function

    ''' <summary>
    ''' Returns the distinct enrolment keys of the student across all turmas that share IDTurma's
    ''' NumeroOfertaCurso, whatever their school year or class year.
    ''' </summary>
    Public Function DaListaIDsMatriculasCursoAluno(ByVal IDAluno As Integer, ByVal IDTurma As Integer) As List(Of Integer)
        Dim lista As New List(Of Integer)
        Dim ds As DataSet
        Dim tur As Turma = New Turma(IDTurma)
        Dim numeroOfertaCurso As Integer = tur.NumeroOfertaCurso

        ds = DB.Select(New SubSonic.Aggregate(LinhaMatricula.Fk_MatriculaColumn, "IDMatricula", AggregateFunction.GroupBy)) _
                .From(Turma.Schema) _
                .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                .Where(Matricula.Columns.Fk_Aluno).IsEqualTo(IDAluno) _
                .And(Turma.Columns.NumeroOfertaCurso).IsEqualTo(numeroOfertaCurso) _
                .ExecuteDataSet()

        For Each r As DataRow In ds.Tables(0).Rows
            ' The GroupBy already returns each key once, and Contains still keeps repeats out of
            ' the list.
            If lista.Contains(r("IDMatricula")) = False Then
                lista.Add(r("IDMatricula"))
            End If
        Next
        Return lista

    End Function

    ''' <summary>
    ''' Returns the key of the student's first enrolment found among the lines of the turma, or 0
    ''' when there is none.
    ''' </summary>
    Public Function DaIDMatriculaAluno(ByVal IDAluno As Integer, ByVal IDTurma As Integer) As Integer

        Dim ds As DataSet = DB.Select(New SubSonic.Aggregate(Matricula.Pk_MatriculaColumn, "IDMatricula", AggregateFunction.GroupBy),
                                      New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy),
                                      New SubSonic.Aggregate(Matricula.Fk_AlunoColumn, AggregateFunction.GroupBy)) _
        .From(Matricula.Schema) _
        .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
        .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
         .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
         .And(Matricula.Columns.Fk_Aluno).IsEqualTo(IDAluno) _
         .ExecuteDataSet()

        If ds.Tables(0).Rows.Count = 0 Then
            Return 0
        End If
        Return ds.Tables(0).Rows(0)("IDMatricula")

    End Function

    ''' <summary>
    ''' Returns the first enrolment line of the enrolment for the discipline, or 0 when there is
    ''' none. The inner joins to Curso and NomeAnoEscolar also require the matrix to have a course
    ''' and the turma to have a class-year row.
    ''' </summary>
    Public Function DaIDLinhaMatriculaPelaMatriculaDisciplina(ByVal IDMatricula As Integer, ByVal IDDisciplina As Integer) As Integer

        Dim dt As DataSet
        dt = DB.Select(New SubSonic.Aggregate(LinhaMatricula.Pk_LinhaMatriculaColumn, "IDLinhaMatricula", AggregateFunction.GroupBy),
                       New SubSonic.Aggregate(Matricula.Pk_MatriculaColumn, AggregateFunction.GroupBy),
                       New SubSonic.Aggregate(MatrizCurricular.Fk_DisciplinaColumn, AggregateFunction.GroupBy)) _
                .From(Turma.Schema) _
                .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
                .Where(Matricula.Columns.Pk_Matricula).IsEqualTo(IDMatricula) _
                .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina) _
                .ExecuteDataSet()
        If dt.Tables(0).Rows.Count = 0 Then
            Return 0
        End If

        ' The first column is the line key, aliased IDLinhaMatricula.
        Return dt.Tables(0).Rows(0)(0)

    End Function

    ''' <summary>
    ''' True when the student has at least one enrolment line in any offer of the turma.
    ''' </summary>
    Public Function VerificaAlunoJaMatriculaNaTurma(ByVal idAluno As Integer, ByVal idTurma As Integer) As Boolean
        Dim dt As DataTable = DB.Select(Matricula.Columns.Pk_Matricula) _
                                .From(Turma.Schema) _
                                .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                .Where(Turma.Columns.Pk_Turma).IsEqualTo(idTurma) _
                                .And(Matricula.Columns.Fk_Aluno).IsEqualTo(idAluno) _
                                .ExecuteDataSet().Tables(0)
        Return dt.Rows.Count > 0
    End Function

    ''' <summary>
    ''' True when the student has an enrolment line in a different turma of the same school year;
    ''' the given turma itself is excluded.
    ''' </summary>
    Public Function VerificaAlunoJaMatricula(ByVal idAluno As Integer, ByVal anoLectivo As Integer, ByVal idTurma As Integer) As Boolean
        Dim dt As DataTable = DB.Select(Matricula.Columns.Pk_Matricula) _
                                .From(Turma.Schema) _
                                .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                .Where(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo) _
                                .And(Matricula.Columns.Fk_Aluno).IsEqualTo(idAluno) _
                                .And(Turma.Columns.Pk_Turma).IsNotEqualTo(idTurma) _
                                .ExecuteDataSet().Tables(0)
        Return dt.Rows.Count > 0
    End Function

    ''' <summary>
    ''' Formats the enrolment's student as "process number - name".
    ''' </summary>
    Public Function DaNomeAlunoComProcesso(ByVal idMatricula As Integer) As String
        Dim mat As New Matricula(idMatricula)
        Dim alu As New IdentAluno(mat.Fk_Aluno)
        Return alu.NumeroProcesso & " - " & alu.Nome
    End Function
End Class

End Namespace
