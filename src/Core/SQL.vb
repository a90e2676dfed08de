Imports System.Configuration
Imports System.Data.Common
Imports InovarMais.Core.Shared

Namespace Global.InovarMais.Core

    ''' <summary>
    ''' Runs SQL text on one of the installation's databases, named by a <see cref="BdItem"/>, or on a
    ''' connection string. Every connection is opened by SQL Server's stand-in (SqlServerStandIn.Db).
    ''' A BdItem finds its connection string in the caller's &lt;connectionStrings&gt;, under the provider
    ''' name that <see cref="ProviderName"/> gives, unless <see cref="SetConnectionString"/> set one.
    ''' </summary>
    Public NotInheritable Class SQL

        Private Shared ReadOnly setStrings As New Dictionary(Of BdItem, String)

        Private Sub New()
        End Sub

        ''' <summary>Runs the SQL and gives its first result set; an empty table when it returns none (UPDATE ...). Throws on SQL errors.</summary>
        Public Shared Function Q(db As BdItem, commandText As String) As DataTable
            Return Q(RequiredConnectionString(db), commandText)
        End Function

        ''' <summary>Runs the SQL on the given connection string (or &lt;connectionStrings&gt; name); see Q(BdItem, String).</summary>
        Public Shared Function Q(connectionString As String, commandText As String) As DataTable
            ' Blank SQL has nothing to run: it gives an empty table, so callers' loops over its rows do nothing.
            If String.IsNullOrWhiteSpace(commandText) Then Return New DataTable()
            Return Global.SqlServerStandIn.Db.Fill(Resolve(connectionString), commandText)
        End Function

        ''' <summary>Executes statements that return no rows (a batch may be ';'-joined); gives the rows affected.</summary>
        Public Shared Function X(db As BdItem, commandText As String) As Integer
            Return X(RequiredConnectionString(db), commandText)
        End Function

        Public Shared Function X(connectionString As String, commandText As String) As Integer
            If String.IsNullOrWhiteSpace(commandText) Then Return 0
            Return Global.SqlServerStandIn.Db.Execute(Resolve(connectionString), commandText)
        End Function

        ''' <summary>The connection string of that database, or "" when none is configured.</summary>
        Public Shared Function GetConnectionString(db As BdItem) As String
            SyncLock setStrings
                Dim value As String = Nothing
                If setStrings.TryGetValue(db, value) Then Return value
            End SyncLock
            Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(ProviderName(db))
            If settings Is Nothing OrElse settings.ConnectionString Is Nothing Then Return ""
            Return settings.ConnectionString
        End Function

        ''' <summary>Makes that database use this connection string from now on (Nothing or "" goes back to the configured one).</summary>
        Public Shared Sub SetConnectionString(db As BdItem, connectionString As String)
            SyncLock setStrings
                If String.IsNullOrEmpty(connectionString) Then
                    setStrings.Remove(db)
                Else
                    setStrings(db) = connectionString
                End If
            End SyncLock
        End Sub

        ''' <summary>The database name (the Database= / Initial Catalog= part) of that database's connection string; "" when unknown.</summary>
        Public Shared Function GetBdName(db As BdItem) As String
            Dim connectionString As String = GetConnectionString(db)
            If connectionString = "" Then Return ""
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = connectionString
            For Each key As String In {"Database", "Initial Catalog"}
                Dim value As Object = Nothing
                If builder.TryGetValue(key, value) AndAlso value IsNot Nothing Then Return value.ToString()
            Next
            Return ""
        End Function

        ''' <summary>
        ''' The &lt;connectionStrings&gt; name (the SubSonic provider name) of each database:
        ''' the recurrent-teaching database, the identity database (students' identity, users, and the
        ''' identification reference tables that ENES exports read through Sqldw/SMid), and MISI.
        ''' </summary>
        Private Shared Function ProviderName(db As BdItem) As String
            Select Case db
                Case BdItem.DBRecorrente, BdItem.Recorrente, BdItem.GALMELIO_MAIS, BdItem.GALMELIO_RECORRENTE
                    Return "SubSonicProviderInovarRecorrente"
                Case BdItem.Ident, BdItem.DBIdentidade, BdItem.SMid, BdItem.Sqldw
                    Return "SubSonicProviderIdentificacao"
                Case BdItem.MISI, BdItem.DBMisi
                    Return "SubSonicProviderMISI"
                Case Else
                    Throw New ArgumentOutOfRangeException(NameOf(db), db, "Unknown database item.")
            End Select
        End Function

        Private Shared Function RequiredConnectionString(db As BdItem) As String
            Dim connectionString As String = GetConnectionString(db)
            If connectionString = "" Then
                Throw New InvalidOperationException(String.Format(
                    "No connection string for database {0}: add a <connectionStrings> entry named ""{1}"" or call SQL.SetConnectionString.",
                    db, ProviderName(db)))
            End If
            Return connectionString
        End Function

        Private Shared Function Resolve(connectionString As String) As String
            If String.IsNullOrWhiteSpace(connectionString) Then
                Throw New ArgumentException("No connection string was given.", NameOf(connectionString))
            End If
            Return Global.SqlServerStandIn.Db.ConnectionString(connectionString)
        End Function

    End Class

End Namespace
