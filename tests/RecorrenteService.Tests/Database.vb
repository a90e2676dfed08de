Imports System.IO
Imports MySqlConnector

''' <summary>
''' Creates a fresh copy of the databases from db/ on the MariaDB that .ci/run (or the README's start step) runs
''' at 127.0.0.1, then gives the tests short helpers to set up rows and read them back.
''' </summary>
Public Class Database
    Public Shared ReadOnly Servidor As String = Configuration.ConfigurationManager.AppSettings("SqlServerStandIn.MariaDB") & ";AllowUserVariables=true"

    Public Sub New()
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("pt-PT")
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.DefaultThreadCurrentCulture
        ' Mono's System.Web (Membership, Roles), in the runner's domain that has no entry assembly, reads its settings
        ' (and from then on every ConfigurationManager setting) from System.Web.dll.config in the base folder.
        File.Copy(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "System.Web.dll.config"), True)
        Dim pasta = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(pasta, "db"))
            pasta = Path.GetDirectoryName(pasta)
        Loop
        Using conn As New MySqlConnection(Servidor)
            conn.Open()
            Run(conn, "DROP DATABASE IF EXISTS dbo; DROP DATABASE IF EXISTS basico; DROP DATABASE IF EXISTS UtilizadoresMaisPermissoes; CREATE DATABASE dbo; CREATE DATABASE basico; CREATE DATABASE UtilizadoresMaisPermissoes; USE dbo;")
            For Each ficheiro In Directory.GetFiles(Path.Combine(pasta, "db"), "*.sql").OrderBy(Function(f) f)
                Run(conn, File.ReadAllText(ficheiro))
                Run(conn, "USE dbo;")
            Next
            ' Auto-numbered rows start above the ids that the tests write explicitly.
            Dim tabelas As New List(Of String)
            Using cmd As New MySqlCommand("SELECT CONCAT(table_schema, '.', table_name) FROM information_schema.tables WHERE table_schema IN ('dbo', 'basico') AND auto_increment IS NOT NULL", conn), r = cmd.ExecuteReader()
                While r.Read()
                    tabelas.Add(r.GetString(0))
                End While
            End Using
            For Each t In tabelas
                Run(conn, "ALTER TABLE " & t & " AUTO_INCREMENT = 1000000")
            Next
        End Using
    End Sub

    Private Shared Sub Run(conn As MySqlConnection, sql As String)
        Using cmd As New MySqlCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>A command on the dbo database, its connection open; values are passed as @p0, @p1 ...</summary>
    Private Shared Function Comando(sql As String, valores() As Object) As MySqlCommand
        Dim conn As New MySqlConnection(Servidor & ";Database=dbo")
        conn.Open()
        Dim cmd As New MySqlCommand(sql, conn)
        For i = 0 To valores.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, valores(i))
        Next
        Return cmd
    End Function

    ''' <summary>Runs SQL on the dbo database and returns the last auto-numbered id.</summary>
    Public Shared Function Exec(sql As String, ParamArray valores() As Object) As Long
        Using cmd = Comando(sql, valores), conn = cmd.Connection
            cmd.ExecuteNonQuery()
            Return cmd.LastInsertedId
        End Using
    End Function

    Public Shared Function Query(sql As String, ParamArray valores() As Object) As DataTable
        Using cmd = Comando(sql, valores), conn = cmd.Connection
            Dim dt As New DataTable()
            dt.Load(cmd.ExecuteReader())
            Return dt
        End Using
    End Function
End Class

<CollectionDefinition("db")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of Database)
End Class
