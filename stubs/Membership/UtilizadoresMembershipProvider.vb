' Stand-in for the sign-in service's membership provider, configured in the caller's .config under
' the name the code uses, "InovarTruncaturaMembershipProvider" (see InovarMembership.PROVIDER_NAME),
' as the default provider of <membership>. A plain System.Web.Security.MembershipProvider that keeps
' the users in the users' database (appSetting ConexaoUtilizadores), table Utilizador
' (PK_Utilizador = ProviderUserKey, an Integer; Login; Password as given; Email; CreatedOn), so the
' code's own SQL over Utilizador, UtilizadorNoPerfil and NomesUtilizadores sees the same users.
' Only what the code calls: GetUser by login and by key, CreateUser, UpdateUser (the e-mail),
' GetAllUsers, DeleteUser. Every other member throws NotSupportedException.
' Under Mono, where the process has no entry assembly (a test runner's domain), System.Web reads its
' sections (and then every ConfigurationManager setting) from System.Web.dll.config in the base folder
' instead of the domain's .config: such a caller puts a copy of its .config there (the tests' fixture does).
Imports System.Configuration.Provider
Imports System.Web.Security

Namespace Global.MembershipStandIn

    Public Class UtilizadoresMembershipProvider
        Inherits MembershipProvider

        Private _applicationName As String = "/"

        Public Overrides Property ApplicationName As String
            Get
                Return _applicationName
            End Get
            Set(value As String)
                _applicationName = value
            End Set
        End Property

        Private Const Campos As String = "SELECT PK_Utilizador, Login, Email, CreatedOn FROM Utilizador"

        Private Function ToUser(r As DataRow) As MembershipUser
            Dim created = If(r.IsNull("CreatedOn"), DateTime.MinValue, CDate(r("CreatedOn")))
            Dim email = If(r.IsNull("Email"), Nothing, CStr(r("Email")))
            Return New MembershipUser(Name, CStr(r("Login")), CInt(r("PK_Utilizador")), email, Nothing, Nothing,
                                      True, False, created, DateTime.MinValue, DateTime.MinValue, created, DateTime.MinValue)
        End Function

        Public Overrides Function GetUser(username As String, userIsOnline As Boolean) As MembershipUser
            If username Is Nothing Then Throw New ArgumentNullException(NameOf(username))
            Dim dt = Fill(Campos & " WHERE Login = @Login", P("@Login", username))
            Return If(dt.Rows.Count = 0, Nothing, ToUser(dt.Rows(0)))
        End Function

        Public Overrides Function GetUser(providerUserKey As Object, userIsOnline As Boolean) As MembershipUser
            If providerUserKey Is Nothing Then Throw New ArgumentNullException(NameOf(providerUserKey))
            Dim id As Integer
            Try
                id = Convert.ToInt32(providerUserKey)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Throw New ArgumentException("The provider user key must be an integer.", NameOf(providerUserKey), ex)
            End Try
            Dim dt = Fill(Campos & " WHERE PK_Utilizador = @Id", P("@Id", id))
            Return If(dt.Rows.Count = 0, Nothing, ToUser(dt.Rows(0)))
        End Function

        ''' <summary>
        ''' Adds a row to Utilizador; its PK_Utilizador is the new user's ProviderUserKey. An existing login
        ''' gives status DuplicateUserName and Nothing, as the real provider does.
        ''' </summary>
        Public Overrides Function CreateUser(username As String, password As String, email As String, passwordQuestion As String, passwordAnswer As String,
                                             isApproved As Boolean, providerUserKey As Object, ByRef status As MembershipCreateStatus) As MembershipUser
            If String.IsNullOrWhiteSpace(username) Then
                status = MembershipCreateStatus.InvalidUserName
                Return Nothing
            End If
            If String.IsNullOrEmpty(password) Then
                status = MembershipCreateStatus.InvalidPassword
                Return Nothing
            End If
            If providerUserKey IsNot Nothing Then
                status = MembershipCreateStatus.InvalidProviderUserKey
                Return Nothing
            End If
            username = username.Trim()
            If UserId(username) <> 0 Then
                status = MembershipCreateStatus.DuplicateUserName
                Return Nothing
            End If
            Execute("INSERT INTO Utilizador (Login, Password, Email, CreatedOn) VALUES (@Login, @Password, @Email, @CreatedOn)",
                    P("@Login", username), P("@Password", password), P("@Email", email), P("@CreatedOn", DateTime.Now))
            status = MembershipCreateStatus.Success
            Return GetUser(username, False)
        End Function

        ''' <summary>Stores the user's e-mail (the only field of MembershipUser that Utilizador keeps).</summary>
        Public Overrides Sub UpdateUser(user As MembershipUser)
            If user Is Nothing Then Throw New ArgumentNullException(NameOf(user))
            Dim id = If(user.ProviderUserKey Is Nothing, UserId(user.UserName), Convert.ToInt32(user.ProviderUserKey))
            Dim n = Execute("UPDATE Utilizador SET Email = @Email WHERE PK_Utilizador = @Id", P("@Email", user.Email), P("@Id", id))
            If n = 0 AndAlso UserId(user.UserName) = 0 Then Throw New ProviderException("The user '" & user.UserName & "' was not found.")
        End Sub

        ''' <summary>The users ordered by login, one page of them; totalRecords is the count of all.</summary>
        Public Overrides Function GetAllUsers(pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
            If pageIndex < 0 Then Throw New ArgumentException("pageIndex must not be negative.", NameOf(pageIndex))
            If pageSize < 1 Then Throw New ArgumentException("pageSize must be positive.", NameOf(pageSize))
            Dim dt = Fill(Campos & " ORDER BY Login")
            totalRecords = dt.Rows.Count
            Dim res As New MembershipUserCollection()
            For Each r As DataRow In dt.Rows.Cast(Of DataRow)().Skip(CInt(Math.Min(CLng(pageIndex) * pageSize, Integer.MaxValue))).Take(pageSize)
                res.Add(ToUser(r))
            Next
            Return res
        End Function

        ''' <summary>
        ''' Deletes the user's Utilizador row and its roles (UtilizadorNoPerfil); with deleteAllRelatedData
        ''' also its name (NomesUtilizadores). False when the login does not exist.
        ''' </summary>
        Public Overrides Function DeleteUser(username As String, deleteAllRelatedData As Boolean) As Boolean
            If username Is Nothing Then Throw New ArgumentNullException(NameOf(username))
            Dim id = UserId(username)
            If id = 0 Then Return False
            Execute("DELETE FROM UtilizadorNoPerfil WHERE FK_Utilizador = @Id", P("@Id", id))
            If deleteAllRelatedData Then Execute("DELETE FROM NomesUtilizadores WHERE FK_Utilizador = @Id", P("@Id", id))
            Return Execute("DELETE FROM Utilizador WHERE PK_Utilizador = @Id", P("@Id", id)) > 0
        End Function

        ' ---- not used by the code ----

        Public Overrides Function ValidateUser(username As String, password As String) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function ChangePassword(username As String, oldPassword As String, newPassword As String) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function ChangePasswordQuestionAndAnswer(username As String, password As String, newPasswordQuestion As String, newPasswordAnswer As String) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetPassword(username As String, answer As String) As String
            Throw New NotSupportedException()
        End Function

        Public Overrides Function ResetPassword(username As String, answer As String) As String
            Throw New NotSupportedException()
        End Function

        Public Overrides Function UnlockUser(userName As String) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetUserNameByEmail(email As String) As String
            Throw New NotSupportedException()
        End Function

        Public Overrides Function FindUsersByName(usernameToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
            Throw New NotSupportedException()
        End Function

        Public Overrides Function FindUsersByEmail(emailToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetNumberOfUsersOnline() As Integer
            Throw New NotSupportedException()
        End Function

        Public Overrides ReadOnly Property EnablePasswordRetrieval As Boolean
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property EnablePasswordReset As Boolean
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property RequiresQuestionAndAnswer As Boolean
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property MaxInvalidPasswordAttempts As Integer
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property PasswordAttemptWindow As Integer
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property RequiresUniqueEmail As Boolean
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property PasswordFormat As MembershipPasswordFormat
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property MinRequiredPasswordLength As Integer
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property MinRequiredNonAlphanumericCharacters As Integer
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides ReadOnly Property PasswordStrengthRegularExpression As String
            Get
                Throw New NotSupportedException()
            End Get
        End Property
    End Class

End Namespace
