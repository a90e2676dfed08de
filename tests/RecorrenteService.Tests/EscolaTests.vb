Imports InovarRecorrenteDAL
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

''' <summary>J11 to J18: school set-up (lective years, time slots, school identity, IP ranges, exam rooms,
''' postal codes, pick-lists, standard remarks). Rows use school ids 111-119, years 2111-2119, names "A1-...".</summary>
<Collection("db")>
Public Class EscolaTests

    <Fact>
    Public Sub J11_SavesActivatesAndFindsLectiveYears()
        Dim svc As New AnoLectivoService
        ' Dates are passed as day-month-year text, where "" leaves one unset. The last argument is
        ' an optional timetable DataSet, and the key of the year row is returned.
        Dim pk11 = svc.GravaDadosAnoLectivo(111, 2111, 1, "15-09-2111", "20-12-2111", "05-01-2112", "", "", "", Nothing)
        Dim pk12 = svc.GravaDadosAnoLectivo(111, 2112, 1, "", "", "", "", "", "", Nothing)
        Dim anos = svc.DaListaAnosLectivos(111)
        ' The years are listed newest first. The label is the year, a slash and the next year's
        ' last two digits, so 2111 gives "2111/12".
        Assert.Equal({2112, 2111}, Coluna(Of Integer)(anos, "Ano"))
        Assert.Equal({"2112/13", "2111/12"}, Coluna(Of String)(anos, "AnoLectivo"))
        ' Rows(1) is 2111 because the list is descending.
        Assert.Equal(New Date(2111, 9, 15), anos.Tables(0).Rows(1)("P1DataInicio"))

        ' Saving an existing year keeps its key and label, replaces the term and the dates ("" clears one).
        Assert.Equal(pk11, svc.GravaDadosAnoLectivo(111, 2111, 2, "16-09-2111", "", "05-01-2112", "", "", "", Nothing))
        Dim linha = Database.Query("SELECT PeriodoActivo, P1DataInicio, P1DataFim, AnoLectivo FROM D_AnoLectivo WHERE PK_AnoLectivo = @p0", pk11).Rows(0)
        ' Convert.ToString turns the cleared DBNull date into "", and the date text follows the
        ' current culture.
        Assert.Equal({"2", "16/09/2111 00:00:00", "", "2111/12"}, linha.ItemArray.Select(Function(v) Convert.ToString(v)).ToArray())

        ' No year is active for school 111 yet, so the key is 0.
        Assert.Equal(0, svc.DaPKAnoLectivoActivo(111))
        svc.ActivarAnoLectivo(111, 2111)
        Assert.Equal(pk11, svc.DaPKAnoLectivoActivo(111))
        Assert.Equal(2111, svc.AnoLetivoInteiro(111))
        svc.ActivarAnoLectivo(111, 2112)
        Assert.Equal(pk12, svc.DaPKAnoLectivoActivo(111))
        ' Activating 2112 deactivated 2111, leaving exactly one active year for the school.
        Assert.Equal(1, Database.Query("SELECT 1 FROM D_AnoLectivo WHERE FK_Escola = 111 AND Activo = 1").Rows.Count)

        Assert.Equal(2112, svc.DaUltimoAnoLectivo(111))
        ' School 119 has no stored years, so the result falls back to the current year minus one.
        Assert.Equal(Date.Now.Year - 1, svc.DaUltimoAnoLectivo(119))
        Assert.Equal(pk12, svc.DaPKAnoLectivoAno(111, 2112))
        Assert.Equal(0, svc.DaPKAnoLectivoAno(111, 2113))
        ' Activating a year not stored for the school changes nothing.
        svc.ActivarAnoLectivo(111, 2113)
        Assert.Equal(pk12, svc.DaPKAnoLectivoActivo(111))
    End Sub

    <Fact>
    Public Sub J12_KeepsLessonTimeSlots()
        Dim svc As New AnoLectivoService
        Dim pk = svc.GravaDadosAnoLectivo(112, 2113, 1, "", "", "", "", "", "", Nothing)

        ' No slots stored: the 15-slot default timetable, keys 0; saving it back through the year stores it.
        Dim padrao = svc.DaListaTemposLectivos(pk)
        Assert.Equal(Enumerable.Range(1, 15), padrao.Select(Function(t) t.Tempo))
        Assert.All(padrao, Sub(t) Assert.Equal(0, t.PK_AnoLectivoTempoLectivo))
        Assert.Equal({"08:20", "09:05"}, {padrao(0).HoraInicio, padrao(0).HoraTermo})
        Dim ds = svc.DaListaTemposLectivosDataSet(pk)
        ' A time with only its colon is stored as empty, as the read-back of slot 15 shows.
        ds.Tables(0).Rows(14)("HoraInicio") = "  :"
        Assert.Equal(pk, svc.GravaDadosAnoLectivo(112, 2113, 1, "", "", "", "", "", "", ds))

        ' This lookup takes the year number, 2113, not the row key.
        Dim gravados = svc.DaListaTemposLectivosByAnoLectivo(2113)
        Assert.Equal(15, gravados.Where(Function(t) t.PK_AnoLectivoTempoLectivo <> 0).Count)
        Assert.Equal({"10:10", "10:55"}, {gravados(2).HoraInicio, gravados(2).HoraTermo})
        Assert.Equal("", gravados(14).HoraInicio)
        ' Only slots 1 to 12 have hours: slot 13 reads back empty, and slot 15 was blanked above.
        Assert.Equal(Enumerable.Range(1, 12), Coluna(Of Integer)(svc.DaListaTemposLectivosComHoras(112, 2113), "Tempo").OrderBy(Function(x) x))

        ' The slot number is 3, and index 2 of the list is the same slot.
        Dim pk3 = svc.DaPKTempoLectivo(112, 2113, 3)
        Assert.Equal(gravados(2).PK_AnoLectivoTempoLectivo, pk3)
        Assert.Equal(0, svc.DaPKTempoLectivo(112, 2113, 99))
        Assert.Equal({"10:10", "10:55"}, svc.DaHoraInicioFimTempoLectivo(112, 2113, 3).ToArray())
        Assert.Equal({"", ""}, svc.DaHoraInicioFimTempoLectivo(112, 2113, 13).ToArray())
        ' An unknown slot gives "00:00" for both times, unlike a stored slot with empty hours,
        ' which gives "".
        Assert.Equal({"00:00", "00:00"}, svc.DaHoraInicioFimTempoLectivo(112, 2113, 99).ToArray())
        Assert.Equal({"10:10", "10:55"}, svc.DaHoraInicioFimTempoLectivo(pk3).ToArray())

        ' An existing slot is updated in place under the year given.
        svc.GravaTemposLectivos(pk, New List(Of DTOTemposLectivos) From {New DTOTemposLectivos(pk3, 0, 3, "10:15", "11:00")})
        Assert.Equal({"10:15", "11:00"}, svc.DaHoraInicioFimTempoLectivo(pk3).ToArray())

        ' The factors are NumMinutosUmTempo / 60 unless SumariosPorHoraInicioFim is 1, which gives
        ' 1.0. So 45/NULL gives 0.75, 90/0 gives 1.5, 45/1 gives 1.0, and a school with no row
        ' gives 0.0.
        Database.Exec("INSERT INTO D_Configuracao (FK_Escola, NumMinutosUmTempo, SumariosPorHoraInicioFim) VALUES (112, 45, NULL), (113, 90, 0), (114, 45, 1)")
        Dim util As New UtilService
        Assert.Equal({0.75, 1.5, 1.0, 0.0}, {util.DaValorFormulaParaMinutosTempoLectivo(112), util.DaValorFormulaParaMinutosTempoLectivo(113),
                                             util.DaValorFormulaParaMinutosTempoLectivo(114), util.DaValorFormulaParaMinutosTempoLectivo(119)})
    End Sub

    <Fact>
    Public Sub J13_ReadsSchoolIdentityAndMisiCodes()
        ' The value Exec returns for an insert is used throughout as the new row's key.
        Dim publica = Database.Exec("INSERT INTO D_EscolasMISI (Cod_Escola, Nome) VALUES (101131, 'A1-Escola Publica')")
        Dim privada = Database.Exec("INSERT INTO D_EscolasPrivadoMISI (Codigo, Designacao) VALUES ('A1P113', 'A1-Colegio')")
        ' FK_EscolaMISI points into the public or the private MISI table, and EscolaPrivada
        ' decides which; NULL counts as public and a NULL key gives no name.
        Database.Exec("INSERT INTO D_Escola (PK_Escola, CodigoEscola, EscolaPrivada, FK_EscolaMISI) VALUES (113, 'A1-113', NULL, @p0), (114, 'A1-114', 1, @p1), (115, 'A1-115', 0, NULL), (116, 'A1-116', 0, @p0)", publica, privada)
        Dim cae = Database.Exec("INSERT INTO D_Cae (FK_Dre) VALUES (7)")
        Dim svc As New EscolaService

        Assert.Equal("A1-113", svc.LerEscola(113).CodigoEscola)
        Assert.Equal(7, svc.DaIDREPeloCae(CInt(cae)))
        ' Misses differ by lookup: "" for a public name, "0" for a private name, 0 for ids and
        ' "0000000" for a private code.
        Assert.Equal({"A1-Escola Publica", ""}, {svc.DaNomeEscolaMISI(101131), svc.DaNomeEscolaMISI(-1)})
        Assert.Equal({CInt(publica), 0}, {svc.DaIDEscolaMISI(101131), svc.DaIDEscolaMISI(-1)})
        Assert.Equal({101131, 0}, {svc.DaCodigoEscolaMISI(CInt(publica)), svc.DaCodigoEscolaMISI(-1)})
        Assert.Equal({"A1-Colegio", "0"}, {svc.DaNomeEscolaPrivadaMISI("A1P113"), svc.DaNomeEscolaPrivadaMISI("A1-nada")})
        Assert.Equal({CInt(privada), 0}, {svc.DaIDEscolaPrivadaMISI("A1P113"), svc.DaIDEscolaPrivadaMISI("A1-nada")})
        Assert.Equal({"A1P113", "0000000"}, {svc.DaCodigoEscolaPrivadaMISI(CInt(privada)), svc.DaCodigoEscolaPrivadaMISI(-1)})
        ' The school's MISI key names a private school only when EscolaPrivada is set.
        Assert.Equal({"A1-Escola Publica", "A1-Colegio", "", "A1-Escola Publica"}, {svc.DaNomeEscola(113), svc.DaNomeEscola(114), svc.DaNomeEscola(115), svc.DaNomeEscola(116)})
    End Sub

    <Fact>
    Public Sub J14_KeepsAllowedIpRangesAndChecksAddresses()
        Dim svc As New GamaIPService
        ' A key of 0 inserts. The stored part is the first three octets, with or without a
        ' trailing dot, and the last octet is a From-To range.
        svc.GravaEnderecoIP(0, 114, "10.1.2.", 10, 20)
        svc.GravaEnderecoIP(0, 114, "192.168.5", 100, 100)
        Dim gamas = svc.DaListaGamasIP(114).OrderBy(Function(g) g.PK_GamaIP).ToList()
        Assert.Equal({"10.1.2.", "192.168.5"}, gamas.Select(Function(g) g.Endereco_ParteI_II_III).ToArray())
        Assert.Equal({10, 20}, {gamas(0).Endereco_De, gamas(0).Endereco_Ate})
        Assert.False(gamas(0).IPFixo)

        ' Spaces around the address are trimmed, and the range is inclusive, so 100 to 100 accepts
        ' 100.
        Assert.True(svc.VerificaIPDentroDaGamaPrevista(114, "10.1.2.15"))
        Assert.True(svc.VerificaIPDentroDaGamaPrevista(114, " 192.168.5.100 "))
        ' The loop covers a last octet above and below the range, another third octet, too few
        ' parts, a non-numeric octet, IPv6 and Nothing; each is refused.
        For Each fora In {"10.1.2.21", "10.1.2.9", "10.1.3.15", "10.1.2", "10.1.2.x", "::1", Nothing}
            Assert.False(svc.VerificaIPDentroDaGamaPrevista(114, fora), fora)
        Next
        ' Ranges belong to one school, so school 115 accepts nothing.
        Assert.False(svc.VerificaIPDentroDaGamaPrevista(115, "10.1.2.15"))

        ' With an existing key, the row is rewritten in place: the old 10-20 range stops matching,
        ' and the prefix without a trailing dot still matches.
        svc.GravaEnderecoIP(gamas(0).PK_GamaIP, 114, "10.1.2", 30, 40)
        Assert.True(svc.VerificaIPDentroDaGamaPrevista(114, "10.1.2.35"))
        Assert.False(svc.VerificaIPDentroDaGamaPrevista(114, "10.1.2.15"))
        svc.ApagaEnderecoIP(gamas(1).PK_GamaIP)
        Assert.Equal({gamas(0).PK_GamaIP}, svc.DaListaGamasIP(114).Select(Function(g) g.PK_GamaIP).ToArray())
    End Sub

    <Fact>
    Public Sub J15_KeepsExamRooms()
        Dim svc As New GestaoSalasService
        ' GuardaSala returns the saved room with its new key.
        Dim s1 = svc.GuardaSala(New DAL.SalaParaExame With {.Designacao = "A1-Sala 1", .Lutacao = 30, .Disponivel = True})
        Dim s2 = svc.GuardaSala(New DAL.SalaParaExame With {.Designacao = "A1-Sala 2", .Lutacao = 20, .Disponivel = False})
        Assert.True(svc.VerificaSeSalaJaExiste("A1-Sala 1"))
        Assert.False(svc.VerificaSeSalaJaExiste("A1-Sala Nenhuma"))
        ' Other rooms may exist in the shared database, so only "A1-" rooms are kept. Only
        ' available rooms are listed, and Ordem defaults to 0.
        Dim disp = svc.DaListaSalasDisponiveis().Where(Function(s) s.Designacao.StartsWith("A1-")).ToList()
        Assert.Equal({"A1-Sala 1"}, disp.Select(Function(s) s.Designacao).ToArray())
        Assert.Equal({30, 0}, {disp(0).Lutacao, disp(0).Ordem})

        svc.ActualizaLutacao(40, s2.Pk_SalaParaExame)
        svc.ActualizaNomeSala("A1-Sala 2B", s2.Pk_SalaParaExame)
        svc.ActualizaDisponivel(True, s2.Pk_SalaParaExame)
        Dim s2b = svc.DaListaSalasDaEscola().Single(Function(s) s.Pk_SalaParaExame = s2.Pk_SalaParaExame)
        Assert.Equal({"A1-Sala 2B", "40", "True"}, {s2b.Designacao, CStr(s2b.Lutacao), CStr(s2b.Disponivel)})

        ' A row in M_SalaNoExame is what marks the room as in use.
        Database.Exec("INSERT INTO M_SalaNoExame (FK_SalaParaExame, FK_ExameRecuperacao) VALUES (@p0, 101150)", s1.Pk_SalaParaExame)
        Assert.True(svc.VerificaSeSalaEmUso(s1.Pk_SalaParaExame))
        Assert.False(svc.VerificaSeSalaEmUso(s2.Pk_SalaParaExame))

        ' The list saved is the whole catalogue: rooms left out are deleted, rooms with key 0 inserted.
        Dim lista = svc.DaListaSalasDaEscola().Where(Function(s) s.Pk_SalaParaExame <> s2.Pk_SalaParaExame).ToList()
        Dim antes = lista.Count
        lista.Add(New DAL.SalaParaExame With {.Designacao = "A1-Sala 3", .Lutacao = 10, .Disponivel = True})
        svc.GuardaListaSalas(lista)
        Dim depois = svc.DaListaSalasDaEscola()
        Assert.Equal(antes + 1, depois.Count)
        Assert.DoesNotContain(depois, Function(s) s.Pk_SalaParaExame = s2.Pk_SalaParaExame)
        Dim s3 = depois.Single(Function(s) s.Designacao = "A1-Sala 3")

        svc.ApagaSala(s3.Pk_SalaParaExame)
        Assert.False(svc.VerificaSeSalaJaExiste("A1-Sala 3"))
    End Sub

    <Fact>
    Public Sub J16_LooksUpPostalCodesAndDistrictsCouncilsParishes()
        ' Two rows share Codigo A101, and two share CP3 101.
        Dim lisboa = Database.Exec("INSERT INTO T_CODIGOS_POSTAIS (Codigo, CP3, Localidade, IDCodigoPostal_Winga) VALUES ('A101', '101', 'A1-Lisboa', 5)")
        Dim norte = Database.Exec("INSERT INTO T_CODIGOS_POSTAIS (Codigo, CP3, Localidade) VALUES ('A101', '102', 'A1-Lisboa Norte')")
        Database.Exec("INSERT INTO T_CODIGOS_POSTAIS (Codigo, CP3, Localidade) VALUES ('A102', '101', 'A1-Porto')")
        Dim util As New UtilService

        ' The result is Codigo#CP3#Localidade, and an unknown id gives only the separators.
        Assert.Equal("A101#101#A1-Lisboa", util.DaDadosCodigoPostal(CInt(lisboa)))
        Assert.Equal("##", util.DaDadosCodigoPostal(-1))
        ' The result is the id, code, CP3, locality and the Winga id, with NULL giving "0". An
        ' empty CP3 or locality is not used to filter, but a mismatch, or an empty code, gives an
        ' empty result.
        Assert.Equal({CStr(lisboa), "A101", "101", "A1-Lisboa", "5"}, util.ValidaCodigoPostal("A101", "101", "").ToArray())
        Assert.Equal({CStr(norte), "A101", "102", "A1-Lisboa Norte", "0"}, util.ValidaCodigoPostal("A101", "102", "A1-Lisboa Norte").ToArray())
        Assert.Equal("A1-Porto", util.ValidaCodigoPostal("A102", "", "A1-Porto")(3))
        Assert.Empty(util.ValidaCodigoPostal("A101", "102", "A1-Porto"))
        Assert.Empty(util.ValidaCodigoPostal("", "101", "A1-Lisboa"))

        ' The Codigo column joins code and CP3 with two spaces. The locality filter matches text
        ' anywhere in the name, as "Porto" and "Lis" show.
        Assert.Equal({"A101  101", "A101  102"}, Coluna(Of String)(util.DaListaCodigosPostais("A101", "", ""), "Codigo"))
        Assert.Equal({"A1-Lisboa", "A1-Lisboa Norte"}, Coluna(Of String)(util.DaListaCodigosPostais("", "", "A1-Lisboa"), "Localidade"))
        Assert.Equal({"A1-Lisboa Norte"}, Coluna(Of String)(util.DaListaCodigosPostais("A101", "102", ""), "Localidade"))
        Assert.Equal({"A1-Porto"}, Coluna(Of String)(util.DaListaCodigosPostais("", "101", "Porto"), "Localidade"))
        Assert.Equal({"A1-Lisboa"}, Coluna(Of String)(util.DaListaCodigosPostais("A101", "101", "Lis"), "Localidade"))

        Dim distrito = Database.Exec("INSERT INTO D_DistritosMISI (CodDist) VALUES ('A9')")
        Dim concB = Database.Exec("INSERT INTO D_ConcelhosMISI (CodConc, Concelho) VALUES ('A901', 'A1-Concelho B')")
        Database.Exec("INSERT INTO D_ConcelhosMISI (CodConc, Concelho) VALUES ('A902', 'A1-Concelho A')")
        Database.Exec("INSERT INTO D_FreguesiasMISI (CodFreg, Freguesia) VALUES ('A90101', 'A1-Freg Z'), ('A90202', 'A1-Freg X')")
        Dim fregY = Database.Exec("INSERT INTO D_FreguesiasMISI (CodFreg, Freguesia) VALUES ('A90102', 'A1-Freg Y')")

        ' Councils and parishes are found by code prefix, as the data shows: A901 and A902 start
        ' with A9, and only A901xx parishes belong to A901. Results are sorted by name.
        Assert.Equal({"A1-Concelho A", "A1-Concelho B"}, Coluna(Of String)(util.DaConcelhos(CInt(distrito)), "Concelho"))
        Assert.Equal({"A1-Freg Y", "A1-Freg Z"}, Coluna(Of String)(util.DaFreguesias(CInt(concB)), "Freguesia"))
        Assert.Equal({"A9", "A901", "A90102", ""}, {util.DaCodDistrito(distrito), util.DaCodConcelho(concB), util.DaCodFreguesia(fregY), util.DaCodFreguesia(-1)})
        ' The expected values are Longs, the type Exec returns, and an unknown code gives 0.
        Assert.Equal({distrito, concB, fregY, 0L}, {util.DaIDDistrito("A9"), util.DaIDConcelho("A901"), util.DaIDFreguesia("A90102"), util.DaIDFreguesia("A1-nada")})
    End Sub

    <Fact>
    Public Sub J17_FillsFormPickLists()
        ' Classes link to professions through CodClasseProf and Classe_id, and examples link to
        ' professions through ID_Prof_4 and IDWingaT.
        Dim saude = Database.Exec("INSERT INTO D_ClasseProfissaoMISI (Classe_Profissao, CodClasseProf) VALUES ('A1-Classe Saude', 'A1C1')")
        Dim ensino = Database.Exec("INSERT INTO D_ClasseProfissaoMISI (Classe_Profissao, CodClasseProf) VALUES ('A1-Classe Ensino', 'A1C2')")
        Dim enfermeiro = Database.Exec("INSERT INTO D_ProfissaoMISI (Classe_id, Profissao, IDWingaT) VALUES ('A1C1', 'A1-Enfermeiro', 101171)")
        Database.Exec("INSERT INTO D_ProfissaoMISI (Classe_id, Profissao, IDWingaT) VALUES ('A1C1', 'A1-Medico', 101172), ('A1C2', 'A1-Professor', 101173)")
        Database.Exec("INSERT INTO D_ProfissoesExemplosMISI (ID_Prof_4, Profissao) VALUES (101171, 'A1-Chefe de enfermagem')")
        Dim util As New UtilService

        ' An empty search lists every class by name. A search also finds a class through one of
        ' its professions or through an example name.
        Assert.Equal({"A1-Classe Ensino", "A1-Classe Saude"}, Coluna(Of String)(util.DaListaClasseProfissoes(""), "Classe_Profissao").Where(Function(c) c.StartsWith("A1-")))
        Assert.Equal({CInt(saude)}, Coluna(Of Integer)(util.DaListaClasseProfissoes("A1-Medi"), "PK_ClasseProfissaoMISI"))
        Assert.Equal({CInt(saude)}, Coluna(Of Integer)(util.DaListaClasseProfissoes("A1-Chefe de enf"), "PK_ClasseProfissaoMISI"))

        Dim semProcura = util.DaListaProfissoesSemProcura(CInt(saude))
        Assert.Equal({"A1-Enfermeiro", "A1-Medico"}, Coluna(Of String)(semProcura, "Profissao").OrderBy(Function(x) x).ToArray())
        Assert.All(Coluna(Of Integer)(semProcura, "IDClasseProfissao"), Sub(id) Assert.Equal(CInt(saude), id))
        ' Class 0 lists professions from every class.
        Assert.Contains("A1-Professor", Coluna(Of String)(util.DaListaProfissoesSemProcura(0), "Profissao"))
        Assert.Equal({"A1-Medico"}, Coluna(Of String)(util.DaListaProfissoesComProcura(CInt(saude), "A1-Med"), "Profissao"))
        ' "enfermagem" matches only through the example name, and the class filter still applies,
        ' so the other class finds nothing.
        Assert.Equal({"A1-Enfermeiro"}, Coluna(Of String)(util.DaListaProfissoesComProcura(CInt(saude), "enfermagem"), "Profissao"))
        Assert.Empty(Coluna(Of String)(util.DaListaProfissoesComProcura(CInt(ensino), "A1-Med"), "Profissao"))
        Dim exemplos = util.DaListaProfissoesExemplos(CInt(enfermeiro)).Tables(0)
        ' MISIProfisao carries the parent profession's name beside the example's.
        Assert.Equal({"A1-Chefe de enfermagem", "A1-Enfermeiro"}, {CStr(exemplos.Rows(0)("Profissao")), CStr(exemplos.Rows(0)("MISIProfisao"))})

        Database.Exec("INSERT INTO D_TipoContratoMEMISI (CodME, Descricao) VALUES (1, 'A1-Contrato B'), (2, 'A1-Contrato A')")
        Database.Exec("INSERT INTO D_ParentescoMISI (Parentesco) VALUES ('A1-Tio'), ('A1-Avo')")
        Dim tipologia = Database.Exec("INSERT INTO D_TipologiaEscolaMISI (CodigoMISI, Descricao) VALUES ('A1', 'A1-Secundaria')")
        Assert.Equal({"A1-Contrato A", "A1-Contrato B"}, Coluna(Of String)(util.DaListaValoresContratoME(), "Descricao").Where(Function(d) d.StartsWith("A1-")))
        Assert.Equal({"A1-Avo", "A1-Tio"}, Coluna(Of String)(util.DaListaValoresParentesco(), "Descricao").Where(Function(d) d.StartsWith("A1-")).ToArray())
        ' DataTable.Select picks the row by ID, and Descricao comes back as Tipologia.
        Assert.Equal("A1-Secundaria", util.DaDataTableTipologiasEscolaMISI().Select("ID = " & tipologia)(0)("Tipologia"))
        ' Months follow the lective year, from September through August.
        Assert.Equal({9, 10, 11, 12, 1, 2, 3, 4, 5, 6, 7, 8}, Coluna(Of Integer)(util.DaTabelaMesesLectivos(), "PK_Mes"))
        ' The arguments are table, key column, display column, filter and sort column, as this
        ' call uses them.
        Dim combo = util.PreencheDSComboBoxes("D_ParentescoMISI", "ID", "Parentesco", "Parentesco LIKE 'A1-%'", "Parentesco")
        Assert.Equal({"A1-Avo", "A1-Tio"}, Coluna(Of String)(combo, "Parentesco"))
    End Sub

    <Fact>
    Public Sub J18_KeepsStandardRemarksCatalogue()
        ' First use (only this job uses the store): the table is created and the old store's rows copied once.
        Database.Exec("DROP TABLE IF EXISTS _NewModelPersistence; CREATE TABLE _ModelPressistence (Pk_ModelPressistence VARCHAR(100), Model TEXT); " &
                      "INSERT INTO _ModelPressistence VALUES ('OBSERVACOES_PARA_IMPRESSOS', '[{""GuidID"":""A1-old"",""Descricao"":""A1-velha"",""Ativa"":true}]')")
        Dim gestor As New GestorDeObservacoes
        Assert.Equal("A1-velha", gestor.GetDescricaoObservacao("A1-old"))
        ' Dropping the old table after the first read shows that later reads depend only on the
        ' new store.
        Database.Exec("DROP TABLE _ModelPressistence")

        Dim lista As New List(Of GestorDeObservacoes.Observacoes) From {
            New GestorDeObservacoes.Observacoes With {.GuidID = "A1-g1", .Designacao = "A1-Faltas", .Descricao = "Faltou à prova d'exame", .Ativa = True},
            New GestorDeObservacoes.Observacoes With {.GuidID = "A1-g2", .Designacao = "A1-Antiga", .Descricao = "Fora de uso", .Ativa = False}}
        gestor.SaveObservacoes(lista)

        Assert.Equal({"A1-g1", "A1-g2"}, gestor.GetObservacoes().Select(Function(o) o.GuidID).ToArray())
        ' Observations with Ativa False are left out of the available list.
        Assert.Equal({"A1-Faltas"}, gestor.GetObservacoesDisponiveis().Select(Function(o) o.Designacao).ToArray())
        Assert.Equal("Faltou à prova d'exame", gestor.GetDescricaoObservacao("A1-g1"))

        ' Saving again replaces the stored list under the same key.
        lista(1).Ativa = True
        lista.RemoveAt(0)
        gestor.SaveObservacoes(lista)
        Assert.Equal({"A1-Antiga"}, gestor.GetObservacoesDisponiveis().Select(Function(o) o.Designacao).ToArray())
        ' The key holds one row, so a second save replaces the stored list and does not add a row.
        Assert.Equal(1, Database.Query("SELECT 1 FROM _NewModelPersistence WHERE Pk_NewModelPersistence = 'OBSERVACOES_PARA_IMPRESSOS'").Rows.Count)

        ' The store itself: absent keys give Nothing; a model is fresh only if saved after the date given.
        NewModelPersistence.SerializeModel(New List(Of Integer) From {1, 2}, "A1-chave")
        Assert.Equal({1, 2}, NewModelPersistence.DeSerializeModel(Of List(Of Integer))("A1-chave").ToArray())
        Assert.Equal({1, 2}, NewModelPersistence.DeSerializeModel(Of List(Of Integer))("A1-chave", Date.Today.AddDays(-1)).ToArray())
        ' Both "tomorrow" and "an hour from now" are after the save time, so Nothing comes back,
        ' while yesterday is before it.
        Assert.Null(NewModelPersistence.DeSerializeModel(Of List(Of Integer))("A1-chave", Date.Today.AddDays(1)))
        Assert.Null(NewModelPersistence.DeSerializeModel(Of List(Of Integer))("A1-chave", Date.Now.AddHours(1)))
        Assert.Null(NewModelPersistence.DeSerializeModel(Of List(Of Integer))("A1-nenhuma"))
    End Sub
End Class
