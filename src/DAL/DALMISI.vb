' Data layer of the MISI database (provider SubSonicProviderMISI), as far as the services use it.
Imports SubSonic

Namespace Global.InovarRecorrenteDAL.DALMISI

''' <summary>
''' Maps three tables of the MISI database (Profissao_MISI, T_CODIGOS_POSTAIS and D_TipoVacina) to
''' SubSonic ActiveRecord classes tied to the SubSonicProviderMISI connection entry. Each class
''' builds its TableSchema.Table once in a shared Schema property and returns it from GetSchema. Its
''' typed properties read and write by the column names given there. A record is created empty,
''' loaded by key, or loaded by one column's value. Profissao_Misi and TipoVacina also have
''' ActiveList collection classes for results of many rows.
''' </summary>
Public Class Profissao_Misi
    Inherits ActiveRecord(Of Profissao_Misi)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Loads the row whose PK_ProfissaoMISI equals keyID.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    ''' <summary>
    ''' Loads by one column, named as in BuildSchema rather than by its property name, for example
    ''' New Profissao_Misi("CodProf", code).
    ''' </summary>
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' Built once per type. No class in this file has Columns constants, so queries name its
    ''' columns by the strings below.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        Dim t As New TableSchema.Table("Profissao_MISI", "SubSonicProviderMISI")
        t.AddColumn("PK_ProfissaoMISI", DbType.Int32, True)
        ' The column is spelled "Classe_id" with a lowercase id, and the Classe_Id property keeps
        ' that spelling in both its getter and its setter.
        t.AddColumn("Classe_id", DbType.String)
        t.AddColumn("CodProf", DbType.String)
        t.AddColumn("Profissao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property Pk_ProfissaoMISI As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_ProfissaoMISI")
        End Get
        Set
            SetColumnValue("PK_ProfissaoMISI", Value)
        End Set
    End Property

    Public Property Classe_Id As String
        Get
            Return GetColumnValue(Of String)("Classe_id")
        End Get
        Set
            SetColumnValue("Classe_id", Value)
        End Set
    End Property

    Public Property CodProf As String
        Get
            Return GetColumnValue(Of String)("CodProf")
        End Get
        Set
            SetColumnValue("CodProf", Value)
        End Set
    End Property

    Public Property Profissao As String
        Get
            Return GetColumnValue(Of String)("Profissao")
        End Get
        Set
            SetColumnValue("Profissao", Value)
        End Set
    End Property
End Class

''' <summary>
''' Typed list of Profissao_Misi records, for loading or querying many rows at once.
''' </summary>
Public Class Profissao_MisiCollection
    Inherits ActiveList(Of Profissao_Misi, Profissao_MisiCollection)
End Class

''' <summary>
''' Row of T_CODIGOS_POSTAIS with the key column ID and the text columns Codigo, CP3 and Localidade;
''' it has no collection class in this file.
''' </summary>
Public Class T_Codigos_Postai
    Inherits ActiveRecord(Of T_Codigos_Postai)

    Public Sub New()
    End Sub
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        Dim t As New TableSchema.Table("T_CODIGOS_POSTAIS", "SubSonicProviderMISI")
        ' The key column is the plain "ID", which the Id property maps.
        t.AddColumn("ID", DbType.Int32, True)
        t.AddColumn("Codigo", DbType.String)
        t.AddColumn("CP3", DbType.String)
        t.AddColumn("Localidade", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property Id As Integer
        Get
            Return GetColumnValue(Of Integer)("ID")
        End Get
        Set
            SetColumnValue("ID", Value)
        End Set
    End Property

    Public Property Codigo As String
        Get
            Return GetColumnValue(Of String)("Codigo")
        End Get
        Set
            SetColumnValue("Codigo", Value)
        End Set
    End Property

    Public Property CP3 As String
        Get
            Return GetColumnValue(Of String)("CP3")
        End Get
        Set
            SetColumnValue("CP3", Value)
        End Set
    End Property

    Public Property Localidade As String
        Get
            Return GetColumnValue(Of String)("Localidade")
        End Get
        Set
            SetColumnValue("Localidade", Value)
        End Set
    End Property
End Class

''' <summary>
''' Two-column table: the key and the vaccine name.
''' </summary>
Public Class TipoVacina
    Inherits ActiveRecord(Of TipoVacina)

    Public Sub New()
    End Sub
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        Dim t As New TableSchema.Table("D_TipoVacina", "SubSonicProviderMISI")
        t.AddColumn("PK_TipoVacina", DbType.Int32, True)
        t.AddColumn("Vacina", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property Pk_TipoVacina As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_TipoVacina")
        End Get
        Set
            SetColumnValue("PK_TipoVacina", Value)
        End Set
    End Property

    Public Property Vacina As String
        Get
            Return GetColumnValue(Of String)("Vacina")
        End Get
        Set
            SetColumnValue("Vacina", Value)
        End Set
    End Property
End Class

''' <summary>
''' Typed list of TipoVacina records.
''' </summary>
Public Class TipoVacinaCollection
    Inherits ActiveList(Of TipoVacina, TipoVacinaCollection)
End Class

End Namespace
