' Connection strings and database names of the data layer's databases, read from the caller's
' <connectionStrings> by their provider names ("" when the entry is missing, as SQL.GetConnectionString).
Imports System.Configuration
Imports System.Data.Common

Namespace Global.InovarRecorrenteDAL.SubSonicHelper

    Public Class ConnString

        ''' <summary>The recurrent-teaching database's connection string.</summary>
        Public Shared ReadOnly Property Recorrente As String
            Get
                Return SubsonicProviderHelpers.Recorrente
            End Get
        End Property

        ''' <summary>Each database's connection string, by the provider name the data layer uses for it.</summary>
        Public Class SubsonicProviderHelpers
            Public Shared ReadOnly Property Recorrente As String
                Get
                    Return Read("SubSonicProviderInovarRecorrente")
                End Get
            End Property
            Public Shared ReadOnly Property Ident As String
                Get
                    Return Read("SubSonicProviderIdentificacao")
                End Get
            End Property
            Public Shared ReadOnly Property Misi As String
                Get
                    Return Read("SubSonicProviderMISI")
                End Get
            End Property
            Public Shared ReadOnly Property Basico As String
                Get
                    Return Read("SubSonicProviderBasico")
                End Get
            End Property
        End Class

        Friend Shared Function Read(providerName As String) As String
            Dim entry As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(providerName)
            If entry Is Nothing OrElse entry.ConnectionString Is Nothing Then Return ""
            Return entry.ConnectionString
        End Function

    End Class

    ''' <summary>Database names (the Database / Initial Catalog of the connection strings), for SQL that names
    ''' another database's tables as [database].[dbo].Table.</summary>
    Public Class DataBaseName

        Public Shared ReadOnly Property Ident As String
            Get
                Return DatabaseOf(ConnString.SubsonicProviderHelpers.Ident)
            End Get
        End Property

        Public Class SubsonicProviderHelpers
            Public Shared ReadOnly Property Ident As String
                Get
                    Return DataBaseName.Ident
                End Get
            End Property
        End Class

        Private Shared Function DatabaseOf(connectionString As String) As String
            If connectionString = "" Then Return ""
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            For Each key As String In {"Database", "Initial Catalog"}
                Dim value As Object = Nothing
                If builder.TryGetValue(key, value) AndAlso value IsNot Nothing Then Return value.ToString()
            Next
            Return ""
        End Function

    End Class

End Namespace
