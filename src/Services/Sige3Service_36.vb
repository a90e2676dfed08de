' Pushes students, with their classes, years and escalões, from the local DAL records into the
' SIGE3 SOAP web service, and creates missing years and classes there along the way. CreateUser
' and CreateUsers each open a client for the given URL and cache the service's years, classes and
' escalões in instance fields. They then resolve the cycle, regime, student group and
' establishment. For each student they save a WSUtilizador, add it to the student group, set its
' escalão and attach it to its class. The caches must be loaded before DaAnoSige, DaTurmaSige and
' DaEscalaoSige run, and the first two reload a cache after they create a record. Each public
' method that opens a client closes it in a Finally through Sige3Service.FechaWs.
#Region " Imports "

Imports System.ServiceModel
Imports RecorrenteService.Sige3ws36
Imports System.Web.Services


Imports System.XML.Serialization


Imports RecorrenteService.Core
Imports RecorrenteService.DALDTOs

Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.DALIDENT
Imports RecorrenteService.DAO
#End Region

Namespace Services




    ''' <summary>
    ''' Implements ISige3Service against the Sige3ws36 proxy types; the escalão equivalence methods
    ''' are handed on to Sige3Service.
    ''' </summary>
    Public Class Sige3Service_36
        Implements ISige3Service


        ''' <summary>
        ''' Cache of SIGE3 years, filled by CreateUser/CreateUsers and reloaded by DaAnoSige after
        ''' it creates a year; it lives on the instance, so calls made on one instance share it.
        ''' </summary>
        Dim AnosSige As List(Of WSAno)
        ''' <summary>
        ''' Cache of SIGE3 classes; DaTurmaSige reloads it after it creates a class, so later
        ''' students of the same class find that class instead of creating it again.
        ''' </summary>
        Dim TurmasSige As List(Of WSTurma)
        ''' <summary>
        ''' Cache of SIGE3 escalões, read directly by DaEscalaoSige, so it must be loaded before
        ''' that method is called.
        ''' </summary>
        Dim EscaloesSige As List(Of WSEscalao)

        ''' <summary>
        ''' Asks the service to tie the process number to the external key; any exception is
        ''' swallowed, so a failed sync never stops the user export that follows.
        ''' </summary>
        Private Sub SincronizaExternalID(ByVal ws As SIGE3WebServiceSoap, ExternalID As String, Processo As Integer)

            Try
                ws.ActualizarChaveUtilizador(Processo, ExternalID)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Scans every group and returns the ID of the first one whose Tipo is aluno; with no such
        ''' group, Return Nothing on an Integer yields 0.
        ''' </summary>
        Private Function DaIDGrupoAlunosSige(ws As SIGE3WebServiceSoap) As Integer

            Dim ListaGrupos As New List(Of WSUtilizadorGrupo)
            Dim grupo_i As WSUtilizadorGrupo


            For Each grupo_i In ws.GetAllGrupo
                If grupo_i.Tipo = UtilizadorGrupoTipos.aluno Then
                    Return grupo_i.ID
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Loads the local Escola with key 1 and returns the ID of the first SIGE3 establishment
        ''' whose IDMISI equals its CodigoEscola. It returns 0 when nothing matches or when the
        ''' lookup throws, because the exception is swallowed. Callers treat 0 as "leave
        ''' EstablecimentoID unset".
        ''' </summary>
        Private Function GetIDsEscolasMISI_SIGE(ByVal ws As SIGE3WebServiceSoap) As Integer
            Dim EscolaActual As New Escola(1)
            Dim estab As WSEstablecimento

            Try
                For Each estab In ws.GetAllEstablecimento
                    If EscolaActual.CodigoEscola = estab.IDMISI Then
                        Return estab.ID
                    End If
                Next

            Catch ex As Exception

            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Copies the service's years into a new List; DaAnoSige searches this list by Nome.
        ''' </summary>
        Private Function DaListaAnosSige(ws As SIGE3WebServiceSoap) As List(Of WSAno)
            Dim ListaAnos As New List(Of WSAno)
            Dim anos_i As WSAno

            For Each anos_i In ws.GetAllAno
                ListaAnos.Add(anos_i)
            Next

            Return ListaAnos
        End Function

        ''' <summary>
        ''' Copies every SIGE3 class into a new List, the set DaTurmaSige searches before it creates
        ''' a class.
        ''' </summary>
        Private Function DaListaTurmasSige(ws As SIGE3WebServiceSoap) As List(Of WSTurma)
            Dim ListaTurmas As New List(Of WSTurma)
            Dim Turma_i As WSTurma

            For Each Turma_i In ws.GetAllTurma
                ListaTurmas.Add(Turma_i)
            Next

            Return ListaTurmas
        End Function

        ''' <summary>
        ''' Copies every SIGE3 escalão into a new List for DaEscalaoSige.
        ''' </summary>
        Private Function DaListaEscaloesSige(ws As SIGE3WebServiceSoap) As List(Of WSEscalao)
            Dim ListaEscaloes As New List(Of WSEscalao)
            Dim Escalao_i As WSEscalao

            For Each Escalao_i In ws.GetAllEscalao
                ListaEscaloes.Add(Escalao_i)
            Next

            Return ListaEscaloes
        End Function

        ''' <summary>
        ''' Picks the regime used for recurrent classes: the first one whose trimmed, upper-cased
        ''' Nome is RECORRENTE, otherwise the first regime returned, otherwise an empty
        ''' WSRegimeEnsino; GetAllRegimeEnsino is called twice when no name matches.
        ''' </summary>
        Private Function DaRegimeTurmaProfissional(ws As SIGE3WebServiceSoap) As WSRegimeEnsino
            Dim ObjCicloProf, regime_i As WSRegimeEnsino
            ObjCicloProf = New WSRegimeEnsino

            For Each regime_i In ws.GetAllRegimeEnsino
                If UCase(Trim(regime_i.Nome)) = "RECORRENTE" Then
                    Return regime_i
                End If
            Next

            ' Fallback loop: it takes only the first element and then exits.
            For Each regime_i In ws.GetAllRegimeEnsino
                ObjCicloProf = regime_i
                Exit For
            Next

            Return ObjCicloProf
        End Function

        ''' <summary>
        ''' Resolves a local escalão text to a SIGE3 escalão by trying, in order, the configured
        ''' equivalence table, a name match, an exact name match and finally the configured normal
        ''' ID. If EquivEscaloesSIGE3 is Nothing, IdEscalaoNormal stays 0, so the normal-only checks
        ''' match only an escalão with ID 0.
        ''' </summary>
        Private Function DaEscalaoSige(ws As SIGE3WebServiceSoap, Escalao As String, EquivEscaloesSIGE3 As DTOConfigEscalaoSIGE3) As WSEscalao
            Dim escalao_i As WSEscalao
            Dim emptyEscalao As New WSEscalao
            Dim IdEscalaoNormal As Integer = 0

            'Ve se esta definido na tabela de equivalencias de escalaoes ... caso contrario utiliza Escalao Normal por defeito
            If EquivEscaloesSIGE3 IsNot Nothing Then
                ' An equivalence entry counts only if its PK_EscalaoSIGE exists in EscaloesSige;
                ' otherwise the search moves on to the next entry and then to the name rules.
                For Each EquivEsc As DTOEquivaEscalaoSIGE3 In EquivEscaloesSIGE3.Lista_Escaloes
                    If EquivEsc.Nome_EscalaoGalmelio = Escalao Then
                        For Each escalao_i In EscaloesSige
                            If escalao_i.ID = EquivEsc.PK_EscalaoSIGE Then
                                Return escalao_i
                            End If
                        Next
                    End If
                Next
                IdEscalaoNormal = EquivEscaloesSIGE3.PK_EscalaoSIGENormal
            End If

            Select Case UCase(Trim(Escalao))
                ' For the lettered escalões, the words Escalão/Escalao are stripped from each
                ' SIGE3 name before comparing case-insensitively; e.g. "POPH A" matches a SIGE3
                ' name "Escalão POPH A" once it is stripped to "POPH A".
                Case "A", "B", "C", "POPHA", "POPHB", "POPH A", "POPH B"
                    For Each escalao_i In EscaloesSige
                        'Tentativa de identificar apenas o nome do escalao removendo a palavra 'escalao'
                        Dim NomeEscalaoSige As String = Trim(Replace(Replace(escalao_i.Nome, "Escalão", ""), "Escalao", ""))
                        If UCase(NomeEscalaoSige) = UCase(Trim(Escalao)) Then Return escalao_i
                    Next
                Case Else

                    For Each escalao_i In EscaloesSige
                        'Tentativa de identificar apenas o nome do escalao removendo a palavra 'escalao'
                        Dim NomeEscalaoSige As String = Trim(Replace(Replace(escalao_i.Nome, "Escalão", ""), "Escalao", ""))
                        ' Any other text maps to a SIGE3 escalão named Normal/Ordinário/Ordinario
                        ' only when that escalão's ID also equals the configured normal ID.
                        If (UCase(NomeEscalaoSige) = "NORMAL" Or UCase(NomeEscalaoSige) = "ORDINÁRIO" Or UCase(NomeEscalaoSige) = "ORDINARIO") And escalao_i.ID = IdEscalaoNormal Then
                            Return escalao_i
                        End If
                    Next
            End Select


            'Tenta comparar com o ESCALAO que viermos passar...
            For Each escalao_i In EscaloesSige
                ' This is a case-insensitive comparison of the full, untrimmed names.
                If UCase(escalao_i.Nome) = UCase(Escalao) Then
                    Return escalao_i
                End If
            Next

            ''Caso ainda nao tenha encontrado escalao... procura o ESCALAO NORMAL .. que é o minimo que existe no MISI!!!
            For Each escalao_i In EscaloesSige
                ' This is the last resort: the escalão whose ID is the configured normal one.
                If escalao_i.ID = IdEscalaoNormal Then
                    Return escalao_i
                End If
            Next

            ' When nothing matched, a blank WSEscalao is returned; callers read its ID and fall
            ' back to PK_EscalaoSIGENormal when that reads as zero.
            Return emptyEscalao

        End Function

        ''' <summary>
        ''' Fetches the IdentAluno rows whose primary key is in LIDAluno, ordered by Nome, so that
        ''' each class needs one query instead of one query per student.
        ''' </summary>
        Private Function DaListaIdentificacoes(ByVal LIDAluno As List(Of Integer)) As List(Of InovarRecorrenteDAL.DALIDENT.IdentAluno)
            Dim ListaIdent As InovarRecorrenteDAL.DALIDENT.IdentAlunoCollection
            ListaIdent = DB.Select().From(InovarRecorrenteDAL.DALIDENT.IdentAluno.Schema).Where(IdentAluno.Columns.Pk_IdentAluno).In(LIDAluno).OrderAsc(InovarRecorrenteDAL.DALIDENT.IdentAluno.Columns.Nome).ExecuteAsCollection(Of InovarRecorrenteDAL.DALIDENT.IdentAlunoCollection)

            Return ListaIdent.GetList
        End Function

        ''' <summary>
        ''' Returns the year named Ano, creating it in SIGE3 if it is absent; after creating it, the
        ''' AnosSige field is reloaded so that the next call, which is passed AnosSige, finds the
        ''' new year.
        ''' </summary>
        Private Function DaAnoSige(ws As SIGE3WebServiceSoap, ListaAnosSige As List(Of WSAno), Ano As String) As WSAno
            Dim Anosige_i As WSAno

            'Procura se Ano ja existe...
            For Each Anosige_i In ListaAnosSige
                If Anosige_i.Nome = Ano Then Return Anosige_i
            Next

            'Caso ainda nao exista cria-O... e define ExternalID no SIGE2

            Dim novoano As New WSAno
            novoano.ExternalID = ""
            novoano.Nome = Ano
            ' Saves with the flag True and an empty ExternalID; the returned ID is not used,
            ' because the year is looked up again by name.
            Dim Resultado As ResultOfInt64 = ws.SalvarAno(novoano, True)

            'Vamos buscar novamente a lista porque pode ter sido ligeira a criacao do Ano no SIGE3
            AnosSige = DaListaAnosSige(ws)


            For Each Anosige_i In AnosSige
                If Anosige_i.Nome = Ano Then Return Anosige_i
            Next


            ' If the reloaded list still lacks the year, the local object is returned, and it
            ' holds no ID assigned by the service.
            Return novoano

        End Function

        ''' <summary>
        ''' A class matches on year ID, name, cycle ID and regime ID together. An existing match has
        ''' its establishment updated and is saved with False when IDEscolaSige is non-zero. A
        ''' missing class is created with True and then read back by the returned ID.
        ''' </summary>
        Private Function DaTurmaSige(ws As SIGE3WebServiceSoap, ListaTurmasSige As List(Of WSTurma), Ano As WSAno, Turma As String, Ciclo As Integer, Regime As WSRegimeEnsino, IDEscolaSige As Integer) As WSTurma
            Dim Turmasige_i As WSTurma

            'Procura se Ano ja existe...
            For Each Turmasige_i In ListaTurmasSige
                ' Ano and Regime must not be Nothing here, since their IDs are read for every
                ' candidate class.
                If Turmasige_i.Ano.ID = Ano.ID And Turmasige_i.Nome = Turma And Turmasige_i.Ciclo.ID = Ciclo And Turmasige_i.Regime.ID = Regime.ID Then
                    If Not IDEscolaSige = 0 Then
                        Turmasige_i.EstablecimentoID = IDEscolaSige
                        ws.SalvarTurma(Turmasige_i, False)
                    End If
                    Return Turmasige_i
                End If
            Next

            'Caso ainda nao exista cria-O... e define ExternalID no SIGE2

            Dim novaturma As New WSTurma
            ' The cycle object is fetched from the service by its ID rather than built locally.
            novaturma.Ciclo = ws.GetCiclo(Ciclo)
            novaturma.ExternalID = ""
            If Not IDEscolaSige = 0 Then novaturma.EstablecimentoID = IDEscolaSige
            novaturma.Ano = Ano
            novaturma.Nome = Turma
            novaturma.Regime = Regime
            Dim k As ResultOfInt64 = ws.SalvarTurma(novaturma, True)


            'Vamos buscar novamente a lista porque pode ter sido ligeira a criacao da TURMA no SIGE3
            TurmasSige = DaListaTurmasSige(ws)

            ' Reads the class back from the service with the ID returned by SalvarTurma, so the
            ' caller gets the stored record and not the local object.
            Return ws.GetTurma(k.Value)

        End Function

        ''' <summary>
        ''' Asks the service to move every student to no class, and logs "ANULAR TURMAS" with class
        ''' key 0 only when the service returns True.
        ''' </summary>
        Public Function ColocaAlunosSemTurma(url As String, AnoLectivo As Integer, Utilizador As String, EnderecoIP As String) As Boolean Implements ISige3Service.ColocaAlunosSemTurma
            Dim UTILSERV As New UtilService

            Dim ws As New SIGE3WebServiceSoapClient()
            ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)


            Try
            If ws.PassarTodasParaSemTurma Then
                UTILSERV.GravaLOGSige(0, AnoLectivo, "ANULAR TURMAS", Utilizador, EnderecoIP)
                Return True
            Else
                Return False
            End If
            Finally
                Sige3Service.FechaWs(ws)
            End Try

        End Function

        ''' <summary>
        ''' Returns the ID of the first cycle whose upper-cased Nome contains Ciclo, using a text
        ''' comparison. InStr returns 0 when the text is absent, so "&lt;&gt; Nothing" means
        ''' "found". For example, a cycle named "Ensino Secundário" matches "SECUND", and the result
        ''' is 0 when none match.
        ''' </summary>
        Private Function GetCicloSige(ByVal WSCiclo() As WSCiclo, ByVal Ciclo As String) As Integer


            For Each Cic As WSCiclo In WSCiclo
                If InStr(UCase(Cic.Nome), Ciclo, CompareMethod.Text) <> Nothing Then Return Cic.ID
            Next



            Return Nothing

        End Function

        ''' <summary>
        ''' Exports one student of one class and returns 1, or 0 when PKALuno is 0 or is not among
        ''' the students listed for PKTurma. The steps mirror CreateUsers, but the Matricula is
        ''' found through DaIDMatriculaAluno and the escalão is always set.
        ''' </summary>
        Public Function CreateUser(url As String, PKTurma As Integer, PKALuno As Integer, IDEscola As Integer, AnoLectivo As Integer, DTOEquivEsc As DTOConfigEscalaoSIGE3, Utilizador As String, EnderecoIP As String) As Integer Implements ISige3Service.CreateUser

            Dim nrcreatedusers As Integer = 0

            Dim CicloProfissionalID As Integer = 6
            Dim CicloRecorrentesID As Integer = 15
            Dim IDEscolaSige As Integer = 0

            Dim classeservice As New TurmaService
            Dim classeutilservice As New UtilService
            Dim classematriculaservice As New MatriculaService


            'OBTER PK DO GRUPO ALUNOS DO SIGE
            Dim IDGrupoAlunosSige As Integer

            Dim ws As New SIGE3WebServiceSoapClient()
            ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)

            Try
            ' The recurrent cycle ID is preferred over the secondary one, and 3 is used when
            ' neither name is found; both helpers return 0 for "not found".
            Dim listaciclos() As WSCiclo = ws.GetAllCiclo
            Dim CicloSecID As Integer = GetCicloSige(listaciclos, "SECUND")
            Dim CicloRecID As Integer = GetCicloSige(listaciclos, "REC")

            ' The caches must be loaded here, before DaAnoSige, DaTurmaSige and DaEscalaoSige are
            ' called below.
            AnosSige = DaListaAnosSige(ws)
            TurmasSige = DaListaTurmasSige(ws)
            EscaloesSige = DaListaEscaloesSige(ws)
            IDGrupoAlunosSige = DaIDGrupoAlunosSige(ws)
            Dim ObjCicloProfissional As WSRegimeEnsino = DaRegimeTurmaProfissional(ws)

            ' The same cycle, year and class lookups as CreateUsers, for the one student of the class.
            Dim CicloTurmasRecorrentesSige As Integer = 3
            If Not CicloRecID = Nothing Then
                CicloTurmasRecorrentesSige = CicloRecID
            ElseIf Not CicloSecID = Nothing Then
                CicloTurmasRecorrentesSige = CicloSecID
            End If

            Dim TurmaInovar As New Turma(PKTurma)
            Dim AnoSige As New WSAno
            ' Only Fk_Ano values 14, 15 and 16 map to SIGE3 years "10", "11" and "12"; any other
            ' value leaves AnoSige as a blank WSAno.
            Select Case TurmaInovar.Fk_Ano
                Case 14
                    AnoSige = DaAnoSige(ws, AnosSige, "10")
                Case 15
                    AnoSige = DaAnoSige(ws, AnosSige, "11")
                Case 16
                    AnoSige = DaAnoSige(ws, AnosSige, "12")
            End Select

            Dim LID As List(Of Integer) = (From XX In classeservice.DaListaAlunosTurma(PKTurma) Select XX.FK_Aluno).Distinct.ToList
            Dim IDENT As IdentAluno = Nothing
            ' The identification is looked up only among the students of the class, so a student
            ' outside PKTurma is skipped silently.
            If Not PKALuno = 0 Then IDENT = DaListaIdentificacoes(LID).Find(Function(V) V.Pk_IdentAluno = PKALuno)

            If Not IDENT Is Nothing Then

                ' The IdentAluno key is passed as the ExternalID argument, so it is converted to
                ' text.
                SincronizaExternalID(ws, IDENT.Pk_IdentAluno, IDENT.NumeroProcesso)
                IDEscolaSige = GetIDsEscolasMISI_SIGE(ws)

                ' When the class has no designation, this blank WSTurma is the one passed to
                ' UtilizadorAdicionarTurma below.
                Dim TurmaSige As New WSTurma
                If Not TurmaInovar.Designacao = "" Then
                    TurmaSige = DaTurmaSige(ws, TurmasSige, AnoSige, TurmaInovar.Designacao, CicloTurmasRecorrentesSige, ObjCicloProfissional, IDEscolaSige)
                End If

                Dim UserSige As New WSUtilizador
                If IDENT.NascimentoHasValue Then UserSige.DataNascimento = IDENT.Nascimento
                UserSige.Nome = IDENT.Nome
                UserSige.Processo = IDENT.NumeroProcesso
                If IDENT.NFiscalHasValue Then UserSige.NContribuinte = CStr(IDENT.NFiscal)
                ' Sexo is True only for "M"; any other value, including blank, gives False.
                UserSige.Sexo = IIf(IDENT.Sexo = "M", True, False)
                ' Line breaks in the address are turned into spaces so the address is sent as a
                ' single line.
                UserSige.Morada = Replace(IDENT.Residencia, vbCrLf, " ")

                ' The exit permissions are copied only when the enrolment row exists; a failure
                ' while copying the lunch permission is ignored and leaves that field unset.
                Dim MatriculaI As New Matricula(classematriculaservice.DaIDMatriculaAluno(PKALuno, PKTurma))
                If Not MatriculaI.IsNew Then
                    If MatriculaI.AutorizaSairLivreHasValue Then UserSige.SaidaLivre = MatriculaI.AutorizaSairLivre
                    If MatriculaI.AutorizaSairTempoHasValue Then UserSige.SaidaUltimoTempo = MatriculaI.AutorizaSairTempo
                    If MatriculaI.AutorizaSairAlmocoHasValue Then
                        Try
                            UserSige.AutorizaSaidaAlmoco = MatriculaI.AutorizaSairAlmoco
                        Catch ex As Exception

                        End Try
                    End If
                End If

                UserSige.ExternalID = CStr(IDENT.Pk_IdentAluno)
                If Not IDEscolaSige = Nothing Then UserSige.EstablecimentoID = IDEscolaSige
                ' The returned ID is then used for the group, escalão and class calls that follow.
                Dim ID As ResultOfInt64 = ws.SalvarUtilzador2(UserSige)
                ws.AddGroupToUser(ID.Value, IDGrupoAlunosSige)

                ' As Sige3Service.CreateUser: the tier always comes from EscalaoAse, else the normal one.
                Dim EscalaoID As Integer = 0
                ' A DBNull EscalaoAse leaves EscalaoID at 0, which the next line turns into the
                ' configured normal escalão.
                If MatriculaI.EscalaoAse IsNot DBNull.Value Then
                    If Trim(MatriculaI.EscalaoAse) = "" Then
                        EscalaoID = DTOEquivEsc.PK_EscalaoSIGENormal
                    Else
                        EscalaoID = DaEscalaoSige(ws, MatriculaI.EscalaoAse, DTOEquivEsc).ID
                    End If
                End If
                If EscalaoID = Nothing Then EscalaoID = DTOEquivEsc.PK_EscalaoSIGENormal
                ' SetEscalao is skipped when either the escalão ID or the saved user ID is 0.
                If Not EscalaoID = Nothing And Not ID.Value = Nothing Then ws.SetEscalao(ID.Value, EscalaoID)

                ws.UtilizadorAdicionarTurma(ID.Value, TurmaSige.ID)
                nrcreatedusers += 1
                ' The log is written with the class's own AnoLectivo, not the AnoLectivo
                ' parameter.
                classeutilservice.GravaLOGSige(PKTurma, TurmaInovar.AnoLectivo, "ACTUALIZAR ALUNO", Utilizador, EnderecoIP)

            End If

            Return nrcreatedusers
            Finally
                Sige3Service.FechaWs(ws)
            End Try

        End Function

        ''' <summary>
        ''' Exports every student of every class in ListaT and returns the number of students sent,
        ''' which the counter i tracks. Cycle, regime, group and caches are resolved once; the year
        ''' is resolved per class; the class and establishment are resolved per student.
        ''' </summary>
        Public Function CreateUsers(url As String, ListaT As List(Of DTOTurmaNew), ExportarEscaloesSase As Boolean, IDEscola As Integer, AnoLectivo As Integer, DTOEquivEsc As DTOConfigEscalaoSIGE3, Utilizador As String, EnderecoIP As String) As Integer Implements ISige3Service.CreateUsers

            Dim nrcreatedusers As Integer = 0

            'DO FILTRO            
            Dim CicloProfissionalID As Integer = 6
            Dim CicloRecorrentesID As Integer = 15
            Dim IDEscolaSige As Integer = 0

            Dim classeservice As New TurmaService
            Dim classeutilservice As New UtilService


            'OBTER PK DO GRUPO ALUNOS DO SIGE
            Dim IDGrupoAlunosSige As Integer

            Dim ws As New SIGE3WebServiceSoapClient()
            ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)

            Try
            Dim listaciclos() As WSCiclo = ws.GetAllCiclo
            Dim CicloSecID As Integer = GetCicloSige(listaciclos, "SECUND")
            Dim CicloRecID As Integer = GetCicloSige(listaciclos, "REC")


            'ANOS
            AnosSige = DaListaAnosSige(ws)
            TurmasSige = DaListaTurmasSige(ws)
            EscaloesSige = DaListaEscaloesSige(ws)

            Dim i As Integer = 0

            IDGrupoAlunosSige = DaIDGrupoAlunosSige(ws)

            'REGIME RECORRENTE
            Dim ObjCicloProfissional As New WSRegimeEnsino
            ObjCicloProfissional = DaRegimeTurmaProfissional(ws)

            ' The class is resolved per student inside the inner loop; after the first student
            ' creates it, the TurmasSige refresh lets the rest find it.
            For Each T As DTOTurmaNew In ListaT

                Dim TurmaSige As New WSTurma
                Dim AnoSige As New WSAno

                Dim CicloTurmasRecorrentesSige As Integer = 3
                If Not CicloRecID = Nothing Then
                    CicloTurmasRecorrentesSige = CicloRecID
                Else
                    If Not CicloSecID = Nothing Then CicloTurmasRecorrentesSige = CicloSecID
                    'N DEVEMOS NUNCA PERMITIR TER AQUI UMA TURMA CONFIGURADA COM APENAS UM CICLO NOMEADADDO SECUNDARIO. DEVEMOS N SER OPCIONADOS COMO DEFAULT ESTAS ESCOLHAS - AFECTA AS TURMAS TD TODAS AS ESCOLAS DO CLIENTE!!!!
                End If

                Dim TurmaInovar As New Turma(T.PK_Turma)

                'Obtem lista de PROCESSOS a COLOCAR NESTA TURMA
                Dim AlunosTurma As List(Of DTOListaAlunosDirectorTurma)
                AlunosTurma = classeservice.DaListaAlunosTurma(T.PK_Turma)

                'Obtem LISTA DE IDENTIFICAÇÕES
                Dim LID As New List(Of Integer)
                ' The student keys are de-duplicated before the single identification query,
                ' although the inner loop still walks every row of AlunosTurma.
                LID = (From XX In AlunosTurma Select XX.FK_Aluno).Distinct.ToList
                Dim LIdentTurma As List(Of IdentAluno) = DaListaIdentificacoes(LID)

                'TRATA DO ANOS
                Select Case TurmaInovar.Fk_Ano
                    Case 14
                        AnoSige = DaAnoSige(ws, AnosSige, "10")
                    Case 15
                        AnoSige = DaAnoSige(ws, AnosSige, "11")
                    Case 16
                        AnoSige = DaAnoSige(ws, AnosSige, "12")
                End Select


                For Each A As DTOListaAlunosDirectorTurma In AlunosTurma

                    Dim IDENT As IdentAluno = Nothing
                    Dim IDAluno As Integer = A.FK_Aluno
                    ' A row with FK_Aluno 0, or with no identification found, is skipped and not
                    ' counted.
                    If Not IDAluno = 0 Then IDENT = LIdentTurma.Find(Function(V) V.Pk_IdentAluno = IDAluno)

                    If Not IDENT Is Nothing Then

                        'COMO JA COLOCAMOS OS PROFESSORES TRATAMOS SÓ DOS ALUNOS


                        'ACTUALIZAR O PROCESSO SE NAO FOR NULL ... MUDAR A SUA CHAVE PRIMARIA.
                        'SINCRONIZA NO SIGE A PK DO MISI!        *************************************************************************                        
                        SincronizaExternalID(ws, IDENT.Pk_IdentAluno, IDENT.NumeroProcesso)


                        'CRIAR LISTA DE TURMAS DE CADA ANO DO CURSO, E EXISTIR CRIAR NO SIGE O QUE FALTAR!!

                        Dim NomeCursoSIGE As String = T.Designacao
                        ' This calls the service for establishments once per student.
                        IDEscolaSige = GetIDsEscolasMISI_SIGE(ws)

                        If Not NomeCursoSIGE = "" Then
                            TurmaSige = DaTurmaSige(ws, TurmasSige, AnoSige, NomeCursoSIGE, CicloTurmasRecorrentesSige, ObjCicloProfissional, IDEscolaSige)
                        End If


                        'CRIAR UTILIZADOR
                        Dim NumeroProcesso As Integer = IDENT.NumeroProcesso


                        Dim UserSige As New WSUtilizador

                        If IDENT.NascimentoHasValue Then UserSige.DataNascimento = IDENT.Nascimento
                        UserSige.Nome = IDENT.Nome
                        UserSige.Processo = NumeroProcesso
                        If IDENT.NFiscalHasValue Then UserSige.NContribuinte = CStr(IDENT.NFiscal)
                        UserSige.Sexo = IIf(IDENT.Sexo = "M", True, False)
                        UserSige.Morada = Replace(IDENT.Residencia, vbCrLf, " ")

                        'DADOS DA TABELA MATRICULA

                        Dim MatriculaI As New Matricula(A.IDMatricula)

                        If Not MatriculaI.IsNew Then

                            If MatriculaI.AutorizaSairLivreHasValue Then UserSige.SaidaLivre = MatriculaI.AutorizaSairLivre
                            If MatriculaI.AutorizaSairTempoHasValue Then UserSige.SaidaUltimoTempo = MatriculaI.AutorizaSairTempo
                            If MatriculaI.AutorizaSairAlmocoHasValue Then
                                Try
                                    UserSige.AutorizaSaidaAlmoco = MatriculaI.AutorizaSairAlmoco
                                Catch ex As Exception

                                End Try
                            End If


                        End If

                        Dim ChaveExterna As String = IDENT.Pk_IdentAluno
                        UserSige.ExternalID = ChaveExterna

                        'ACTUALIZAR O SIGE2 para que o ExternalID do sige3 seja igual a PK primaria do SIGE2.

                        If Not IDEscolaSige = Nothing Then UserSige.EstablecimentoID = IDEscolaSige
                        Dim ID As ResultOfInt64 = ws.SalvarUtilzador2(UserSige)
                        ws.AddGroupToUser(ID.Value, IDGrupoAlunosSige)

                        'SETAR ESCALAO
                        Dim EscalaoID As Integer = 0
                        ' Escalões are sent only when ExportarEscaloesSase is set; otherwise no
                        ' SetEscalao call is made.
                        If ExportarEscaloesSase Then
                            If MatriculaI.EscalaoAse IsNot DBNull.Value Then
                                If Trim(MatriculaI.EscalaoAse) = "" Then
                                    EscalaoID = DTOEquivEsc.PK_EscalaoSIGENormal
                                Else
                                    EscalaoID = DaEscalaoSige(ws, MatriculaI.EscalaoAse, DTOEquivEsc).ID
                                End If
                            End If
                            If EscalaoID = Nothing Then EscalaoID = DTOEquivEsc.PK_EscalaoSIGENormal
                            If Not EscalaoID = Nothing And Not ID.Value = Nothing Then ws.SetEscalao(ID.Value, EscalaoID)
                        End If

                        'ESCALAO

                        ws.UtilizadorAdicionarTurma(ID.Value, TurmaSige.ID)
                        ' The class is attached even when its designation is blank, in which case
                        ' the blank WSTurma from the top of the class loop is passed.
                        UserSige = Nothing

                        'end create User

                        i += 1

                    End If


                Next

                'GRAVA LOG
                classeutilservice.GravaLOGSige(T.PK_Turma, TurmaInovar.AnoLectivo, "ACTUALIZAR ALUNOS E TURMAS", Utilizador, EnderecoIP)

            Next


            ' The log for each class is written after its students, even when no student was
            ' exported.
            Return i
            Finally
                Sige3Service.FechaWs(ws)
            End Try

        End Function

        Public Function DaEquivalenciaEscaloesSIGE3(IDEscola As Integer, AnoLectivo As Integer) As DTOConfigEscalaoSIGE3 Implements ISige3Service.DaEquivalenciaEscaloesSIGE3
            ' Reading the equivalence table is handed to a new Sige3Service instance.
            Return New Sige3Service().DaEquivalenciaEscaloesSIGE3(IDEscola, AnoLectivo)
        End Function

        Public Sub GravaEquivalenciaEscaloesSIGE3(IDEscola As Integer, AnoLectivo As Integer, D As DTOConfigEscalaoSIGE3) Implements ISige3Service.GravaEquivalenciaEscaloesSIGE3
            ' Saving the equivalence table is handed to a new Sige3Service instance.
            Call New Sige3Service().GravaEquivalenciaEscaloesSIGE3(IDEscola, AnoLectivo, D)
        End Sub

        ''' <summary>
        ''' Treats a successful GetAllAno call as proof that the endpoint works; any exception gives
        ''' False, and the years themselves are discarded.
        ''' </summary>
        Public Function VerificaLigacaoWebServiceSigeOK(url As String) As Boolean Implements ISige3Service.VerificaLigacaoWebServiceSigeOK
            Dim ws As New SIGE3WebServiceSoapClient()
            ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)

            Try
                Dim listaAnos As WSAno() = ws.GetAllAno()
                Return True
            Catch ex As Exception
                Return False
            Finally
                Sige3Service.FechaWs(ws)
            End Try

        End Function

    End Class

End Namespace
