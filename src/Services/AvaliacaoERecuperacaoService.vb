' Reads and saves recovery-exam results for a season named by year and name, and copies passing
' grades into students' module records. The per-exam methods share one lookup chain. They resolve
' the season, split the subject text into a subject name plus an option-group id, and find the
' single exam for that module, subject, season and group. If any step finds nothing, the call ends
' without result or change. Enrolment rows link a student to an exam and hold the written, oral
' and final grades. The save methods write those grades, and ActualizarNotasHabilitacoes later
' copies them into module records and averages them into a final classification. Grades reach
' callers as text with a comma decimal separator.
Imports RecorrenteService.DALDTOs
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports InovarRecorrenteDAL
Namespace Services
''' <summary>
''' Holds no fields, so each call re-reads everything it needs from the database and calls share
''' nothing but the stored rows.
''' </summary>
Public Class AvaliacaoERecuperacaoService
    Implements IAvaliacaoERecup

    ''' <summary>
    ''' Coleta todos alunos masculino e femininos inscritos no exame de recuperação
    ''' </summary>
    Public Function CarregaAlunosMatriculadosExame(ByVal disciplina As String, ByVal modulo As String, ByVal nomeEpoca As String, ByVal ano As Integer) As System.Collections.Generic.List(Of RecorrenteService.DALDTOs.DTOAvaliacaoInscricoesERecuperacao) Implements IAvaliacaoERecup.CarregaAlunosMatriculadosExame
        Dim svc As New UtilService
        Dim listaAlunos As New List(Of DTOAvaliacaoInscricoesERecuperacao)
        ' The season must match both year and name; FirstOrDefault yields Nothing when none does.
        Dim epoca As DAL.EpocaRecuperacao = DAL.DB.Select().From(DAL.EpocaRecuperacao.Schema).Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano).And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca).ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection).FirstOrDefault
        Dim nomeLimpo As String = disciplina
        Dim idGrupoOpcao As Integer = 0
        ' The suffix checks run one after another, so if several suffixes are present the last
        ' matching check sets the group id. With no suffix the group stays 0 and the text is used
        ' as the subject name unchanged. Example: "Física (Geral 10/11)" gives the name "Física"
        ' and group 21.
        If disciplina.Contains(" (Geral 10/11)") Then
            idGrupoOpcao = 21
            nomeLimpo = disciplina.Replace(" (Geral 10/11)", "")
        End If
        If disciplina.Contains(" (Esp. 10/11)") Then
            idGrupoOpcao = 24
            nomeLimpo = disciplina.Replace(" (Esp. 10/11)", "")
        End If
        If disciplina.Contains(" (Esp. 12)") Then
            idGrupoOpcao = 43
            nomeLimpo = disciplina.Replace(" (Esp. 12)", "")
        End If
        Dim disciplinaInovar As New DAL.Disciplina(DAL.Disciplina.Columns.NomeExtenso, nomeLimpo)
        ' An unknown subject name or season returns an empty list, and no exam lookup is made.
        If disciplinaInovar.Pk_Disciplina = 0 OrElse epoca Is Nothing Then
            Return listaAlunos
        End If
        ' The exam is identified by the exact module string, subject, season and group together,
        ' so the same subject under another group or module is a different exam.
        Dim exameRecuperacao As DAL.ExameRecuperacao = DAL.DB.Select().From(DAL.ExameRecuperacao.Schema) _
                                          .Where(DAL.ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo).And(DAL.ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disciplinaInovar.Pk_Disciplina) _
                                          .And(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(epoca.Pk_EpocaRecuperacao).And(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(idGrupoOpcao) _
                                          .ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection).FirstOrDefault
        ' A valid subject and season with no exam for this module and group also yields an empty
        ' list.
        If exameRecuperacao Is Nothing Then
            Return listaAlunos
        End If
        ' Every enrolment row of the exam is read, and each row becomes one entry of the result in
        ' table order.
        Dim dtAlunos As DataTable = DAL.DB.Select().From(DAL.InscricaoExame.Schema).Where(DAL.InscricaoExame.Columns.Fk_ExameRecuperacao).IsEqualTo(exameRecuperacao.Pk_ExameRecuperacao).ExecuteDataSet.Tables(0)
        ' Student ids are gathered once so that names and process numbers come from a single IN
        ' query instead of one query per row.
        Dim idsAlunos As List(Of Integer) = dtAlunos.Distinct(DAL.InscricaoExame.Columns.Fk_Aluno)
        Dim alunos As List(Of DALIDENT.IdentAluno) = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(idsAlunos).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection).GetList
        For Each linha As DataRow In dtAlunos.Rows
            Dim alunoActual As Integer = linha(DAL.InscricaoExame.Columns.Fk_Aluno)
            Dim aluno As DALIDENT.IdentAluno = alunos.Find(Function(x) x.Pk_IdentAluno = alunoActual)
            ' Missing fields fall back to defaults: 1900-01-01 for the date, False for the flags
            ' and empty text for grades. The decimal point in grades becomes a comma, so 12.5
            ' reads as 12,5. SujeitoExameOral comes from the exam, so it is the same for every
            ' entry.
            listaAlunos.Add(New DTOAvaliacaoInscricoesERecuperacao(aluno.NumeroProcesso, aluno.Nome, linha.Try(Of DateTime)("DataAvaliacao", New DateTime(1900, 1, 1)), linha.Try("Faltou", False), linha.Try("Nota", "").Replace(".", ","), linha.Try("NotaEscrita", "").Replace(".", ","), linha.Try("NotaOral", "").Replace(".", ","), linha.Try("AdmitidoExameOral", False), exameRecuperacao.SujeitoExameOral, linha.Try("FaltouOral", False)))
        Next
        Return listaAlunos
    End Function

    ''' <summary>
    ''' Writes only the evaluation date and final grade of one enrolment, after resolving the exam
    ''' exactly as CarregaAlunosMatriculadosExame does; stored written and oral grades are left as
    ''' they are.
    ''' </summary>
    Sub GuardaClassificacaoFinal(ByVal disciplina As String, ByVal modulo As String, ByVal nomeEpoca As String, ByVal ano As Integer, ByVal inscricao As DTOAvaliacaoInscricoesERecuperacao) Implements IAvaliacaoERecup.GuardaClassificacaoFinal
        Dim epoca As DAL.EpocaRecuperacao = DAL.DB.Select().From(DAL.EpocaRecuperacao.Schema).Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano).And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca).ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection).FirstOrDefault
        Dim nomeLimpo As String = disciplina
        Dim idGrupoOpcao As Integer = 0
        If disciplina.Contains(" (Geral 10/11)") Then
            idGrupoOpcao = 21
            nomeLimpo = disciplina.Replace(" (Geral 10/11)", "")
        End If
        If disciplina.Contains(" (Esp. 10/11)") Then
            idGrupoOpcao = 24
            nomeLimpo = disciplina.Replace(" (Esp. 10/11)", "")
        End If
        If disciplina.Contains(" (Esp. 12)") Then
            idGrupoOpcao = 43
            nomeLimpo = disciplina.Replace(" (Esp. 12)", "")
        End If
        Dim disciplinaInovar As New DAL.Disciplina(DAL.Disciplina.Columns.NomeExtenso, nomeLimpo)
        ' An unknown subject or season ends the call with nothing saved.
        If disciplinaInovar.Pk_Disciplina = 0 OrElse epoca Is Nothing Then
            Return
        End If
        Dim exameRecuperacao As DAL.ExameRecuperacao = DAL.DB.Select().From(DAL.ExameRecuperacao.Schema) _
                                  .Where(DAL.ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo).And(DAL.ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disciplinaInovar.Pk_Disciplina) _
                                  .And(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(epoca.Pk_EpocaRecuperacao).And(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(idGrupoOpcao) _
                                  .ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection).FirstOrDefault
        If exameRecuperacao Is Nothing Then
            Return
        End If
        ' The student is found by the process number in the DTO, and the enrolment by that student
        ' together with the resolved exam.
        Dim aluno As New DALIDENT.IdentAluno(DALIDENT.IdentAluno.Columns.NumeroProcesso, inscricao.Processo)
        Dim inscricoes As DAL.InscricaoExame = DAL.DB.Select().From(DAL.InscricaoExame.Schema).Where(DAL.InscricaoExame.Columns.Fk_Aluno).IsEqualTo(aluno.Pk_IdentAluno).And(DAL.InscricaoExame.Columns.Fk_ExameRecuperacao).IsEqualTo(exameRecuperacao.Pk_ExameRecuperacao).ExecuteAsCollection(Of DAL.InscricaoExameCollection).FirstOrDefault
        ' The evaluation date is overwritten even when the grade below is cleared.
        inscricoes.DataAvaliacao = inscricao.DataAvaliacao
        ' Any non-numeric grade, such as empty text, clears the stored final grade instead of
        ' leaving the old value.
        If IsNumeric(inscricao.Nota) Then
            inscricoes.Nota = inscricao.Nota
        Else
            inscricoes.NotaHasValue = False
        End If
        inscricoes.Save()
    End Sub

    ''' <summary>
    ''' Saves the written and oral results of one enrolment, derives its final grade from them, and
    ''' stores the absence and oral-admission flags.
    ''' </summary>
    Sub GuardaAvaliacoes(ByVal disciplina As String, ByVal modulo As String, ByVal nomeEpoca As String, ByVal ano As Integer, ByVal inscricao As DTOAvaliacaoInscricoesERecuperacao) Implements IAvaliacaoERecup.GuardaAvaliacoes
        Dim epoca As DAL.EpocaRecuperacao = DAL.DB.Select().From(DAL.EpocaRecuperacao.Schema).Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano).And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca).ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection).FirstOrDefault
        Dim nomeLimpo As String = disciplina
        Dim idGrupoOpcao As Integer = 0
        If disciplina.Contains(" (Geral 10/11)") Then
            idGrupoOpcao = 21
            nomeLimpo = disciplina.Replace(" (Geral 10/11)", "")
        End If
        If disciplina.Contains(" (Esp. 10/11)") Then
            idGrupoOpcao = 24
            nomeLimpo = disciplina.Replace(" (Esp. 10/11)", "")
        End If
        If disciplina.Contains(" (Esp. 12)") Then
            idGrupoOpcao = 43
            nomeLimpo = disciplina.Replace(" (Esp. 12)", "")
        End If
        Dim disciplinaInovar As New DAL.Disciplina(DAL.Disciplina.Columns.NomeExtenso, nomeLimpo)
        If disciplinaInovar.Pk_Disciplina = 0 OrElse epoca Is Nothing Then
            Return
        End If
        Dim exameRecuperacao As DAL.ExameRecuperacao = DAL.DB.Select().From(DAL.ExameRecuperacao.Schema) _
                          .Where(DAL.ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo).And(DAL.ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disciplinaInovar.Pk_Disciplina) _
                          .And(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(epoca.Pk_EpocaRecuperacao).And(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(idGrupoOpcao) _
                          .ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection).FirstOrDefault
        If exameRecuperacao Is Nothing Then
            Return
        End If
        Dim aluno As New DALIDENT.IdentAluno(DALIDENT.IdentAluno.Columns.NumeroProcesso, inscricao.Processo)
        Dim inscricoes As DAL.InscricaoExame = DAL.DB.Select().From(DAL.InscricaoExame.Schema).Where(DAL.InscricaoExame.Columns.Fk_Aluno).IsEqualTo(aluno.Pk_IdentAluno).And(DAL.InscricaoExame.Columns.Fk_ExameRecuperacao).IsEqualTo(exameRecuperacao.Pk_ExameRecuperacao).ExecuteAsCollection(Of DAL.InscricaoExameCollection).FirstOrDefault
        inscricoes.DataAvaliacao = inscricao.DataAvaliacao
        ' A grade that is neither numeric nor empty leaves the stored value untouched; only empty
        ' text clears it.
        If IsNumeric(inscricao.NotaOral) Then
            inscricoes.NotaOral = inscricao.NotaOral
        End If
        If IsNumeric(inscricao.NotaEscrita) Then
            inscricoes.NotaEscrita = inscricao.NotaEscrita
        End If
        If inscricao.NotaOral = "" Then
            inscricoes.NotaOralHasValue = False
        End If
        If inscricao.NotaEscrita = "" Then
            inscricoes.NotaEscritaHasValue = False
        End If

        ' With an oral exam, both parts must be numeric and at least 8. The final grade is then
        ' their mean rounded half away from zero, so written 9 and oral 12 give 10.5 and a final
        ' grade of 11.
        If IsNumeric(inscricao.NotaOral) AndAlso IsNumeric(inscricao.NotaEscrita) AndAlso inscricao.SujeitoExameOral AndAlso CInt(inscricao.NotaOral) >= 8 AndAlso CInt(inscricao.NotaEscrita) >= 8 Then
            inscricoes.Nota = Math.Round((CDbl(inscricao.NotaEscrita) + CDbl(inscricao.NotaOral)) / 2, 0, MidpointRounding.AwayFromZero)
        ElseIf IsNumeric(inscricao.NotaEscrita) AndAlso Not inscricao.SujeitoExameOral AndAlso CInt(inscricao.NotaEscrita) >= 10 Then
            inscricoes.Nota = Math.Round(CDbl(inscricao.NotaEscrita), 0, MidpointRounding.AwayFromZero)
        Else
            If IsNumeric(inscricao.Nota) Then
                inscricoes.Nota = inscricao.Nota
            Else
                inscricoes.NotaHasValue = False
            End If

        End If
        ' The flags are copied without checks, so the DTO's values always replace the stored ones.
        inscricoes.FaltouOral = inscricao.FaltouOral
        inscricoes.Faltou = inscricao.Faltou
        inscricoes.AdmitidoExameOral = inscricao.Admitido
        inscricoes.Save()
    End Sub


    ''' <summary>
    ''' Copies each passing recovery grade of the season into the matching modules of the student's
    ''' HabilitacoesRecorrente subject entry, then recomputes that entry's final classification.
    ''' </summary>
    Sub ActualizarNotasHabilitacoes(ByVal nomeEpoca As String, ByVal ano As Integer) Implements IAvaliacaoERecup.ActualizarNotasHabilitacoes
        Dim epoca As DAL.EpocaRecuperacao = DAL.DB.Select().From(DAL.EpocaRecuperacao.Schema).Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano).And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca).ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection).FirstOrDefault

        ' A single joined query returns one row per enrolment of the season. Each row holds the
        ' exam's subject, group and module string, plus the student, grade and date.
        Dim exames As DataTable = DAL.DB.Select(DAL.ExameRecuperacao.Columns.Fk_Disciplina, DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar, DAL.ExameRecuperacao.Columns.IDsModulos, DAL.InscricaoExame.Columns.Fk_Aluno, DAL.InscricaoExame.Columns.Nota, DAL.InscricaoExame.Columns.DataAvaliacao).From(DAL.EpocaRecuperacao.Schema).InnerJoin(DAL.ExameRecuperacao.Fk_EpocaRecuperacaoColumn, DAL.EpocaRecuperacao.Pk_EpocaRecuperacaoColumn).InnerJoin(DAL.InscricaoExame.Fk_ExameRecuperacaoColumn, DAL.ExameRecuperacao.Pk_ExameRecuperacaoColumn).Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano).And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca).ExecuteDataSet.Tables(0)
        Dim qAlunos As List(Of Integer) = exames.Distinct(DAL.InscricaoExame.Columns.Fk_Aluno)
        ' Student ids are split into groups before the IN queries, and the later key lists are
        ' split into chunks of 2000, so no single query carries the whole id list.
        Dim qAlunosSplitted As List(Of List(Of Integer)) = UtilService.GetSplittedList(Of Integer)(qAlunos)
        Dim habilitacoes As New List(Of DAL.HabilitacoesRecorrente)
        For Each gr As List(Of Integer) In qAlunosSplitted
            habilitacoes.AddRange(DAL.DB.Select().From(DAL.HabilitacoesRecorrente.Schema).Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).In(gr).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteCollection).GetList)
        Next
        Dim habilitacoesSplitted As List(Of List(Of Integer)) = UtilService.GetSplittedList(Of Integer)(habilitacoes.Distinct(DAL.HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente), 2000)
        Dim disciplinas As New List(Of DAL.HabilitacoesRecorrenteDisciplina)
        For Each gr As List(Of Integer) In habilitacoesSplitted
            disciplinas.AddRange(DAL.DB.Select().From(DAL.HabilitacoesRecorrenteDisciplina.Schema).Where(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).In(gr).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinaCollection).GetList)
        Next
        Dim qidHabilitacoesDisciplinas As List(Of DAL.HabilitacoesRecorrenteDisciplina) = disciplinas
        ' The three levels (HabilitacoesRecorrente, subject entries, modules) are loaded before
        ' the loop, so the loop only searches these lists in memory until it saves.
        Dim qIdDisciplinaAlunoGrupoGeral As List(Of Integer) = qidHabilitacoesDisciplinas.Distinct(DAL.HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
        Dim qIdDiscAlunoGrupoGeralSplitted As List(Of List(Of Integer)) = UtilService.GetSplittedList(Of Integer)(qIdDisciplinaAlunoGrupoGeral, 2000)
        Dim modulos As New List(Of DAL.HabilitacoesRecorrenteDisciplinasModulo)
        For Each gr As List(Of Integer) In qIdDiscAlunoGrupoGeralSplitted
            modulos.AddRange(DAL.DB.Select().From(DAL.HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(gr).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinasModuloCollection).GetList)
        Next
        For Each linha As DataRow In exames.Rows
            Dim idDisciplina As Integer = linha(DAL.ExameRecuperacao.Columns.Fk_Disciplina)
            ' A null group reads as 0, the same id used for subjects that carry no suffix.
            Dim idGrupo As Integer = linha.Try(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar, 0)
            Dim idModulo As Integer = linha(DAL.ExameRecuperacao.Columns.IDsModulos)
            Dim idAluno As Integer = linha(DAL.InscricaoExame.Columns.Fk_Aluno)
            ' A missing grade reads as 0. Like any grade below 10, it makes the row skip without
            ' touching the student's records.
            Dim nota As Integer = linha.Try(Of Integer)(DAL.InscricaoExame.Columns.Nota, 0)
            Dim dataNota As DateTime = linha.Try(Of DateTime)(DAL.InscricaoExame.Columns.DataAvaliacao, New DateTime(1900, 1, 1))
            If nota < 10 Then
                Continue For
            End If
            ' Only the first HabilitacoesRecorrente row found for the student is used, and
            ' students with none are skipped.
            Dim habilitacao As DAL.HabilitacoesRecorrente = habilitacoes.Find(Function(x) x.Fk_Aluno = idAluno)
            If habilitacao Is Nothing Then
                Continue For
            End If
            ' The subject entry must match both subject and group, so an exam held under group 24
            ' updates only the entry kept under group 24.
            Dim alunoGrupoEDisciplinaHabilitacoes As DAL.HabilitacoesRecorrenteDisciplina = disciplinas.Find(Function(x) x.Fk_HabilitacoesRecorrente = habilitacao.Pk_HabilitacoesRecorrente And x.Fk_Disciplina = idDisciplina And x.Fk_GrupoOpcaoDisciplina = idGrupo)
            If alunoGrupoEDisciplinaHabilitacoes Is Nothing Then
                Continue For
            End If
            ' The module string picks the modules that get the grade. 123 sets modules 1, 2 and 3,
            ' 456 sets 4, 5 and 6, and 789 sets 7, 8 and 9. Any other value is taken as a single
            ' module number. Every chosen module gets the same grade and date and is saved at
            ' once.
            Select Case idModulo
                Case 123
                    Dim modulo1 As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = 1)
                    Dim modulo2 As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = 2)
                    Dim modulo3 As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = 3)
                    modulo1.Nota = nota
                    modulo1.DataNota = dataNota
                    modulo1.Save()
                    modulo2.Nota = nota
                    modulo2.DataNota = dataNota
                    modulo2.Save()
                    modulo3.Nota = nota
                    modulo3.DataNota = dataNota
                    modulo3.Save()
                Case 456
                    Dim modulo4 As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = 4)
                    Dim modulo5 As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = 5)
                    Dim modulo6 As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = 6)
                    modulo4.Nota = nota
                    modulo4.DataNota = dataNota
                    modulo4.Save()
                    modulo5.Nota = nota
                    modulo5.DataNota = dataNota
                    modulo5.Save()
                    modulo6.Nota = nota
                    modulo6.DataNota = dataNota
                    modulo6.Save()
                Case 789
                    Dim modulo7 As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = 7)
                    Dim modulo8 As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = 8)
                    Dim modulo9 As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = 9)
                    modulo7.Nota = nota
                    modulo7.DataNota = dataNota
                    modulo7.Save()
                    modulo8.Nota = nota
                    modulo8.DataNota = dataNota
                    modulo8.Save()
                    modulo9.Nota = nota
                    modulo9.DataNota = dataNota
                    modulo9.Save()
                Case Else
                    Dim outroModulo As DAL.HabilitacoesRecorrenteDisciplinasModulo = modulos.Find(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas And x.Fk_Modulo = idModulo)
                    outroModulo.Nota = nota
                    outroModulo.DataNota = dataNota
                    outroModulo.Save()
            End Select
            'calcula classificacao final
            Dim mods As DAL.HabilitacoesRecorrenteDisciplinasModuloCollection = New DAL.HabilitacoesRecorrenteDisciplinasModuloCollection().Where(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, alunoGrupoEDisciplinaHabilitacoes.Pk_HabilitacoesRecorrenteDisciplinas).Load
            Dim somaMods As Integer = 0
            Dim mediaMods As Double = 0
            For Each m As DAL.HabilitacoesRecorrenteDisciplinasModulo In mods
                ' A grade of 0 counts as not yet graded and is left out of both the count and the
                ' sum.
                If m.Nota <> 0 Then
                    somaMods += 1
                    mediaMods += m.Nota
                End If
            Next
            ' The classification is set only when every module has a nonzero grade. Modules graded
            ' 12, 13 and 14 give 39 / 3 = 13, and 12 and 13 give 12.5, which rounds to 13.
            ' Otherwise the stored value is kept, though the entry is still saved.
            If somaMods = mods.Count Then
                alunoGrupoEDisciplinaHabilitacoes.ClassificacaoFinal = Math.Round(mediaMods / somaMods, 0, MidpointRounding.AwayFromZero)
            End If
            alunoGrupoEDisciplinaHabilitacoes.Save()
        Next
    End Sub

    ''' <summary>
    '''  Actualiza ou cria o exame correcto para a classificação final de um aluno,
    '''  e associa o aluno ao exame correcto
    ''' </summary>
    ''' <param name="inscricao">O aluno</param>
    ''' <param name="idGrupo">
    '''  Grupo de opção de que se efectuou o exame
    ''' </param>
    Sub ActualizaExameNaInscricao(ByVal disciplina As String, ByVal modulo As String, ByVal nomeEpoca As String, ByVal ano As Integer, ByVal inscricao As DTOAvaliacaoInscricoesERecuperacao, ByVal idGrupo As Integer) Implements IAvaliacaoERecup.ActualizaExameNaInscricao
        ' Resolves the season and the exam the student is enrolled in now, using the group taken
        ' from the subject text as the other per-exam methods do.
        Dim epoca As DAL.EpocaRecuperacao = DAL.DB.Select().From(DAL.EpocaRecuperacao.Schema).Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano).And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca).ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection).FirstOrDefault
        Dim nomeLimpo As String = disciplina
        Dim idGrupoOpcao As Integer = 0
        If disciplina.Contains(" (Geral 10/11)") Then
            idGrupoOpcao = 21
            nomeLimpo = disciplina.Replace(" (Geral 10/11)", "")
        End If
        If disciplina.Contains(" (Esp. 10/11)") Then
            idGrupoOpcao = 24
            nomeLimpo = disciplina.Replace(" (Esp. 10/11)", "")
        End If
        If disciplina.Contains(" (Esp. 12)") Then
            idGrupoOpcao = 43
            nomeLimpo = disciplina.Replace(" (Esp. 12)", "")
        End If
        Dim disciplinaInovar As New DAL.Disciplina(DAL.Disciplina.Columns.NomeExtenso, nomeLimpo)
        If disciplinaInovar.Pk_Disciplina = 0 OrElse epoca Is Nothing Then
            Return
        End If
        Dim exameRecuperacaoOriginal As DAL.ExameRecuperacao = DAL.DB.Select().From(DAL.ExameRecuperacao.Schema) _
          .Where(DAL.ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo).And(DAL.ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disciplinaInovar.Pk_Disciplina) _
          .And(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(epoca.Pk_EpocaRecuperacao).And(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(idGrupoOpcao) _
          .ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection).FirstOrDefault
        If exameRecuperacaoOriginal Is Nothing Then
            Return
        End If
        ' The target exam shares module, subject and season with the original but uses the idGrupo
        ' argument. When idGrupo equals the group taken from the subject text, it is the original
        ' exam itself.
        Dim exameDaClassificacaoFinal As DAL.ExameRecuperacao = DAL.DB.Select().From(DAL.ExameRecuperacao.Schema) _
                          .Where(DAL.ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo).And(DAL.ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disciplinaInovar.Pk_Disciplina) _
                          .And(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(epoca.Pk_EpocaRecuperacao).And(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(idGrupo) _
                          .ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection).FirstOrDefault
        ' A zero key counts as no exam at all. The new exam takes its module, subject, dates,
        ' rooms and times from the original.
        If exameDaClassificacaoFinal Is Nothing OrElse exameDaClassificacaoFinal.Pk_ExameRecuperacao = 0 Then
            'não exite ainda um exame na disciplina, grupo e epoca em questão. criamos...
            exameDaClassificacaoFinal = New DAL.ExameRecuperacao
            exameDaClassificacaoFinal.IDsModulos = exameRecuperacaoOriginal.IDsModulos
            exameDaClassificacaoFinal.Fk_Disciplina = exameRecuperacaoOriginal.Fk_Disciplina
            exameDaClassificacaoFinal.Fk_EpocaRecuperacao = epoca.Pk_EpocaRecuperacao
            exameDaClassificacaoFinal.Fk_GrupoOpcaoDisciplinar = idGrupo
            exameDaClassificacaoFinal.DataExEscrito = exameRecuperacaoOriginal.DataExEscrito
            exameDaClassificacaoFinal.DataExOral = exameRecuperacaoOriginal.DataExOral
            exameDaClassificacaoFinal.SalaExEscrito = exameRecuperacaoOriginal.SalaExEscrito
            exameDaClassificacaoFinal.SalaExOral = exameRecuperacaoOriginal.SalaExOral
            exameDaClassificacaoFinal.HoraExEscrito = exameRecuperacaoOriginal.HoraExEscrito
            exameDaClassificacaoFinal.HoraExOral = exameRecuperacaoOriginal.HoraExOral
            ' The new exam is marked as having no oral part, whatever the original had.
            exameDaClassificacaoFinal.SujeitoExameOral = False
            ' Saved here, before the enrolment is moved, so that its key exists when the enrolment
            ' is pointed at it.
            exameDaClassificacaoFinal.Save()
        End If
        Dim aluno As New DALIDENT.IdentAluno(DALIDENT.IdentAluno.Columns.NumeroProcesso, inscricao.Processo)
        ' The enrolment is found under the original exam and moved by changing its exam key, so
        ' its grades and flags go with it. It then no longer appears under the original exam.
        Dim inscricoes As DAL.InscricaoExame = DAL.DB.Select().From(DAL.InscricaoExame.Schema).Where(DAL.InscricaoExame.Columns.Fk_Aluno).IsEqualTo(aluno.Pk_IdentAluno).And(DAL.InscricaoExame.Columns.Fk_ExameRecuperacao).IsEqualTo(exameRecuperacaoOriginal.Pk_ExameRecuperacao).ExecuteAsCollection(Of DAL.InscricaoExameCollection).FirstOrDefault
        inscricoes.Fk_ExameRecuperacao = exameDaClassificacaoFinal.Pk_ExameRecuperacao
        inscricoes.Save()
    End Sub

    ''' <summary>
    '''  Todos os presentes num exame de recuperação
    ''' </summary>
    ''' <param name="nomeEpoca">Época dos exames a usar</param>
    ''' <param name="ano">Ano lectivo em que os exames se efectuaram</param>
    ''' <returns>DataTable de apresentação directa de todos os presentes no exame</returns>
    Function CarregaAlunosMatriculadosEpoca(ByVal nomeEpoca As String, ByVal ano As Integer) As System.Data.DataTable Implements IAvaliacaoERecup.CarregaAlunosMatriculadosEpoca
        ' Every column is text, so dates, grades and flags are formatted for display as each row
        ' is added.
        Dim retorno As New DataTable
        retorno.Columns.Add("Processo", GetType(String))
        retorno.Columns.Add("Nome", GetType(String))
        retorno.Columns.Add("Disciplina", GetType(String))
        retorno.Columns.Add("Modulo", GetType(String))
        retorno.Columns.Add("Data Avaliacao", GetType(String))
        retorno.Columns.Add("Nota Escrita", GetType(String))
        retorno.Columns.Add("Faltou Escrita", GetType(String))
        retorno.Columns.Add("Admitido Prova Oral", GetType(String))
        retorno.Columns.Add("Nota Oral", GetType(String))
        retorno.Columns.Add("Faltou Oral", GetType(String))
        retorno.Columns.Add("Nota Final", GetType(String))
        retorno.AcceptChanges()

        ' Selects every column of the season, exam and enrolment join for the given year and
        ' season name, giving one row per enrolment.
        Dim exames As DataTable = DAL.DB.Select("*").From(DAL.EpocaRecuperacao.Schema).InnerJoin(DAL.ExameRecuperacao.Fk_EpocaRecuperacaoColumn, DAL.EpocaRecuperacao.Pk_EpocaRecuperacaoColumn).InnerJoin(DAL.InscricaoExame.Fk_ExameRecuperacaoColumn, DAL.ExameRecuperacao.Pk_ExameRecuperacaoColumn).Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano).And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca).ExecuteDataSet.Tables(0)
        exames.UnNullify()
        Dim qAlunos As List(Of Integer) = exames.Distinct(DAL.InscricaoExame.Columns.Fk_Aluno)
        ' Student numbers and names are fetched in one query for all students in the result, then
        ' matched per row in memory.
        Dim aluno As List(Of DALIDENT.IdentAluno) = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(qAlunos).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection).GetList
        For Each linha As DataRow In exames.Rows
            Dim idAluno As Integer = linha(DAL.InscricaoExame.Columns.Fk_Aluno)
            Dim linhaAluno As DALIDENT.IdentAluno = aluno.Find(Function(x) x.Pk_IdentAluno = idAluno)
            Dim idDisciplina As Integer = linha.Try(DAL.ExameRecuperacao.Columns.Fk_Disciplina, 0)
            Dim idModulo As Integer = linha.Try(DAL.ExameRecuperacao.Columns.IDsModulos, 0)
            ' The subject is loaded by id for each row separately, so a season with many
            ' enrolments makes one subject lookup per row.
            Dim disciplina As New DAL.Disciplina(idDisciplina)

            ' Flags show as Sim or Não, grades get a comma decimal separator, and a missing date
            ' falls back to 1900-01-01. The Modulo column shows the raw module string, such as 123
            ' for an exam covering three modules.
            retorno.Rows.Add(linhaAluno.NumeroProcesso, linhaAluno.Nome, disciplina.NomeExtenso, idModulo, linha.Try(Of DateTime)("DataAvaliacao", New DateTime(1900, 1, 1)), linha.Try("NotaEscrita").Replace(".", ","), If(linha.Try(Of Boolean)("Faltou", False), "Sim", "Não"), If(linha.Try(Of Boolean)("AdmitidoExameOral", False), "Sim", "Não"), linha.Try("NotaOral").Replace(".", ","), If(linha.Try(Of Boolean)("FaltouOral", False), "Sim", "Não"), linha.Try("Nota").Replace(".", ","))
        Next
        Return retorno
    End Function
End Class
End Namespace
