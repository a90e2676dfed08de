' Stand-in for Microsoft SQL Server's client side (System.Data.SqlClient): opens MariaDB connections through
' MySqlConnector and rewrites the T-SQL forms that the project's SQL uses into MariaDB's own.
Imports System.Configuration
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace Global.SqlServerStandIn

    Public Module Db

        ''' <summary>A &lt;connectionStrings&gt; name (or, failing that, an &lt;appSettings&gt; key) -> its string; else the text itself.</summary>
        Public Function ConnectionString(nameOrConnectionString As String) As String
            If String.IsNullOrWhiteSpace(nameOrConnectionString) Then Throw New ArgumentException("No connection string or name given.")
            Dim name = nameOrConnectionString.Trim()
            If Not name.Contains("=") Then
                Dim entry = ConfigurationManager.ConnectionStrings(name)
                If entry IsNot Nothing Then Return entry.ConnectionString
                Dim setting = ConfigurationManager.AppSettings(name)
                If Not String.IsNullOrEmpty(setting) Then Return setting
                Throw New ArgumentException("No connection string named '" & name & "' in the configuration.")
            End If
            Return nameOrConnectionString
        End Function

        ''' <summary>Opens a MySqlConnection; the session runs in MSSQL sql-mode, with backslashes taken literally as in T-SQL.</summary>
        Public Function Open(connectionString As String) As DbConnection
            Dim conn As New MySqlConnection(WithOptions(Db.ConnectionString(connectionString)))
            conn.Open()
            Try
                Using cmd = conn.CreateCommand()
                    cmd.CommandText = "SET SESSION sql_mode = CONCAT_WS(',', NULLIF(@@sql_mode, ''), 'MSSQL', 'NO_BACKSLASH_ESCAPES')"
                    cmd.ExecuteNonQuery()
                End Using
            Catch
                conn.Dispose()
                Throw
            End Try
            Return conn
        End Function

        ''' <summary>Zero dates convert (to DateTime.MinValue), TINYINT(1) reads as Boolean, @name is a parameter or a user variable.
        ''' Where the appSetting SqlServerStandIn.MariaDB says where MariaDB listens, the caller's string is SQL Server's
        ''' (Data Source=host,port; Database=...; User ID=...): only its database is taken, the rest from that setting.</summary>
        Private Function WithOptions(connectionString As String) As String
            Dim mariaDb = ConfigurationManager.AppSettings("SqlServerStandIn.MariaDB")
            If Not String.IsNullOrEmpty(mariaDb) Then
                Dim given As New DbConnectionStringBuilder() With {.ConnectionString = connectionString}
                Dim server As New MySqlConnectionStringBuilder(mariaDb)
                Dim database As Object = Nothing
                If given.TryGetValue("Database", database) OrElse given.TryGetValue("Initial Catalog", database) Then server.Database = CStr(database)
                connectionString = server.ConnectionString
            End If
            Dim b As New MySqlConnectionStringBuilder(connectionString)
            b.AllowUserVariables = True
            b.ConvertZeroDateTime = True
            b.TreatTinyAsBoolean = True
            If Not Regex.IsMatch(connectionString, "ssl\s*-?\s*mode\s*=", RegexOptions.IgnoreCase) Then b.SslMode = MySqlSslMode.None
            Return b.ConnectionString
        End Function

        ''' <summary>A command on an open connection, its text run through Rewrite.</summary>
        Public Function CreateCommand(conn As DbConnection, sql As String) As DbCommand
            Dim cmd = conn.CreateCommand()
            cmd.CommandText = Rewrite(sql)
            Return cmd
        End Function

        ''' <summary>Adds "@name" = value parameters (Nothing -> NULL, enums -> their number).</summary>
        Public Sub AddParameters(cmd As DbCommand, parameters As IEnumerable(Of KeyValuePair(Of String, Object)))
            If parameters Is Nothing Then Return
            For Each p In parameters
                Dim prm = cmd.CreateParameter()
                prm.ParameterName = If(p.Key.StartsWith("@"), p.Key, "@" & p.Key)
                Dim v = p.Value
                If v Is Nothing Then
                    v = DBNull.Value
                ElseIf TypeOf v Is [Enum] Then
                    v = Convert.ToInt64(v)
                End If
                prm.Value = v
                cmd.Parameters.Add(prm)
            Next
            ' Bytes go as a prepared statement's binary value: MySqlConnector inlines them with backslash escapes,
            ' which the session's NO_BACKSLASH_ESCAPES would store as written (ImagensService.GravaFotoAluno).
            If parameters.Any(Function(p) TypeOf p.Value Is Byte()) Then cmd.Prepare()
        End Sub

        ''' <summary>First result set as a DataTable (empty table when there is none); throws on an SQL error.</summary>
        Public Function Fill(connectionString As String, sql As String, ParamArray parameters() As KeyValuePair(Of String, Object)) As DataTable
            Using conn = Open(connectionString)
                Using cmd = CreateCommand(conn, sql)
                    AddParameters(cmd, parameters)
                    Using r = cmd.ExecuteReader()
                        Return ReadTable(r)
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>Runs a statement; the number of rows it matched.</summary>
        Public Function Execute(connectionString As String, sql As String, ParamArray parameters() As KeyValuePair(Of String, Object)) As Integer
            Using conn = Open(connectionString)
                Using cmd = CreateCommand(conn, sql)
                    AddParameters(cmd, parameters)
                    Return cmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

        ''' <summary>Reads the reader's first result set that has columns into a DataTable: names as given (a repeated
        ''' name gets 1, 2 ... appended, as a data adapter does), BIT columns as Boolean.</summary>
        Public Function ReadTable(r As DbDataReader) As DataTable
            Dim table As New DataTable()
            Do While r.FieldCount = 0
                If Not r.NextResult() Then Return table
            Loop
            Dim isBit(r.FieldCount - 1) As Boolean
            For i = 0 To r.FieldCount - 1
                Dim name = r.GetName(i)
                If String.IsNullOrEmpty(name) Then name = "Column" & (i + 1).ToString()
                Dim unique = name, n = 0
                While table.Columns.Contains(unique)
                    n += 1
                    unique = name & n.ToString()
                End While
                isBit(i) = String.Equals(r.GetDataTypeName(i), "BIT", StringComparison.OrdinalIgnoreCase)
                table.Columns.Add(unique, If(isBit(i), GetType(Boolean), r.GetFieldType(i)))
            Next
            Dim values(r.FieldCount - 1) As Object
            table.BeginLoadData()
            While r.Read()
                r.GetValues(values)
                For i = 0 To values.Length - 1
                    If isBit(i) AndAlso Not IsDBNull(values(i)) Then values(i) = Convert.ToUInt64(values(i)) <> 0UL
                Next
                table.Rows.Add(values)
            End While
            table.EndLoadData()
            table.AcceptChanges()
            Return table
        End Function

        ' ---------------------------------------------------------------------------------------------
        ' T-SQL -> MariaDB. String literals are set aside first, so that no rewrite looks inside them;
        ' each rewrite below names the project code that needs it. Applying Rewrite twice changes nothing.
        ' ---------------------------------------------------------------------------------------------

        Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant
        Private ReadOnly LiteralRx As New Regex("(?:(?<![\w\]])N)?'(?:[^']|'')*'", Opts)
        Private ReadOnly PlaceholderRx As New Regex(ChrW(1) & "(\d+)" & ChrW(1))
        Private Const Lit As String = "\x01\d+\x01"
        Private Const NamePattern As String = "(?:\[[^\]]+\]|[\w#]+)(?:\.(?:\[[^\]]+\]|[\w#]+))*"

        ' SomeDb.dbo.Table / SomeDb.[dbo].[Table].[Col] -> dbo.Table: every database is the one named dbo
        ' (ProfessorService.vb:279, MigradorIdentificacao.vb:84, Entidade.vb's [DbName].[dbo]. prefixes).
        Private ReadOnly DatabasePrefixRx As New Regex("(?<![\w\]\.])(?:\[[^\]]*\]|\w+)\.(\[dbo\]|dbo)\.", Opts)
        ' getdate() -> NOW() (UtilizadorService.vb:66, NewModelPersistence.vb, UtilService.BuildIN(Of Date)).
        Private ReadOnly GetDateRx As New Regex("\bgetdate\s*\(\s*\)", Opts)
        ' @@LANGUAGE -> 'us_english', the login language of a server installed in English (UtilService.DaFormatoDataCorrecto).
        Private ReadOnly LanguageRx As New Regex("@@LANGUAGE\b", Opts)
        ' SCOPE_IDENTITY() -> LAST_INSERT_ID(): the key of the batch's own insert (CriaEE.vb, ImpProfessores.vb).
        Private ReadOnly ScopeIdentityRx As New Regex("\bSCOPE_IDENTITY\s*\(\s*\)", Opts)
        ' ISNULL(a, b) -> IFNULL(a, b): T-SQL's ISNULL always takes two arguments (MatriculaService.vb:194...).
        Private ReadOnly IsNullRx As New Regex("\bISNULL\s*\(", Opts)
        ' CONVERT(DATETIME, x, 105|103) -> STR_TO_DATE: x is dd-MM-yyyy or, by the pt-PT culture's ToShortDateString
        ' and Date.ToString, dd/MM/yyyy [HH:mm:ss] (ProfessorService.SumariosEFaltas.vb, EventosService.vb, PautaR18Service.vb, ...).
        Private ReadOnly ConvertDateRx As New Regex("\bCONVERT\s*\(\s*(?:SMALL)?DATETIME\s*,\s*([^,()]+?)\s*,\s*(?:103|105)\s*\)", Opts)
        ' CAST(x AS VARCHAR[(n)]) -> CAST(x AS CHAR) (SintesesServiceNew.vb:140).
        Private ReadOnly CastVarcharRx As New Regex("(\bAS\s+)N?VARCHAR\s*(?:\(\s*(?:\d+|MAX)\s*\))?(?=\s*\))", Opts)
        ' 'a' + x -> 'a' || x: string concatenation next to a literal (UtilService.vb:364, SintesesServiceNew.vb:140);
        ' MSSQL sql-mode holds PIPES_AS_CONCAT.
        Private ReadOnly PlusAfterLiteralRx As New Regex("(" & Lit & ")\s*\+(?!\+)", Opts)
        Private ReadOnly PlusBeforeLiteralRx As New Regex("(?<!\+)\+\s*(" & Lit & ")", Opts)
        ' DELETE Table WHERE ... -> DELETE FROM Table WHERE ... (UtilizadorService.vb:65,84).
        Private ReadOnly DeleteRx As New Regex("\bDELETE\s+(?!FROM\b)(" & NamePattern & ")(?=\s+WHERE\b|\s*;|\s*$)", Opts)
        ' SELECT [DISTINCT] TOP(n) ... -> SELECT [DISTINCT] ... LIMIT n (MigradorIdentificacao.vb:71).
        Private ReadOnly TopRx As New Regex("^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s*(?:\(\s*(\d+)\s*\)|(\d+))\s*", Opts)
        ' SELECT cols INTO NewTable FROM ... -> CREATE TABLE NewTable AS SELECT cols FROM ... (MigradorIdentificacao.vb:81-85).
        Private ReadOnly SelectIntoRx As New Regex("^\s*SELECT\s+(.+?)\s+INTO\s+(" & NamePattern & ")\s+FROM\b", Opts Or RegexOptions.Singleline)
        ' EXEC sp_rename Old, New -> RENAME TABLE Old TO New (MigradorIdentificacao.vb:43-54).
        Private ReadOnly RenameRx As New Regex("\bEXEC(?:UTE)?\s+sp_rename\s+(" & NamePattern & ")\s*,\s*(" & NamePattern & ")", Opts)
        ' IF [NOT] EXISTS (query) statement -> IF [NOT] EXISTS (query) THEN statement; END IF (NewModelPersistence.vb:29,33).
        Private ReadOnly IfExistsRx As New Regex("^\s*IF\s+(?:NOT\s+)?EXISTS\s*\(", Opts)

        Public Function Rewrite(sql As String) As String
            If String.IsNullOrEmpty(sql) Then Return sql
            Dim literals As New List(Of String)
            Dim s = LiteralRx.Replace(sql, Function(m)
                                               literals.Add(m.Value)
                                               Return ChrW(1) & (literals.Count - 1).ToString() & ChrW(1)
                                           End Function)

            s = RewriteIfExists(s)
            s = DatabasePrefixRx.Replace(s, "$1.")
            s = GetDateRx.Replace(s, "NOW()")
            s = LanguageRx.Replace(s, "'us_english'")
            s = IsNullRx.Replace(s, "IFNULL(")
            s = ScopeIdentityRx.Replace(s, "LAST_INSERT_ID()")
            s = ConvertDateRx.Replace(s, "STR_TO_DATE(REPLACE($1, '/', '-'), '%d-%m-%Y %H:%i:%s')")
            s = CastVarcharRx.Replace(s, "$1CHAR")
            s = PlusAfterLiteralRx.Replace(s, "$1 ||")
            s = PlusBeforeLiteralRx.Replace(s, "|| $1")
            s = DeleteRx.Replace(s, "DELETE FROM $1")
            s = SelectIntoRx.Replace(s, "CREATE TABLE $2 AS SELECT $1 FROM")
            s = RenameRx.Replace(s, "RENAME TABLE $1 TO $2")
            Dim top = TopRx.Match(s)
            If top.Success Then
                Dim n = If(top.Groups(2).Success, top.Groups(2).Value, top.Groups(3).Value)
                s = top.Groups(1).Value & s.Substring(top.Length).TrimEnd().TrimEnd(";"c).TrimEnd() & " LIMIT " & n
            End If

            Return PlaceholderRx.Replace(s, Function(m) literals(Integer.Parse(m.Groups(1).Value)))
        End Function

        ''' <summary>IF [NOT] EXISTS (query) statement -> IF [NOT] EXISTS (query) THEN statement; END IF.</summary>
        Private Function RewriteIfExists(s As String) As String
            Dim m = IfExistsRx.Match(s)
            If Not m.Success Then Return s
            Dim depth = 1, i = m.Index + m.Length
            While i < s.Length AndAlso depth > 0
                If s(i) = "("c Then depth += 1
                If s(i) = ")"c Then depth -= 1
                i += 1
            End While
            If depth <> 0 Then Return s
            Dim statement = s.Substring(i).Trim().TrimEnd(";"c).Trim()
            If statement.StartsWith("THEN", StringComparison.OrdinalIgnoreCase) AndAlso
               (statement.Length = 4 OrElse Not Char.IsLetterOrDigit(statement(4))) Then Return s
            Return s.Substring(0, i) & " THEN " & statement & "; END IF"
        End Function

    End Module

End Namespace
