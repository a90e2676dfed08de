' Stand-in for SubSonic 2's TableSchema (table and column descriptions that the generated data layer fills in).
Namespace Global.SubSonic

    Public Class TableSchema

        Public Class Table
            Private ReadOnly _name As String
            Private ReadOnly _provider As String
            Private ReadOnly _columns As New List(Of TableColumn)

            Public Sub New(tableName As String, providerName As String)
                _name = tableName
                _provider = providerName
            End Sub

            Public ReadOnly Property Name As String
                Get
                    Return _name
                End Get
            End Property

            Public ReadOnly Property Provider As String
                Get
                    Return _provider
                End Get
            End Property

            Public ReadOnly Property Columns As List(Of TableColumn)
                Get
                    Return _columns
                End Get
            End Property

            Public ReadOnly Property PrimaryKey As TableColumn
                Get
                    Return _columns.FirstOrDefault(Function(c) c.IsPrimaryKey)
                End Get
            End Property

            Public ReadOnly Property QualifiedName As String
                Get
                    ' The schema is always [dbo] in this stub; SubSonic 2 builds a table's
                    ' qualified name from that table's own schema name through its provider.
                    Return "[dbo].[" & _name & "]"
                End Get
            End Property

            Public Function AddColumn(columnName As String, type As DbType, Optional isPrimaryKey As Boolean = False) As TableColumn
                Dim c As New TableColumn(Me, columnName, type, isPrimaryKey)
                _columns.Add(c)
                Return c
            End Function

            Public Function GetColumn(columnName As String) As TableColumn
                If columnName Is Nothing Then Return Nothing
                Dim n = columnName.Trim().Trim("["c, "]"c)
                Return _columns.FirstOrDefault(Function(c) String.Equals(c.ColumnName, n, StringComparison.OrdinalIgnoreCase))
            End Function
        End Class

        Public Class TableColumn
            Private ReadOnly _table As Table
            Private ReadOnly _columnName As String
            Private ReadOnly _dataType As DbType
            Private ReadOnly _isPrimaryKey As Boolean
            Private _alias As String

            Public Sub New(table As Table, columnName As String, type As DbType, Optional isPrimaryKey As Boolean = False)
                _table = table
                _columnName = columnName
                _dataType = type
                _isPrimaryKey = isPrimaryKey
            End Sub

            Public ReadOnly Property Table As Table
                Get
                    Return _table
                End Get
            End Property

            Public ReadOnly Property ColumnName As String
                Get
                    Return _columnName
                End Get
            End Property

            Public ReadOnly Property DataType As DbType
                Get
                    Return _dataType
                End Get
            End Property

            Public ReadOnly Property IsPrimaryKey As Boolean
                Get
                    Return _isPrimaryKey
                End Get
            End Property

            ''' <summary>The alias given by [As], or Nothing.</summary>
            Public ReadOnly Property AliasName As String
                Get
                    Return _alias
                End Get
            End Property

            ''' <summary>[dbo].[Table].[Column], followed by " AS [alias]" on a column made by [As].</summary>
            Public ReadOnly Property QualifiedName As String
                Get
                    Dim s = "[dbo].[" & _table.Name & "].[" & _columnName & "]"
                    If _alias IsNot Nothing Then s &= " AS [" & _alias & "]"
                    Return s
                End Get
            End Property

            Public Function [As](aliasName As String) As TableColumn
                Dim c As New TableColumn(_table, _columnName, _dataType, _isPrimaryKey)
                c._alias = aliasName
                Return c
            End Function

            Public Overrides Function ToString() As String
                Return QualifiedName
            End Function
        End Class

    End Class

End Namespace
