' Stand-in for the sign-in service's role provider (ASP.NET Roles, enabled in the caller's .config
' with this as the default <roleManager> provider). A plain System.Web.Security.RoleProvider that keeps
' the roles in the users' database (appSetting ConexaoUtilizadores): role names in Perfil, a user's
' roles in UtilizadorNoPerfil (FK_Utilizador -> Utilizador.PK_Utilizador, FK_Perfil -> Perfil.PK_Perfil).
' Only what the code calls: AddUsersToRoles (behind Roles.AddUserToRole), GetRolesForUser,
' GetUsersInRole. A role is created on its first use ("Pessoal Docente" needs no setup row); adding a
' user to a role it already has changes nothing; an unknown role has no users. Every other member
' throws NotSupportedException.
Imports System.Configuration.Provider
Imports System.Web.Security

Namespace Global.MembershipStandIn

    Public Class UtilizadoresRoleProvider
        Inherits RoleProvider

        Private _applicationName As String = "/"

        Public Overrides Property ApplicationName As String
            Get
                Return _applicationName
            End Get
            Set(value As String)
                _applicationName = value
            End Set
        End Property

        Public Overrides Sub AddUsersToRoles(usernames() As String, roleNames() As String)
            If usernames Is Nothing Then Throw New ArgumentNullException(NameOf(usernames))
            If roleNames Is Nothing Then Throw New ArgumentNullException(NameOf(roleNames))
            Dim ids As New List(Of Integer)
            For Each u In usernames
                Dim id = UserId(u)
                If id = 0 Then Throw New ProviderException("The user '" & u & "' was not found.")
                ids.Add(id)
            Next
            For Each roleName In roleNames
                If String.IsNullOrWhiteSpace(roleName) Then Throw New ArgumentException("A role name is empty.", NameOf(roleNames))
                Dim roleKey = RoleId(roleName)
                If roleKey = 0 Then
                    Execute("INSERT INTO Perfil (Nome) VALUES (@Nome)", P("@Nome", roleName))
                    roleKey = RoleId(roleName)
                End If
                For Each id In ids
                    Dim has = Fill("SELECT PK_UtilizadorNoPerfil FROM UtilizadorNoPerfil WHERE FK_Utilizador = @Id AND FK_Perfil = @Perfil",
                                   P("@Id", id), P("@Perfil", roleKey))
                    If has.Rows.Count = 0 Then
                        Execute("INSERT INTO UtilizadorNoPerfil (FK_Utilizador, FK_Perfil) VALUES (@Id, @Perfil)", P("@Id", id), P("@Perfil", roleKey))
                    End If
                Next
            Next
        End Sub

        ''' <summary>The user's role names in alphabetical order; none for an unknown login.</summary>
        Public Overrides Function GetRolesForUser(username As String) As String()
            If username Is Nothing Then Throw New ArgumentNullException(NameOf(username))
            Dim dt = Fill("SELECT Perfil.Nome FROM Perfil" &
                          " INNER JOIN UtilizadorNoPerfil ON Perfil.PK_Perfil = UtilizadorNoPerfil.FK_Perfil" &
                          " INNER JOIN Utilizador ON Utilizador.PK_Utilizador = UtilizadorNoPerfil.FK_Utilizador" &
                          " WHERE Utilizador.Login = @Login ORDER BY Perfil.Nome", P("@Login", username))
            Return Column(Of String)(dt, "Nome")
        End Function

        ''' <summary>The logins in the role, in alphabetical order; none for an unknown role.</summary>
        Public Overrides Function GetUsersInRole(roleName As String) As String()
            If roleName Is Nothing Then Throw New ArgumentNullException(NameOf(roleName))
            Dim dt = Fill("SELECT Utilizador.Login FROM Utilizador" &
                          " INNER JOIN UtilizadorNoPerfil ON Utilizador.PK_Utilizador = UtilizadorNoPerfil.FK_Utilizador" &
                          " INNER JOIN Perfil ON Perfil.PK_Perfil = UtilizadorNoPerfil.FK_Perfil" &
                          " WHERE Perfil.Nome = @Nome ORDER BY Utilizador.Login", P("@Nome", roleName))
            Return Column(Of String)(dt, "Login")
        End Function

        ' ---- not used by the code ----

        Public Overrides Function IsUserInRole(username As String, roleName As String) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub RemoveUsersFromRoles(usernames() As String, roleNames() As String)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub CreateRole(roleName As String)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Function DeleteRole(roleName As String, throwOnPopulatedRole As Boolean) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function RoleExists(roleName As String) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetAllRoles() As String()
            Throw New NotSupportedException()
        End Function

        Public Overrides Function FindUsersInRole(roleName As String, usernameToMatch As String) As String()
            Throw New NotSupportedException()
        End Function
    End Class

End Namespace
