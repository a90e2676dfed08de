' Serves the calendar of recovery exams for a season, named by NomeEpoca and Ano, to a client
' application, and applies the client's edits back to the database. The load method batch-queries
' the exams, subjects, teacher links and room links and then joins them in memory into
' DTOExameCalendario objects. The other methods take such a DTO back and find the stored exam
' again from four values: the module code, the subject name with its group suffix removed, the
' season, and the group code. That decoding mirrors the suffixes the load method appends, so the
' two mappings must stay in step.
Imports InovarMais.Core.Extensions.Collections
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs

Namespace Services
''' <summary>
''' Holds no fields, so every call stands alone and each method reloads what it needs from the
''' database.
''' </summary>
Public Class CalendarioERecuperacaoService
    Implements ICalendarioER


    ''' <summary>
    ''' Returns an empty list when the season is unknown or has no exams. Otherwise it returns one
    ''' DTO per exam, in the order the exam collection was loaded.
    ''' </summary>
    Public Function CarregaExamesDaEpoca(nomeEpoca As String, ano As Integer) As System.Collections.Generic.List(Of RecorrenteService.DALDTOs.DTOExameCalendario) Implements ICalendarioER.CarregaExamesDaEpoca
        Dim listaComDTO = New List(Of DTOExameCalendario)

        'Criar a lista com os dados para devolver à client
        Dim util = New UtilService

        'passo 1 - ir buscar a EpocaRecuperacao
        Dim epoca = DB.Select().From(DAL.EpocaRecuperacao.Schema) _
            .Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano) _
            .And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca) _
            .ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection)().FirstOrDefault()

        ' Several seasons could match the year and name, but only the first one returned is used.
        If (epoca Is Nothing) Then
            Return listaComDTO
        End If

        'ir buscar todos os exames que existem para a epoca 
        Dim listaExames = New ExameRecuperacaoCollection()
        ' The filter must be set before Load(), because Load() runs the query with the filters set
        ' so far.
        listaExames.Where(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao, epoca.Pk_EpocaRecuperacao)
        listaExames.Load()

        If (listaExames.Count = 0) Then
            Return listaComDTO
        End If

        'Obter as disciplinas
        Dim ids = Lists.Distinct(listaExames, DAL.ExameRecuperacao.Columns.Fk_Disciplina)
        ' The exam keys drive both link queries below, so teachers and rooms for the whole season
        ' are fetched in two queries instead of two per exam.
        Dim idsExames = Lists.Distinct(listaExames, DAL.ExameRecuperacao.Columns.Pk_ExameRecuperacao)

        Dim listaDisciplinas = New DisciplinaCollection().Where(DAL.Disciplina.Columns.Pk_Disciplina, [SubSonic].Comparison.In, ids) _
            .Load().GetList()

        ' The teacher links are kept in memory, because the loop below groups them by exam with
        ' FindAll.
        Dim listaProfMarcados = New ProfessorExameRecuperacaoCollection() _
            .Where(DAL.ProfessorExameRecuperacao.Columns.Fk_ExameRecuperacao, [SubSonic].Comparison.In, idsExames) _
            .Load().GetList()

        Dim idsProfessores = Lists.Distinct(listaProfMarcados, DAL.ProfessorExameRecuperacao.Columns.Fk_Professor)

        Dim listaProfessores = New List(Of DALIDENT.Professor)()
        ' This guard skips the professor query when no exam has a teacher, so the list stays empty
        ' rather than running an IN filter with no values.
        If (idsProfessores.Count > 0) Then
            listaProfessores = New DALIDENT.ProfessorCollection() _
                 .Where(DALIDENT.Professor.Columns.Pk_Professor, [SubSonic].Comparison.In, idsProfessores) _
                .Load().GetList()
        End If


        ' The room links carry the per-exam Lutacao and Ordem values that go into each DTOSala, so
        ' the links are kept as well as the rooms they point to.
        Dim listaSalasAssociadas = New SalaNoExameCollection() _
            .Where(DAL.SalaNoExame.Columns.Fk_ExameRecuperacao, [SubSonic].Comparison.In, idsExames) _
            .Load().GetList()

        Dim idsSalas = Lists.Distinct(listaSalasAssociadas, DAL.SalaNoExame.Columns.Fk_SalaParaExame)

        Dim listaSalas = New List(Of DAL.SalaParaExame)()
        If (idsSalas.Count > 0) Then
            listaSalas = New SalaParaExameCollection() _
                 .Where(DAL.SalaParaExame.Columns.Pk_SalaParaExame, [SubSonic].Comparison.In, idsSalas) _
                .Load().GetList()
        End If


        'Para cada exame - completar a informação na app client
        For Each exame As DAL.ExameRecuperacao In listaExames

            ' Each lookup below searches the lists loaded above, so building an exam's DTO issues
            ' no further queries.
            Dim disc = listaDisciplinas.Find(Function(x) x.Pk_Disciplina = exame.Fk_Disciplina)
            Dim profExames = listaProfMarcados.FindAll(Function(x) x.Fk_ExameRecuperacao = exame.Pk_ExameRecuperacao)
            Dim idsProf = Lists.Distinct(profExames, DAL.ProfessorExameRecuperacao.Columns.Fk_Professor)
            ' An exam's teacher list holds only professors that were actually loaded, so a link
            ' whose professor row is absent is dropped silently.
            Dim listaTeachersOfThisExame = listaProfessores.FindAll(Function(x) idsProf.Contains(x.Pk_Professor))

            Dim nomeDisciplina As String = disc.NomeExtenso
            ' The group code is turned into a visible suffix so the client can tell apart exams of
            ' the same subject. For example, subject "Matemática" with code 24 becomes "Matemática
            ' (Esp. 10/11)". Any other code leaves the name unchanged, and the save and lookup
            ' methods then search with group code 0.
            Select Case exame.Fk_GrupoOpcaoDisciplinar
                Case 21
                    nomeDisciplina &= " (Geral 10/11)"
                Case 24
                    nomeDisciplina &= " (Esp. 10/11)"
                Case 43
                    nomeDisciplina &= " (Esp. 12)"

            End Select

            'obter as salas do exame
            Dim salasDoExame = listaSalasAssociadas.FindAll(Function(x) x.Fk_ExameRecuperacao = exame.Pk_ExameRecuperacao)

            Dim listaSalasDTO = New List(Of DTOSala)
            Dim StringLista = ""
            ' Builds two room views at once: a flat text of designations and a DTOSala list. With
            ' rooms A then B, StringLista becomes "A; B; ", trailing separator included.
            For Each sn In salasDoExame
                Dim sala = listaSalas.Find(Function(x) x.Pk_SalaParaExame = sn.Fk_SalaParaExame)
                StringLista &= sala.Designacao & "; "
                listaSalasDTO.Add(New DTOSala(sala.Designacao, sn.Lutacao, sn.Ordem))
            Next


            ' Optional hour and oral-room values are passed through util.TryGetValue with "" as
            ' its second argument, while the dates are passed on as they are.
            listaComDTO.Add(New DTOExameCalendario(nomeDisciplina, exame.IDsModulos, exame.DataExEscrito, _
            util.TryGetValue(exame.HoraExEscrito, ""), StringLista, listaTeachersOfThisExame, _
            exame.DataExOral, util.TryGetValue(exame.HoraExOral, ""), util.TryGetValue(exame.SalaExOral, ""), exame.SujeitoExameOral, listaSalasDTO))

        Next

        ' The list holds DTOs only, so later edits to it never reach the database.
        Return listaComDTO
    End Function

    ''' <summary>
    ''' Updates the written and oral exam details of one stored exam and then syncs its teacher
    ''' links to the DTO's ListaProfessores. It returns silently when the season, the subject or the
    ''' exam cannot be found.
    ''' </summary>
    Public Sub GuardaAlteracoesExame(nomeDisciplina As String, exame As DTOExameCalendario, nomeEpoca As String, ano As Integer) Implements ICalendarioER.GuardaAlteracoesExame
        'Obter o exame e atualizar
        Dim pk_disc = 0

        ' The checks below are independent Ifs, so when a name contains more than one suffix, the
        ' last matching one sets pk_disc and the search name.
        Dim nomeDisciplinaAPesquisar = nomeDisciplina

        If (nomeDisciplina.Contains(" (Geral 10/11)")) Then
            pk_disc = 21
            nomeDisciplinaAPesquisar = nomeDisciplina.Replace(" (Geral 10/11)", "")
        End If
        If (nomeDisciplina.Contains(" (Esp. 10/11)")) Then
            pk_disc = 24
            nomeDisciplinaAPesquisar = nomeDisciplina.Replace(" (Esp. 10/11)", "")
        End If
        If (nomeDisciplina.Contains(" (Esp. 12)")) Then
            pk_disc = 43
            nomeDisciplinaAPesquisar = nomeDisciplina.Replace(" (Esp. 12)", "")
        End If

        ' The constructor looks up the subject by its full name. When no subject matches,
        ' Pk_Disciplina stays 0, and the next check relies on that.
        Dim disc = New Disciplina(Disciplina.Columns.NomeExtenso, nomeDisciplinaAPesquisar)

        Dim epoca = DB.Select().From(DAL.EpocaRecuperacao.Schema) _
            .Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano) _
            .And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca) _
            .ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection)().FirstOrDefault()

        ' When the subject or the season is unknown, nothing is changed.
        If (epoca Is Nothing OrElse disc.Pk_Disciplina = 0) Then
            Return
        End If

        ' The lookup uses exame.Modulo as it is now stored, so the DTO must still hold the exam's
        ' current module code.
        Dim exameOriginal = DB.Select().From(DAL.ExameRecuperacao.Schema) _
            .Where(DAL.ExameRecuperacao.Columns.IDsModulos).IsEqualTo(exame.Modulo) _
            .And(DAL.ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disc.Pk_Disciplina) _
            .And(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(epoca.Pk_EpocaRecuperacao) _
            .And(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(pk_disc) _
            .ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection)().FirstOrDefault()


        'Este exame não existe
        If (exameOriginal Is Nothing OrElse exameOriginal.Pk_ExameRecuperacao = 0) Then
            Return
        End If

        'serve para guarda o valor da ligação
        exameOriginal.HoraExEscrito = exame.HoraExEscrito
        exameOriginal.SalaExEscrito = exame.SalaExEscrito
        ' 1 January 1900 serves as the "no date" marker from the client. It clears the stored
        ' written date instead of saving that marker as a real date.
        If (Not exame.DataExEscrito = New Date(1900, 1, 1)) Then
            exameOriginal.DataExEscrito = exame.DataExEscrito
        Else
            exameOriginal.DataExEscritoHasValue = False
        End If


        exameOriginal.HoraExOral = exame.HoraExOral
        exameOriginal.SalaExOral = exame.SalaExOral

        ' The oral date follows the same rule: the 1900-01-01 marker clears it, and any other
        ' value is stored.
        If (Not exame.DataExOral = New Date(1900, 1, 1)) Then
            exameOriginal.DataExOral = exame.DataExOral
        Else
            exameOriginal.DataExOralHasValue = False
        End If

        exameOriginal.SujeitoExameOral = exame.SujeitoExameOral

        ' The exam fields are saved before the teacher links are touched, so a failure while
        ' syncing links still leaves the new dates and rooms saved.
        exameOriginal.Save()

        'apagar PES que devem ser apagados - com base na lista de exameOriginal e de exame.Professores => se existir um Prof com exameOriginal.Fk_Professor mas não estiver na lista, então apaga o PES
        Dim listaProfessores = New ProfessorExameRecuperacaoCollection() _
           .Where(DAL.ProfessorExameRecuperacao.Columns.Fk_ExameRecuperacao, exameOriginal.Pk_ExameRecuperacao) _
           .Load().GetList()

        ' Distinct stops a professor listed twice in the DTO from getting two link rows. An empty
        ' ListaProfessores makes the code below delete every link of the exam.
        Dim idsProf = (From d In exame.ListaProfessores Select d.Pk_Professor).Distinct()

        Dim listaIdspesApagar = New List(Of Integer)

        For Each pes As DAL.ProfessorExameRecuperacao In listaProfessores

            ' A link is removed when its professor no longer appears in the DTO. Its row key is
            ' collected so all such links go in one delete.
            If Not ((idsProf).Contains(pes.Fk_Professor)) Then
                listaIdspesApagar.Add(pes.Pk_ProfessorExameRecuperacao)
            End If

        Next

        ' Skipping the delete when nothing was collected avoids running an IN clause with no
        ' values.
        If (listaIdspesApagar.Count > 0) Then
            DB.Delete() _
                  .From(DAL.ProfessorExameRecuperacao.Schema) _
                    .Where(DAL.ProfessorExameRecuperacao.Columns.Pk_ProfessorExameRecuperacao).In(listaIdspesApagar) _
                    .Execute()
        End If

        'Adiciona os que falta
        'Criar novas ligações 
        For Each ProfId As Integer In idsProf

            ' Matches against the links loaded before the delete. A removed link always belongs to
            ' a professor outside idsProf, so this check never finds one.
            Dim pes = listaProfessores.Find(Function(x) x.Fk_Professor = ProfId)

            If Not (pes Is Nothing) Then
                'Já existe
            Else
                Dim pesnovo = New DAL.ProfessorExameRecuperacao()
                pesnovo.Fk_Professor = ProfId
                pesnovo.Fk_ExameRecuperacao = exameOriginal.Pk_ExameRecuperacao
                pesnovo.Save()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Finds the exam exactly as GuardaAlteracoesExame does, then returns the student records of
    ''' its registrations. It returns an empty list when the season, the subject or the exam is
    ''' missing, or when nobody is registered.
    ''' </summary>
    Public Function CarregaAlunosDoExame(nomeDisciplina As String, exame As RecorrenteService.DALDTOs.DTOExameCalendario, nomeEpoca As String, ano As Integer) As System.Collections.Generic.List(Of DALIDENT.IdentAluno) Implements ICalendarioER.CarregaAlunosDoExame
        'Obter o exame
        Dim pk_disc = 0

        Dim nomeDisciplinaAPesquisar = nomeDisciplina

        If (nomeDisciplina.Contains(" (Geral 10/11)")) Then
            pk_disc = 21
            nomeDisciplinaAPesquisar = nomeDisciplina.Replace(" (Geral 10/11)", "")
        End If
        If (nomeDisciplina.Contains(" (Esp. 10/11)")) Then
            pk_disc = 24
            nomeDisciplinaAPesquisar = nomeDisciplina.Replace(" (Esp. 10/11)", "")
        End If
        If (nomeDisciplina.Contains(" (Esp. 12)")) Then
            pk_disc = 43
            nomeDisciplinaAPesquisar = nomeDisciplina.Replace(" (Esp. 12)", "")
        End If

        ' An unmatched subject name leaves Pk_Disciplina at 0, and this method then returns an
        ' empty list.
        Dim disc = New Disciplina(Disciplina.Columns.NomeExtenso, nomeDisciplinaAPesquisar)

        Dim epoca = DB.Select().From(DAL.EpocaRecuperacao.Schema) _
            .Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano) _
            .And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca) _
            .ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection)().FirstOrDefault()

        If (epoca Is Nothing OrElse disc.Pk_Disciplina = 0) Then
            Return New List(Of DALIDENT.IdentAluno)()
        End If

        Dim exameOriginal = DB.Select().From(DAL.ExameRecuperacao.Schema) _
            .Where(DAL.ExameRecuperacao.Columns.IDsModulos).IsEqualTo(exame.Modulo) _
            .And(DAL.ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disc.Pk_Disciplina) _
            .And(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(epoca.Pk_EpocaRecuperacao) _
            .And(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(pk_disc) _
            .ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection)().FirstOrDefault()


        'Este exame não existe
        If (exameOriginal Is Nothing OrElse exameOriginal.Pk_ExameRecuperacao = 0) Then
            Return New List(Of DALIDENT.IdentAluno)()
        End If

        'Encontrar todas as inscrições para este exame
        Dim listaInscrições = New InscricaoExameCollection()
        ' As with the exams above, the filter is applied before Load() runs the query.
        listaInscrições.Where(DAL.InscricaoExame.Columns.Fk_ExameRecuperacao, exameOriginal.Pk_ExameRecuperacao)
        listaInscrições.Load()

        ' A student registered more than once appears once in the result, because only distinct
        ' Fk_Aluno values are queried.
        Dim idsAlunos = Lists.Distinct(listaInscrições, DAL.InscricaoExame.Columns.Fk_Aluno)

        ' This early return also keeps the student query from running an IN filter with no values.
        If (idsAlunos.Count = 0) Then
            Return New List(Of DALIDENT.IdentAluno)()
        End If

        'Carregar os alunos que pode
        Dim listaAlunos = New DALIDENT.IdentAlunoCollection() _
            .Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno, [SubSonic].Comparison.In, idsAlunos) _
            .Load().GetList()
        Return listaAlunos
    End Function


    ''' <summary>
    ''' Deletes every recovery exam, in any season, that has no registration, and writes one Log row
    ''' per exam before deleting.
    ''' </summary>
    Public Sub ApagaExamesSemInscricoes() Implements ICalendarioER.ApagaExamesSemInscricoes

        ' In the left outer join, an exam without registrations gets a null Pk_InscricaoExame, so
        ' filtering on IsNull keeps exactly those exams.
        Dim examesSemInsc = DB.Select().From(DAL.ExameRecuperacao.Schema) _
              .LeftOuterJoin(DAL.InscricaoExame.Fk_ExameRecuperacaoColumn, DAL.ExameRecuperacao.Pk_ExameRecuperacaoColumn) _
              .Where(DAL.InscricaoExame.Columns.Pk_InscricaoExame).IsNull() _
             .ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection)()

        Dim listaIdsApagar As List(Of Integer) = New List(Of Integer)()
        'Oracle não está a dar colunas do qual não tem codigo tal como "Pk_InscricaoExame" e o toString é em branco
        For Each exame As DAL.ExameRecuperacao In examesSemInsc
            ' Each exam's full row is stored as XML in the log, so the content of a deleted exam
            ' can still be looked up afterwards.
            Dim registoLog = New Log
            registoLog.Assuntos = "Exame Apagado"
            registoLog.Descricao = exame.ToXML()
            registoLog.Data = DateTime.Now
            registoLog.ProgressKey = "0"
            registoLog.Save()
            listaIdsApagar.Add(exame.Pk_ExameRecuperacao)
        Next
        'tem que se comspuir as listas para oracle para apagar corretamente
        If (listaIdsApagar.Count > 0) Then
            ' All exams are deleted in a single statement after every log row is saved, so each
            ' deleted exam has a log entry first. The delete removes only ExameRecuperacao rows;
            ' their teacher and room links are not touched here.
            DB.Delete().From(DAL.ExameRecuperacao.Schema).Where(
                DAL.ExameRecuperacao.Columns.Pk_ExameRecuperacao) _
                            .In(listaIdsApagar).Execute()
        End If
    End Sub


    ''' <summary>
    ''' Changes the stored module code of one exam and returns the new code, or "" when the season,
    ''' the subject or the exam cannot be found. The subject name, with its suffix, comes from
    ''' exame.Disciplina instead of a separate parameter.
    ''' </summary>
    Public Function AlteraCodigoExame(exame As DTOExameCalendario, nomeEpoca As String, ano As Integer, newIDsModulos As String) As String Implements ICalendarioER.AlteraCodigoExame
        Dim pk_disc = 0

        Dim nomeDisciplinaAPesquisar = exame.Disciplina

        If (exame.Disciplina.Contains(" (Geral 10/11)")) Then
            pk_disc = 21
            nomeDisciplinaAPesquisar = exame.Disciplina.Replace(" (Geral 10/11)", "")
        End If
        If (exame.Disciplina.Contains(" (Esp. 10/11)")) Then
            pk_disc = 24
            nomeDisciplinaAPesquisar = exame.Disciplina.Replace(" (Esp. 10/11)", "")
        End If
        If (exame.Disciplina.Contains(" (Esp. 12)")) Then
            pk_disc = 43
            nomeDisciplinaAPesquisar = exame.Disciplina.Replace(" (Esp. 12)", "")
        End If

        Dim disc = New Disciplina(Disciplina.Columns.NomeExtenso, nomeDisciplinaAPesquisar)

        Dim epoca = DB.Select().From(DAL.EpocaRecuperacao.Schema) _
            .Where(DAL.EpocaRecuperacao.Columns.Ano).IsEqualTo(ano) _
            .And(DAL.EpocaRecuperacao.Columns.NomeEpoca).IsEqualTo(nomeEpoca) _
            .ExecuteAsCollection(Of DAL.EpocaRecuperacaoCollection)().FirstOrDefault()

        If (epoca Is Nothing OrElse disc.Pk_Disciplina = 0) Then
            Return ""
        End If

        ' The search uses the old code in exame.Modulo, so the DTO must not be updated to
        ' newIDsModulos before this call.
        Dim exameOriginal = DB.Select().From(DAL.ExameRecuperacao.Schema) _
            .Where(DAL.ExameRecuperacao.Columns.IDsModulos).IsEqualTo(exame.Modulo) _
            .And(DAL.ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disc.Pk_Disciplina) _
            .And(DAL.ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(epoca.Pk_EpocaRecuperacao) _
            .And(DAL.ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(pk_disc) _
            .ExecuteAsCollection(Of DAL.ExameRecuperacaoCollection)().FirstOrDefault()


        'Este exame não existe
        If (exameOriginal Is Nothing OrElse exameOriginal.Pk_ExameRecuperacao = 0) Then
            Return ""
        End If

        'Guardar
        exameOriginal.IDsModulos = newIDsModulos

        ' No check is made that another exam in the same season already uses newIDsModulos. Two
        ' exams sharing a code would make the first-match lookups above ambiguous.
        exameOriginal.Save()

        Return newIDsModulos
    End Function

End Class
End Namespace
