Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services
Imports Sige3StandIn

''' <summary>J82 and J83: students and classes pushed to the SIGE3 stand-in, and the scale equivalence.</summary>
<Collection("db")>
Public Class Sige3Tests
    ''' <summary>
    ''' School key for every offer row and every SIGE3 call. Like the class and student keys, it
    ''' carries the 707 prefix, and the names start with E7-; Logs filters on the E7-user name.
    ''' </summary>
    Private Const Escola As Integer = 707

    ''' <summary>A class of year Fk_Ano with its students (one enrolment each, with its EscalaoAse); returns the class's DTO.</summary>
    Private Shared Function Turma(id As Integer, ano As Integer, anoLectivo As Integer, nome As String, ParamArray alunos() As Object) As DTOTurmaNew
        ' The class goes in with an explicit key, so each test refers to it by that number. The
        ' offer and the single shift inserted next hang off that key.
        Database.Exec("INSERT INTO M_Turma (PK_Turma, AnoLectivo, Designacao, FK_Ano) VALUES (@p0, @p1, @p2, @p3)", id, anoLectivo, nome, ano)
        ' Exec returns the new offer's key, which the shift insert then needs. The hour load is
        ' fixed for every class.
        Dim oferta = Database.Exec("INSERT INTO M_OfertaCurricular (FK_Turma, FK_Escola, CargaHoraria) VALUES (@p0, @p1, 4)", id, Escola)
        Dim turno = Database.Exec("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 1)", oferta)
        ' alunos is read in triples of id, name and tier letter, so its length must be a multiple
        ' of three; a shorter tail would index past the end. With six values, i takes 0 and 3,
        ' giving two students.
        For i = 0 To alunos.Length - 1 Step 3
            ' The process number is the id minus 700000, so 707011 is stored as 7011, as the push
            ' test expects. The first student of each class is M and every later one F. The
            ' residence holds a CR LF pair that the push has to flatten.
            Database.Exec("INSERT INTO I_IdentAluno (PK_IdentAluno, Nome, NumeroProcesso, Sexo, Residencia, Nascimento, NFiscal) VALUES (@p0, @p1, @p2, @p3, CONCAT('Rua 1', CHAR(13), CHAR(10), 'Porto'), '2700-05-02', 123456789)",
                          alunos(i), alunos(i + 1), CInt(alunos(i)) - 700000, If(i = 0, "M", "F"))
            ' NumeroOrdemTurma is the triple index plus one (i = 3 gives 2). The triple's third
            ' value is stored as EscalaoAse, and an empty string means no tier.
            Dim m = Database.Exec("INSERT INTO M_Matricula (FK_Aluno, NumeroOrdemTurma, Presencial, EscalaoAse, AutorizaSairLivre) VALUES (@p0, @p1, 1, @p2, 1)", alunos(i), i \ 3 + 1, alunos(i + 2))
            ' Each student gets exactly one enrolment line, with situation 1, on the class's only
            ' shift.
            Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, FK_SituacaoMatricula) VALUES (@p0, @p1, 1)", m, turno)
        Next
        ' The DTO is built straight from the arguments, not read back. Apart from id, year, name
        ' and school year, its fields are zeros, empty strings or fixed flags.
        Return New DTOTurmaNew(id, ano, nome, 0, 0, 0, 0, New List(Of DTODisciplinasDaTurma), "", "", 0, False, True, anoLectivo)
    End Function

    ''' <summary>
    ''' Returns the log types the E7-user wrote for one class, in key order, so tests can check both
    ''' which operations were logged and in what sequence.
    ''' </summary>
    Private Shared Function Logs(turma As Integer) As String()
        Return Database.Query("SELECT Tipo FROM M_InteracaoSIGELOG WHERE FK_Turma = @p0 AND Utilizador = 'E7-user' ORDER BY PK_InteracaoSIGELOG", turma).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub PushesStudentsAndClassesToSige36AndReadsThemBack()
        ' The class uses year key 14, which the push must show in SIGE3 as year "10". Ana has tier
        ' A and Rui has none.
        Dim t = Turma(707501, 14, 2711, "E7-10A", 707011, "E7-Ana", "A", 707012, "E7-Rui", "")
        Dim s As New Sige3Server With {.DatabaseVersion = "3.36.4.1"}
        ' Start gets port 0, and every later call uses s.Url rather than a fixed address.
        s.Start(0)
        Try
            ' getWs picks the client from the running server; after Stop it throws.
            Dim ws = Sige3Service.getWs(s.Url)
            Assert.IsType(Of Sige3Service_36)(ws)
            Assert.True(ws.VerificaLigacaoWebServiceSigeOK(s.Url))
            ' Empty mapping table with normal scale 3: tier letters fall back to their own scale,
            ' and a blank tier falls back to 3.
            Dim equiv As New DTOConfigEscalaoSIGE3(0, 3, "Normal", New List(Of DTOEquivaEscalaoSIGE3))

            ' The count returned is the number of students sent, two for this class.
            Assert.Equal(2, ws.CreateUsers(s.Url, {t}.ToList(), True, Escola, 2711, equiv, "E7-user", "127.0.0.1"))

            Dim turmaSige = Assert.Single(s.Turmas)
            Assert.Equal("E7-10A", turmaSige("Nome"))
            ' The class refers to its year by id, and that year is named "10" for year key 14.
            Assert.Equal("10", s.Anos.Single(Function(a) CStr(a.ID) = turmaSige("Ano"))("Nome"))
            Assert.Equal("6", turmaSige("Ciclo")) ' the "Ensino Recorrente" cycle
            Assert.Equal("2", turmaSige("Regime")) ' "Recorrente"
            ' Sorting by external id lines the array checks up as Ana, then Rui.
            Dim users = s.Utilizadores.OrderBy(Function(u) u("ExternalID")).ToList()
            Assert.Equal({"707011", "707012"}, users.Select(Function(u) u("ExternalID")).ToArray())
            Assert.Equal({"E7-Ana", "E7-Rui"}, users.Select(Function(u) u("Nome")).ToArray())
            Assert.Equal({"7011", "7012"}, users.Select(Function(u) u("Processo")).ToArray())
            ' Sex travels as a boolean string: "true" for the M student, "false" for the F one.
            Assert.Equal({"true", "false"}, users.Select(Function(u) u("Sexo")).ToArray())
            ' The CR LF pair inside the stored residence arrives as a single space.
            Assert.Equal("Rua 1 Porto", users(0)("Morada"))
            Assert.Equal({"1", "3"}, users.Select(Function(u) u("Escalao")).ToArray()) ' "A" -> "Escalao A", blank -> normal
            Assert.All(users, Sub(u)
                                  ' Each user ends up linked to the created class and to group 1
                                  ' only.
                                  Assert.Equal({turmaSige.ID}, u.Turmas)
                                  Assert.Equal({1L}, u.Grupos)
                              End Sub)
            ' A whole-class push writes one log row for the class, not one per student.
            Assert.Equal({"ACTUALIZAR ALUNOS E TURMAS"}, Logs(707501))

            ' Second push: the year and class are found, not created again; the users are updated.
            Assert.Equal(2, ws.CreateUsers(s.Url, {t}.ToList(), True, Escola, 2711, equiv, "E7-user", "127.0.0.1"))
            ' Still one class, one year and two users, so the second push matched the existing
            ' records instead of adding new ones.
            Assert.Single(s.Turmas)
            Assert.Single(s.Anos)
            Assert.Equal(2, s.Utilizadores.Count)
            ' CreateUser takes class and student keys rather than a DTO, sends that one student
            ' and returns 1.
            Assert.Equal(1, ws.CreateUser(s.Url, 707501, 707011, Escola, 2711, equiv, "E7-user", "127.0.0.1"))

            Assert.True(ws.ColocaAlunosSemTurma(s.Url, 2711, "E7-user", "127.0.0.1"))
            Assert.All(s.Utilizadores, Sub(u) Assert.Empty(u.Turmas))
            ' That operation logs a single row with FK_Turma 0, since it covers the whole school
            ' year and not one class.
            Assert.Equal(1, Database.Query("SELECT * FROM M_InteracaoSIGELOG WHERE FK_Turma = 0 AND AnoLectivo = 2711 AND Tipo = 'ANULAR TURMAS'").Rows.Count)
        Finally
            s.Stop()
        End Try
        ' With the server gone, the connection check returns False instead of throwing, while
        ' getWs does throw.
        Assert.False(New Sige3Service().VerificaLigacaoWebServiceSigeOK(s.Url))
        Assert.ThrowsAny(Of Exception)(Function() Sige3Service.getWs(s.Url))
    End Sub

    <Fact>
    Public Sub J82_CreateUserSendsOneStudentToSige36()
        ' Sara has tier "b" in lower case and Tomas a blank tier. The DTO is not needed here
        ' because CreateUser works from keys.
        Turma(707504, 15, 2714, "E7-11D", 707041, "E7-Sara", "b", 707042, "E7-Tomas", "")
        Dim s As New Sige3Server With {.DatabaseVersion = "3.36.4.1"}
        s.Start(0)
        Try
            Dim equiv As New DTOConfigEscalaoSIGE3(0, 3, "Normal", New List(Of DTOEquivaEscalaoSIGE3))
            ' Only Tomas is sent. His blank tier gives normal scale 3, as the next assertion
            ' shows.
            Assert.Equal(1, Sige3Service.getWs(s.Url).CreateUser(s.Url, 707504, 707042, Escola, 2714, equiv, "E7-user", "127.0.0.1"))
            Dim u = Assert.Single(s.Utilizadores)
            Assert.Equal({"707042", "E7-Tomas", "3"}, {u("ExternalID"), u("Nome"), u("Escalao")})
            Assert.Equal({Assert.Single(s.Turmas).ID}, u.Turmas)
            ' A single-student push logs a different type from the whole-class push.
            Assert.Equal({"ACTUALIZAR ALUNO"}, Logs(707504))
            ' A tier stored in lower case ("b") still goes by its letter.
            Assert.Equal(1, Sige3Service.getWs(s.Url).CreateUser(s.Url, 707504, 707041, Escola, 2714, equiv, "E7-user", "127.0.0.1"))
            ' Lower-case b lands on scale 2, the same as upper-case B.
            Assert.Equal("2", s.Utilizadores.Single(Function(x) x("Nome") = "E7-Sara")("Escalao"))
        Finally
            s.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub Version35UsesSige3ServiceWithTheSavedScaleEquivalence()
        ' Three students whose tiers are B, X and A, each covering one branch of the tier lookup.
        Dim t = Turma(707502, 16, 2712, "E7-12B", 707021, "E7-Eva", "B", 707022, "E7-Luis", "X", 707023, "E7-Ines", "A")
        ' Version 3.35 must make getWs return the base Sige3Service client, not the 3.36 one.
        Dim s As New Sige3Server With {.DatabaseVersion = "3.35.0.2"}
        s.Start(0)
        Try
            Dim ws = Sige3Service.getWs(s.Url)
            Assert.IsType(Of Sige3Service)(ws)
            ' "A" is mapped to SIGE3 scale 2 by the saved table; "B" goes by its letter; "X" falls to the normal scale.
            Dim equiv As New DTOConfigEscalaoSIGE3(0, 3, "Normal", New List(Of DTOEquivaEscalaoSIGE3) From {New DTOEquivaEscalaoSIGE3(0, 2, "Escalao B", "A")})

            ' Three students pushed, so the call returns 3.
            Assert.Equal(3, ws.CreateUsers(s.Url, {t}.ToList(), True, Escola, 2712, equiv, "E7-user", "127.0.0.1"))

            Dim turmaSige = Assert.Single(s.Turmas)
            ' Under 3.35 the class's external id is its own key as text.
            Assert.Equal("707502", turmaSige("ExternalID"))
            Assert.Equal("12", s.Anos.Single()("Nome"))
            ' Keyed by student name, which is unique within this test.
            Dim escalao = s.Utilizadores.ToDictionary(Function(u) u("Nome"), Function(u) u("Escalao"))
            Assert.Equal("2", escalao("E7-Eva"))
            Assert.Equal("3", escalao("E7-Luis"))
            ' The saved mapping sends A to 2, overriding the letter rule that would have given 1.
            Assert.Equal("2", escalao("E7-Ines"))
            ' The single-student call works under 3.35 as well and returns 1.
            Assert.Equal(1, ws.CreateUser(s.Url, 707502, 707022, Escola, 2712, equiv, "E7-user", "127.0.0.1"))
            ' Without exporting scales, each user keeps the scale SIGE3 already has instead of the normal one.
            Assert.Equal(3, ws.CreateUsers(s.Url, {t}.ToList(), False, Escola, 2712, New DTOConfigEscalaoSIGE3(0, 3, "Normal", New List(Of DTOEquivaEscalaoSIGE3)), "E7-user", "127.0.0.1"))
            Assert.Equal({"2", "3", "2"}, {"E7-Eva", "E7-Luis", "E7-Ines"}.Select(Function(n) s.Utilizadores.Single(Function(u) u("Nome") = n)("Escalao")).ToArray())
            ' Three pushes so far, hence three log rows in call order.
            Assert.Equal({"ACTUALIZAR ALUNOS E TURMAS", "ACTUALIZAR ALUNO", "ACTUALIZAR ALUNOS E TURMAS"}, Logs(707502))
            ' A tier stored in lower case ("b") still goes by its letter.
            Turma(707505, 16, 2712, "E7-12E", 707051, "E7-Vera", "b")
            ' The lower-case tier still maps to scale 2 under the 3.35 client.
            Assert.Equal(1, ws.CreateUser(s.Url, 707505, 707051, Escola, 2712, equiv, "E7-user", "127.0.0.1"))
            Assert.Equal("2", s.Utilizadores.Single(Function(u) u("Nome") = "E7-Vera")("Escalao"))
        Finally
            s.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ScaleEquivalenceIsSavedAndReadBackWithUnmappedScalesListed()
        ' The students carry tiers A, B and C, which the read-back lists as the school's tiers.
        Turma(707503, 15, 2713, "E7-11C", 707031, "E7-Rita", "A", 707032, "E7-Joao", "B", 707033, "E7-Tiago", "C")
        Dim servico As New Sige3Service()
        ' Saved with configuration key 0. A and B get mappings, and C is left without one.
        servico.GravaEquivalenciaEscaloesSIGE3(Escola, 2713, New DTOConfigEscalaoSIGE3(0, 3, "Normal", New List(Of DTOEquivaEscalaoSIGE3) From {
            New DTOEquivaEscalaoSIGE3(0, 1, "Escalao A", "A"), New DTOEquivaEscalaoSIGE3(0, 2, "Escalao B", "B")}))

        Dim lida = servico.DaEquivalenciaEscaloesSIGE3(Escola, 2713)
        ' The read-back configuration carries a nonzero key, so the save created a row.
        Assert.NotEqual(0, lida.PK_ConfigSige)
        Assert.Equal(3, lida.PK_EscalaoSIGENormal)
        Assert.Equal("Normal", lida.Nome_EscalaoSIGENormal)
        ' C has no mapping, so it appears after the mapped tiers with key -1 and name "--".
        Assert.Equal({"A:1:Escalao A", "B:2:Escalao B", "C:-1:--"}, lida.Lista_Escaloes.Select(Function(e) e.Nome_EscalaoGalmelio & ":" & e.PK_EscalaoSIGE & ":" & e.Nome_EscalaoSIGE).ToArray())

        ' Saving the read configuration again updates the same rows; the placeholder becomes a new mapping.
        lida.Lista_Escaloes(2).PK_EscalaoSIGE = 3
        ' Fills in C's placeholder, so the next save has three mappings to store.
        lida.Lista_Escaloes(2).Nome_EscalaoSIGE = "Normal"
        ' The configuration passed in is the one read back and still carries its key.
        servico.GravaEquivalenciaEscaloesSIGE3(Escola, 2713, lida)
        Dim outra = servico.DaEquivalenciaEscaloesSIGE3(Escola, 2713)
        ' Same configuration key after the second save, so the row was updated rather than added.
        Assert.Equal(lida.PK_ConfigSige, outra.PK_ConfigSige)
        Assert.Equal({"A:1", "B:2", "C:3"}, outra.Lista_Escaloes.Select(Function(e) e.Nome_EscalaoGalmelio & ":" & e.PK_EscalaoSIGE).ToArray())
        ' Two saves still leave one configuration row for this school and school year.
        Assert.Equal(1, Database.Query("SELECT * FROM D_EquivEscalaoSIGE3 WHERE FK_Escola = @p0 AND AnoLectivo = 2713", Escola).Rows.Count)
    End Sub
End Class
