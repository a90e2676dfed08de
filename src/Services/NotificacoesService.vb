Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Collections
Imports SubSonic
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DALIDENT
Imports RecorrenteService.DALDTOs

Namespace Services

    Public Class NotificacoesService

        ''' <summary>
        ''' Builds groups of received ("R") and sent ("E") notifications for one professor. Bodies
        ''' are loaded once per direction and then filtered in memory for each distinct header row.
        ''' </summary>
        Public Function DaListaNotificacoesDoProfessor(ByVal idProfessorProf As Integer) As List(Of DTONotificacaoProfessor)

            Dim retVal As New List(Of DTONotificacaoProfessor)

            ' Every body where the professor is the recipient, including ones the recipient
            ' deleted. The deleted ones are filtered out again per group below.
            Dim notificacaoCorpoEnviadasProf As List(Of NotificacaoProfessor) = New NotificacaoProfessorCollection().Where(NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioProfissional, idProfessorProf).Load.GetList

            ' Every body the professor sent, including deleted ones. The sent loop filters these
            ' by Apagado.
            Dim notificacaoCorpoEnviadasProfessor As List(Of NotificacaoProfessor) = New NotificacaoProfessorCollection().Where(NotificacaoProfessor.Columns.Fk_ProfessorProfissional, idProfessorProf).Load.GetList

            ' One row per distinct (Data, sender alunos id, sender professional id) for received
            ' notifications the recipient has not deleted, newest date first. Each row becomes one
            ' group in the result.
            Dim notificacoesEnviadasProf = DALIDENT.DB.Select("Distinct " & NotificacaoProfessor.Columns.Data, NotificacaoProfessor.Columns.Fk_ProfessorAlunos, NotificacaoProfessor.Columns.Fk_ProfessorProfissional).From(NotificacaoProfessor.Schema).Where(NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioProfissional).IsEqualTo(idProfessorProf).And(NotificacaoProfessor.Columns.ApagadoDestinatario).IsEqualTo(0).OrderDesc(NotificacaoProfessor.Columns.Data).ExecuteDataSet().Tables(0)

            ' The same kind of header set for sent notifications, keyed on the recipient ids and
            ' filtered on the sender's own Apagado flag.
            Dim notificacoesEnviadasEProf = DALIDENT.DB.Select("Distinct " & NotificacaoProfessor.Columns.Data, NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioAlunos, NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioProfissional).From(NotificacaoProfessor.Schema).Where(NotificacaoProfessor.Columns.Fk_ProfessorProfissional).IsEqualTo(idProfessorProf).And(NotificacaoProfessor.Columns.Apagado).IsEqualTo(0).OrderDesc(NotificacaoProfessor.Columns.Data).ExecuteDataSet().Tables(0)


            For Each notificacoesRow As DataRow In notificacoesEnviadasProf.Rows

                Dim idProfessor As Integer = notificacoesRow(NotificacaoProfessor.Columns.Fk_ProfessorAlunos)
                Dim data As Date = notificacoesRow(NotificacaoProfessor.Columns.Data)
                Dim idProfessorProfissional As Integer = notificacoesRow(NotificacaoProfessor.Columns.Fk_ProfessorProfissional)

                Dim notificacoesCorpoTemp As New List(Of NotificacaoProfessor)

                ' A nonzero professional sender id takes precedence. Otherwise the group matches
                ' on the alunos id. For example, a row with professional 0 and alunos 7 collects
                ' that day's bodies from alunos 7.
                If Not idProfessorProfissional = 0 Then
                    ' Comparing only .Date means bodies from any time on the header's day fall
                    ' into the group.
                    notificacoesCorpoTemp = notificacaoCorpoEnviadasProf.FindAll(Function(x) x.Fk_ProfessorProfissional = idProfessorProfissional And x.Data.Date = data.Date And x.ApagadoDestinatario = False)
                Else
                    notificacoesCorpoTemp = notificacaoCorpoEnviadasProf.FindAll(Function(x) x.Fk_ProfessorAlunos = idProfessor And x.Data.Date = data.Date And x.ApagadoDestinatario = False)
                End If

                Dim lstTemp As New List(Of DTONotificacoes)

                For Each notificacoesCorpoRow As NotificacaoProfessor In notificacoesCorpoTemp
                    ' Runs one query per body. Only whether it returns any attachment is kept, as
                    ' the flag on the DTO.
                    Dim listaAnexos As DALIMAGENS.AnexosNotificacoesProfessoreCollection = (New DALIMAGENS.AnexosNotificacoesProfessoreCollection).Where(DALIMAGENS.AnexosNotificacoesProfessore.Columns.Fk_NotificacaoProfessor, notificacoesCorpoRow.Pk_NotificacaoProfessor).Load
                    lstTemp.Add(New DTONotificacoes(notificacoesCorpoRow.Pk_NotificacaoProfessor, notificacoesCorpoRow.Fk_ProfessorAlunos, notificacoesCorpoRow.Fk_ProfessorProfissional, notificacoesCorpoRow.Data, "R", listaAnexos.Count > 0, notificacoesCorpoRow.Assunto, notificacoesCorpoRow.Notificacao, notificacoesCorpoRow.Hora))
                Next

                ' The group is added even when no body matched, giving an empty inner list.
                retVal.Add(New DTONotificacaoProfessor(idProfessor, idProfessorProfissional, data, "R", lstTemp))

            Next

            ' Mirrors the received loop, but matches on recipient ids and the Apagado flag, and
            ' marks each group "E".
            For Each notificacoesRow As DataRow In notificacoesEnviadasEProf.Rows

                Dim idProfessorDestinatarioAlunos As Integer = notificacoesRow(NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioAlunos)
                Dim data As Date = notificacoesRow(NotificacaoProfessor.Columns.Data)
                Dim idProfessorDestinatarioProfissional As Integer = notificacoesRow(NotificacaoProfessor.Columns.Fk_ProfessorDestinatarioProfissional)

                Dim notificacoesCorpoTemp As New List(Of NotificacaoProfessor)

                ' As in the received loop, a nonzero professional recipient id decides the match
                ' before the alunos id does.
                If Not idProfessorDestinatarioProfissional = 0 Then
                    notificacoesCorpoTemp = notificacaoCorpoEnviadasProfessor.FindAll(Function(x) x.Fk_ProfessorDestinatarioProfissional = idProfessorDestinatarioProfissional And x.Data.Date = data.Date And x.Apagado = False)
                Else
                    notificacoesCorpoTemp = notificacaoCorpoEnviadasProfessor.FindAll(Function(x) x.Fk_ProfessorDestinatarioAlunos = idProfessorDestinatarioAlunos And x.Data.Date = data.Date And x.Apagado = False)
                End If

                Dim lstTemp As New List(Of DTONotificacoes)
                For Each notificacoesCorpoRow As NotificacaoProfessor In notificacoesCorpoTemp
                    Dim listaAnexos As DALIMAGENS.AnexosNotificacoesProfessoreCollection = (New DALIMAGENS.AnexosNotificacoesProfessoreCollection).Where(DALIMAGENS.AnexosNotificacoesProfessore.Columns.Fk_NotificacaoProfessor, notificacoesCorpoRow.Pk_NotificacaoProfessor).Load
                    lstTemp.Add(New DTONotificacoes(notificacoesCorpoRow.Pk_NotificacaoProfessor, notificacoesCorpoRow.Fk_ProfessorDestinatarioAlunos, notificacoesCorpoRow.Fk_ProfessorDestinatarioProfissional, notificacoesCorpoRow.Data, "E", listaAnexos.Count > 0, notificacoesCorpoRow.Assunto, notificacoesCorpoRow.Notificacao, notificacoesCorpoRow.Hora))
                Next

                retVal.Add(New DTONotificacaoProfessor(idProfessorDestinatarioAlunos, idProfessorDestinatarioProfissional, data, "E", lstTemp))

            Next

            Return retVal

        End Function

        ''' <summary>
        ''' Saves one notification per dictionary entry, where the key holds
        ''' "alunosId#professionalId" of the recipient and the value holds the recipient's NIF.
        ''' Returns the new primary keys in enumeration order.
        ''' </summary>
        Public Function GravaNotificacoes(ByVal listaIDsDocentes As Dictionary(Of String, String), ByVal assunto As String, _
                                          ByVal notificacao As String, ByVal fkProfessorAlunos As Integer, _
                                          ByVal fkProfessorPro As Integer, ByVal nif As String) As List(Of Integer)

            Dim retVal As New List(Of Integer)

            For Each kvp As KeyValuePair(Of String, String) In listaIDsDocentes

                Dim notificacao_Temp As New NotificacaoProfessor(0)

                ' The key is split on '#' and each part is trimmed, so "12 # 0" yields "12" and
                ' "0". A key without '#' makes index 1 out of range and throws, leaving earlier
                ' entries already saved.
                Dim fkProfessorDestinatarioAlunos As String = Trim(Split(kvp.Key, "#")(0))
                Dim fkProfessorDestinatarioProfissional As String = Trim(Split(kvp.Key, "#")(1))

                notificacao_Temp.Fk_ProfessorAlunos = fkProfessorAlunos
                notificacao_Temp.Fk_ProfessorProfissional = fkProfessorPro
                notificacao_Temp.Fk_ProfessorDestinatarioAlunos = fkProfessorDestinatarioAlunos
                notificacao_Temp.Fk_ProfessorDestinatarioProfissional = fkProfessorDestinatarioProfissional
                notificacao_Temp.NIFProfessor = nif
                notificacao_Temp.NIFProfessorDestinatario = kvp.Value
                notificacao_Temp.Assunto = assunto
                ' Only the date part is stored here. The time of day goes into Hora.
                notificacao_Temp.Data = DateTime.Now.Date
                notificacao_Temp.Notificacao = notificacao
                ' Produces H:mm with the hour unpadded and the minute padded. For example, 9:05
                ' gives "9:05" and 14:30 gives "14:30".
                notificacao_Temp.Hora = CStr(DateTime.Now.Hour) & ":" & CStr(IIf(DateTime.Now.Minute < 10, "0", "")) & CStr(DateTime.Now.Minute)
                notificacao_Temp.Apagado = False
                notificacao_Temp.ApagadoDestinatario = False
                notificacao_Temp.Save()

                ' The key is read after Save, which is why the returned list holds database keys
                ' rather than 0.
                retVal.Add(notificacao_Temp.Pk_NotificacaoProfessor)

            Next

            Return retVal

        End Function

        ''' <summary>
        ''' Writes an audit copy of the notification with the caller's ip and user, then
        ''' soft-deletes it for one side only.
        ''' </summary>
        Public Sub ApagaNotificacao(ByVal idNotificacao As Integer, ByVal idProfessor As Integer, ByVal ip As String, ByVal utilizador As String)
            Dim notServico As New NotificacaoProfessor(idNotificacao)

            Dim notApagada As New NotificacaoApagadaProfessorLog()

            notApagada.Fk_NotificacaoProfessor = notServico.Pk_NotificacaoProfessor
            notApagada.Fk_ProfessorAlunos = notServico.Fk_ProfessorAlunos
            notApagada.Fk_ProfessorProfissional = notServico.Fk_ProfessorProfissional
            notApagada.Fk_ProfessorDestinatarioAlunos = notServico.Fk_ProfessorDestinatarioAlunos
            notApagada.Fk_ProfessorDestinatarioProfissional = notServico.Fk_ProfessorDestinatarioProfissional
            notApagada.NIFProfessor = notServico.NIFProfessor
            notApagada.NIFProfessorDestinatario = notServico.NIFProfessorDestinatario
            notApagada.Assunto = notServico.Assunto
            notApagada.Hora = notServico.Hora
            notApagada.Ip = ip
            notApagada.Utilizador = utilizador
            notApagada.Notificacao = notServico.Notificacao


            ' The log row is saved before the flag changes, so a failure while flagging still
            ' leaves the log entry behind.
            notApagada.Save()

            Dim NotificacaoParaApagar As New NotificacaoProfessor(idNotificacao)
            ' Only the sender's professional id marks the sender side (Apagado). Any other id,
            ' including one not involved in the notification, marks the recipient side.
            If idProfessor = NotificacaoParaApagar.Fk_ProfessorProfissional Then
                NotificacaoParaApagar.Apagado = True
            Else
                NotificacaoParaApagar.ApagadoDestinatario = True
            End If

            NotificacaoParaApagar.Save()
        End Sub

        ''' <summary>
        ''' Probes whether the D_Professor table can be queried on the helper connection. Any
        ''' exception gives False, and the rows themselves are discarded.
        ''' </summary>
        Public Function VerificaSeUsaGalmelioAlunos() As Boolean

            Dim sqlIdProfessor As String = "SELECT * FROM D_Professor"

            Try
                Dim dtID As DataTable = (New UtilService).GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, sqlIdProfessor).Tables(0)
            Catch ex As Exception
                Return False
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Returns one DTO per distinct non-null NIF whose matching professor has a nonblank name.
        ''' The alunos id in each DTO is always 0.
        ''' </summary>
        Public Function DaListaProfessoresAlunosEProfissional() As List(Of DTOProfessoresNotificacoes)

            Dim retVal As New List(Of DTOProfessoresNotificacoes)

            Dim checkGalmelioAlunos As Boolean = VerificaSeUsaGalmelioAlunos()

            Dim listaDocentes As List(Of Professor) = (New ProfessorCollection).Load.GetList
            Dim listaDocentesNifDistinct As List(Of String) = Lists.Distinct(Of Professor, String)(listaDocentes, Professor.Columns.NumeroContribuinte).ToList

            Dim listaDocentesNifDistinctUnique As New List(Of String)
            ' Keeps the first occurrence of each NIF, so any duplicates left by Lists.Distinct
            ' collapse into one entry.
            For Each nif As String In listaDocentesNifDistinct
                If Not listaDocentesNifDistinctUnique.Contains(nif) Then
                    listaDocentesNifDistinctUnique.Add(nif)
                End If
            Next

            For Each nifProfessor As String In listaDocentesNifDistinctUnique


                If nifProfessor Is Nothing Then
                    'ignora

                Else

                    ' When several professors share a NIF, the first one in load order supplies
                    ' the id and name.
                    Dim docente As Professor = listaDocentes.Find(Function(x) x.NumeroContribuinte = nifProfessor)
                    Dim idProfessor As Integer = 0
                    Dim idProfAlunos As Integer = 0
                    Dim nomeProfessor As String = ""

                    If docente IsNot Nothing Then
                        idProfessor = docente.Pk_Professor
                        nomeProfessor = docente.Nome
                    End If

                    ' Entries whose name is empty or only spaces are dropped, as are NIFs with no
                    ' matching professor.
                    If Trim(nomeProfessor) <> "" Then
                        retVal.Add(New DTOProfessoresNotificacoes(idProfessor, idProfAlunos, nomeProfessor, nifProfessor))
                    End If

                End If

            Next

            Return retVal

        End Function

    End Class

End Namespace
