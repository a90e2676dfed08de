Imports InovarMais.Core
Imports InovarMais.Core.[Shared]
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports ServiceStack.Text

Public Class NewModelPersistence

    Private Const OldDataStoreName As String = "_ModelPressistence"
    Private Const DataStoreName As String = "_NewModelPersistence"
    Private Const PkField As String = "Pk_NewModelPersistence"

    ''' <summary>
    ''' Each query template is filled positionally by FormatWith. Values that land inside quotes
    ''' must be escaped first: keys go through SqlText and models through EscapeToSql.
    ''' </summary>
    Private Const updateQuery As String = "update {0} set Model = '{1}', ModifiedOn = getdate() where {2} = '{3}'"
    Private Const insertQuery As String = "insert into {0} values('{1}', '{2}', getdate(), getdate())"
    Private Const existsQuery As String = "select 1 from {0} where {1} = '{2}'"
    Private Const tooOldQuery As String = "select 1 from {0} where {1} = '{2}' and ModifiedOn > '{3}'"
    Private Const loadQuery As String = "select Model from {0} where {1} = '{2}'"

    ''' <summary>
    ''' Shared across the whole process. Once set, later calls skip the create-and-copy work, so
    ''' that work runs at most once per process while the flag holds.
    ''' </summary>
    Private Shared DataStoreCreated As Boolean = False


    ''' <summary>
    ''' Fills in the Ident connection string from the SubSonic helper whenever it is empty, even
    ''' after the flag is set. Only the first call creates the table if needed and, when the new
    ''' table has no rows, copies every row from the old table with both timestamps set to now.
    ''' </summary>
    Private Shared Sub CreateDataStore()
        If SQL.GetConnectionString(BdItem.Ident) = "" Then
            SQL.SetConnectionString(BdItem.Ident, SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident)
        End If
        If DataStoreCreated Then Return

        SQL.X(BdItem.Ident, "if not exists (select table_name from information_schema.tables where table_name = '{0}')create table dbo.{0} (Pk_NewModelPersistence varchar(100) primary key, Model text, CreatedOn datetime, ModifiedOn datetime)".FormatWith(DataStoreName))

        Dim isEmpty As Boolean = Not (DataTables.FirstCell(Of Integer)(SQL.Q(BdItem.Ident, "select count(*) from _NewModelPersistence"), 0) > 0)
        If isEmpty Then
            ' The copy happens only when the old table exists. Rows keep their old key and model.
            SQL.X(BdItem.Ident, "if exists (select table_name from information_schema.tables where table_name = '{0}')insert into {1} (Pk_NewModelPersistence, Model, CreatedOn, ModifiedOn) select Pk_ModelPressistence, Model, getdate(), getdate() from {0}".FormatWith(OldDataStoreName, DataStoreName))
        End If

        DataStoreCreated = True
    End Sub

    Public Shared Sub SerializeModel(Of T)(ByVal m As T, ByVal key As String)
        CreateDataStore()
        Dim model As String = m.ToJson
        Save(key, model)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the key has no row, which is the default for T (zero for value types).
    ''' </summary>
    Public Shared Function DeSerializeModel(Of T)(ByVal key As String) As T
        CreateDataStore()
        If Exists(key) Then
            Return Load(key).FromJson(Of T)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' A row counts only if ModifiedOn is strictly later than fresherThan. For example, with
    ''' fresherThan at 10:00, a row modified at exactly 10:00 gives Nothing.
    ''' </summary>
    Public Shared Function DeSerializeModel(Of T)(ByVal key As String, ByVal fresherThan As Date) As T
        CreateDataStore()
        If IsFresherThan(key, fresherThan) Then
            Return Load(key).FromJson(Of T)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Acts as an upsert: one query checks for the key, then a second one updates or inserts.
    ''' </summary>
    Private Shared Sub Save(ByVal key As String, ByVal value As String)
        CreateDataStore()
        If Exists(key) Then
            Update(key, value)
        Else
            Insert(key, value)
        End If
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the key stays inside its quoted SQL literal, e.g. O'Neil becomes
    ''' O''Neil. Nothing passes through unchanged.
    ''' </summary>
    Private Shared Function SqlText(ByVal text As String) As String
        If text Is Nothing Then Return Nothing
        Return text.Replace("'", "''")
    End Function

    Private Shared Sub Update(ByVal key As String, ByVal value As String)
        SQL.X(BdItem.Ident, updateQuery.FormatWith(DataStoreName, value.EscapeToSql, PkField, SqlText(key)))
    End Sub

    Private Shared Sub Insert(ByVal key As String, ByVal value As String)
        SQL.X(BdItem.Ident, insertQuery.FormatWith(DataStoreName, SqlText(key), value.EscapeToSql))
    End Sub

    Private Shared Function Exists(ByVal key As String) As Boolean
        Return DataTables.FirstCell(Of Integer)(SQL.Q(BdItem.Ident, existsQuery.FormatWith(DataStoreName, PkField, SqlText(key))), 0) > 0
    End Function

    Private Shared Function IsFresherThan(ByVal key As String, ByVal validity As Date) As Boolean
        ' The date is written in invariant ISO form with milliseconds so that the string SQL
        ' compares does not depend on the server's culture.
        Return DataTables.FirstCell(Of Integer)(SQL.Q(BdItem.Ident, tooOldQuery.FormatWith(DataStoreName, PkField, SqlText(key), validity.ToString("yyyy-MM-dd'T'HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture))), 0) > 0
    End Function

    Private Shared Function Load(ByVal key As String) As String
        ' Gives an empty string when no row matches.
        Return DataTables.FirstCell(Of String)(SQL.Q(BdItem.Ident, loadQuery.FormatWith(DataStoreName, PkField, SqlText(key))), "")
    End Function

End Class
