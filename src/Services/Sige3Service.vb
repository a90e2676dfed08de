' Pushes students and classes from the local database into a remote SIGE3 SOAP web service, and
' reads and saves the school's mapping between local escalão names and SIGE3 escalões. CreateUsers
' and CreateUser first load the server's years, classes and escalões into instance fields. They
' then resolve or create the matching year and class, save each student as a WSUtilizador keyed by
' the local identity key, and assign a group, an escalão and a class before logging the action.
' DaEscalaoSige reads the cached escalões, so those lists must be loaded before it is called. Each
' public method opens its own client and closes it through FechaWs in a Finally block.
Imports InovarRecorrenteDAL.DALIDENT
Imports RecorrenteService.Sige3ws36
Imports InovarRecorrenteDAL

Namespace Services
Public Class Sige3Service
    Implements Services.ISige3Service
    ''' <summary>
    ''' Caches of server data shared by the helpers of one instance. They are filled at the start of
    ''' CreateUsers and CreateUser, and DaAnoSige and DaTurmaSige reload them after creating an
    ''' entry so that later lookups in the same run find it.
    ''' </summary>
    Private AnosSige As List(Of WSAno)
    Private TurmasSige As List(Of WSTurma)
    ''' <summary>
    ''' Read by DaEscalaoSige. It must be loaded by DaListaEscaloesSige before any escalão lookup,
    ''' or every search loop finds nothing.
    ''' </summary>
    Private EscaloesSige As List(Of WSEscalao)

    ''' <summary>
    ''' Picks the implementation by asking the server for its database version. Any version string
    ''' that does not contain ".35." yields Sige3Service_36; for example, "3.35.1" yields this
    ''' class.
    ''' </summary>
    Public Shared Function getWs(ByVal url As String) As Services.ISige3Service
        If CheckVersaoSige3_36(url) Then
            Return New Sige3Service_36
        Else
            Return New Sige3Service
        End If
    End Function
    ''' <summary>
    ''' Returns True unless the version contains ".35." (case-insensitive InStr). If
    ''' GetDatabaseVersion throws, the client is still closed and the exception reaches the caller.
    ''' </summary>
    Private Shared Function CheckVersaoSige3_36(ByVal url As String) As Boolean
        Dim Mysige3Ws As New SIGE3WebServiceSoapClient
        Dim Versao As String
        Mysige3Ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)

        Try
            Versao = Mysige3Ws.GetDatabaseVersion()
        Finally
            FechaWs(Mysige3Ws)
        End Try
        Return InStr(Versao, ".35.", CompareMethod.Text) = 0
    End Function

    ''' <summary>
    ''' A faulted WCF channel cannot be closed cleanly, so it is aborted. Close itself can throw
    ''' (for example on a timeout), and the Catch then aborts so the channel is always released.
    ''' </summary>
    Friend Shared Sub FechaWs(ByVal ws As SIGE3WebServiceSoapClient)
        If ws.State = System.ServiceModel.CommunicationState.Faulted Then
            ws.Abort()
        Else
            Try
                ws.Close()
            Catch ex As Exception
                ws.Abort()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Walks the server's cycles in server order and returns the ID of the first one found in
    ''' ListaIDs, or 0 when none match. The order of ListaIDs does not matter: with server IDs {105,
    ''' 5}, the list {5, 105, 501} returns 105.
    ''' </summary>
    Private Function GetCicloSige(ByVal WSCiclo() As WSCiclo, ByVal ListaIDs As List(Of Integer)) As Integer
        For Each ObjC As WSCiclo In WSCiclo
            If ListaIDs.Contains(CInt(ObjC.ID)) Then
                Return CInt(ObjC.ID)
            End If
        Next

        Return 0
    End Function
    Private Function DaListaAnosSige(ByVal ws As SIGE3WebServiceSoapClient) As List(Of WSAno)
        Dim lista As New List(Of WSAno)
        For Each a As WSAno In ws.GetAllAno
            lista.Add(a)
        Next
        Return lista
    End Function
    Private Function DaListaTurmasSige(ByVal ws As SIGE3WebServiceSoapClient) As List(Of WSTurma)
        Dim lista As New List(Of WSTurma)
        For Each a As WSTurma In ws.GetAllTurma
            lista.Add(a)
        Next
        Return lista
    End Function
    ''' <summary>
    ''' Public and takes a URL, so it opens and closes its own client instead of reusing the
    ''' caller's. That costs a second connection per run.
    ''' </summary>
    Public Function DaListaEscaloesSige(ByVal url As String) As List(Of WSEscalao)
        Dim ws As New SIGE3WebServiceSoapClient
        ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)
        Dim lista As New List(Of WSEscalao)
        Try
            For Each a As WSEscalao In ws.GetAllEscalao
                lista.Add(a)
            Next
        Finally
            FechaWs(ws)
        End Try
        Return lista
    End Function
    ''' <summary>
    ''' Finds a year by exact name. If none exists, it creates one on the server, reloads the
    ''' AnosSige field and searches again so the returned object carries the server's ID.
    ''' </summary>
    Private Function DaAnoSige(ByVal ws As SIGE3WebServiceSoapClient, ByVal ListaAnosSige As List(Of WSAno), ByVal Ano As String) As WSAno
        For Each obj In ListaAnosSige
            If obj.Nome = Ano Then
                Return obj
            End If
        Next
        ' The new year has an empty external ID and only a name.
        Dim objnovo As New WSAno
        objnovo.ExternalID = ""
        objnovo.Nome = Ano
        Dim IDNewAno = ws.SalvarAno(objnovo, True)

        ' Reassigning the field matters because callers pass Me.AnosSige on each call, so the next
        ' class looking for the same year finds it instead of creating it again.
        Me.AnosSige = DaListaAnosSige(ws)
        For Each obj In AnosSige
            If obj.Nome = Ano Then
                Return obj
            End If
        Next

        ' Reached only if the reloaded list still lacks the name. The returned object then has no
        ' server-assigned ID.
        Return objnovo
    End Function

    ''' <summary>
    ''' A class matches only when year ID, name, cycle ID and regime ID all agree. The same name
    ''' under another year or regime creates a new class.
    ''' </summary>
    Private Function DaTurmaSige(ByVal ws As SIGE3WebServiceSoapClient, ByVal ListaTurmasSige As List(Of WSTurma), ByVal Ano As WSAno, Turma As String, ByVal Ciclo As Integer, ByVal Regime As WSRegimeEnsino, ByVal idTurma As Integer) As WSTurma
        For Each obj In ListaTurmasSige
            If obj.Ano.ID = Ano.ID And obj.Nome = Turma And obj.Ciclo.ID = Ciclo And obj.Regime.ID = Regime.ID Then
                Return obj
            End If
        Next
        Dim objnovo As New WSTurma

        objnovo.Ciclo = ws.GetCiclo(Ciclo)
        ' The local class key becomes the server-side external ID of a newly created class.
        objnovo.ExternalID = CStr(idTurma)
        objnovo.Ano = Ano
        objnovo.Nome = Turma
        objnovo.Regime = Regime

        Dim IDNewAno = ws.SalvarTurma(objnovo, True)
        ' Reloads the cache so the next student of the same class matches this new class. Without
        ' it, each student would create another copy.
        Me.TurmasSige = DaListaTurmasSige(ws)
        ' Reads the class back by its new ID so the caller gets the server's version, including
        ' the ID used by UtilizadorAdicionarTurma.
        Return ws.GetTurma(IDNewAno.Value)
    End Function

    ''' <summary>
    ''' Exports every student of every class in ListaT and returns how many students were sent.
    ''' Students without a local identity record are skipped and not counted.
    ''' </summary>
    Public Function CreateUsers(ByVal url As String, ByVal ListaT As List(Of DALDTOs.DTOTurmaNew), ByVal ExportarEscaloesSase As Boolean, ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal DTOEquivEsc As DALDTOs.DTOConfigEscalaoSIGE3, ByVal Utilizador As String, ByVal EnderecoIP As String) As Integer Implements Services.ISige3Service.CreateUsers
        Dim TService As New TurmaService
        Dim US As New UtilService

        Dim ws As New SIGE3WebServiceSoapClient
        ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)
        Try
        Dim ObjU As WSUtilizador
        Dim LoginSige As Boolean = False
        ' Probes the service with external ID "1". If the call throws, LoginSige stays False, and
        ' existing escalões are then never read back from the server.
        Try
            ObjU = ws.GetUtilizadorByExternalID("1")
            LoginSige = True
        Catch ex As Exception
        End Try


        AnosSige = DaListaAnosSige(ws)
        TurmasSige = DaListaTurmasSige(ws)
        EscaloesSige = DaListaEscaloesSige(url)

        Dim ListaCiclos = ws.GetAllCiclo

        ' The first candidate list gives the default cycle. A match from the second list overrides
        ' it for every class below.
        Dim NewCiclo As Integer = GetCicloSige(ListaCiclos, {5, 105, 501}.ToList)
        Dim NewCicloOld As Integer = GetCicloSige(ListaCiclos, {6, 106, 601}.ToList)
        Dim NumTotalAlunos As Integer = 0
        ' The regime is resolved once per run and used for every class created or matched.
        Dim RegimeTurmaProfissional As New WSRegimeEnsino
        RegimeTurmaProfissional = DaRegimeTurmaProfissional(ws)

        For Each RT As DALDTOs.DTOTurmaNew In ListaT
            ' Recreated for each class. If the class has an empty Designacao, students are added
            ' to the ID of this unsaved WSTurma.
            Dim NewTurmaSige As New WSTurma
            Dim NewAnoSige As New WSAno
            Dim NewCicloSige As Integer = NewCiclo
            If NewCicloOld <> 0 Then
                NewCicloSige = NewCicloOld
            End If

            Dim ObjTurma As New DAL.Turma(RT.PK_Turma)
            Dim DtoAlunosT As List(Of DALDTOs.DTOListaAlunosDirectorTurma)
            DtoAlunosT = TService.DaListaAlunosTurma(RT.PK_Turma)
            Dim ListaIDAlunosT As New List(Of Integer)
            ' Distinct student keys, so a student with several enrolment lines in the class has
            ' one identity lookup. The inner loop still runs once per DTO row.
            ListaIDAlunosT = DtoAlunosT.Select(Function(XX) XX.FK_Aluno).Distinct.ToList

            Dim ListaIdenAlunos = DaListaIdentificacoes(ListaIDAlunosT)
            ' Local year keys 14, 15 and 16 map to server years named "10", "11" and "12". Any
            ' other key leaves NewAnoSige as an empty WSAno, so class matching compares against
            ' its default ID.
            Select Case ObjTurma.Fk_Ano
                Case 14
                    NewAnoSige = DaAnoSige(ws, AnosSige, "10")
                Case 15
                    NewAnoSige = DaAnoSige(ws, AnosSige, "11")
                Case 16
                    NewAnoSige = DaAnoSige(ws, AnosSige, "12")
            End Select

            For Each ObjDTO_ALT As DALDTOs.DTOListaAlunosDirectorTurma In DtoAlunosT
                Dim ObjIdentAluno As IdentAluno = Nothing

                Dim ID_Aluno As Integer = ObjDTO_ALT.FK_Aluno

                If ID_Aluno <> 0 Then
                    ' A zero key or a key without an identity row leaves ObjIdentAluno Nothing,
                    ' and the student is skipped.
                    ObjIdentAluno = ListaIdenAlunos.Find(Function(V) V.Pk_IdentAluno = ID_Aluno)
                End If
                If Not ObjIdentAluno Is Nothing Then
                    Dim TurmaSige As String = RT.Designacao
                    If TurmaSige <> "" Then
                        ' Resolved per student, but only the first student of a class can create
                        ' it. Later students match the refreshed TurmasSige cache.
                        NewTurmaSige = DaTurmaSige(ws, TurmasSige, NewAnoSige, TurmaSige, NewCicloSige, RegimeTurmaProfissional, RT.PK_Turma)
                    End If

                    Dim NProcesso As Integer = ObjIdentAluno.NumeroProcesso
                    Dim Obj As New WSUtilizador
                    If ObjIdentAluno.NascimentoHasValue Then
                        Obj.DataNascimento = ObjIdentAluno.Nascimento
                    End If
                    Obj.Nome = ObjIdentAluno.Nome
                    Obj.Processo = NProcesso
                    If ObjIdentAluno.NFiscalHasValue Then
                        Obj.NContribuinte = CStr(ObjIdentAluno.NFiscal)
                    End If

                    ' True only for exactly "M"; any other value, including lowercase or blank,
                    ' gives False.
                    Obj.Sexo = ObjIdentAluno.Sexo = "M"
                    ' Only CR+LF pairs become spaces, so the address is sent on one line.
                    Obj.Morada = Replace(ObjIdentAluno.Residencia, vbCrLf, " ")
                    Dim ObjMatricula As New Dal.Matricula(ObjDTO_ALT.IDMatricula)
                    ' Exit permissions are copied only for an existing enrolment and only where
                    ' the stored value is present. Otherwise the WSUtilizador defaults are sent.
                    If Not ObjMatricula.IsNew Then
                        If ObjMatricula.AutorizaSairLivreHasValue Then
                            Obj.SaidaLivre = ObjMatricula.AutorizaSairLivre
                        End If
                        If ObjMatricula.AutorizaSairTempoHasValue Then
                            Obj.SaidaUltimoTempo = ObjMatricula.AutorizaSairTempo
                        End If
                        If ObjMatricula.AutorizaSairAlmocoHasValue Then
                            ' The single lunch-exit permission is applied to all seven weekdays.
                            Obj.AutorizaSaidaAlmocoDom = ObjMatricula.AutorizaSairAlmoco
                            Obj.AutorizaSaidaAlmocoQua = ObjMatricula.AutorizaSairAlmoco
                            Obj.AutorizaSaidaAlmocoQui = ObjMatricula.AutorizaSairAlmoco
                            Obj.AutorizaSaidaAlmocoSab = ObjMatricula.AutorizaSairAlmoco
                            Obj.AutorizaSaidaAlmocoSeg = ObjMatricula.AutorizaSairAlmoco
                            Obj.AutorizaSaidaAlmocoSex = ObjMatricula.AutorizaSairAlmoco
                            Obj.AutorizaSaidaAlmocoTer = ObjMatricula.AutorizaSairAlmoco
                        End If

                    End If


                    ' The local identity key is the external ID, so re-exporting the same student
                    ' addresses the same server user.
                    Dim IDExterno As String = CStr(ObjIdentAluno.Pk_IdentAluno)
                    Obj.ExternalID = IDExterno

                    Dim IDEscalao As Integer = 0
                    ' When escalões are not being exported, the user's current escalão on the
                    ' server is kept by reading it before the save. This needs the earlier probe
                    ' to have succeeded.
                    If ExportarEscaloesSase = False And LoginSige = True Then
                        Dim UtilB As WSUtilizador = ws.GetUtilizadorByExternalID(IDExterno)
                        If Not UtilB Is Nothing Then
                            IDEscalao = CInt(UtilB.Escalao.ID)
                        End If
                    End If
                    ' Saving returns the user's server ID. The later calls on IDAluno.Value depend
                    ' on it.
                    Dim IDAluno = ws.SalvarUtilzador2(Obj)

                    ws.AddGroupToUser(IDAluno.Value, 1)
                    ' The enrolment's escalão replaces any value read from the server. A blank
                    ' value maps to the configured normal escalão, and any other value is
                    ' translated by DaEscalaoSige.
                    If ExportarEscaloesSase = True Then
                        If ObjMatricula.EscalaoAse IsNot DBNull.Value Then
                            If Trim(ObjMatricula.EscalaoAse) = "" Then
                                IDEscalao = DTOEquivEsc.PK_EscalaoSIGENormal
                            Else
                                IDEscalao = CInt(DaEscalaoSige(ws, ObjMatricula.EscalaoAse, DTOEquivEsc).ID)
                            End If
                        End If
                    End If
                    ' Every path without an escalão ends on the configured normal one. For
                    ' example, with ExportarEscaloesSase False, a failed probe and
                    ' PK_EscalaoSIGENormal 7, the student gets 7.
                    If IDEscalao = 0 Then
                        IDEscalao = DTOEquivEsc.PK_EscalaoSIGENormal
                    End If

                    ' Skipped when both the mapping and the configured normal ID are 0, or when
                    ' the save returned ID 0.
                    If IDEscalao <> 0 And IDAluno.Value <> 0 Then
                        ws.SetEscalao(IDAluno.Value, IDEscalao)
                    End If
                    ws.UtilizadorAdicionarTurma(IDAluno.Value, NewTurmaSige.ID)
                    NumTotalAlunos = NumTotalAlunos + 1
                End If
            Next
            ' One log entry per class, written even if none of its students were exported.
            US.GravaLOGSige(RT.PK_Turma, ObjTurma.AnoLectivo, "ACTUALIZAR ALUNOS E TURMAS", Utilizador, EnderecoIP)
        Next

        Return NumTotalAlunos
        Finally
            FechaWs(ws)
        End Try

    End Function

    ''' <summary>
    ''' Exports one student of one class and returns 1 when the student has an identity record, or 0
    ''' otherwise. Unlike CreateUsers, it always takes the escalão from the enrolment and never
    ''' reads it from the server.
    ''' </summary>
    Public Function CreateUser(ByVal url As String, ByVal PKTurma As Integer, ByVal PKALuno As Integer, ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal DTOEquivEsc As DALDTOs.DTOConfigEscalaoSIGE3, ByVal Utilizador As String, ByVal EnderecoIP As String) As Integer Implements Services.ISige3Service.CreateUser
        Dim TService As New TurmaService
        Dim US As New UtilService
        Dim MService As New MatriculaService

        Dim ws As New SIGE3WebServiceSoapClient
        ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)
        Try
        AnosSige = DaListaAnosSige(ws)
        TurmasSige = DaListaTurmasSige(ws)
        EscaloesSige = DaListaEscaloesSige(url)

        Dim ListaCiclos = ws.GetAllCiclo

        Dim NewCiclo As Integer = GetCicloSige(ListaCiclos, {5, 105, 501}.ToList)
        Dim NewCicloOld As Integer = GetCicloSige(ListaCiclos, {6, 106, 601}.ToList)
        Dim NumTotalAlunos As Integer = 0

        ' The enrolment key is looked up from the student and class keys. It feeds the exit
        ' permissions and the escalão below.
        Dim IDMAtricula As Integer = MService.DaIDMatriculaAluno(PKALuno, PKTurma)
        Dim RegimeTurmaProfissional As New WSRegimeEnsino
        RegimeTurmaProfissional = DaRegimeTurmaProfissional(ws)
        Dim NewTurmaSige As New WSTurma
        Dim NewAnoSige As New WSAno
        Dim NewCicloSige As Integer = NewCiclo
        If NewCicloOld <> 0 Then
            NewCicloSige = NewCicloOld
        End If

        Dim ObjTurma As New DAL.Turma(PKTurma)
        Dim DtoAlunosT As List(Of DALDTOs.DTOListaAlunosDirectorTurma)
        DtoAlunosT = TService.DaListaAlunosTurma(PKTurma)
        Dim ListaIDAlunosT As New List(Of Integer)
        ' The whole class's identities are loaded, although only PKALuno is then searched.
        ListaIDAlunosT = DtoAlunosT.Select(Function(XX) XX.FK_Aluno).Distinct.ToList

        Dim ListaIdenAlunos = DaListaIdentificacoes(ListaIDAlunosT)
        Select Case ObjTurma.Fk_Ano
            Case 14
                NewAnoSige = DaAnoSige(ws, AnosSige, "10")
            Case 15
                NewAnoSige = DaAnoSige(ws, AnosSige, "11")
            Case 16
                NewAnoSige = DaAnoSige(ws, AnosSige, "12")
        End Select

        Dim ObjIdentAluno As IdentAluno = Nothing

        If PKALuno <> 0 Then
            ObjIdentAluno = ListaIdenAlunos.Find(Function(V) V.Pk_IdentAluno = PKALuno)
        End If
        If Not ObjIdentAluno Is Nothing Then
            ' The class is loaded a second time here just to read its designation.
            Dim TurmaSige As String = (New DAL.Turma(PKTurma)).Designacao
            If TurmaSige <> "" Then
                NewTurmaSige = DaTurmaSige(ws, TurmasSige, NewAnoSige, TurmaSige, NewCicloSige, RegimeTurmaProfissional, PKTurma)
            End If

            Dim NProcesso As Integer = ObjIdentAluno.NumeroProcesso
            Dim Obj As New WSUtilizador
            If ObjIdentAluno.NascimentoHasValue Then
                Obj.DataNascimento = ObjIdentAluno.Nascimento
            End If
            Obj.Nome = ObjIdentAluno.Nome
            Obj.Processo = NProcesso
            If ObjIdentAluno.NFiscalHasValue Then
                Obj.NContribuinte = CStr(ObjIdentAluno.NFiscal)
            End If

            Obj.Sexo = ObjIdentAluno.Sexo = "M"
            Obj.Morada = Replace(ObjIdentAluno.Residencia, vbCrLf, " ")

            Dim ObjMatricula As New Dal.Matricula(IDMAtricula)
            If Not ObjMatricula.IsNew Then
                If ObjMatricula.AutorizaSairLivreHasValue Then
                    Obj.SaidaLivre = ObjMatricula.AutorizaSairLivre
                End If
                If ObjMatricula.AutorizaSairTempoHasValue Then
                    Obj.SaidaUltimoTempo = ObjMatricula.AutorizaSairTempo
                End If
                If ObjMatricula.AutorizaSairAlmocoHasValue Then
                    Obj.AutorizaSaidaAlmocoDom = ObjMatricula.AutorizaSairAlmoco
                    Obj.AutorizaSaidaAlmocoQua = ObjMatricula.AutorizaSairAlmoco
                    Obj.AutorizaSaidaAlmocoQui = ObjMatricula.AutorizaSairAlmoco
                    Obj.AutorizaSaidaAlmocoSab = ObjMatricula.AutorizaSairAlmoco
                    Obj.AutorizaSaidaAlmocoSeg = ObjMatricula.AutorizaSairAlmoco
                    Obj.AutorizaSaidaAlmocoSex = ObjMatricula.AutorizaSairAlmoco
                    Obj.AutorizaSaidaAlmocoTer = ObjMatricula.AutorizaSairAlmoco
                End If

            End If


            Dim IDExterno As String = CStr(ObjIdentAluno.Pk_IdentAluno)
            Obj.ExternalID = IDExterno

            Dim IDEscalao As Integer = 0
            Dim IDAluno = ws.SalvarUtilzador2(Obj)

            ws.AddGroupToUser(IDAluno.Value, 1)

            ' The same enrolment-to-escalão mapping as in CreateUsers, with no flag to turn it
            ' off.
            If ObjMatricula.EscalaoAse IsNot DBNull.Value Then
                If Trim(ObjMatricula.EscalaoAse) = "" Then
                    IDEscalao = DTOEquivEsc.PK_EscalaoSIGENormal
                Else
                    IDEscalao = CInt(DaEscalaoSige(ws, ObjMatricula.EscalaoAse, DTOEquivEsc).ID)
                End If
            End If
            If IDEscalao = 0 Then
                IDEscalao = DTOEquivEsc.PK_EscalaoSIGENormal
            End If

            If IDEscalao <> 0 And IDAluno.Value <> 0 Then
                ws.SetEscalao(IDAluno.Value, IDEscalao)
            End If
            ws.UtilizadorAdicionarTurma(IDAluno.Value, NewTurmaSige.ID)
            NumTotalAlunos = NumTotalAlunos + 1
            ' Logged only when the student was actually exported.
            US.GravaLOGSige(PKTurma, ObjTurma.AnoLectivo, "ACTUALIZAR ALUNO", Utilizador, EnderecoIP)

        End If

        Return NumTotalAlunos
        Finally
            FechaWs(ws)
        End Try

    End Function
    ''' <summary>
    ''' Asks the server to move every student to "no class". It returns the server's answer and logs
    ''' with class key 0 only on success.
    ''' </summary>
    Public Function ColocaAlunosSemTurma(ByVal url As String, ByVal AnoLectivo As Integer, ByVal Utilizador As String, ByVal EnderecoIP As String) As Boolean Implements Services.ISige3Service.ColocaAlunosSemTurma
        Dim US As New UtilService
        Dim ws As New SIGE3WebServiceSoapClient
        ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)
        Try
        If ws.PassarTodasParaSemTurma() Then
            US.GravaLOGSige(0, AnoLectivo, "ANULAR TURMAS", Utilizador, EnderecoIP)
            Return True
        Else
            Return False
        End If
        Finally
            FechaWs(ws)
        End Try
    End Function

    ''' <summary>
    ''' Any failure, including an invalid URL when the endpoint address is built inside the Try,
    ''' returns False instead of throwing. GetAllAno serves only as a connectivity test.
    ''' </summary>
    Public Function VerificaLigacaoWebServiceSigeOK(ByVal url As String) As Boolean Implements Services.ISige3Service.VerificaLigacaoWebServiceSigeOK
        Dim ws As New SIGE3WebServiceSoapClient
        Try
            ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)
            Dim Lista = ws.GetAllAno()
            Return True
        Catch ex As Exception
            Return False
        Finally
            FechaWs(ws)
        End Try
    End Function

    ''' <summary>
    ''' Prefers the regime whose trimmed, uppercased name is "RECORRENTE". Otherwise it falls back
    ''' to the first regime from a second GetAllRegimeEnsino call, or to an empty WSRegimeEnsino
    ''' when the server has none.
    ''' </summary>
    Private Function DaRegimeTurmaProfissional(ByVal ws As SIGE3WebServiceSoapClient) As WSRegimeEnsino
        Dim mysistema As New WSRegimeEnsino
        For Each A As WSRegimeEnsino In ws.GetAllRegimeEnsino
            If UCase(Trim(A.Nome)) = "RECORRENTE" Then
                Return A
            End If

        Next
        For Each regime As WSRegimeEnsino In ws.GetAllRegimeEnsino
            mysistema = regime
            Exit For
        Next
        Return mysistema
    End Function
    ''' <summary>
    ''' Maps a local escalão name to a cached server escalão, trying these in order: the configured
    ''' equivalence, letter names, the "normal" escalão, an exact full name, and then the configured
    ''' normal ID. An empty WSEscalao is returned when nothing matches, so the caller's CInt of its
    ''' ID gives 0 and falls back to the normal escalão.
    ''' </summary>
    Private Function DaEscalaoSige(ByVal ws As SIGE3WebServiceSoapClient, ByVal Escalao As String, ByVal EquivEscaloesSIGE3 As DALDTOs.DTOConfigEscalaoSIGE3) As WSEscalao
        Dim ObjEscalao As New WSEscalao
        Dim IDEscalaoNormalSIGE3 As Integer = 0
        If Not EquivEscaloesSIGE3 Is Nothing Then
            For Each EL As DALDTOs.DTOEquivaEscalaoSIGE3 In EquivEscaloesSIGE3.Lista_Escaloes
                ' An exact, case-sensitive name match against the configuration. The mapped server
                ' ID must also exist in EscaloesSige, or the search continues.
                If EL.Nome_EscalaoGalmelio = Escalao Then
                    For Each EscS As WSEscalao In Me.EscaloesSige
                        If EscS.ID = EL.PK_EscalaoSIGE Then
                            Return EscS
                        End If
                    Next
                End If
            Next
            ' Stays 0 when no configuration is passed. The ID checks below then match only an
            ' escalão whose ID is 0.
            IDEscalaoNormalSIGE3 = EquivEscaloesSIGE3.PK_EscalaoSIGENormal

        End If
        Select Case UCase(Trim(Escalao))
            Case "A", "B", "C", "POPHA", "POPHB", "POPH A", "POPH B"
                Dim nomeEscalaoSige As String
                For Each EscS As WSEscalao In Me.EscaloesSige
                    ' The words "Escalão"/"Escalao" are stripped before comparing. For example,
                    ' the server name "Escalão POPH A" becomes "POPH A" and matches a local " poph
                    ' a".
                    nomeEscalaoSige = Trim(Replace(Replace(EscS.Nome, "Escalão", ""), "Escalao", ""))
                    If UCase(nomeEscalaoSige) = UCase(Trim(Escalao)) Then
                        Return EscS
                    End If
                Next
            Case Else
                Dim nomeEscalaoSige As String
                For Each EscS As WSEscalao In Me.EscaloesSige
                    nomeEscalaoSige = Trim(Replace(Replace(EscS.Nome, "Escalão", ""), "Escalao", ""))
                    ' For any other local name, a server escalão qualifies only if it is named
                    ' normal or ordinário and its ID is the configured normal ID.
                    If (UCase(nomeEscalaoSige) = "NORMAL" Or UCase(nomeEscalaoSige) = "ORDINÁRIO" Or UCase(nomeEscalaoSige) = "ORDINARIO") And EscS.ID = IDEscalaoNormalSIGE3 Then
                        Return EscS
                    End If
                Next
        End Select

        ' A last attempt by full name, ignoring case but not trimming.
        For Each EscS As WSEscalao In Me.EscaloesSige
            If UCase(EscS.Nome) = UCase(Escalao) Then
                Return EscS
            End If
        Next


        For Each EscS As WSEscalao In Me.EscaloesSige
            If EscS.ID = IDEscalaoNormalSIGE3 Then
                Return EscS
            End If
        Next
        Return ObjEscalao
    End Function

    ''' <summary>
    ''' Loads the identity rows whose key is in LIDAluno, ordered by name. Callers search the result
    ''' with Find, so the order only affects which row is found first.
    ''' </summary>
    Private Function DaListaIdentificacoes(ByVal LIDAluno As List(Of Integer)) As List(Of IdentAluno)
        Dim ObjIdent As IdentAlunoCollection
        ObjIdent = DB.Select.From(IdentAluno.Schema).Where(IdentAluno.Columns.Pk_IdentAluno).In(LIDAluno).OrderAsc(IdentAluno.Columns.Nome).ExecuteAsCollection(Of IdentAlunoCollection)()

        Return ObjIdent.GetList
    End Function


    ''' <summary>
    ''' Builds the mapping screen data for a school and year. It returns the saved header, the saved
    ''' detail rows, and one placeholder row per local escalão used that year that has no saved
    ''' mapping.
    ''' </summary>
    Public Function DaEquivalenciaEscaloesSIGE3(ByVal IDEscola As Integer, ByVal AnoLectivo As Integer) As DALDTOs.DTOConfigEscalaoSIGE3 Implements Services.ISige3Service.DaEquivalenciaEscaloesSIGE3
        Dim Lista_Escaloes As New List(Of DALDTOs.DTOEquivaEscalaoSIGE3)
        Dim Lista_Escaloes_Galmelio As New List(Of String)
        Dim Lista_Escaloes_SIGE As New List(Of String)
        Dim IDEquivEscalaoSIGE3 As Integer = 0
        Dim IDEscalaoSIGE3NORMAL As Integer = 0

        Dim EscalaoNormalSIGE3 As String = ""

        Dim DrEscalao As DataRow
        Dim ds_ALUNO As DataSet

        Dim DsEscala As DataSet
        ' Distinct escalão values from all enrolments reached through class, curricular offer,
        ' offer shift and enrolment line for the school year. The query does not filter by school.
        DsEscala = DAL.DB.Select(New SubSonic.Aggregate(DAL.Matricula.EscalaoAseColumn, "Escalao", SubSonic.AggregateFunction.GroupBy)).From(DAL.Turma.Schema) _
            .InnerJoin(DAL.OfertaCurricular.Fk_TurmaColumn, DAL.Turma.Pk_TurmaColumn) _
            .InnerJoin(DAL.OfertaTurno.Fk_OfertaCurricularColumn, DAL.OfertaCurricular.Pk_OfertaCurricularColumn) _
            .InnerJoin(DAL.LinhaMatricula.Fk_OfertaTurnoColumn, DAL.OfertaTurno.Pk_OfertaTurnoColumn) _
            .InnerJoin(DAL.Matricula.Pk_MatriculaColumn, DAL.LinhaMatricula.Fk_MatriculaColumn) _
            .Where(DAL.Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo) _
            .ExecuteDataSet()

        For Each DrEscalao In DsEscala.Tables(0).Rows
            If Not DrEscalao("Escalao") Is DBNull.Value Then
                ' Null and blank values are ignored, so they never get a placeholder row.
                If Trim(CStr(DrEscalao("Escalao"))) = "" Then
                Else
                    If Not Lista_Escaloes_Galmelio.Contains(CStr(DrEscalao("Escalao"))) Then
                        Lista_Escaloes_Galmelio.Add(CStr(DrEscalao("Escalao")))
                    End If
                End If

            End If
        Next


        ds_ALUNO = DB.Select(EquivEscalaoSIGE3.Columns.Pk_EquivEscalaoSIGE3, EquivEscalaoSIGE3.Columns.IDEscalaoNormalSIGE3, EquivEscalaoSIGE3.Columns.EscalaoNormalSIGE3).From(EquivEscalaoSIGE3.Schema) _
            .Where(EquivEscalaoSIGE3.Columns.Fk_Escola).IsEqualTo(IDEscola) _
            .And(EquivEscalaoSIGE3.Columns.AnoLectivo).IsEqualTo(AnoLectivo) _
            .ExecuteDataSet()
        Dim Linha As DataRow
        ' If several header rows exist for the school and year, the last one read wins. With none,
        ' the IDs stay 0 and the name stays empty.
        For Each Linha In ds_ALUNO.Tables(0).Rows
            IDEquivEscalaoSIGE3 = CInt(Linha("Pk_EquivEscalaoSIGE3"))
            IDEscalaoSIGE3NORMAL = CInt(Linha("IDEscalaoNormalSIGE3"))
            EscalaoNormalSIGE3 = CStr(Linha("EscalaoNormalSIGE3"))
        Next

        ' With no header, this queries detail rows of header 0.
        ds_ALUNO = DB.Select(EquivEscalaoSIGE3Escalo.Columns.Pk_EquivEscalaoSIGE3Escaloes, EquivEscalaoSIGE3Escalo.Columns.EscalaoGalmelio, EquivEscalaoSIGE3Escalo.Columns.IDEscalaoSIGE3, EquivEscalaoSIGE3Escalo.Columns.EscalaoSIGE3).From(EquivEscalaoSIGE3Escalo.Schema) _
            .Where(EquivEscalaoSIGE3Escalo.Columns.Fk_EquivEscalaoSIGE3).IsEqualTo(IDEquivEscalaoSIGE3) _
            .ExecuteDataSet()

        For Each Linha In ds_ALUNO.Tables(0).Rows
            ' Each saved mapping removes its local name from the unmapped list. Saved names that
            ' no enrolment uses are still returned.
            If Lista_Escaloes_Galmelio.Contains(CStr(Linha("EscalaoGalmelio"))) Then
                Lista_Escaloes_Galmelio.Remove(CStr(Linha("EscalaoGalmelio")))
            End If
            Lista_Escaloes_SIGE.Add(CStr(Linha("EscalaoGalmelio")))

            Lista_Escaloes.Add(New DALDTOs.DTOEquivaEscalaoSIGE3(CInt(Linha("Pk_EquivEscalaoSIGE3Escaloes")), CInt(Linha("IDEscalaoSIGE3")), CStr(Linha("EscalaoSIGE3")), CStr(Linha("EscalaoGalmelio"))))
        Next

        ' Unmapped names get key 0, server ID -1 and name "--". For example, local values {A, X}
        ' with only A saved yields A as saved plus (0, -1, "--", X).
        For i As Integer = 0 To Lista_Escaloes_Galmelio.Count - 1
            Lista_Escaloes.Add(New DALDTOs.DTOEquivaEscalaoSIGE3(0, -1, "--", Lista_Escaloes_Galmelio(i)))
        Next
        Dim DTOConfigEscalaoSIGE3 As New DALDTOs.DTOConfigEscalaoSIGE3(IDEquivEscalaoSIGE3, IDEscalaoSIGE3NORMAL, EscalaoNormalSIGE3, Lista_Escaloes)
        Return DTOConfigEscalaoSIGE3
    End Function

    ''' <summary>
    ''' Saves the header first so that its key exists before the detail rows point to it. Key 0 rows
    ''' from DaEquivalenciaEscaloesSIGE3 are saved with whatever server ID and name the caller set.
    ''' </summary>
    Public Sub GravaEquivalenciaEscaloesSIGE3(ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal D As DALDTOs.DTOConfigEscalaoSIGE3) Implements Services.ISige3Service.GravaEquivalenciaEscaloesSIGE3
        Dim ObjConfig As New EquivEscalaoSIGE3(D.PK_ConfigSige)
        ObjConfig.Fk_Escola = IDEscola
        ObjConfig.AnoLectivo = AnoLectivo
        ObjConfig.IDEscalaoNormalSIGE3 = D.PK_EscalaoSIGENormal
        ObjConfig.EscalaoNormalSIGE3 = D.Nome_EscalaoSIGENormal
        ObjConfig.Save()
        Dim ObjDet As EquivEscalaoSIGE3Escalo

        ' Each detail row is created from its own key and always re-pointed to this header, so
        ' rows carried over from another header move to this one.
        For Each obj In D.Lista_Escaloes
            ObjDet = New EquivEscalaoSIGE3Escalo(obj.PK_EquivEscaloes)
            ObjDet.Fk_EquivEscalaoSIGE3 = ObjConfig.Pk_EquivEscalaoSIGE3
            ObjDet.IDEscalaoSIGE3 = obj.PK_EscalaoSIGE
            ObjDet.EscalaoSIGE3 = obj.Nome_EscalaoSIGE
            ObjDet.EscalaoGalmelio = obj.Nome_EscalaoGalmelio
            ObjDet.Save()
        Next

    End Sub
End Class
End Namespace
