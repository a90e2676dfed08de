Imports System.Web.Security
Imports RecorrenteService.Services

''' <summary>J84 to J87: users, logins, access log, profiles (sign-in through the Membership/Roles stand-in). J88: teachers imported from the identity database as recurrent-teaching users.</summary>
<Collection("db")>
Public Class UtilizadoresTests

    ''' <summary>
    ''' Reads ProviderUserKey late-bound and converts it to Integer. The tests use the result as the
    ''' user's primary key in their own SQL, for names, teacher links and deletion.
    ''' </summary>
    Private Shared Function Key(u As Object) As Integer
        Return CInt(u.ProviderUserKey)
    End Function

    ''' <summary>
    ''' Turns a late-bound user collection into plain logins. It casts to IEnumerable and then reads
    ''' each item's UserName, so the membership types are never named at compile time.
    ''' </summary>
    Private Shared Function LoginsDe(users As Object) As List(Of String)
        Return CType(users, IEnumerable).Cast(Of Object)().Select(Function(u) CStr(u.UserName)).ToList()
    End Function

    ' InovarMembership's members are called late-bound: MembershipUser lives in System.Web.ApplicationServices, which this project does not reference.
    Private Shared Function ChamaInovarMembership(name As String, ParamArray args() As Object) As Object
        ' The target is Nothing because only static members are bound. The overload is picked from
        ' the runtime types of args, so GetUser with an Integer key and GetUser with a String
        ' login reach different methods. An exception thrown inside arrives wrapped in
        ' TargetInvocationException.
        Return GetType(InovarMembership).InvokeMember(name, Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static, Nothing, Nothing, args)
    End Function

    <Fact>
    Public Sub J88_ImportsIdentityTeachersAsUsersWithTheirBasicSchoolLogin()
        ' This identity user shares the key 808801 with the first teacher row, and the link
        ' inserted below ties the two together.
        Database.Exec("INSERT INTO UtilizadoresMaisPermissoes.Utilizador (PK_Utilizador, Login, Password, Email) VALUES (808801, 'U8-ana.l', 'U8-segredo', 'x@u8.pt')")
        ' Two teachers share the tax number 808800002, which is also the number passed to the
        ' import. The row with Apagado = 1 is expected not to come through. The doubled quote is
        ' SQL escaping, and the expected user name has no apostrophe at all.
        Database.Exec("INSERT INTO D_Professor (PK_Professor, Nome, NomeReduzido, NumeroContribuinte, Email, NumID, Apagado) VALUES (808801, 'U8-Ana d''Lopes', 'U8-Ana', '808800001', 'ana@u8.pt', '8801', 0), " &
                      "(808802, 'U8-Eva', 'U8-E', '808800002', '', '8802', 0), (808803, 'U8-Rui', 'U8-R', '808800003', '', '8803', 0), (808804, 'U8-Apagado', 'U8-A', '808800004', '', '8804', 1), (808805, 'U8-Zita', 'U8-Z', '808800002', '', '8805', 0)")
        Database.Exec("INSERT INTO D_LigacaoUtilizadorProfessor (FK_Professor, FK_Utilizador) VALUES (808801, 808801)")
        ' This teacher already exists on the destination side, so the import must not create a
        ' second one.
        Database.Exec("INSERT INTO P_Professor (Nome, NumeroContribuinte) VALUES ('U8-Rui', '808800003')")

        ' The import's result string must end with "#"; the test asserts nothing else about it.
        Assert.EndsWith("#", New ImpProfessores().ImportDocentesAlunosParaProfissional("808800002"))
        ' LIKE '8088%' keeps only this test's tax numbers from a database shared by the "db"
        ' collection. Ordering by teacher name fixes the row order. The first JOIN drops the
        ' teacher who was already present, since he has no RM_Utilizador row.
        Dim u = Database.Query("SELECT u.Login, u.Password, u.Email, u.NomeUtilizador, e.FK_Perfil FROM P_Professor p JOIN RM_Utilizador u ON u.FK_Professor = p.PK_Professor " &
                               "LEFT JOIN RM_UtilizadorEmPerfil e ON e.FK_Utilizador = u.PK_Utilizador WHERE p.NumeroContribuinte LIKE '8088%' ORDER BY p.Nome")
        ' Ana keeps her basic-school login; Eva and Zita, whose tax number is the school's, get their ID and tax numbers; Rui was there; the deleted one is left.
        Assert.Equal({"U8-ana.l", "U8-segredo", "ana@u8.pt", "U8-Ana d Lopes", "2"}, u.Rows(0).ItemArray.Select(Function(v) CStr(v)))
        ' A teacher with no identity link gets NumID as login and the tax number as password. An
        ' empty email becomes the default address.
        Assert.Equal({"8802", "808800002", "no.email@nowhere.com", "U8-Eva", "2"}, u.Rows(1).ItemArray.Select(Function(v) CStr(v)))
        Assert.Equal({"8805", "808800002", "no.email@nowhere.com", "U8-Zita", "2"}, u.Rows(2).ItemArray.Select(Function(v) CStr(v)))
        ' Three rows: the linked teacher and the two sharing the school's tax number. The teacher
        ' already present and the deleted one add none.
        Assert.Equal(3, u.Rows.Count)
    End Sub

    <Fact>
    Public Sub J84_AccessLogRecordsEntryAndExitAndListsWhoUsedTheProgram()
        Database.Exec("INSERT INTO RM_Utilizador (PK_Utilizador, NomeUtilizador, Login, Escola) VALUES (808001, 'U8-Ana', 'U8-ana', 801), (808002, 'U8-Rui', 'U8-rui', 801)")
        Database.Exec("INSERT INTO NomesUtilizadores (FK_Utilizador, Nome) VALUES (808001, 'U8-Ana Nome'), (808002, 'U8-Rui Nome')")
        Dim svc As New UtilizadorService()

        Dim primeiro = svc.GravaRegistoEntradaUtilizador(808001, "Docente", "10.8.0.1")
        svc.GravaRegistoSaidaUtilizador(primeiro)
        ' Moving the first entry back one day gives the two entries distinct dates. The per-user
        ' list, newest first, then has a fixed order.
        Database.Exec("UPDATE RM_ControloAcesso SET DataEntrada = DataEntrada - INTERVAL 1 DAY WHERE PK_ControloAcesso = @p0", primeiro)
        Dim segundo = svc.GravaRegistoEntradaUtilizador(808001, "Docente", "10.8.0.2")
        Dim doRui = svc.GravaRegistoEntradaUtilizador(808002, "Administrativo", "10.8.0.3")

        Dim daAna = svc.DaListaAcessosUtilizador(808001)
        Assert.Equal({segundo, primeiro}, daAna.Select(Function(a) a.PK_ControloAcesso).ToArray())
        Assert.Equal({"10.8.0.2", "10.8.0.1"}, daAna.Select(Function(a) a.EnderecoIP).ToArray())
        ' "--" marks an entry whose exit was never recorded. The first entry got an exit at 47 and
        ' so shows a real value.
        Assert.Equal("--", daAna(0).DataSaida)
        Assert.NotEqual("--", daAna(1).DataSaida)
        ' The list takes the display name from NomesUtilizadores, not NomeUtilizador from
        ' RM_Utilizador.
        Assert.All(daAna, Sub(a) Assert.Equal("U8-Ana Nome", a.NomeUtilizador))

        ' Filtering on the two test IDs leaves out log rows written by other tests in the same
        ' table.
        Dim todos = svc.DaListaAcessos().Where(Function(a) a.IDUtilizador >= 808001 AndAlso a.IDUtilizador <= 808002).ToList()
        ' Both sides are sorted because the order of the full list across users is not asserted.
        Assert.Equal({segundo, doRui, primeiro}.OrderBy(Function(x) x), todos.Select(Function(a) a.PK_ControloAcesso).OrderBy(Function(x) x))
        Assert.Equal("U8-Rui Nome", todos.Single(Function(a) a.PK_ControloAcesso = doRui).NomeUtilizador)

        ' The dictionary is keyed by user ID. Its values are RM_Utilizador.NomeUtilizador, as the
        ' expected "U8-Ana" shows, unlike the access list names.
        Dim usaram = svc.DaListaUtilizadoresUsaramPrograma()
        Assert.Equal("U8-Ana", usaram(808001))
        Assert.Equal("U8-Rui", usaram(808002))

        ' The legacy class keeps the same log in the same table.
        Dim legado As New UtilizadoresService()
        Dim terceiro = legado.GravaRegistoEntradaUtilizador(808002, "Administrativo", "10.8.0.4")
        legado.GravaRegistoSaidaUtilizador(terceiro)
        Dim doRuiLegado = legado.DaListaAcessosUtilizador(808002)
        ' Rows written by either class appear together for the same user.
        Assert.Equal({doRui, terceiro}.OrderBy(Function(x) x), doRuiLegado.Select(Function(a) a.PK_ControloAcesso).OrderBy(Function(x) x))
        Assert.NotEqual("--", doRuiLegado.Single(Function(a) a.PK_ControloAcesso = terceiro).DataSaida)
        Assert.Equal("U8-Rui", legado.DaListaUtilizadoresUsaramPrograma()(808002))
    End Sub

    <Fact>
    Public Sub J85_MembershipUsersNamesTeacherLinksAndOrphanCleanup()
        Dim docente = ChamaInovarMembership("CreateUser", "U8-docente", "p1", "u8.docente@escola.pt")
        ' One user gets a Nothing email and the next ones get "", so both empty forms are accepted
        ' by CreateUser.
        Dim administrativo = ChamaInovarMembership("CreateUser", "U8-admin", "p2", Nothing)
        Dim orfao = ChamaInovarMembership("CreateUser", "U8-orfao", "p3", "")
        Dim orfaoLigado = ChamaInovarMembership("CreateUser", "U8-orfao-ligado", "p4", "")
        ' Only the first user gets a role. The second has a name but no role, and the last two
        ' have neither. This is the setup the orphan cleanup distinguishes.
        Roles.AddUserToRole(docente.UserName, "Pessoal Docente")
        Database.Exec("INSERT INTO NomesUtilizadores (FK_Utilizador, Nome) VALUES (@p0, 'U8-Maria Nome'), (@p1, 'U8-Joao Nome')", Key(docente), Key(administrativo))
        Database.Exec("INSERT INTO D_Professor (PK_Professor, Nome, Apagado) VALUES (808011, 'U8-Maria Professora', 0), (808012, 'U8-Luis Professor', 0)")
        Database.Exec("INSERT INTO D_LigacaoUtilizadorProfessor (FK_Professor, FK_Utilizador) VALUES (808011, @p0), (808012, @p1)", Key(docente), Key(orfaoLigado))
        Dim svc As New UtilizadorService()

        Assert.True(New DocenteService().VerificaSeLoginExistente("U8-docente"))
        Assert.False(New DocenteService().VerificaSeLoginExistente("U8-ninguem"))
        Assert.Equal("U8-docente", ChamaInovarMembership("GetUser", Key(docente)).UserName)
        Assert.Contains("U8-docente", LoginsDe(ChamaInovarMembership("GetAllUsersInRole", "Pessoal Docente")))
        Assert.DoesNotContain("U8-admin", LoginsDe(ChamaInovarMembership("GetAllUsersInRole", "Pessoal Docente")))
        ' The Email setter runs late-bound on the returned user object. The change only reaches
        ' the database through UpdateUser on the next line.
        docente.Email = "u8.novo@escola.pt"
        ChamaInovarMembership("UpdateUser", docente)
        ' Looking the user up by login reads the stored email back, so the assertion checks what
        ' was saved.
        Assert.Equal("u8.novo@escola.pt", ChamaInovarMembership("GetUser", "U8-docente").Email)

        ' Names: the users' own name table for every user; a list takes the teachers' names for users linked to a teacher.
        Assert.Equal("U8-Maria Nome", ChamaInovarMembership("GetUserName", Key(docente)))
        Assert.Equal("U8-Maria Nome", svc.GetNomeUtilizador(Key(docente)))
        Assert.Equal("U8-Joao Nome", svc.GetNomeUtilizador(Key(administrativo)))
        Assert.Equal("U8-Joao Nome", svc.GetListNomeUtilizador({Key(administrativo)}.ToList())(Key(administrativo)))
        ' For users linked to a teacher, the batch lookup returns the D_Professor name. A single
        ' GetNomeUtilizador call returns the NomesUtilizadores name instead.
        Dim nomes = svc.GetListNomeUtilizador({Key(docente), Key(orfaoLigado)}.ToList())
        Assert.Equal("U8-Maria Professora", nomes(Key(docente)))
        Assert.Equal("U8-Luis Professor", nomes(Key(orfaoLigado)))
        ' The first set is the superset, so this only checks that both test teachers are among the
        ' returned IDs.
        Assert.Subset(New HashSet(Of Integer)(svc.GetListIDProfsComUtilizador()), New HashSet(Of Integer)({808011, 808012}))

        ' Orphans (no role, no name) go unless a teacher is linked to them.
        svc.DeleteOrphanUsers("U8-teste", "10.8.0.9")
        ' Only the user with no role, no name and no teacher link is gone. The linked orphan, the
        ' named user and the role holder remain.
        Dim logins = LoginsDe(ChamaInovarMembership("GetAllUsers"))
        Assert.DoesNotContain("U8-orfao", logins)
        Assert.Contains("U8-orfao-ligado", logins)
        Assert.Contains("U8-admin", logins)
        Assert.Contains("U8-docente", logins)

        ChamaInovarMembership("DeleteUser", Key(administrativo))
        Assert.Null(ChamaInovarMembership("GetUser", "U8-admin"))
        ' Deleting through membership also removes the login that DocenteService checks.
        Assert.False(New DocenteService().VerificaSeLoginExistente("U8-admin"))
    End Sub

    <Fact>
    Public Sub J86_SupportLoginCheck()
        ' The password is the setting PasswordSuporteInovar, case and all.
        Assert.True(New UtilizadoresService().checkUtilizadorInovar("inovar", "PASSWORD_PLACEHOLDER"))
        Assert.False(New UtilizadoresService().checkUtilizadorInovar("INOVAR", "password_placeholder"))
        Assert.False(New UtilizadoresService().checkUtilizadorInovar("U8-inovar", "PASSWORD_PLACEHOLDER"))
        Assert.False(New UtilizadoresService().checkUtilizadorInovar("INOVAR", "outra"))
        ' The Membership-era class compares a SHA-256 hash with a redacted constant: no password matches it.
        Assert.False(New UtilizadorService().checkUtilizadorInovar("INOVAR", "PASSWORD_PLACEHOLDER"))
    End Sub

    <Fact>
    Public Sub J87_LegacyUsersFromTeachersProfilesAndDeletion()
        ' INSERT IGNORE tolerates profile 2 already existing from seed data or another test.
        Database.Exec("INSERT IGNORE INTO RM_Perfil (PK_Perfil, Designacao) VALUES (2, 'Docente')")
        Database.Exec("INSERT INTO RM_Perfil (PK_Perfil, Designacao) VALUES (808021, 'U8-Direccao')")
        Database.Exec("INSERT INTO P_Professor (PK_Professor, Nome, NumBI, Email, FK_Escola, Apagado) VALUES " &
                      "(808031, 'U8-Beatriz', '808131', 'u8b@escola.pt', 802, 0), (808032, 'U8-Carlos', '808132', 'u8c@escola.pt', 802, 0), " &
                      "(808033, 'U8-Apagado', '808133', 'u8x@escola.pt', 802, 1), (808034, 'U8-Daniel', '808134', 'u8d@escola.pt', 802, 0)")
        Database.Exec("INSERT INTO RM_Utilizador (PK_Utilizador, FK_Professor, NomeUtilizador, Login, Password, Email, Escola) VALUES (808041, 808034, 'U8-Daniel', 'U8-dan', 'x', 'u8d@escola.pt', 802)")
        Database.Exec("INSERT INTO RM_UtilizadorEmPerfil (FK_Utilizador, FK_Perfil) VALUES (808041, 808021), (808041, 2)")
        Dim svc As New UtilizadoresService()

        ' Two users are created: the deleted teacher is skipped and the teacher who already has a
        ' user is left alone. Running it again creates none, so the import is repeatable.
        Assert.Equal(2, svc.RegistaProfessoresUtilizadores(802, True))
        Assert.Equal(0, svc.RegistaProfessoresUtilizadores(802, True))

        ' A user key of 0 lists every user of school 802. A real key narrows the list to that
        ' user, as done at 152.
        Dim lista = svc.DaListaUtilizadores(802, 0)
        Assert.Equal({"U8-Beatriz", "U8-Carlos", "U8-Daniel"}, lista.Select(Function(u) u.Utilizador).ToArray())
        ' Users created from teachers get NumBI as their login. The existing user keeps its own
        ' login.
        Assert.Equal({"808131", "808132", "U8-dan"}, lista.Select(Function(u) u.Login).ToArray())
        ' Profiles are joined with vbCrLf. Here key order and name order agree, so the test does
        ' not show which one sorts them.
        Assert.Equal("Docente" & vbCrLf & "U8-Direccao", lista(2).Perfis)
        Dim beatriz = lista(0).PK_Utilizador
        ' Processo carries the P_Professor key of the teacher the user came from.
        Assert.Equal(808031, lista(0).Processo)
        Assert.Equal("Docente", svc.DaListaUtilizadores(802, beatriz).Single().Perfis)
        Assert.Equal({2, 808021}, svc.DaListaPKPerfisUtilizador(808041).ToArray())
        Dim tipos = svc.DaListaTiposUtilizadores().Select(Function(t) t.Descricao).ToList()
        Assert.True(tipos.IndexOf("Docente") < tipos.IndexOf("U8-Direccao"))

        ' Login (and login with password) must be unique among the other users; names are compared likewise.
        Assert.False(svc.VerificaPodeGravarLoginPassw(802, 0, "808131", "nova"))
        Assert.True(svc.VerificaPodeGravarLoginPassw(802, beatriz, "808131", "nova"))
        ' "80813_" is accepted even though 808131 exists. The underscore is compared literally,
        ' not as a single-character wildcard.
        Assert.True(svc.VerificaPodeGravarLoginPassw(802, 0, "80813_", "nova"))
        Assert.True(svc.VerificaNomeUtilizadorJaExiste(802, 0, "U8-Carlos"))
        ' The user's own record is excluded, so keeping the current name is allowed.
        Assert.False(svc.VerificaNomeUtilizadorJaExiste(802, beatriz, "U8-Beatriz"))

        svc.ApagaUtilizador(808041, 802)
        ' Deleting a user first archives the school, teacher, login, password and profiles in
        ' RM_UtilizadoresApagados.
        Dim apagado = Database.Query("SELECT FK_Escola, FK_Professor, Login, Password, Perfis FROM RM_UtilizadoresApagados WHERE FK_Utilizador = 808041").Rows(0)
        Assert.Equal({"802", "808034", "U8-dan", "x"}, {apagado(0), apagado(1), apagado(2), apagado(3)}.Select(Function(v) CStr(v)).ToArray())
        ' The archived profiles are stored as key-then-" # " entries, so 808021 appears as "808021
        ' # ".
        Assert.Contains("808021 # ", CStr(apagado("Perfis")))
        Assert.Equal(0, Database.Query("SELECT * FROM RM_Utilizador WHERE PK_Utilizador = 808041").Rows.Count)
        ' The profile links are removed together with the user row.
        Assert.Equal(0, Database.Query("SELECT * FROM RM_UtilizadorEmPerfil WHERE FK_Utilizador = 808041").Rows.Count)
    End Sub
End Class
