Imports System.Security.Cryptography
Imports System.Web.Security
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services

''' <summary>
''' Manages application users: it creates logins for professors, keeps display names in
''' NomesUtilizadores, removes orphan users, records login and logout times in ControloAcesso, and
''' resolves user ids to names.
''' </summary>
Public Class UtilizadorService
    ''' <summary>
    ''' Role name given to every login created for a professor.
    ''' </summary>
    Const PERFIL_DOCENTE As String = "Pessoal Docente"

    ''' <summary>
    ''' Adds the docente role to an existing user who lacks it; an unknown id does nothing. It uses
    ''' the default Membership provider, not the one behind InovarMembership.
    ''' </summary>
    Private Sub CheckUnificacaoPerfilInovarPessoalInovarAlunos(ByVal pkUtilizador As Integer)
        Dim user = Membership.GetUser(pkUtilizador)
        If user IsNot Nothing Then
            Dim utRoles = Roles.GetRolesForUser(user.UserName)
            'Se é docente mas não pertence ao grupo de docentes - ex: dado o acesso aos novos painéis...
            If utRoles.Contains(PERFIL_DOCENTE) = False Then
                Roles.AddUserToRole(user.UserName, PERFIL_DOCENTE)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the user linked to the professor through LigacaoUtilizadorProfessor and reports
    ''' whether that user holds the docente role. It returns false when no membership user is found.
    ''' </summary>
    Private Function CheckProfessorJaTemPerfilDocente(ByVal pkProfessor As Integer) As Boolean
        Dim lup = New DALIDENT.LigacaoUtilizadorProfessor(DALIDENT.LigacaoUtilizadorProfessor.Columns.Fk_Professor, pkProfessor)
        Dim user = InovarMembership.GetUser(lup.Fk_Utilizador)
        If user Is Nothing Then Return False
        Dim utRoles = Roles.GetRolesForUser(user.UserName)
        Return utRoles.Contains(PERFIL_DOCENTE)
    End Function

    ''' <summary>
    ''' Creates one login per professor who has none yet. Users, roles and name rows are written
    ''' inside the loop, but the link records are saved together only after it, tagged with the
    ''' calling user and IP. An exception partway through therefore leaves the users created so far
    ''' without links.
    ''' </summary>
    Private Sub CriaUsers(ByVal profs As DALIDENT.ProfessorCollection, ByVal userLog As String, ByVal ip As String)
        Dim lst = New DALIDENT.LigacaoUtilizadorProfessorCollection()
        Dim dsrh As New Services.DocenteService()
        Dim dsn = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")

        For Each prof As DALIDENT.Professor In profs
            Dim login = prof.NumID
            ' Falls back to the tax number when the id number is missing. For example, NumID "0"
            ' with NumeroContribuinte "500" gives the login "500", which is also the initial
            ' password.
            If login = "0" OrElse login = "" Then login = prof.NumeroContribuinte
            ' Skips professors whose login is already taken, so a second run creates no
            ' duplicates.
            If dsrh.VerificaSeLoginExistente(login) Then Continue For
            Dim email = If(prof.Email = "", "no.email@nowhere.com", prof.Email)
            Dim user = InovarMembership.CreateUser(login, login, email)
            Dim lup As New DALIDENT.LigacaoUtilizadorProfessor()
            Roles.AddUserToRole(user.UserName, PERFIL_DOCENTE)
            lup.Fk_Professor = prof.Pk_Professor
            ' The provider key, read as Integer, becomes both the link's user id and the key of
            ' the name row.
            lup.Fk_Utilizador = CInt(user.ProviderUserKey)
            lst.Add(lup)
            ' The name row is written right away for each professor, unlike the links.
            SetNameUser(lup.Fk_Utilizador, prof.Nome)
        Next
        lst.BatchSave(userLog & "|IP:" & ip)
    End Sub

    ''' <summary>
    ''' Makes sure a login exists, creating it with the given password when it is missing or its key
    ''' is 0, and then stores its display name.
    ''' </summary>
    Private Sub SetNameUser(ByVal login As String, ByVal pass As String, ByVal name As String, ByVal email As String)
        Dim user = InovarMembership.GetUser(login)
        If user Is Nothing OrElse CInt(user.ProviderUserKey) = 0 Then
            user = InovarMembership.CreateUser(login, pass, If(email <> "", email, "no.email@nowhere.com"))
        End If
        SetNameUser(CInt(user.ProviderUserKey), name)
    End Sub

    ''' <summary>
    ''' Replaces the display name. Deleting first keeps at most one NomesUtilizadores row per user,
    ''' and the name is escaped before it goes into the statement.
    ''' </summary>
    Private Sub SetNameUser(ByVal pkUser As Integer, ByVal name As String)
        Dim dsn = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")
        SQL.X(dsn, "DELETE NomesUtilizadores WHERE FK_Utilizador = {0}".FormatWith(pkUser))
        SQL.X(dsn, "INSERT INTO NomesUtilizadores (FK_Utilizador, Nome, CreatedOn) VALUES ({0}, '{1}', GETDATE())".FormatWith(pkUser, name.EscapeToSql))
    End Sub

    ''' <summary>
    ''' Deletes Utilizador rows that belong to no profile and have no display name, except those
    ''' still linked to a professor.
    ''' </summary>
    Public Sub DeleteOrphanUsers(ByVal user As String, ByVal ip As String)
        Dim dsn = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")
        ' The left joins keep every user, and the null checks pick out those with neither a
        ' profile membership nor a name row.
        Using dt = SQL.Q(dsn, "select Utilizador.* from Utilizador left join UtilizadorNoPerfil on PK_Utilizador = UtilizadorNoPerfil.FK_Utilizador left join NomesUtilizadores on PK_Utilizador = NomesUtilizadores.FK_Utilizador where PK_NomeUtilizador is null and PK_UtilizadorNoPerfil is null")
            Dim lid = dt.Distinct("PK_Utilizador")
            ' An empty id list gets a 0, so the IN filter below always has at least one value.
            If lid.Count = 0 Then lid.Add(0)
            ' Loads, in one query, the professor links of all the orphan ids.
            Dim collU = (New DALIDENT.LigacaoUtilizadorProfessorCollection).Where(DALIDENT.LigacaoUtilizadorProfessor.Columns.Fk_Utilizador, SubSonic.Comparison.In, lid).Load()
            ' Removes from the table every orphan that is linked to a professor, so this method
            ' leaves professor logins in place.
            For Each u In collU
                Dim drs = dt.Select("PK_Utilizador = " & u.Fk_Utilizador)
                For Each dr In drs
                    dt.Rows.Remove(dr)
                Next
                dt.AcceptChanges()
            Next

            dt.TableName = "Utilizador"
            ' Deletes only the ids left after the professor filter.
            SQL.X(dsn, "DELETE Utilizador WHERE PK_Utilizador IN " & dt.Distinct("PK_Utilizador").BuildIN(""))

        End Using
    End Sub

    ''' <summary>
    ''' Maps each user id that has at least one ControloAcesso row to its user name from Utilizador,
    ''' ordered by name. Grouping on both columns collapses repeated logins into one row.
    ''' </summary>
    Public Function DaListaUtilizadoresUsaramPrograma() As Dictionary(Of Integer, String)
        Dim dados As New Dictionary(Of Integer, String)
        Dim colunas As SubSonic.Aggregate() = {New SubSonic.Aggregate(Utilizador.Pk_UtilizadorColumn, "IDUtilizador", SubSonic.AggregateFunction.GroupBy),
                                               New SubSonic.Aggregate(Utilizador.NomeUtilizadorColumn, "NomeUtilizador", SubSonic.AggregateFunction.GroupBy)}
        Dim dtRes = DB.Select(colunas).From(ControloAcesso.Schema) _
                    .InnerJoin(Utilizador.Pk_UtilizadorColumn, ControloAcesso.Fk_UtilizadorColumn) _
                    .OrderAsc(Utilizador.Columns.NomeUtilizador) _
                    .ExecuteDataSet().Tables(0)
        For Each dr As DataRow In dtRes.Rows
            ' If an id appears twice, the first name seen is kept.
            If Not dados.ContainsKey(dr("IDUtilizador")) Then
                dados.Add(dr("IDUTilizador"), dr("NomeUtilizador"))
            End If
        Next
        Return dados
    End Function

    ''' <summary>
    ''' Devolve a lista de todos os acessos por ordem descendente com datas.
    ''' </summary>
    Public Function DaListaAcessos() As List(Of DTOControloAcesso)
        Dim dados As New List(Of DTOControloAcesso)
        'Ler os dados da tabela...
        Dim dtRes = DB.Select().From(ControloAcesso.Schema) _
                    .OrderDesc(ControloAcesso.Columns.DataEntrada) _
                    .ExecuteDataSet().Tables(0)

        ' Fetches the names for all users in the log with one call instead of one call per row.
        Dim dicUserNames = GetListNomeUtilizador(dtRes.Distinct(ControloAcesso.Columns.Fk_Utilizador))

        'transferir para o objecto
        For Each dr As DataRow In dtRes.Rows
            ' These are the defaults for null columns: "--" for dates, empty strings for text, and
            ' 0 for the user id.
            Dim usertype As String = ""
            Dim endIp As String = ""
            Dim dtEntrada = "--"
            Dim dtSaida = "--"
            Dim idUser As Integer = 0

            ' Non-null dates are turned into text, using the current culture, because these
            ' variables are strings.
            If Not dr("DataEntrada") Is DBNull.Value = True Then dtEntrada = dr("DataEntrada")
            If Not dr("DataSaida") Is DBNull.Value = True Then dtSaida = dr("DataSaida")
            If Not dr("TipoUtilizador") Is DBNull.Value = True Then usertype = dr("TipoUtilizador")
            If Not dr("EnderecoIP") Is DBNull.Value = True Then endIp = dr("EnderecoIP")
            If Not dr(ControloAcesso.Columns.Fk_Utilizador) Is DBNull.Value = True Then idUser = dr(ControloAcesso.Columns.Fk_Utilizador)
            ' A user missing from the name map gets Nothing as the name.
            dados.Add(New DTOControloAcesso(dr("PK_ControloAcesso"), idUser, usertype, dicUserNames.Try(idUser, Nothing), endIp, dtEntrada, dtSaida))
        Next
        Return dados
    End Function

    ''' <summary>
    ''' Works like DaListaAcessos for a single user. Every row uses the given id, so only that id's
    ''' name is looked up.
    ''' </summary>
    Public Function DaListaAcessosUtilizador(ByVal IDUtilizador As Integer) As List(Of DTOControloAcesso)
        Dim dados As New List(Of DTOControloAcesso)
        'Ler os dados do utilizador...
        Dim dtRes = DB.Select().From(ControloAcesso.Schema) _
                    .Where(ControloAcesso.Columns.Fk_Utilizador).IsEqualTo(IDUtilizador) _
                    .OrderDesc(ControloAcesso.Columns.DataEntrada) _
                    .ExecuteDataSet().Tables(0)
        Dim dicUserNames = GetListNomeUtilizador({IDUtilizador}.ToList())

        'transferir para o objecto
        For Each dr As DataRow In dtRes.Rows
            Dim usertype As String = ""
            Dim endIp = ""
            Dim dtEntrada = "--"
            Dim dtSaida = "--"

            If Not dr("DataEntrada") Is DBNull.Value = True Then dtEntrada = dr("DataEntrada")
            If Not dr("DataSaida") Is DBNull.Value = True Then dtSaida = dr("DataSaida")
            If Not dr("TipoUtilizador") Is DBNull.Value = True Then usertype = dr("TipoUtilizador")
            If Not dr("EnderecoIP") Is DBNull.Value = True Then endIp = dr("EnderecoIP")
            dados.Add(New DTOControloAcesso(dr("PK_ControloAcesso"), IDUtilizador, usertype, dicUserNames.Try(IDUtilizador, Nothing), endIp, dtEntrada, dtSaida))
        Next
        Return dados
    End Function

    ''' <summary>
    ''' Returns the user's name from NomesUtilizadores, or an empty string when there is no row. The
    ''' professor-link lookup chooses a branch, but both branches run the same query.
    ''' </summary>
    Public Function GetNomeUtilizador(ByVal idUtilizador As Integer) As String
        'verificar se é docente ou utilizador -.
        Dim dsn = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")
        Dim dt = SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, "SELECT FK_Professor FROM D_LigacaoUtilizadorProfessor WHERE FK_Utilizador = " & idUtilizador)
        If dt.Rows.Count = 0 Then
            dt = SQL.Q(dsn, "SELECT FK_Utilizador, Nome FROM NomesUtilizadores WHERE FK_Utilizador = " & idUtilizador)
            If dt.Rows.Count > 0 Then Return dt.Rows(0).Try("Nome", "")
            Return ""
        Else
            dt = SQL.Q(dsn, "SELECT FK_Utilizador, Nome FROM NomesUtilizadores WHERE FK_Utilizador = " & idUtilizador)
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0).Try("Nome", "")
            Else
                Return ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Resolves many user ids to names. When none of them is linked to a professor, names come only
    ''' from NomesUtilizadores. Otherwise, linked users get the professor's Nome first, and the rest
    ''' are filled from NomesUtilizadores without overwriting. Example: for ids 5 and 7, where 5 is
    ''' linked to professor 12 and 7 exists only in NomesUtilizadores, key 5 holds professor 12's
    ''' name and key 7 holds its stored name. An id found in neither place has no key.
    ''' </summary>
    Public Function GetListNomeUtilizador(ByVal lIDUtilizador As List(Of Integer)) As Dictionary(Of Integer, String)
        Dim dsn = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")
        Dim res As New Dictionary(Of Integer, String)


        Dim dt = SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, "SELECT FK_Utilizador, FK_Professor FROM D_LigacaoUtilizadorProfessor WHERE FK_Utilizador IN " & lIDUtilizador.BuildIN(""))


        If dt.Rows.Count = 0 Then
            dt = SQL.Q(dsn, "SELECT FK_Utilizador, Nome FROM NomesUtilizadores WHERE FK_Utilizador IN " & lIDUtilizador.BuildIN(""))
            For Each dr As DataRow In dt.Rows
                Dim idu As Integer = dr.Try("FK_Utilizador", 0)
                Dim nome As String = dr.Try("Nome", "")
                res(idu) = nome
            Next
            Return res
        Else
            Dim lIDProfs = dt.Distinct("FK_Professor")
            ' Loads all linked professors in one query and matches them in memory.
            Dim profs = (New DALIDENT.ProfessorCollection()).Where(DALIDENT.Professor.Columns.Pk_Professor, SubSonic.Comparison.In, lIDProfs).Load().GetList()
            For Each dr As DataRow In dt.Rows
                Dim idu As Integer = dr.Try("FK_Utilizador", 0)
                Dim idProf As Integer = dr.Try("FK_Professor", 0)
                Dim prof = profs.Find(Function(p) p.Pk_Professor = idProf)
                ' A link whose professor record is missing leaves that id for the
                ' NomesUtilizadores pass.
                If prof IsNot Nothing Then res(idu) = prof.Nome
            Next
            Dim dtNomes = SQL.Q(dsn, "SELECT FK_Utilizador, Nome FROM NomesUtilizadores WHERE FK_Utilizador IN " & lIDUtilizador.BuildIN(""))
            For Each drN As DataRow In dtNomes.Rows
                Dim idn As Integer = drN.Try("FK_Utilizador", 0)
                If Not res.ContainsKey(idn) Then res(idn) = drN.Try("Nome", "")
            Next
            Return res
        End If
    End Function

    ''' <summary>
    ''' Returns the distinct ids of professors who already have a login.
    ''' </summary>
    Public Function GetListIDProfsComUtilizador() As List(Of Integer)
        Dim dt = SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, "SELECT FK_Professor FROM D_LigacaoUtilizadorProfessor")
        Return dt.Distinct("FK_Professor")
    End Function

    ''' <summary>
    ''' Stores a login record stamped with the current time and returns the key that Save assigned.
    ''' Passing that key to GravaRegistoSaidaUtilizador later closes the same record.
    ''' </summary>
    Public Function GravaRegistoEntradaUtilizador(ByVal IDUtilizador As Integer, TipoUtilizador As String, ByVal EnderecoIP As String) As Integer
        Dim RegAcesso As New ControloAcesso(0)
        RegAcesso.Fk_Utilizador = IDUtilizador
        RegAcesso.TipoUtilizador = TipoUtilizador
        RegAcesso.EnderecoIP = EnderecoIP
        RegAcesso.DataEntrada = Date.Now
        RegAcesso.Save()
        Return RegAcesso.Pk_ControloAcesso
    End Function

    ''' <summary>
    ''' Reloads the record by the key returned at login and stamps the logout time on it.
    ''' </summary>
    Public Sub GravaRegistoSaidaUtilizador(ByVal IDControloAcesso As Integer)
        Dim RegAcesso As New ControloAcesso(IDControloAcesso)
        RegAcesso.DataSaida = Date.Now
        RegAcesso.Save()
    End Sub

    ''' <summary>
    ''' Returns true only when the upper-cased login matches the fixed support name and the SHA-256
    ''' of the password matches the stored digest. And evaluates both sides, so the hash is always
    ''' computed.
    ''' </summary>
    Public Function checkUtilizadorInovar(ByVal Login As String, ByVal Passw As String) As Boolean
        If UCase(Login) = "INOVAR" And ToSha256(Passw) = "<support-password-sha256-hex>" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Hashes the UTF-8 bytes of the text and writes each byte as two lowercase hex digits, giving
    ''' 64 characters for the 32-byte digest.
    ''' </summary>
    Private Function ToSha256(ByVal txt As String) As String
        ToSha256 = ""
        Using shaHash As SHA256 = SHA256.Create()
            ' Convert the input string to a byte array and compute the hash.
            Dim data As Byte() = shaHash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(txt))
            ' Create a new Stringbuilder to collect the bytes
            ' and create a string.
            Dim sBuilder As New System.Text.StringBuilder()
            ' Loop through each byte of the hashed data 
            ' and format each one as a hexadecimal string.
            For i As Integer = 0 To data.Length - 1
                sBuilder.Append(data(i).ToString("x2"))
            Next
            ' Return the hexadecimal string.
            Return sBuilder.ToString()
        End Using
    End Function
End Class
