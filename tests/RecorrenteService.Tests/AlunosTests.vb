Imports InovarRecorrenteDAL.DALIDENT
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

''' <summary>J01 to J10: students (search, identity, record, parents, vaccines, photos, documents, history,
''' transfer, general list). Rows use school ids 101-109, lective years 2101-2109, names "A1-...".</summary>
Friend Module Tabelas
    ''' <summary>A column of a DataTable (or of a DataSet's first table) as an array.</summary>
    Function Coluna(Of T)(dados As Object, nome As String) As T()
        ' A DataSet gives its first table, and any other argument is converted to DataTable, so an
        ' object that is neither fails with an invalid cast.
        Dim dt As DataTable = If(TypeOf dados Is DataSet, DirectCast(dados, DataSet).Tables(0), dados)
        ' Rows come out in the table's own order, which is why callers sort when order matters.
        ' Each cell goes through CType, so a DBNull cell in a String or Integer column throws
        ' rather than giving Nothing or 0.
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) CType(r(nome), T)).ToArray()
    End Function
End Module

''' <summary>
''' xUnit runs the classes of one collection one after another, never in parallel, so the tests in
''' the "db" collection never write to the shared database at the same time.
''' </summary>
<Collection("db")>
Public Class AlunosTests

    Friend Shared Function Aluno(nome As String, processo As Integer, escola As Integer, Optional bi As Object = Nothing,
                                 Optional pai As String = Nothing, Optional nascimento As Object = Nothing) As Integer
        Return CInt(Database.Exec("INSERT INTO I_IdentAluno (Nome, NumeroProcesso, FK_Escola, BI, Pai, Nascimento) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                  nome, processo, escola, bi, pai, nascimento))
    End Function

    ''' <summary>Enrols the student in a class of the year (course of teaching system 2); returns {class id, enrolment id}.</summary>
    Friend Shared Function Matricular(idAluno As Integer, ano As Integer, escola As Integer, designacaoAno As String, turma As String) As Integer()
        ' Each insert takes the key of the one before it: year name, class of that year, course,
        ' curriculum, offer tying class, curriculum and school, shift 1, active enrolment, and
        ' finally the enrolment line tying enrolment to shift. Every call makes all of these anew,
        ' so two calls for one student give two separate classes and enrolments.
        Dim idAno = Database.Exec("INSERT INTO D_NomeAnoEscolar (Designacao) VALUES (@p0)", designacaoAno)
        Dim idTurma = Database.Exec("INSERT INTO M_Turma (Designacao, AnoLectivo, FK_Ano) VALUES (@p0, @p1, @p2)", turma, ano, idAno)
        ' Teaching system 2 is fixed here; J10 moves one course to system 1 to show that its
        ' student is left out of the list.
        Dim idCurso = Database.Exec("INSERT INTO C_Curso (Nome, FK_SistemaEnsino, FK_Escola) VALUES ('A1-Curso', 2, @p0)", escola)
        Dim idMatriz = Database.Exec("INSERT INTO C_MatrizCurricular (FK_Curso) VALUES (@p0)", idCurso)
        Dim idOferta = Database.Exec("INSERT INTO M_OfertaCurricular (FK_Turma, FK_MatrizCurricular, FK_Escola) VALUES (@p0, @p1, @p2)", idTurma, idMatriz, escola)
        Dim idTurno = Database.Exec("INSERT INTO M_OfertaTurno (FK_OfertaCurricular, Numero) VALUES (@p0, 1)", idOferta)
        ' MatriculaActiva = 1 makes the enrolment count as active; J08 switches it to 0 to drop a
        ' year from the history.
        Dim idMatricula = Database.Exec("INSERT INTO M_Matricula (FK_Aluno, MatriculaActiva) VALUES (@p0, 1)", idAluno)
        Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, FK_OfertaTurno, DataSituacao) VALUES (@p0, @p1, '2101-11-05')", idMatricula, idTurno)
        Return {CInt(idTurma), CInt(idMatricula)}
    End Function

    <Fact>
    Public Sub J01_SearchesStudents()
        ' Ana has BI 101900101. Rui matches "A1-Ana" only through his father's name, and the third
        ' student is at school 102, so the search must leave that student out.
        Dim ana = Aluno("A1-Ana Silva", 101001, 101, 101900101)
        Dim rui = Aluno("A1-Rui Costa", 101002, 101, Nothing, "A1-Ana Pai")
        Aluno("A1-Ana Outra Escola", 101003, 102)
        ' Only Ana is enrolled in 2101, so Rui is expected to come back with FK_Turma 0.
        Dim turma = Matricular(ana, 2101, 101, "10", "A1-10A")(0)
        Dim svc As New AlunoService

        Dim lista = svc.DaListaAlunosProcura(101, True, False, "A1-Ana", 2101).OrderBy(Function(x) x.PK_Aluno).ToList()
        Assert.Equal({ana, rui}, lista.Select(Function(x) x.PK_Aluno).ToArray())
        ' For Ana, Turmas is expected to hold the year designation "10", Anos the class name
        ' "A1-10A", and FK_Turma the class key.
        Assert.Equal({"10", "A1-10A", CStr(turma)}, {lista(0).Turmas, lista(0).Anos, CStr(lista(0).FK_Turma)})
        ' A student matched through the father's name gets an indented "Pai:" line after the name;
        ' a search by BI number instead gets a "BI:" line.
        Assert.Equal("A1-Rui Costa" & vbNewLine & "     Pai: A1-Ana Pai", lista(1).Texto)
        Assert.Equal(0, lista(1).FK_Turma)
        Assert.Equal("A1-Ana Silva" & vbNewLine & "     BI: 101900101", svc.DaListaAlunosProcura(101, True, True, "101900101", 2101).Single().Texto)
        ' Not every level of teaching: the same searches through the query that GetDataSet (SqlClient) runs.
        Assert.Equal({ana, rui}, svc.DaListaAlunosProcura(101, False, False, "A1-Ana", 2101).Select(Function(x) x.PK_Aluno).OrderBy(Function(x) x))
        Assert.Equal("A1-10A", svc.DaListaAlunosProcura(101, False, True, "101900101", 2101).Single().Anos)
        ' Year designation, class name and class key are joined with "#", and the test expects
        ' nothing for a year without an enrolment.
        Assert.Equal({"10#A1-10A#" & turma}, svc.DaAnoTurmaAluno(ana, 2101).ToArray())
        Assert.Empty(svc.DaAnoTurmaAluno(ana, 2102))
        Assert.Equal(rui, New MatriculaService().DaIDPorProcesso("101002", True).Pk_IdentAluno)
        ' The process number is passed as text; the test expects Nothing for a blank number or for
        ' a number no student has.
        Assert.Null(New MatriculaService().DaIDPorProcesso(" ", True))
        Assert.Null(New MatriculaService().DaIDPorProcesso("101099", True))
    End Sub

    <Fact>
    Public Sub EntidadeSearchesFilterBySchoolNamePatternAndNumber()
        Dim bia = Aluno("A1-Bia Silva", 101005, 101, 101900105)
        Dim rui = Aluno("A1-Rui Bia", 101006, 101, Nothing, "A1-Bia Pai")
        Dim outra = Aluno("A1-Bia Outra Escola", 101007, 102)
        ' A name that starts with an underscore is expected among the names with strange
        ' characters, and an ordinary name is not.
        Dim estranho = Aluno("_A1-Estranho", 101004, 101)
        Dim ent As New Entidade

        ' The process-number lookup gives 0 when the number belongs to a student of another
        ' school: 101007 is at school 102, not 101.
        Assert.Equal({rui, 0}, {ent.DaPKAlunoPeloProcesso(101006, 101), ent.DaPKAlunoPeloProcesso(101007, 101)})
        ' The name filter is a LIKE pattern ending in %, and it spans schools: Bia at 101 and the
        ' other Bia at 102 both match.
        Assert.Equal({bia, outra}, ent.DaListaPKAlunosFiltroNome("A1-Bia%").OrderBy(Function(x) x))
        Dim ds = ent.DaListaAlunosFiltroNome("A1-Bia%")
        Assert.Equal({"A1-Bia Outra Escola", "A1-Bia Silva"}, Coluna(Of String)(ds, "Nome").OrderBy(Function(x) x))
        ' DataTable.Select takes a filter expression; the row of Bia must carry her process number
        ' in the Processo column.
        Assert.Equal(101005, ds.Tables(0).Select("PK_Aluno = " & bia)(0)("Processo"))
        ' With the extra arguments 2 and 1, only one of the two matching rows is expected back.
        Assert.Equal(1, ent.DaListaAlunosFiltroNome("A1-Bia%", 2, 1).Tables(0).Rows.Count)
        Dim estranhos = Coluna(Of Integer)(ent.DaListaAlunosFiltroNomeCaractEstranhos(), "PK_Aluno")
        Assert.Contains(estranho, estranhos)
        Assert.DoesNotContain(bia, estranhos)

        ' Words are matched in order in the name or the parents' names, in the school only.
        Assert.Equal({bia, rui}, Coluna(Of Integer)(ent.DaDataSetListaPK_AlunosFiltroTexto("A1 Bia", 101), "FK_Aluno").OrderBy(Function(x) x))
        ' "Bia Sil" matches only Bia Silva: Rui Bia has "Bia" in his name but no "Sil" after it.
        ' These searches return the key in FK_Aluno, not PK_Aluno.
        Assert.Equal({bia}, Coluna(Of Integer)(ent.DaDataSetListaPK_AlunosFiltroTexto("Bia Sil", 101), "FK_Aluno"))
        ' A number search matches the process number within the school, so 101006 at school 101
        ' gives only Rui.
        Assert.Equal({rui}, Coluna(Of Integer)(ent.DaDataSetListaPK_AlunosFiltroNumero(101006, 101), "FK_Aluno"))
    End Sub

    <Fact>
    Public Sub J02_LoadsStudentIdentity()
        Dim ana = Aluno("A1-Id Ana", 101011, 110, 555, "A1-Pai", New Date(2000, 3, 15))
        Dim eva = Aluno("A1-Id Eva", 101012, 110)
        ' Eva's enrolment is used further down to read her name together with her process number.
        Dim mat = Database.Exec("INSERT INTO M_Matricula (FK_Aluno) VALUES (@p0)", eva)
        Dim ent As New Entidade

        ent.LoadAluno(ana)
        Assert.True(ent.Existe)
        ' A missing mother is expected as "" rather than Nothing, and a missing tax number as 0.
        Assert.Equal({"A1-Id Ana", "A1-Pai", ""}, {ent.Nome, ent.Pai, ent.Mae})
        Assert.Equal({101011, 555, 0}, {ent.Processo, ent.BI, ent.NFiscal})
        Assert.Equal(New Date(2000, 3, 15), CDate(ent.DataNascimento))
        ' The age is checked against CalculaIdade at the current date, so the test does not go
        ' stale as years pass.
        Assert.Equal(New UtilService().CalculaIdade(New Date(2000, 3, 15), Date.Now), ent.Idade)
        ent.LoadAluno(eva)
        ' With no birth date stored, DataNascimento is "" and Idade is 0.
        Assert.Equal({"A1-Id Eva", ""}, {ent.Nome, ent.DataNascimento})
        Assert.Equal(0, ent.Idade)
        ' An unknown key, here -1, must leave Existe False.
        ent.LoadAluno(-1)
        Assert.False(ent.Existe)

        Assert.Equal("A1-Id Eva", New AlunoService().LerIdentificacao(eva).Nome)
        ' The name is looked up by enrolment key and comes back as "number - name".
        Assert.Equal("101012 - A1-Id Eva", New MatriculaService().DaNomeAlunoComProcesso(CInt(mat)))
        Dim idents = UtilService.DaIdentAlunos(New List(Of Integer) From {ana, eva, -5})
        Assert.Equal({"A1-Id Ana", "A1-Id Eva"}, {idents(ana).Nome, idents(eva).Nome})
        ' An unknown key, here -5, is expected to give a new, empty identity.
        Assert.True(idents(-5).IsNew)
        ' Key 0 was never asked for, yet the test expects an empty identity for it rather than an
        ' exception.
        Assert.True(idents(0).IsNew)
    End Sub

    <Fact>
    Public Sub J03_SavesStudentAndChecksDuplicates()
        Dim svc As New AlunoService
        Dim novo As New IdentAluno With {.Nome = "A1-Novo Aluno", .NumeroProcesso = 101021}
        ' With the last argument False, the process number given in the object is kept.
        Dim gravado = svc.GravaAluno(novo, 103, False)
        Dim outro = svc.GravaAluno(New IdentAluno With {.Nome = "A1-Outro Aluno", .NumeroProcesso = 101022}, 103, False)
        ' The school is set directly on both rows, because the duplicate checks below search
        ' within school 103.
        Database.Exec("UPDATE I_IdentAluno SET FK_Escola = 103 WHERE NumeroProcesso IN (101021, 101022)")
        ' After the first save the object must no longer be new and must carry the key of its
        ' stored row.
        Assert.False(gravado.IsNew)
        Assert.Equal("A1-Novo Aluno", Database.Query("SELECT Nome FROM I_IdentAluno WHERE PK_IdentAluno = @p0", gravado.Pk_IdentAluno).Rows(0)(0))

        gravado.Nome = "A1-Novo Aluno Editado"
        ' Saving the same object again must update its row in place: exactly one row then has the
        ' new name with process number 101021.
        svc.GravaAluno(gravado, 103, False)
        Assert.Equal(1, Database.Query("SELECT 1 FROM I_IdentAluno WHERE Nome = 'A1-Novo Aluno Editado' AND NumeroProcesso = 101021").Rows.Count)

        ' Same name in the school: the other student's number; own number excluded; other schools ignored.
        Assert.Equal(101022, svc.VerificaAlunoJaExiste(0, "A1-Outro Aluno", 103))
        ' Passing 101022 as the student's own number excludes that student, so no other student
        ' with the name is found and the result is 0.
        Assert.Equal(0, svc.VerificaAlunoJaExiste(101022, "A1-Outro Aluno", 103))
        Assert.Equal(0, svc.VerificaAlunoJaExiste(0, "A1-Outro Aluno", 104))
        ' The result is True only when a different student of the same school holds the number. It
        ' is False for the holder itself, and False for another school.
        Assert.True(svc.VerificaJaExisteProcesso(outro.Pk_IdentAluno, 101021, 103))
        Assert.False(svc.VerificaJaExisteProcesso(gravado.Pk_IdentAluno, 101021, 103))
        Assert.False(svc.VerificaJaExisteProcesso(outro.Pk_IdentAluno, 101021, 104))
        ' A new student gets the school's next process number.
        Aluno("A1-Ultimo", 245, 1039)
        ' With True, the school's next number is used. School 1039 holds only A1-Ultimo with
        ' number 245, so the new student gets 245 + 1 = 246.
        Assert.Equal(246, svc.GravaAluno(New IdentAluno With {.Nome = "A1-Terceiro", .Fk_Escola = 1039}, 1039, True).NumeroProcesso)
    End Sub

    <Fact>
    Public Sub J03_SavesSchoolAndIdentityFields()
        Dim svc As New AlunoService
        Dim id = svc.GravaAluno(New IdentAluno With {.Nome = "A1-Completo", .NumeroProcesso = 101025, .Fk_Escola = 103, .Bi = 1010251,
            .Pai = "A1-Pai C", .Mae = "A1-Mae C", .N_Benef = "B1", .Cedula = "C1", .Passaporte = "P1", .Nib = "N1",
            .NFiscalPAI = 11, .NFiscalMAE = 12, .Email_Mae = "c@a1.pt"}, 103, False).Pk_IdentAluno
        Dim ent As New Entidade
        ' This time the school comes from Fk_Escola in the object, so the lookup by number at
        ' school 103 works without the direct UPDATE used above.
        Assert.Equal(id, ent.DaPKAlunoPeloProcesso(101025, 103))
        ' Key 0 excludes no student, so a number that is already stored gives True.
        Assert.True(svc.VerificaJaExisteProcesso(0, 101025, 103))
        ent.LoadAluno(id)
        Assert.Equal({"A1-Completo", "A1-Pai C", "A1-Mae C", "B1", "C1", "P1", "N1"}, {ent.Nome, ent.Pai, ent.Mae, ent.N_Benef, ent.Cedula, ent.Passaporte, ent.NIB})
        Assert.Equal({101025, 1010251, 11, 12}, {ent.Processo, ent.BI, ent.NFiscalPai, ent.NFiscalMae})
        ' Item 2 of the mother's data is her email, which matches the order checked in J04.
        Assert.Equal("c@a1.pt", svc.DaDadosMaeAluno(id)(2))
    End Sub

    <Fact>
    Public Sub J04_ReadsFatherAndMotherData()
        ' The parish code 'A10612' is expected back below as its 2-, 4- and 6-character prefixes:
        ' "A1", "A106" and "A10612".
        Dim freg = Database.Exec("INSERT INTO D_FreguesiasMISI (CodFreg, Freguesia) VALUES ('A10612', 'A1-Freguesia')")
        Dim id = Database.Exec("INSERT INTO I_IdentAluno (Nome, FK_Escola, Pai, Telemovel_Pai, NFiscalPAI, Mae, Email_Mae, Codigo_Nivel_Mae, ID_Freguesia_Residencia) " &
                               "VALUES ('A1-Filho', 104, 'A1-Pai', '910000001', 123456789, 'A1-Mae', 'mae@a1.pt', 7, @p0)", freg)
        Dim svc As New AlunoService

        ' A missing mobile number or email comes back as "" and missing numbers as "0". The tax
        ' number is turned into text, and the parish codes fill items 6 to 8.
        Assert.Equal({"A1-Pai", "910000001", "", "123456789", "0", "0", "A1", "A106", "A10612", "0", "0", "0"}, svc.DaDadosPaiAluno(CInt(id)).ToArray())
        ' The mother's level code 7 is expected at item 9, where the father, who has none, gets
        ' "0".
        Assert.Equal({"A1-Mae", "", "mae@a1.pt", "0", "0", "0", "A1", "A106", "A10612", "7", "0", "0"}, svc.DaDadosMaeAluno(CInt(id)).ToArray())
    End Sub

    <Fact>
    Public Sub J05_KeepsVaccinationRecord()
        Dim tetano = Database.Exec("INSERT INTO D_TipoVacina (Vacina, Obrigatoria) VALUES ('A1-Tetano', 1)")
        Dim gripe = Database.Exec("INSERT INTO D_TipoVacina (Vacina, Obrigatoria) VALUES ('A1-Gripe', 0)")
        Dim aluno = AlunosTests.Aluno("A1-Vacinado", 101031, 105)
        Dim svc As New AlunoService

        ' Key 0 marks a new record. The date typed as "05-03-2020" is expected back as
        ' "05/03/2020", and the empty masked date "  -  -" is expected back as "".
        svc.GravaVacinas(New List(Of DTOAlunoVacinas) From {
            New DTOAlunoVacinas(0, CInt(tetano), "", "05-03-2020", "  -  -", False),
            New DTOAlunoVacinas(0, CInt(gripe), "", "", "10-11-2021", False)}, aluno)
        Dim lista = svc.LoadVacinasAluno(aluno).OrderBy(Function(v) v.FK_Vacina).ToList()
        Assert.Equal({"A1-Tetano", "A1-Gripe"}, lista.Select(Function(v) v.Vacina).ToArray())
        Assert.Equal({"05/03/2020", ""}, {lista(0).DataTexto, lista(0).ProximaDoseTexto})
        Assert.Equal({"", "10/11/2021"}, {lista(1).DataTexto, lista(1).ProximaDoseTexto})
        ' Obrigatoria is expected to come from the vaccine type's own flag, not from the record.
        Assert.Equal({True, False}, lista.Select(Function(v) v.Obrigatoria).ToArray())

        ' An existing row is updated in place; a blank date clears it.
        lista(0).DataTexto = "" : lista(0).ProximaDoseTexto = "01-01-2030"
        svc.GravaVacinas(New List(Of DTOAlunoVacinas) From {lista(0)}, aluno)
        ' The update must keep the record's key, so the record is looked up by the key it had
        ' before.
        Dim depois = svc.LoadVacinasAluno(aluno).Single(Function(v) v.PK_BoletimVacinas = lista(0).PK_BoletimVacinas)
        Assert.Equal({"", "01/01/2030"}, {depois.DataTexto, depois.ProximaDoseTexto})

        ' Deleting must report True and remove only that record, leaving tetanus.
        Assert.True(svc.ApagaVacina(lista(1).PK_BoletimVacinas))
        Assert.Equal({CInt(tetano)}, svc.LoadVacinasAluno(aluno).Select(Function(v) v.FK_Vacina).ToArray())
    End Sub

    ' A 1x1 PNG.
    Private Shared ReadOnly Png As Byte() = Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==")

    <Fact>
    Public Sub J06_StoresAndListsStudentPhotos()
        Dim comFoto = Aluno("A1-Foto Com", 101041, 106)
        Dim semFoto = Aluno("A1-Foto Sem", 101042, 106)
        Dim img As New ImagensService
        ' Key 0 stores a new photo and must give a nonzero key; passing that key again updates the
        ' photo and gives the same key back.
        Dim idImagem = img.GravaFotoAluno(0, comFoto, Png)
        Assert.NotEqual(0, idImagem)
        Assert.Equal(idImagem, img.GravaFotoAluno(idImagem, comFoto, Png))

        Dim svc As New AlunoService
        ' The first argument is a process number, with 0 for none. Students are expected in name
        ' order, and a student with no photo comes back with PK_Imagem 0.
        Dim fotos = svc.DaListaAlunosFotos(0, "A1-Foto%", 106)
        Assert.Equal({"A1-Foto Com", "A1-Foto Sem"}, fotos.Select(Function(f) f.Nome).ToArray())
        ' The stored bytes are expected to come back decoded as an image one pixel wide.
        Assert.Equal(1, fotos(0).Foto.Width)
        Assert.Equal({idImagem, 0}, fotos.Select(Function(f) f.PK_Imagem).ToArray())
        ' Here process number 101042 with an empty name is expected to give that one student
        ' alone.
        Assert.Equal(semFoto, svc.DaListaAlunosFotos(101042, "", 106).Single().PK_Aluno)
        Dim tabela = svc.DaListaAlunosFotosDataTable(0, "A1-Foto%", 106)
        Assert.Equal({"Com Foto", "Sem Foto"}, Coluna(Of String)(tabela, "TemFoto"))
        Assert.True(svc.VerificaAlunoTemFoto(comFoto))
        Assert.False(svc.VerificaAlunoTemFoto(semFoto))

        ' Using closes the data reader. The photo was saved without a content type, so ContentType
        ' is expected as "".
        Using dr = img.DaFotoAluno(comFoto)
            Assert.True(dr.Read())
            Assert.Equal(Png, CType(dr("Content"), Byte()))
            Assert.Equal("", dr("ContentType"))
        End Using
        Assert.Equal(Png, CType(New ImpressoesServicesNew().ImprimirFotoAluno(comFoto).Rows(0)("Foto"), Byte()))
        ' A student with no photo is expected to give no rows at all, not a row with an empty
        ' photo.
        Assert.Equal(0, New ImpressoesServicesNew().ImprimirFotoAluno(semFoto).Rows.Count)
    End Sub

    <Fact>
    Public Sub J07_KeepsStudentDocuments()
        Dim aluno = AlunosTests.Aluno("A1-Documentos", 101051, 107)
        Dim svc As New AlunoService
        ' Key 0 creates a document and gives its key back.
        Dim recente = svc.GravaDocumentoAluno(0, aluno, New Date(2102, 2, 1), "A1-Escola", "Atestado", "a.pdf", {1, 2, 3})
        Dim antigo = svc.GravaDocumentoAluno(0, aluno, New Date(2101, 10, 5), "A1-Centro", "Relatorio", "b.pdf", {9})

        Dim docs = svc.DaListaDocumentosAluno(aluno)
        ' Documents are expected oldest first: the 2101 document comes before the 2102 one,
        ' although it was saved second.
        Assert.Equal({antigo, recente}, docs.Select(Function(d) d.PK_DocumentoAluno).ToArray())
        ' The date is expected as day/month/year text.
        Assert.Equal({"05/10/2101", "A1-Centro", "Relatorio", "b.pdf"}, {docs(0).Data, docs(0).Entidade, docs(0).Assunto, docs(0).NomeFicheiro})
        Assert.Equal(New Byte() {1, 2, 3}, docs(1).Imagem)

        ' Saving with no bytes keeps the stored file.
        Assert.Equal(recente, svc.GravaDocumentoAluno(recente, aluno, New Date(2102, 2, 1), "A1-Escola", "Atestado novo", "a.pdf", Nothing))
        ' Deleting the older document must leave only the edited one, whose subject changed and
        ' whose bytes stayed {1, 2, 3}.
        svc.ApagaDocumentoAluno(antigo)
        Dim depois = svc.DaListaDocumentosAluno(aluno).Single()
        Assert.Equal("Atestado novo", depois.Assunto)
        Assert.Equal(New Byte() {1, 2, 3}, depois.Imagem)
    End Sub

    <Fact>
    Public Sub J08_ListsProfessionalCourseHistory()
        Dim aluno = AlunosTests.Aluno("A1-Percurso", 101061, 108)
        ' Two years at one school, each with its own class and active enrolment.
        Dim t1 = Matricular(aluno, 2104, 108, "A1-ano", "A1-P1")
        Dim t2 = Matricular(aluno, 2105, 108, "A1-ano", "A1-P2")
        ' With FK_Ano 14, the first year's AnoEscolar is expected as "1 (10)". The second class
        ' keeps its own year-name row, and its AnoEscolar is expected as "".
        Database.Exec("UPDATE M_Turma SET FK_Ano = 14 WHERE PK_Turma = @p0", t1(0))
        Database.Exec("UPDATE M_Matricula SET MatriculaActiva = 0 WHERE FK_Aluno = @p0 AND PK_Matricula <> @p1 AND PK_Matricula <> @p2", aluno, t1(1), t2(1))

        ' The list argument is passed empty. The school name shown comes from the second argument.
        Dim lp = New AlunoService().DaListaPercursoEscolarAluno_Profissional(aluno, "A1-Escola", New List(Of DTOPercursoEscolarAluno)).OrderBy(Function(p) p.AnoLectivo_Inteiro).ToList()
        Assert.Equal({2104, 2105}, lp.Select(Function(p) p.AnoLectivo_Inteiro).ToArray())
        ' Year 2104 is expected shown as "2104/05": the year, then the last two digits of the next
        ' year.
        Assert.Equal({"2104/05", "1 (10)", "A1-Escola", "Ensino Secundário - Profissional"}, {lp(0).AnoLectivo, lp(0).AnoEscolar, lp(0).NomeEscola, lp(0).NivelEnsino})
        Assert.Equal({t1(0), t1(1)}, {lp(0).FK_Turma, lp(0).FK_Matricula})
        Assert.Equal("", lp(1).AnoEscolar)

        ' Inactive enrolments are left out.
        Database.Exec("UPDATE M_Matricula SET MatriculaActiva = 0 WHERE PK_Matricula = @p0", t2(1))
        ' Once the 2105 enrolment is inactive, only 2104 is expected.
        Assert.Equal({2104}, New AlunoService().DaListaPercursoEscolarAluno_Profissional(aluno, "", New List(Of DTOPercursoEscolarAluno)).Select(Function(p) p.AnoLectivo_Inteiro).ToArray())

        ' The whole history: basic-school enrolments, then the stored history of the other years, then these.
        Database.Exec("INSERT INTO basico.M_Turma (PK_Turma, AnoLectivo, FK_Escola) VALUES (108001, 2102, 108)")
        Database.Exec("INSERT INTO basico.M_Matricula (PK_Matricula, FK_Turma, FK_Aluno, FK_Nivel, FK_AnoNaTurma) VALUES (108001, 108001, @p0, 108003, 108009)", aluno)
        Database.Exec("INSERT INTO basico.M_LinhaMatricula (FK_Matricula, TransitaAno) VALUES (108001, 1)")
        Database.Exec("INSERT INTO D_NomeAnoEscolar (PK_NomeAnoEscolar, Designacao, FK_NivelEnsino) VALUES (108009, 'A1-9.º ano', 108003)")
        Database.Exec("INSERT INTO NivelEnsino (PK_NivelEnsino, Designacao) VALUES (108003, 'A1-Básico')")
        Database.Exec("INSERT INTO D_EscolasAgrupamento (PK_EscolaAgrupamento, NomeEscola) VALUES (108, 'A1-EB 2,3')")
        ' Stored history rows are added for 2101 and 2102.
        For Each ano In {2101, 2102}
            Database.Exec("INSERT INTO D_PercursoEscolarAluno (FK_Aluno, AnoLectivo, AnoLectivoTexto, NomeEscola, FK_AnoEscolar, NomeAnoEscolar, FK_NivelEscolar) VALUES (@p0, @p1, 'A1-texto', 'A1-Outra', 108009, 'A1-8.º', 108003)", aluno, ano)
        Next
        Dim todos = New AlunoService().DaListaPercursoEscolarAluno(aluno, "A1-Escola")
        ' 2102 appears once, although both a history row and a basic enrolment exist for it: the
        ' expected row carries the basic enrolment. 2104 comes last, and 2105 stays out because
        ' its enrolment is inactive.
        Assert.Equal({2101, 2102, 2104}, todos.Select(Function(p) p.AnoLectivo_Inteiro).ToArray())
        ' The 2101 row comes from the stored history: its school and year text are its own, and
        ' its level name is found through key 108003.
        Assert.Equal({"A1-Outra", "A1-8.º", "A1-Básico", "True"}, {todos(0).NomeEscola, todos(0).AnoEscolar, todos(0).NivelEnsino, CStr(todos(0).TransitaAno)})
        ' The 2102 row is built from the basic enrolment: the school name comes through school key
        ' 108, and the year and level names come through the enrolment's keys.
        Assert.Equal({"2102/03", "A1-EB 2,3", "A1-9.º ano", "A1-Básico", "108001"}, {todos(1).AnoLectivo, todos(1).NomeEscola, todos(1).AnoEscolar, todos(1).NivelEnsino, CStr(todos(1).FK_Matricula)})
    End Sub

    <Fact>
    Public Sub J09_ReportsTransferDateAndSchool()
        Dim aluno = AlunosTests.Aluno("A1-Transferido", 101071, 109)
        Dim ficou = AlunosTests.Aluno("A1-Ficou", 101072, 109)
        Dim m1 = Database.Exec("INSERT INTO M_Matricula (FK_Aluno) VALUES (@p0)", aluno)
        Dim m2 = Database.Exec("INSERT INTO M_Matricula (FK_Aluno) VALUES (@p0)", aluno)
        ' Both enrolments of the student are transferred, each to a different school.
        Database.Exec("INSERT INTO M_MatriculaTransferida (FK_Matricula, NomeEscola) VALUES (@p0, 'A1-Escola Velha'), (@p1, 'A1-Escola Nova')", m1, m2)
        Database.Exec("INSERT INTO M_LinhaMatricula (FK_Matricula, DataSituacao) VALUES (@p0, '2105-01-20'), (@p1, '2106-02-03')", m1, m2)
        Database.Exec("INSERT INTO M_Matricula (FK_Aluno) VALUES (@p0)", ficou)

        Dim svc As New AlunoService
        ' The expected result is the date and school of m2, which has both the later date and the
        ' later key. The date is shown as day/month/year and joined to the school with "#".
        Assert.Equal("03/02/2106#A1-Escola Nova", svc.DaSituacaoAlunoSeTransferido(aluno))
        ' A student who was never transferred is expected to give "#", with both sides empty.
        Assert.Equal("#", svc.DaSituacaoAlunoSeTransferido(ficou))
        Database.Exec("UPDATE M_LinhaMatricula SET DataSituacao = NULL WHERE FK_Matricula = @p0", m2)
        ' Once m2's date is cleared, the test expects "#" rather than a fallback to m1's date and
        ' school.
        Assert.Equal("#", svc.DaSituacaoAlunoSeTransferido(aluno))
    End Sub

    <Fact>
    Public Sub J10_ListsRecurrentStudentsOfYear()
        ' Only Ana has a birth date. Her Turmas is expected as "11(2)", while Rui's is expected as
        ' "".
        Dim ana = AlunosTests.Aluno("A1-Geral Ana", 101081, 109, Nothing, Nothing, New Date(1990, 1, 1))
        Dim rui = AlunosTests.Aluno("A1-Geral Rui", 101082, 109)
        Dim tAna = Matricular(ana, 2107, 109, "11", "A1-11G")(0)
        Dim tRui = Matricular(rui, 2107, 109, "9", "A1-9G")(0)
        ' This student is enrolled in 2108 only, so the 2107 list must leave them out.
        Dim outroAno = AlunosTests.Aluno("A1-Geral Outro Ano", 101083, 109)
        Matricular(outroAno, 2108, 109, "11", "A1-11H")
        Dim outroSistema = AlunosTests.Aluno("A1-Geral Outro Sistema", 101084, 109)
        Matricular(outroSistema, 2107, 109, "12", "A1-12G")
        ' The course of class A1-12G is moved to teaching system 1, and its student is then
        ' expected to drop out of the list.
        Database.Exec("UPDATE C_Curso c JOIN C_MatrizCurricular m ON m.FK_Curso = c.PK_Curso JOIN M_OfertaCurricular o ON o.FK_MatrizCurricular = m.PK_MatrizCurricular " &
                      "JOIN M_Turma t ON t.PK_Turma = o.FK_Turma SET c.FK_SistemaEnsino = 1 WHERE t.Designacao = 'A1-12G'")

        Dim lista = New AlunoService().DaListagemGeralAlunosRecorrente(2107, 109).OrderBy(Function(x) x.PK_Aluno).ToList()
        Assert.Equal({ana, rui}, lista.Select(Function(x) x.PK_Aluno).ToArray())
        Assert.Equal({"101081", "A1-Geral Ana", "11(2)", "A1-11G", CStr(tAna)}, {CStr(lista(0).Processo), lista(0).Nome, lista(0).Turmas, lista(0).Anos, CStr(lista(0).FK_Turma)})
        Assert.Equal({"", "A1-9G", CStr(tRui)}, {lista(1).Turmas, lista(1).Anos, CStr(lista(1).FK_Turma)})
        ' The same year at school 108 is expected to give an empty list.
        Assert.Empty(New AlunoService().DaListagemGeralAlunosRecorrente(2107, 108))
    End Sub
End Class
