' Copies teachers from the database behind the Ident connection string into P_Professor in the
' Recorrente database, and gives each newly inserted teacher an RM_Utilizador account linked to a
' profile. ImportDocentesAlunosParaProfissional drives the run. It works out a connection to
' UtilizadoresMaisPermissoes, imports non-teaching staff, then calls InsereProfessor for each
' teacher not yet present. InsereProfessor calls InsereProfessorUtilizador, which uses
' DaIDUtilizadorProfissional to avoid duplicate accounts. No state is shared between calls:
' connection strings are passed down as arguments or read from ConnString. Values are placed into
' SQL text, with strings passed through EscapaSql.
Imports InovarRecorrenteDAL.SubSonicHelper
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports System.Data.SqlClient
Imports InovarRecorrenteDAL.DAL

Namespace Services
Public Class ImpProfessores
    ''' <summary>
    ''' Returns the count followed by '#' on success, e.g. '3#' after inserting three teachers. On
    ''' an exception it returns the count reached so far, '#', then the message and stack trace.
    ''' </summary>
    Public Function ImportDocentesAlunosParaProfissional(ByVal NIFEscola As String) As String
        Dim lnBDUtilizadoresIdent As String
        Dim lnBDUtilizadoresRec As String
        Dim Log As String
        Dim servidor As String = GetServerName()
        Dim contador As Integer = 0

        ' Both strings point at the UtilizadoresMaisPermissoes database on the server taken from
        ' the Ident connection string. The first uses Windows authentication and the second a SQL
        ' login.
        lnBDUtilizadoresIdent = "Data Source=" & servidor & "; Database=UtilizadoresMaisPermissoes; Integrated Security=true;"
        lnBDUtilizadoresRec = "Data Source=" & servidor & "; Database=UtilizadoresMaisPermissoes; User ID=<DB_USER>; password=<DB_PASSWORD>; Integrated Security=false;"

        Try
            ' The probe's result is ignored; it only tests whether Windows authentication
            ' connects. On any exception, the SQL-login string is used for every later step.
            UtilService.ExecuteSQL(lnBDUtilizadoresIdent, "USE master SELECT name FROM sysdatabases WHERE name = 'UtilizadoresMaisPermissoes'")
        Catch ex As Exception
            lnBDUtilizadoresIdent = lnBDUtilizadoresRec
        End Try

        ' Non-teaching staff are imported first, inside the same Try, so a failure there returns
        ' with a count of 0 before any teacher is processed.
        Try
            'Importa Servicos Administrativos
            ImportaNaoDocentes(lnBDUtilizadoresIdent)

            ' Reads teachers that are not marked deleted and have a non-empty tax number, in name
            ' order. The left join keeps teachers with no linked user; their FK_Utilizador comes
            ' back NULL and is read as 0 below.
            Dim dt As DataTable = SQL.Q(ConnString.SubsonicProviderHelpers.Ident, "SELECT D_Professor.PK_Professor, D_Professor.Nome, D_Professor.NomeReduzido, D_Professor.NumeroContribuinte, D_Professor.Email, D_Professor.Telefone, D_Professor.NumID, D_LigacaoUtilizadorProfessor.FK_Utilizador FROM D_Professor LEFT OUTER JOIN D_LigacaoUtilizadorProfessor ON D_Professor.PK_Professor = D_LigacaoUtilizadorProfessor.FK_Professor WHERE (Apagado = 0) AND (NOT NumeroContribuinte IS NULL) AND (NumeroContribuinte <> '') ORDER BY Nome")
            Dim nif As String
            Dim nomeProf As String

            For Each row As DataRow In dt.Rows
                ' Apostrophes in the name become spaces before the existence check and the insert,
                ' so D'Arc is compared and stored as D Arc. In e-mails they are dropped entirely.
                nomeProf = Replace(row.Try(Of String)("Nome", ""), "'", " ")
                nif = row.Try(Of String)("NumeroContribuinte", "")

                ' Only teachers absent from the Recorrente database are inserted and counted;
                ' existing ones are left unchanged.
                If (Not VerificaDocenteJaExiste(NIFEscola, nif, nomeProf, ConnString.SubsonicProviderHelpers.Recorrente)) Then
                    Dim NomeR As String = Replace(row.Try("NomeReduzido"), "'", " ")
                    Dim Email As String = Replace(row.Try(Of String)("Email", ""), "'", "")
                    Dim Telefone As String = row.Try(Of String)("Telefone", "")
                    Dim BI As String = row.Try(Of String)("NumID", "")
                    Dim FKUtilizadorAlunos As Integer = row.Try(Of Integer)("FK_Utilizador", 0)

                    InsereProfessor(ConnString.SubsonicProviderHelpers.Recorrente, lnBDUtilizadoresIdent, ConnString.SubsonicProviderHelpers.Ident, row.Try(Of Integer)("PK_Professor", 0), nomeProf, NomeR, nif, Email, Telefone, BI, FKUtilizadorAlunos)
                    contador = contador + 1
                End If
            Next
        Catch ex As Exception
            Log = contador & "#" & ex.Message & vbNewLine & ex.StackTrace.ToString()
            Return Log
        End Try

        Log = contador & "#"

        Return Log
    End Function


    Private Function GetServerName() As String
        ' Example: Data Source=SRV01;Initial Catalog=X splits into two parts. The first contains
        ' the key, and removing it case-insensitively leaves SRV01. Spaces around the key stay in
        ' the result. A string without Data Source gives an empty server name.
        Dim splitted = Split(ConnString.SubsonicProviderHelpers.Ident, ";")

        For i As Integer = 0 To splitted.Count - 1
            Dim found As Integer = InStr(UCase(splitted(i)), UCase("Data Source="))

            If found > 0 Then
                Return Replace(splitted(i), "Data Source=", "", 1, -1, CompareMethod.Text)
            End If
        Next
        Return ""
    End Function

    Private Function EscapaSql(ByVal valor As String) As String
        ' Doubles single quotes so a value can sit inside a quoted SQL literal. Every string value
        ' built into SQL in this class passes through it, while integer keys are concatenated
        ' directly.
        Return Replace(valor, "'", "''")
    End Function


    Private Function VerificaDocenteJaExiste(ByVal NIFEscola As String, ByVal NIF As String, ByVal Nome As String, ByVal connectionStringFinal As String) As Boolean
        Dim SqlStr As String = ""
        ' When the teacher carries the school's own tax number, that number does not single out
        ' one person, so the name must match too. Otherwise the tax number alone decides, and any
        ' matching row counts as existing.
        If NIF = NIFEscola Then
            SqlStr = "SELECT PK_professor FROM P_Professor WHERE (NumeroContribuinte = '" & EscapaSql(NIF) & "') AND (Nome = '" & EscapaSql(Nome) & "') GROUP BY PK_Professor"
        Else
            SqlStr = "SELECT PK_professor FROM P_Professor WHERE (NumeroContribuinte = '" & EscapaSql(NIF) & "') GROUP BY PK_Professor"
        End If

        Dim dt As DataTable = SQL.Q(connectionStringFinal, SqlStr)

        If dt.Rows.Count = 0 Then
            'O Professor nao existe
            Return False
        End If


        Return True
    End Function

    Private Sub InsereProfessor(ByVal connectionStringFinal As String, ByVal connectionStringUtilFinal As String, ByVal connectionStringIdentFinal As String, _
                                ByVal IDProfIdent As Integer, ByVal Nome As String, ByVal NomeR As String, ByVal NIF As String, ByVal Email As String, _
                                ByVal Telefone As String, ByVal BI As String, ByVal FKUtilizadorAlunos As Integer)

        Dim strSql As String = "INSERT INTO P_Professor ( Nome, NomeReduzido, NumeroContribuinte, Email, Apagado, FK_Escola, CreatedOn, CreatedBy, ModifiedOn, ModifiedBy, Telefone, NumBI, ProfessorExterno) "
        ' Date.Now is written as text and parsed with style 105, which is day-month-year, so the
        ' current culture's date string must put the day first. New teachers are stored as not
        ' deleted, with fixed school and external-teacher values.
        strSql = strSql & "VALUES ('" & EscapaSql(Nome) & "', '" & EscapaSql(NomeR) & "', '" & EscapaSql(NIF) & "', '" & EscapaSql(Email) & "', 0, 1, CONVERT(DATETIME,'" & Date.Now & "', 105), 'GALMELIO-TRUNCATURA', CONVERT(DATETIME,'" & Date.Now & "', 105), 'GALMELIO-TRUNCATURA', '" & EscapaSql(Telefone) & "', '" & EscapaSql(BI) & "', 0)"

        ' The new key is read in the insert's own batch: teachers may share the school's tax number.
        strSql = strSql & "; SELECT SCOPE_IDENTITY() AS PK_professor"
        Dim dt As DataTable = SQL.Q(connectionStringFinal, strSql)

        ' With no returned key, the account step is skipped silently, yet the caller still counts
        ' the teacher as imported.
        If dt.Rows.Count = 0 Then Exit Sub
        If dt.Rows(0)(0) Is DBNull.Value Then Exit Sub

        InsereProfessorUtilizador(connectionStringFinal, connectionStringUtilFinal, connectionStringIdentFinal, CInt(dt.Rows(0)(0)), IDProfIdent, Nome, BI, NIF, Email, FKUtilizadorAlunos)
    End Sub

    Private Sub InsereProfessorUtilizador(ByVal connectionStringFinal As String, ByVal connectionStringUtilFinal As String, ByVal connectionStringIdentFinal As String, _
                                          ByVal IDProfessorProf As Integer, ByVal IDProfIdent As Integer, ByVal NomeProfessor As String, ByVal BI As String, ByVal CF As String, ByVal E_Mail As String, ByVal FKUtilizadorAlunos As Integer)
        Dim strSql As String = ""
        Dim IDUtilizadorIdent As Integer
        Dim dt As DataTable
        Dim LoginIdent As String = ""
        Dim PasswordIdent As String = ""
        ' This fallback address is used when the teacher has no e-mail, so the RM_Utilizador
        ' insert always gets an Email value.
        Dim EmailIdent As String = "no.email@nowhere.com"
        Dim IDUtil As Integer

        If Not Trim(E_Mail) = "" Then
            EmailIdent = E_Mail
        End If

        'Verifica se o professor esta ligado a algum Utilizador
        dt = SQL.Q(connectionStringUtilFinal, "SELECT Login, Password, Email FROM Utilizador WHERE (PK_Utilizador = " & FKUtilizadorAlunos & ") GROUP BY  Login, Password, Email")

        ' Credentials come from the linked user in the users database when a row is found. A
        ' FKUtilizadorAlunos of 0 finds a row only if some user has key 0.
        If Not dt.Rows.Count = 0 Then
            'existe UTilizador Associado
            If Not dt.Rows(0)(0) Is DBNull.Value Then LoginIdent = CType(dt.Rows(0)(0), String)
            If Not dt.Rows(0)(1) Is DBNull.Value Then PasswordIdent = CType(dt.Rows(0)(1), String)
        End If

        ' A blank login falls back to the identity-card number, and a blank password to the tax
        ' number. For example, a teacher with no linked user logs in with BI and NIF.
        If Trim(LoginIdent) = "" Then
            'B.I.
            LoginIdent = BI
        End If

        If Trim(PasswordIdent) = "" Then
            'Cartao de Contribuinte
            PasswordIdent = CF
        End If

        'Verifica se ja existe no Recorrente

        IDUtil = DaIDUtilizadorProfissional(IDProfessorProf, connectionStringFinal)

        ' The account is created only if no RM_Utilizador row already points at this professor, so
        ' repeated runs do not duplicate it.
        If IDUtil = 0 Then
            'Insere o Professor
            strSql = "INSERT INTO RM_Utilizador (FK_Professor, NomeUtilizador, Login, Password, Email, Escola) VALUES (" & IDProfessorProf & ", '" & EscapaSql(NomeProfessor) & "', '" & EscapaSql(LoginIdent) & "', '" & EscapaSql(PasswordIdent) & "', '" & EscapaSql(EmailIdent) & "', 1)"

            UtilService.ExecuteSQL(connectionStringFinal, strSql)

            ' The new user key is read back by professor key, and the profile link is added only
            ' when that lookup finds it.
            IDUtilizadorIdent = DaIDUtilizadorProfissional(IDProfessorProf, connectionStringFinal)
            If Not IDUtilizadorIdent = 0 Then
                strSql = "INSERT INTO  RM_UtilizadorEmPerfil (FK_Utilizador, FK_Perfil) VALUES (" & IDUtilizadorIdent & ", 2)"
                SQL.X(connectionStringFinal, strSql)
            End If
        End If
    End Sub

    Private Function DaIDUtilizadorProfissional(ByVal IDProfessorProf As Integer, ByVal connectionStringFinal As String) As Integer
        Dim sqlDocente = "SELECT PK_Utilizador FROM RM_Utilizador WHERE (FK_Professor = " & IDProfessorProf & ") GROUP BY PK_Utilizador"

        Dim dt As DataTable = SQL.Q(connectionStringFinal, sqlDocente)

        ' Returns the first matching key, or 0 when there is none; callers treat 0 as no account.
        Return If(dt.Rows.Count = 0, 0, dt.Rows(0).Try("PK_Utilizador", 0))

    End Function

    ''' <summary>
    ''' Each row's login is checked against rm_utilizador in the Recorrente database. Only logins
    ''' not found there are created, all linked to the profile designated Serviços Administrativos.
    ''' </summary>
    Private Sub ImportaNaoDocentes(ByVal cnnUtilizadores As String)
        'Importa os nao Docentes
        Dim dtUtilizadoresNaoDocentes As DataTable = SQL.Q(cnnUtilizadores, "")

        'Obter o id do perfil de servicos admin
        Dim perfilSA As New Perfil(Perfil.Columns.Designacao, "Serviços Administrativos")

        For Each row As DataRow In dtUtilizadoresNaoDocentes.Rows
            Dim log As String = row.Try(Of String)("login", "")
            Dim pw As String = row.Try(Of String)("Password", "")
            Dim email As String = row.Try(Of String)("Email", "")

            Dim existeLogin As Boolean = verificaSeLogInExiste(log)
            If existeLogin Then
                'não faz nada
            Else
                'cria utilizador
                CriaUtilizador(log, pw, email, perfilSA.Pk_Perfil)
            End If
        Next
    End Sub

    Private Function verificaSeLogInExiste(ByVal login As String) As Boolean
        ' An exact login match on any row means the login exists.
        Dim dt As DataTable = SQL.Q(ConnString.SubsonicProviderHelpers.Recorrente, "select * from rm_utilizador where login = '" & EscapaSql(login) & "'")
        Return dt.Rows.Count > 0
    End Function

    Private Sub CriaUtilizador(ByVal login As String, ByVal pw As String, ByVal email As String, ByVal idPerfil As Integer)
        'Cria utilizador
        Dim newUtil As New Utilizador()
        newUtil.Login = login
        newUtil.Password = pw
        newUtil.Email = email
        newUtil.Save()

        'Associa perfil e utilizador
        Dim utilPerfil As New UtilizadorEmPerfil()
        utilPerfil.Fk_Perfil = idPerfil
        ' The user is saved before the link because the link takes Pk_Utilizador from the saved
        ' object.
        utilPerfil.Fk_Utilizador = newUtil.Pk_Utilizador
        utilPerfil.Save()
    End Sub
End Class
End Namespace
