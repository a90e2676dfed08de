' Sends e-mail over SMTP and keeps a database record of e-mails sent by teachers, along with their
' attachments. The two low-level send methods build an SmtpClient and a MailMessage from raw
' settings and return a failure as text instead of throwing. SendEmail wraps the attachment
' variant, and the meeting-notice method sends through SendEmail. GravaEmailEnviado stores a sent
' e-mail as a header row in DALIDENT plus one row per attachment in DALIMAGENS, and
' DaEmailsEnviados reads them back. ApagarEmail copies a sent e-mail into an EmailApagado row
' before deleting both kinds of row.
Imports System.Net.Mail
Imports RecorrenteService.Services
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data

Namespace EMAIL

    ''' <summary>
    '''  Métodos de envio de emails.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EmailService


        ''' <summary>
        ''' Sends one plain-text message to a single recipient and returns "" on success or the
        ''' exception text when sending fails. Errors raised while building the client or the
        ''' message, such as a malformed address in the MailMessage constructor, happen before the
        ''' Try and reach the caller as exceptions.
        ''' </summary>
        Public Function SendConvocatoriaParaExameOral(ByVal NomeEscola As String, _
                                                      ByVal ServidorSMTP As String, _
                                                      ByVal LoginSMTP As String, _
                                                      ByVal PasswSMTP As String, _
                                                      ByVal PortaSMTP As String, _
                                                      ByVal UsaSSL As Boolean, _
                                                      ByVal DefaultCredencials As Boolean, _
                                                      ByVal Assunto As String, _
                                                      ByVal EmailDe As String, _
                                                      ByVal EmailPara As String, _
                                                      ByVal Mensagem As String) As String

            Dim uti As New UtilService
            Dim sClient As New SmtpClient(ServidorSMTP)
            ' An empty port string leaves the SmtpClient default port. Otherwise Visual Basic
            ' converts the string to the integer port, so "587" becomes 587.
            If PortaSMTP <> "" Then
                sClient.Port = PortaSMTP
            End If
            sClient.EnableSsl = UsaSSL
            sClient.UseDefaultCredentials = DefaultCredencials
            sClient.DeliveryMethod = SmtpDeliveryMethod.Network
            ' Login and password are attached only when default credentials are switched off.
            If Not DefaultCredencials Then sClient.Credentials = New Net.NetworkCredential(LoginSMTP, PasswSMTP)

            Dim message As New MailMessage(EmailDe, EmailPara, Assunto, Mensagem)

            ' Replies go to the sender address, displayed with the school name.
            message.ReplyToList.Add(New MailAddress(EmailDe, NomeEscola))

            ' The Finally block runs before either Return value leaves the method, so the message
            ' and the client are disposed after both success and failure.
            Try
                sClient.Send(message)
                Return ""
            Catch ex As Exception
                Return ex.Message
            Finally
                message.Dispose()
                sClient.Dispose()
            End Try

        End Function


        ''' <summary>
        ''' Follows the same flow as SendConvocatoriaParaExameOral, plus one attachment per
        ''' DTOAnexoEmail. An empty list sends a plain message. A Nothing list throws before the
        ''' Try, so the caller gets an exception rather than a returned message.
        ''' </summary>
        Public Function SendEmailComAnexos(ByVal NomeEscola As String, _
                                           ByVal ServidorSMTP As String, _
                                           ByVal LoginSMTP As String, _
                                           ByVal PasswSMTP As String, _
                                           ByVal PortaSMTP As String, _
                                           ByVal UsaSSL As Boolean, _
                                           ByVal DefaultCredencials As Boolean, _
                                           ByVal Assunto As String, _
                                           ByVal EmailDe As String, _
                                           ByVal EmailPara As String, _
                                           ByVal Mensagem As String, _
                                           ByVal LAnexos As List(Of DTOAnexoEmail)) As String

            Dim uti As New UtilService
            Dim sClient As New SmtpClient(ServidorSMTP)
            If PortaSMTP <> "" Then
                sClient.Port = PortaSMTP
            End If
            sClient.EnableSsl = UsaSSL
            sClient.UseDefaultCredentials = DefaultCredencials
            sClient.DeliveryMethod = SmtpDeliveryMethod.Network
            If Not DefaultCredencials Then sClient.Credentials = New Net.NetworkCredential(LoginSMTP, PasswSMTP)

            Dim message As New MailMessage(EmailDe, EmailPara, Assunto, Mensagem)

            message.ReplyToList.Add(New MailAddress(EmailDe, NomeEscola))

            For Each Anexo As DTOAnexoEmail In LAnexos

                ' Each attachment's bytes become a stream, and the name passed to Attachment is
                ' the file name the recipient sees. The streams are not closed here, because
                ' disposing the message in Finally disposes its attachments.
                Dim ms As IO.Stream = uti.ByteArrayToStream(Anexo.Ficheiro_Anexo)
                Dim atach As New Attachment(ms, Anexo.Nome_Anexo)
                message.Attachments.Add(atach)

            Next

            Try
                sClient.Send(message)
                Return ""
            Catch ex As Exception
                Return ex.Message
            Finally
                message.Dispose()
                sClient.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Devolve uma lista de DTOEmailEnviado com os emails enviados por um determinado professor num determinado programa,
        ''' ordenados do mais recente para o mais antigo e acompanhados dos respetivos anexos.
        ''' </summary>
        ''' <param name="IDProfessor"></param>
        ''' <param name="TipoPrograma"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function DaEmailsEnviados(ByVal IDProfessor As Integer, ByVal TipoPrograma As String) As List(Of DTOEmailEnviado)
            Dim LView As New List(Of DTOEmailEnviado)
            ' The query filters on both the teacher and the program and sorts newest DataEnvio
            ' first, and the returned list keeps that order.
            Dim TAB As DataTable = DALIDENT.DB.Select.From(DALIDENT.EmailEnviado.Schema).Where(DALIDENT.EmailEnviado.Columns.Fk_Professor).IsEqualTo(IDProfessor).And(DALIDENT.EmailEnviado.Columns.Programa).IsEqualTo(TipoPrograma).OrderDesc(DALIDENT.EmailEnviado.Columns.DataEnvio).ExecuteDataSet.Tables(0)
            Dim LAnexos As List(Of DTOAnexoEmail)
            Dim DataEnvio As String
            For Each Linha As DataRow In TAB.Rows
                ' Attachments are fetched with a separate query per e-mail, so N stored e-mails
                ' cost N+1 queries.
                LAnexos = DaListaAnexosEmailEnviado(Linha("PK_EmailEnviado"))
                ' The stored date becomes text through Visual Basic's default date-to-string
                ' conversion before it goes into the DTO.
                DataEnvio = Linha("DataEnvio")
                LView.Add(New DTOEmailEnviado(Linha("PK_EmailEnviado"), TipoPrograma, Linha("FK_Turma"), IDProfessor, Linha("NIFProfessor"), DataEnvio, Linha("EmailDe"), Linha("EmailPara"), Linha("Assunto"), Linha("TextoEmail"), Linha("NomeDestinatario"), Linha("EnvioComSucesso"), LAnexos))
            Next
            Return LView
        End Function

        ''' <summary>
        ''' Devolve os anexos que acompanharam um email previamente guardado do tipo DTOEmailEnviado
        ''' </summary>
        ''' <param name="IDEmailEnviado"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function DaListaAnexosEmailEnviado(ByVal IDEmailEnviado As Integer) As List(Of DTOAnexoEmail)
            Dim LAnex As New List(Of DTOAnexoEmail)
            Dim TAB As DataTable = DALIMAGENS.DB.Select.From(DALIMAGENS.EmailEnviadoAnexo.Schema).Where(DALIMAGENS.EmailEnviadoAnexo.Columns.Fk_EmailEnviado).IsEqualTo(IDEmailEnviado).ExecuteDataSet.Tables(0)
            Dim FAnexo As Byte()
            For Each Linha As DataRow In TAB.Rows
                FAnexo = Nothing
                ' A NULL file column gives a DTO with Nothing bytes instead of a failed cast.
                If Not Linha("FicheiroAnexo") Is DBNull.Value Then FAnexo = Linha("FicheiroAnexo")
                LAnex.Add(New DTOAnexoEmail(Linha("PK_EmailEnviadoAnexo"), IDEmailEnviado, Linha("NomeAnexo"), FAnexo))
            Next
            Return LAnex
        End Function

        ''' <summary>
        ''' Archives a sent e-mail and then removes it. The original sender's user, type and IP are
        ''' copied from the sent record, while the deleting user's values go into the Apagou fields.
        ''' </summary>
        Public Sub ApagarEmail(ByVal IDEmailEnviado As Integer, ByVal IDUtilizador As Integer, ByVal TipoUtilizador As String, ByVal EnderecoIP As String)
            Dim EEnv As New DALIDENT.EmailEnviado(IDEmailEnviado)
            Dim Anexos As String = ""
            ' Attachment names must be read before the deletes below. With names a.pdf and b.jpg
            ' the archived text becomes "a.pdf | b.jpg". The Trim test also lets a later name
            ' replace a blank first one.
            For Each Anexo As DTOAnexoEmail In DaListaAnexosEmailEnviado(IDEmailEnviado)
                If Trim(Anexos) = "" Then
                    Anexos = Anexo.Nome_Anexo
                Else
                    Anexos = Anexos & " | " & Anexo.Nome_Anexo
                End If

            Next
            Dim EAp As New DALIDENT.EmailApagado(0)
            EAp.Fk_EmailEnviado = IDEmailEnviado
            EAp.Programa = EEnv.Programa
            EAp.Fk_Turma = EEnv.Fk_Turma
            EAp.Fk_Professor = EEnv.Fk_Professor
            EAp.NIFProfessor = EEnv.NIFProfessor
            EAp.DataEnvio = EEnv.DataEnvio
            EAp.EmailDe = EEnv.EmailDe
            EAp.EmailPara = EEnv.EmailPara
            EAp.Assunto = EEnv.Assunto
            EAp.TextoEmail = EEnv.TextoEmail
            EAp.NomeDestinatario = EEnv.NomeDestinatario
            EAp.EnvioComSucesso = EEnv.EnvioComSucesso
            EAp.Anexos = Anexos
            EAp.Fk_Utilizador = EEnv.Fk_Utilizador
            EAp.TipoUtilizador = EEnv.TipoUtilizador
            EAp.EnderecoIP = EEnv.EnderecoIP
            EAp.Fk_UtilizadorApagou = IDUtilizador
            EAp.TipoUtilizadorApagou = TipoUtilizador
            EAp.EnderecoIPApagou = EnderecoIP
            ' The archive row is saved before any delete, so the e-mail's content survives in
            ' EmailApagado once the rows below are gone.
            EAp.Save()
            ' Attachments live in the DALIMAGENS store and are removed by their Fk_EmailEnviado
            ' before the parent row in DALIDENT.
            DALIMAGENS.EmailEnviadoAnexo.Delete(DALIMAGENS.EmailEnviadoAnexo.Columns.Fk_EmailEnviado, IDEmailEnviado)
            DALIDENT.EmailEnviado.Delete(IDEmailEnviado)

        End Sub

        ''' <summary>
        ''' The header is saved first because its Pk_EmailEnviado, read after Save, becomes the
        ''' Fk_EmailEnviado of every attachment row.
        ''' </summary>
        Public Sub GravaEmailEnviado(ByVal Email As DTOEmailEnviado, ByVal IDUtilizador As Integer, ByVal TipoUtilizador As String, ByVal EnderecoIP As String)
            Dim EEnv As New DALIDENT.EmailEnviado(0)
            EEnv.Programa = Email.Tipo_Programa
            EEnv.Fk_Turma = Email.FK_Turma
            EEnv.Fk_Professor = Email.FK_Professor
            EEnv.NIFProfessor = Email.NIF_Professor
            ' The send time is taken from the clock at save time; no date carried on the DTO is
            ' used.
            EEnv.DataEnvio = Date.Now
            EEnv.EmailDe = Email.Email_De
            EEnv.EmailPara = Email.Email_Para
            EEnv.Assunto = Email.Assunto_Email
            EEnv.TextoEmail = Email.Texto_Email
            EEnv.NomeDestinatario = Email.Nome_Destinatario
            ' The success flag is stored as passed, so failed sends can be recorded too.
            EEnv.EnvioComSucesso = Email.Envio_Sucesso
            EEnv.Fk_Utilizador = IDUtilizador
            EEnv.TipoUtilizador = TipoUtilizador
            EEnv.EnderecoIP = EnderecoIP
            EEnv.Save()
            Dim StoreAnexo As DALIMAGENS.EmailEnviadoAnexo
            For Each Anexo As DTOAnexoEmail In Email.Anexos_Email
                StoreAnexo = New DALIMAGENS.EmailEnviadoAnexo(0)
                StoreAnexo.Fk_EmailEnviado = EEnv.Pk_EmailEnviado
                StoreAnexo.NomeAnexo = Anexo.Nome_Anexo
                StoreAnexo.FicheiroAnexo = Anexo.Ficheiro_Anexo
                StoreAnexo.Save()
            Next
        End Sub

        ''' <summary>
        ''' Envia a Convocatória de Reunião para os Profs da Turma
        ''' </summary>
        ''' <param name="pkacta"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function EnviaConvocatoriaAosProfsDaTurma(ByVal pkacta As Integer, ByVal smtp As String, ByVal login As String, ByVal pass As String, ByVal ssl As Boolean, ByVal porta As String) As String
            ' Sends a meeting notice separately to each teacher of the class plus the minutes'
            ' secretary and president, with the class director as sender. Returns "" when every
            ' send succeeds, otherwise one error line per failure. A single message is returned
            ' instead when the minutes id loads nothing or no valid recipient remains.
            Dim Acta As New DAL.EquipaPedagogicaActa(pkacta)
            ' IsNew marks an id that loaded no record; for example pkacta 42 returns " Ata
            ' inválida (ID=42)".
            If Acta.IsNew Then Return " Ata inválida (ID={0})".FormatWith(pkacta)
            '' Destinatários  ''
            Dim Profs As DataTable = New ProfessorService().DaListaProfessoresTurma(Acta.Fk_Turma)
            ' Distinct leaves one id per teacher for the IN query below.
            Dim Ps As List(Of Integer) = Profs.Distinct("IDProfessor")
            Dim coll As DALIDENT.ProfessorCollection
            coll = New DALIDENT.ProfessorCollection().Where(DALIDENT.Professor.Columns.Pk_Professor, SubSonic.Comparison.In, Ps).Load()
            ' Class teachers' addresses are trimmed and de-duplicated. The secretary and president
            ' are added after this, also trimmed, so the list is de-duplicated again below.
            Dim LEmails As List(Of String) = coll.Select(Function(x) Trim(x.Email)).Distinct.ToList
            Dim Secretario As New DALIDENT.Professor(Acta.Fk_Secretario)
            Dim Presidente As New DALIDENT.Professor(Acta.Fk_Presidente)
            LEmails.Add(Trim(Secretario.Email))
            LEmails.Add(Trim(Presidente.Email))
            ' Blank or malformed addresses, including a blank secretary or president address, are
            ' dropped before the final Distinct. Comparison is case-sensitive, so two addresses
            ' that differ only in letter case both stay.
            LEmails.RemoveAll(Function(x) Not Me.EmailValido(x))
            LEmails = LEmails.Distinct.ToList
            If LEmails.Count = 0 Then Return "Não existem emails válidos para destino."

            '' Corpo Email ''
            Dim Turma As New DAL.Turma(Acta.Fk_Turma)
            Dim DirTurma As New DALIDENT.Professor(Turma.Fk_ProfessorDirectorTurma)
            ' The body opens with the class, date and time, then adds one numbered agenda line per
            ' item in load order: "1 - ...", "2 - ...".
            Dim Texto As String = "Convocam-se os senhores Professores do Conselho de Turma do " & Turma.Designacao & " para uma reunião a realizar no dia " & Acta.Data.To_ddmmyyyy_ZeroPadded & ", pelas " & Acta.Hora & " horas, com a seguinte ordem de trabalhos:" & vbCrLf & vbCrLf
            Dim ColOT As DAL.EquipaPedagogicaActasOrdemTrabalhoCollection = New DAL.EquipaPedagogicaActasOrdemTrabalhoCollection().Where(DAL.EquipaPedagogicaActasOrdemTrabalho.Columns.Fk_EquipaPedagogicaActas, Acta.Pk_EquipaPedagogicaActas).Load
            Dim Cnt As Integer = 1
            For Each OT As DAL.EquipaPedagogicaActasOrdemTrabalho In ColOT
                Texto = Texto & Cnt & " - " & OT.OrdemTrabalhos & vbCrLf
                Cnt = Cnt + 1
            Next

            '' Envio ''
            Dim Erros As String = ""
            ' One message per recipient means each message carries a single To address. A failure
            ' for one recipient is collected and the loop moves on to the next.
            For Each Email As String In LEmails
                Try
                    ' SendEmail already returns send failures as text. The Catch covers exceptions
                    ' thrown before its Try, such as a malformed address.
                    Dim Err As String = Me.SendEmail(smtp, login, pass, "Reunião Conselho de Turma", DirTurma.Email, Email, Texto, ssl, porta.ToString)
                    If Err <> "" Then Erros = Erros & Err & vbCrLf
                Catch ex As Exception
                    Erros = Erros & ex.Message & vbCrLf
                End Try
            Next
            Return Erros
        End Function

        ''' <summary>
        ''' Wraps SendEmailComAnexos with no school name and no attachments, always using explicit
        ''' login credentials.
        ''' </summary>
        Public Function SendEmail(ByVal servidorSMTP As String, _
                                  ByVal loginSMTP As String, _
                                  ByVal passwSMTP As String, _
                                  ByVal assunto As String, _
                                  ByVal emailDe As String, _
                                  ByVal emailPara As String, _
                                  ByVal mensagem As String, _
                                  ByVal usaSSL As Boolean, _
                                  ByVal portaSMTP As String, _
                                  Optional ByVal bcc As IEnumerable(Of String) = Nothing) As String

            Return SendEmailComAnexos("", _
                                      servidorSMTP, _
                                      loginSMTP, _
                                      passwSMTP, _
                                      portaSMTP, _
                                      usaSSL, _
                                      False, _
                                      assunto, _
                                      emailDe, _
                                      emailPara, _
                                      mensagem, _
                                      New List(Of DTOAnexoEmail))

        End Function

        ''' <summary>
        ''' Testa a validade semântica do email, sem verificação de existência de um endereço
        ''' </summary>
        ''' <param name="email"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function EmailValido(ByVal email As String) As Boolean
            email = Trim(email)
            If email = "" Then Return False
            Dim ps As String() = email.Split("@"c)
            If ps.Length < 2 Then Return False
            Return ps(1).Contains(".")
        End Function
    End Class
End Namespace
