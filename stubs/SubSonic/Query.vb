' Stand-in for SubSonic 2's legacy Query class, QueryCommand, DataService/DataProvider and InlineQuery,
' run through the SQL Server stand-in (SqlServerStandIn.Db).
Imports System.Text.RegularExpressions

Namespace Global.SubSonic

    ''' <summary>SELECT SelectList FROM table [WHERE ... AND ...] [ORDER BY ...] on a provider's database.</summary>
    Public Class Query
        Private ReadOnly _tableName As String
        Private ReadOnly _providerName As String
        Private ReadOnly _conditions As New List(Of String)
        Private ReadOnly _orders As New List(Of String)
        Private ReadOnly _parameters As New List(Of KeyValuePair(Of String, Object))
        Private Shared ReadOnly BareNameRx As New Regex("^\[?(\w+)\]?$")

        Public Sub New(tableName As String, providerName As String)
            _tableName = tableName
            _providerName = providerName
        End Sub

        ''' <summary>Comma-separated columns; all columns when empty.</summary>
        Public Property SelectList As String

        ''' <summary>Sorts by this column first, before ORDER_BY columns.</summary>
        Public Property OrderBy As OrderBy

        Private Shared Function Name(text As String) As String
            Dim t = text.Trim()
            Return If(BareNameRx.IsMatch(t), "[" & t.Trim("["c, "]"c) & "]", t)
        End Function

        ''' <summary>A condition written as SQL text (e.g. "col = 123"), ANDed to the others.</summary>
        Public Function WHERE(expression As String) As Query
            _conditions.Add("(" & expression & ")")
            Return Me
        End Function

        ''' <summary>column comparison value, ANDed to the other conditions.</summary>
        Public Function WHERE(columnName As String, comparison As Comparison, value As Object) As Query
            Dim op As String
            Select Case comparison
                Case Comparison.NotEquals : op = "<>"
                Case Comparison.Like : op = "LIKE"
                Case Comparison.NotLike : op = "NOT LIKE"
                Case Comparison.GreaterThan : op = ">"
                Case Comparison.GreaterOrEquals : op = ">="
                Case Comparison.LessThan : op = "<"
                Case Comparison.LessOrEquals : op = "<="
                Case Comparison.In, Comparison.NotIn
                    Dim values = Constraint.Flatten(New Object() {value})
                    Dim names = values.Select(Function(v) AddParameter(v)).ToList()
                    If names.Count = 0 Then
                        _conditions.Add(If(comparison = Comparison.In, "1 = 0", "1 = 1"))
                    Else
                        _conditions.Add(Name(columnName) & If(comparison = Comparison.In, " IN (", " NOT IN (") & String.Join(", ", names) & ")")
                    End If
                    Return Me
                Case Else : op = "="
            End Select
            _conditions.Add(Name(columnName) & " " & op & " " & AddParameter(value))
            Return Me
        End Function

        Public Function [AND](columnName As String, comparison As Comparison, value As Object) As Query
            Return WHERE(columnName, comparison, value)
        End Function

        Public Function ORDER_BY(columnName As String) As Query
            _orders.Add(Name(columnName))
            Return Me
        End Function

        Private Function AddParameter(value As Object) As String
            Dim n = "@p" & _parameters.Count.ToString()
            _parameters.Add(New KeyValuePair(Of String, Object)(n, value))
            Return n
        End Function

        Public Function BuildSqlStatement() As String
            Dim cols = If(String.IsNullOrWhiteSpace(SelectList), "*", String.Join(", ", SelectList.Split(","c).Select(Function(c) Name(c))))
            Dim sql = "SELECT " & cols & " FROM " & Name(_tableName)
            If _conditions.Count > 0 Then sql &= " WHERE " & String.Join(" AND ", _conditions)
            Dim orders As New List(Of String)
            If OrderBy IsNot Nothing Then orders.Add(Name(OrderBy.ColumnName) & If(OrderBy.Descending, " DESC", " ASC"))
            orders.AddRange(_orders)
            If orders.Count > 0 Then sql &= " ORDER BY " & String.Join(", ", orders)
            Return sql & " "
        End Function

        Public Function ExecuteDataSet() As DataSet
            Dim table = SqlServerStandIn.Db.Fill(SqlServerStandIn.Db.ConnectionString(_providerName), BuildSqlStatement(), _parameters.ToArray())
            table.TableName = "Table"
            Dim ds As New DataSet()
            ds.Tables.Add(table)
            Return ds
        End Function
    End Class

    ''' <summary>SQL text with @name parameters, run on a provider's database by DataService.GetDataSet.</summary>
    Public Class QueryCommand
        Private ReadOnly _parameters As New List(Of KeyValuePair(Of String, Object))

        Public Sub New(sql As String, providerName As String)
            CommandSql = sql
            Me.ProviderName = providerName
        End Sub

        Public Property CommandSql As String
        Public Property ProviderName As String

        Public ReadOnly Property Parameters As List(Of KeyValuePair(Of String, Object))
            Get
                Return _parameters
            End Get
        End Property

        ''' <summary>Adds a parameter named as in the SQL (e.g. "@Procura"); the type is taken from the value.</summary>
        Public Sub AddParameter(parameterName As String, value As Object, dataType As DbType)
            _parameters.Add(New KeyValuePair(Of String, Object)(parameterName, value))
        End Sub
    End Class

    ''' <summary>A provider as configured: its name and the &lt;connectionStrings&gt; entry of that name.</summary>
    Public Class DataProvider
        Private ReadOnly _name As String

        Friend Sub New(name As String)
            _name = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property DefaultConnectionString As String
            Get
                Return SqlServerStandIn.Db.ConnectionString(_name)
            End Get
        End Property
    End Class

    Public Class DataService
        Public Shared Function GetDataSet(cmd As QueryCommand) As DataSet
            Dim table = SqlServerStandIn.Db.Fill(SqlServerStandIn.Db.ConnectionString(cmd.ProviderName), cmd.CommandSql, cmd.Parameters.ToArray())
            table.TableName = "Table"
            Dim ds As New DataSet()
            ds.Tables.Add(table)
            Return ds
        End Function

        ''' <summary>The provider of this name (providers are the &lt;connectionStrings&gt; entries named after them).</summary>
        Public Shared ReadOnly Property Providers(providerName As String) As DataProvider
            Get
                Return New DataProvider(providerName)
            End Get
        End Property
    End Class

    ''' <summary>Runs SQL text on a provider's database.</summary>
    Public Class InlineQuery
        Private ReadOnly _providerName As String

        Public Sub New(providerName As String)
            _providerName = providerName
        End Sub

        ''' <summary>The rows of the SQL as a record collection (columns matched to the record's by name).</summary>
        Public Function ExecuteAsCollection(Of TList As New)(sql As String) As TList
            Dim list As New TList()
            Dim loader = TryCast(list, IRecordList)
            If loader Is Nothing Then Throw New InvalidOperationException(GetType(TList).Name & " is not an ActiveList.")
            loader.LoadRows(SqlServerStandIn.Db.Fill(SqlServerStandIn.Db.ConnectionString(_providerName), sql))
            Return list
        End Function
    End Class

End Namespace
