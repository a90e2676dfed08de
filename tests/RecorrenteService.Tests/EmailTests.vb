Imports System.Text
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.EMAIL

''' <summary>J42, J64, J89: e-mail through EmailService and the SMTP stand-in (stubs/Smtp), and the sent-mail archive.</summary>
<Collection("db")>
Public Class EmailTests

    ''' <summary>A port on 127.0.0.1 where nothing listens.</summary>
    Private Shared Function PortaFechada() As Integer
        ' Binding to port 0 lets the system pick a free loopback port. The listener is stopped as
        ' soon as the port is read, so later connections to that port are refused and every send
        ' to it fails.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim p = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    ''' <summary>Class U8-10A (teachers 808052 and 808053 in its shifts, director 808051) and a meeting record with two agenda items.</summary>
    Private Shared Function CriaActa(idBase As Integer, emailsProfs As String(), emailSecretario As String, emailPresidente As String) As Integer
        ' Five consecutive ids are used, in order, for the director, two class teachers, the
        ' secretary and the president. idBase also keys the class, curricular offer, first shift
        ' and meeting record, so each call needs its own free block of five ids; the calls here
        ' are 10 apart.
        Dim ids = Enumerable.Range(idBase, 5).ToArray()
        Database.Exec("INSERT INTO D_Professor (PK_Professor, Nome, Email, Apagado) VALUES (@p0, 'U8-Director', 'u8.dt@escola.pt', 0), (@p1, 'U8-Prof1', @p5, 0), (@p2, 'U8-Prof2', @p6, 0), (@p3, 'U8-Secretario', @p7, 0), (@p4, 'U8-Presidente', @p8, 0)",
                      ids(0), ids(1), ids(2), ids(3), ids(4), emailsProfs(0), emailsProfs(1), emailSecretario, emailPresidente)
        ' FK_ProfessorDirectorTurma is ids(0), the director, whose stored address is the sender
        ' the test expects.
        Database.Exec("INSERT INTO M_Turma (PK_Turma, AnoLectivo, Designacao, FK_ProfessorDirectorTurma) VALUES (@p0, 2801, 'U8-10A', @p0)", idBase)
        Database.Exec("INSERT INTO M_OfertaCurricular (PK_OfertaCurricular, FK_Turma, FK_Escola) VALUES (@p0, @p0, 801)", idBase)
        Database.Exec("INSERT INTO M_OfertaTurno (PK_OfertaTurno, FK_OfertaCurricular, Numero) VALUES (@p0, @p0, 1), (@p1, @p0, 2)", idBase, idBase + 1)
        ' Prof1 teaches both shifts and Prof2 only the second, so Prof1 is reached through two
        ' rows; the tests expect a single message for that teacher anyway.
        Database.Exec("INSERT INTO P_ProfessorTurno (FK_OfertaTurno, FK_Professor, Activo) VALUES (@p0, @p2, 1), (@p1, @p2, 1), (@p1, @p3, 1)", idBase, idBase + 1, ids(1), ids(2))
        ' The stored date and hour text are what the body quotes: the date is rendered as
        ' day/month/year and the hour exactly as stored.
        Database.Exec("INSERT INTO M_EquipaPedagogicaActas (PK_EquipaPedagogicaActas, FK_Turma, Data, Hora, FK_Secretario, FK_Presidente) VALUES (@p0, @p0, '2026-03-09', '15h30', @p1, @p2)", idBase, ids(3), ids(4))
        ' Agenda items are expected in the body numbered in this insertion order.
        Database.Exec("INSERT INTO M_EquipaPedagogicaActasOrdemTrabalhos (FK_EquipaPedagogicaActas, OrdemTrabalhos) VALUES (@p0, 'Avaliação intercalar'), (@p0, 'Outros assuntos')", idBase)
        Return idBase
    End Function

    <Fact>
    Public Sub J42_ConvocationGoesToEachValidAddressOfTheClassTeachersSecretaryAndPresident()
        ' Prof1's address has surrounding spaces and is also the president's, and Prof2's has no
        ' @. The expected outcome is the trimmed Prof1 address and the secretary, once each:
        ' addresses are trimmed, invalid ones dropped and duplicates merged.
        Dim acta = CriaActa(808100, {" u8.p1@escola.pt ", "sem-arroba"}, "u8.sec@escola.pt", "u8.p1@escola.pt")
        Using s As New SmtpStandIn.SmtpServer(Nothing)
            ' Start(0) lets the server choose a free port; it is read back through s.Port and
            ' passed to the service as text.
            s.Start(0)
            Dim res = New EmailService().EnviaConvocatoriaAosProfsDaTurma(acta, "127.0.0.1", "u8login", "u8pass", False, s.Port.ToString())

            Assert.Equal("", res)
            Dim msgs = s.Messages
            ' Recipients are pooled over all messages and sorted, so the check holds however the
            ' service splits them into messages.
            Assert.Equal({"u8.p1@escola.pt", "u8.sec@escola.pt"}, msgs.SelectMany(Function(m) m.Recipients).OrderBy(Function(x) x).ToArray())
            Assert.All(msgs, Sub(m)
                                 Assert.Equal("u8.dt@escola.pt", m.From)
                                 Assert.Equal("Reunião Conselho de Turma", m.Subject)
                                 ' The login passed to the service must reach the server as the
                                 ' authenticated user.
                                 Assert.Equal("u8login", m.AuthUser)
                                 Assert.StartsWith("Convocam-se os senhores Professores do Conselho de Turma do U8-10A para uma reunião a realizar no dia 09/03/2026, pelas 15h30 horas", m.Body)
                                 ' The agenda follows a blank line, numbered from 1, with each
                                 ' item ending in CRLF, including the last.
                                 Assert.EndsWith(vbCrLf & vbCrLf & "1 - Avaliação intercalar" & vbCrLf & "2 - Outros assuntos" & vbCrLf, m.Body)
                             End Sub)
        End Using

        ' A class teacher with no e-mail stored (NULL) is left out; the others still get the mail.
        Dim semEmail = CriaActa(808130, {Nothing, "u8.n2@escola.pt"}, "u8.nsec@escola.pt", "u8.n2@escola.pt")
        Using s As New SmtpStandIn.SmtpServer(Nothing)
            s.Start(0)
            Assert.Equal("", New EmailService().EnviaConvocatoriaAosProfsDaTurma(semEmail, "127.0.0.1", "u8login", "u8pass", False, s.Port.ToString()))
            ' Prof2's address appears as a teacher and as the president but counts as one
            ' recipient, while the NULL one adds nothing.
            Assert.Equal({"u8.n2@escola.pt", "u8.nsec@escola.pt"}, s.Messages.SelectMany(Function(m) m.Recipients).OrderBy(Function(x) x).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub J42_ReturnsTheReasonWhenNothingCanBeSent()
        Dim svc As New EmailService()
        ' With no meeting record under the id, the reason text comes back with a leading space and
        ' the id.
        Assert.Equal(" Ata inválida (ID=808199)", svc.EnviaConvocatoriaAosProfsDaTurma(808199, "127.0.0.1", "", "", False, "25"))
        ' Every address fails the check: empty, no dot after the @, blank, and no @ at all. The
        ' fixed message is returned instead of one line per failed recipient.
        Dim semEmails = CriaActa(808110, {"", "u8.sem.ponto@escola"}, " ", "x")
        Assert.Equal("Não existem emails válidos para destino.", svc.EnviaConvocatoriaAosProfsDaTurma(semEmails, "127.0.0.1", "", "", False, "25"))

        ' Unreachable server: one line per recipient, each the exception's message.
        Dim acta = CriaActa(808120, {"u8.a@escola.pt", "u8.b@escola.pt"}, "u8.c@escola.pt", "u8.a@escola.pt")
        ' There are three distinct valid recipients, since the teacher "a" is also the president.
        ' Each line ends in CRLF, so the split gives three non-empty messages plus an empty last
        ' entry: four in all.
        Dim linhas = svc.EnviaConvocatoriaAosProfsDaTurma(acta, "127.0.0.1", "", "", False, PortaFechada().ToString()).Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(4, linhas.Length)
        Assert.Equal("", linhas(3))
        Assert.All(linhas.Take(3), Sub(l) Assert.NotEqual("", l))
    End Sub

    <Fact>
    Public Sub J64_OralExamConvocationIsSentWithTheSchoolAsReplyTo()
        Using s As New SmtpStandIn.SmtpServer(Nothing)
            s.Start(0)
            ' Argument order is the school name, host, login, password, port, two flags, subject,
            ' sender, recipient and body.
            Dim res = New EmailService().SendConvocatoriaParaExameOral("U8-Escola Secundária", "127.0.0.1", "u8login", "u8pass", s.Port.ToString(), False, False,
                                                                     "Convocatória exame oral", "u8.secretaria@escola.pt", "u8.aluno@mail.pt", "Compareça no dia 12/06 às 10h.")
            Assert.Equal("", res)
            Dim m = s.Messages.Single()
            Assert.Equal("u8.secretaria@escola.pt", m.From)
            Assert.Equal({"u8.aluno@mail.pt"}, m.Recipients.ToArray())
            Assert.Equal("Convocatória exame oral", m.Subject)
            Assert.Equal("Compareça no dia 12/06 às 10h.", m.Body)
            ' Reply-To carries both the school name as display text and the sender address. The
            ' header layout is not fixed, so only containment is checked.
            Assert.Contains("U8-Escola Secundária", m.Header("Reply-To"))
            Assert.Contains("u8.secretaria@escola.pt", m.Header("Reply-To"))
            Assert.Equal("u8login", m.AuthUser)
            ' The password is also checked, to prove credentials are sent on every authenticated
            ' send.
            Assert.Equal("u8pass", m.AuthPassword)
        End Using

        ' Unreachable server: the exception's message comes back instead of "".
        Dim erro = New EmailService().SendConvocatoriaParaExameOral("U8-Escola", "127.0.0.1", "", "", PortaFechada().ToString(), False, False,
                                                                   "x", "u8.secretaria@escola.pt", "u8.aluno@mail.pt", "x")
        Assert.NotEqual("", erro)
    End Sub

    <Fact>
    Public Sub J89_EmailWithAttachmentsIsSentArchivedListedAndDeleted()
        ' One attachment has arbitrary binary bytes, including 0 and 255, and the other has UTF-8
        ' text with a non-ASCII letter. Together they check byte-for-byte round trips through MIME
        ' and through the database.
        Dim anexos As New List(Of DTOAnexoEmail) From {
            New DTOAnexoEmail(0, 0, "U8-pauta.pdf", New Byte() {37, 80, 68, 70, 0, 255, 1}),
            New DTOAnexoEmail(0, 0, "U8-notas.txt", Encoding.UTF8.GetBytes("notas do módulo"))}
        Dim svc As New EmailService()
        Using s As New SmtpStandIn.SmtpServer(Nothing)
            s.Start(0)
            Assert.Equal("", svc.SendEmailComAnexos("U8-Escola", "127.0.0.1", "u8login", "u8pass", s.Port.ToString(), False, False,
                                                    "Pautas", "u8.prof@escola.pt", "u8.ee@mail.pt", "Seguem as pautas.", anexos))
            Dim m = s.Messages.Single()
            Assert.Equal({"u8.ee@mail.pt"}, m.Recipients.ToArray())
            Assert.Equal("Seguem as pautas.", m.Body.TrimEnd()) ' Mono's SmtpClient ends a multipart text part with a CRLF
            ' Attachment order and file names are kept as given.
            Assert.Equal({"U8-pauta.pdf", "U8-notas.txt"}, m.Attachments.Select(Function(a) a.FileName).ToArray())
            ' The compared contents are byte arrays decoded back by the server, so any
            ' transfer-encoding damage would show here.
            Assert.Equal(anexos(0).Ficheiro_Anexo, m.Attachments(0).Content)
            Assert.Equal(anexos(1).Ficheiro_Anexo, m.Attachments(1).Content)
        End Using

        ' The record is stored with the success flag True and the same attachments. The second
        ' integer is the teacher key that the later UPDATE and DaEmailsEnviados filter on.
        Dim enviado As New DTOEmailEnviado(0, "U8-Prog", 808201, 808202, "808202999", "", "u8.prof@escola.pt", "u8.ee@mail.pt", "Pautas", "Seguem as pautas.", "U8-Encarregado", True, anexos)
        svc.GravaEmailEnviado(enviado, 808203, "Docente", "10.8.0.5")
        ' This is a second record for the same teacher and program, marked as failed and without
        ' attachments.
        Dim anterior As New DTOEmailEnviado(0, "U8-Prog", 808201, 808202, "808202999", "", "u8.prof@escola.pt", "u8.outro@mail.pt", "Antes", "Texto", "U8-Outro", False, New List(Of DTOAnexoEmail))
        svc.GravaEmailEnviado(anterior, 808203, "Docente", "10.8.0.5")
        ' Moving this record's send time back a day makes the list order certain: the newest,
        ' "Pautas", is listed first.
        Database.Exec("UPDATE P_EmailEnviados SET DataEnvio = DataEnvio - INTERVAL 1 DAY WHERE FK_Professor = 808202 AND Assunto = 'Antes'")
        ' A record under another program for the same teacher must not appear, because the listing
        ' filters by teacher and program together.
        svc.GravaEmailEnviado(New DTOEmailEnviado(0, "U8-Outro", 808201, 808202, "", "", "", "", "Outro programa", "", "", True, New List(Of DTOAnexoEmail)), 808203, "Docente", "10.8.0.5")

        Dim lista = svc.DaEmailsEnviados(808202, "U8-Prog")
        Assert.Equal({"Pautas", "Antes"}, lista.Select(Function(e) e.Assunto_Email).ToArray())
        Assert.Equal({"U8-pauta.pdf", "U8-notas.txt"}, lista(0).Anexos_Email.Select(Function(a) a.Nome_Anexo).ToArray())
        Assert.Equal(anexos(0).Ficheiro_Anexo, lista(0).Anexos_Email(0).Ficheiro_Anexo)
        Assert.True(lista(0).Envio_Sucesso)
        Assert.False(lista(1).Envio_Sucesso)
        Assert.Empty(lista(1).Anexos_Email)
        ' The listed record carries the NIF, recipient name and recipient address from the saved
        ' DTO.
        Assert.Equal({"808202999", "U8-Encarregado", "u8.ee@mail.pt"}, {lista(0).NIF_Professor, lista(0).Nome_Destinatario, lista(0).Email_Para})

        Dim id = lista(0).PK_EmailEnviado
        svc.ApagarEmail(id, 808204, "Administrativo", "10.8.0.6")
        ' Deleting archives the record in P_EmailApagados. It keeps the attachment names joined by
        ' " | ", the subject, the user and IP that saved it, and the user, type and IP that
        ' deleted it.
        Dim ap = Database.Query("SELECT Anexos, Assunto, FK_Utilizador, EnderecoIP, FK_UtilizadorApagou, TipoUtilizadorApagou, EnderecoIPApagou FROM P_EmailApagados WHERE FK_EmailEnviado = @p0", id).Rows(0)
        Assert.Equal({"U8-pauta.pdf | U8-notas.txt", "Pautas", "808203", "10.8.0.5", "808204", "Administrativo", "10.8.0.6"}, ap.ItemArray.Select(Function(v) CStr(v)).ToArray())
        ' The deleted record's attachments are gone too, and only the older record stays listed.
        Assert.Empty(svc.DaListaAnexosEmailEnviado(id))
        Assert.Equal({"Antes"}, svc.DaEmailsEnviados(808202, "U8-Prog").Select(Function(e) e.Assunto_Email).ToArray())
    End Sub

    <Fact>
    Public Sub EmailValidoChecksOnlyTheForm()
        Dim svc As New EmailService()
        ' The cases pin the rule down. Surrounding spaces are ignored, an @ and a later dot are
        ' required, and a second @ before that dot fails, while one after it passes.
        Assert.True(svc.EmailValido(" u8@escola.pt "))
        Assert.True(svc.EmailValido("u8@a.pt@b"))
        Assert.False(svc.EmailValido("u8@a@b.pt"))
        Assert.False(svc.EmailValido("u8@escola"))
        Assert.False(svc.EmailValido("u8.escola.pt"))
        Assert.False(svc.EmailValido("   "))
    End Sub
End Class
