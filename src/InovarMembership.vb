Imports System.Web.Security
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data

''' <summary>
''' Static wrapper that sends every membership call through one named provider instead of the
''' default one.
''' </summary>
Public Class InovarMembership

    Public Const PROVIDER_NAME = "InovarTruncaturaMembershipProvider"
    ''' <summary>
    ''' Looked up once among the configured providers when the class is first used, and shared by
    ''' every method below.
    ''' </summary>
    Private Shared I9Provider As MembershipProvider = Membership.Providers(PROVIDER_NAME)

    Public Shared Function GetUser(login As String) As MembershipUser
        Return I9Provider.GetUser(login, False)
    End Function

    Public Shared Function GetUser(userId As Integer) As MembershipUser
        Return I9Provider.GetUser(userId, False)
    End Function

    Public Shared Function CreateUser(login As String, password As String, email As String) As MembershipUser
        ' Passes an empty question and answer, an approved account and no key, so the provider
        ' assigns the key. The status written back is discarded, so callers see a failure only as
        ' a Nothing result.
        Return I9Provider.CreateUser(login, password, If(email Is Nothing, "", email), "", "", True, Nothing, MembershipCreateStatus.Success)
    End Function

    Public Shared Sub UpdateUser(user As MembershipUser)
        I9Provider.UpdateUser(user)
    End Sub

    Public Shared Function GetAllUsers() As MembershipUserCollection
        ' Returns one page of at most 10000 users and does not keep the total-count output.
        Return I9Provider.GetAllUsers(0, 10000, Nothing)
    End Function

    Public Shared Function GetAllUsersInRole(role As String) As System.Collections.Generic.IEnumerable(Of MembershipUser)
        ' Role names come from the default role provider. Select is lazy, so each enumeration
        ' looks up every user again.
        Return Roles.GetUsersInRole(role).Select(Function(x) I9Provider.GetUser(x, False))
    End Function

    ''' <summary>
    ''' Does nothing for an unknown id. Related data is kept, because deleteAllRelatedData is False.
    ''' </summary>
    Public Shared Sub DeleteUser(pkUtilizador As Integer)
        Dim user = InovarMembership.GetUser(pkUtilizador)
        If user IsNot Nothing Then
            I9Provider.DeleteUser(user.UserName, False)
        End If
    End Sub

    Public Shared Function GetUserName(pkUtilizador As Integer) As String
        Dim dsn = System.Configuration.ConfigurationManager.AppSettings("ConexaoUtilizadores")
        ' Returns the stored display name, or an empty string when the user has no row.
        Dim dt = SQL.Q(dsn, "select Nome from NomesUtilizadores where fk_utilizador = " & pkUtilizador)
        Return dt.FirstCell(Of String)("")
    End Function
End Class
