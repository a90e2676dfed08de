' Part of the stand-in for the sign-in service (ASP.NET Membership and Roles, provider
' "InovarTruncaturaMembershipProvider"): access to the users' database, the one that the appSetting
' ConexaoUtilizadores names, through the SQL Server stand-in (stubs/SqlServer).
Imports System.Configuration
Imports System.Configuration.Provider
Imports SqlServerStandIn

Namespace Global.MembershipStandIn

    Friend Module UsersDb

        Public Const AppSettingName As String = "ConexaoUtilizadores"

        Private Function Conexao() As String
            Dim cs = ConfigurationManager.AppSettings(AppSettingName)
            If String.IsNullOrEmpty(cs) Then Throw New ProviderException("The appSetting " & AppSettingName & " (the users' database) is missing.")
            Return Db.ConnectionString(cs)
        End Function

        Public Function P(name As String, value As Object) As KeyValuePair(Of String, Object)
            Return New KeyValuePair(Of String, Object)(name, If(value, DBNull.Value))
        End Function

        Public Function Fill(sql As String, ParamArray parameters() As KeyValuePair(Of String, Object)) As DataTable
            Return Db.Fill(Conexao(), sql, parameters)
        End Function

        Public Function Execute(sql As String, ParamArray parameters() As KeyValuePair(Of String, Object)) As Integer
            Return Db.Execute(Conexao(), sql, parameters)
        End Function

        ''' <summary>PK_Utilizador of a login; 0 when there is none.</summary>
        Public Function UserId(login As String) As Integer
            Dim dt = Fill("SELECT PK_Utilizador FROM Utilizador WHERE Login = @Login", P("@Login", login))
            Return If(dt.Rows.Count = 0, 0, CInt(dt.Rows(0)(0)))
        End Function

        ''' <summary>PK_Perfil of a role name; 0 when there is none.</summary>
        Public Function RoleId(roleName As String) As Integer
            Dim dt = Fill("SELECT PK_Perfil FROM Perfil WHERE Nome = @Nome", P("@Nome", roleName))
            Return If(dt.Rows.Count = 0, 0, CInt(dt.Rows(0)(0)))
        End Function

        Public Function Column(Of T)(dt As DataTable, name As String) As T()
            Return dt.Rows.Cast(Of DataRow)().Select(Function(r) CType(r(name), T)).ToArray()
        End Function

    End Module

End Namespace
