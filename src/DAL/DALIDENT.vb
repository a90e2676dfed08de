' Data layer of the identity database (provider SubSonicProviderIdentificacao). DB and Tables sit in a
' module so that files importing both ...DAL and ...DALIDENT see DAL's DB and Tables unqualified.
Imports SubSonic

Namespace Global.InovarRecorrenteDAL.DALIDENT

''' <summary>
''' DB and Tables keep no state of their own. DB adds no members to the DAL.DB it inherits, so every
''' query method it offers comes from that base class. Tables holds only compile-time constants.
''' </summary>
Public Module DBModule
    ''' <summary>Entry point of queries, the same as DAL.DB's: DB.Select(...).From(X.Schema)...</summary>
    Public Class DB
        Inherits Global.InovarRecorrenteDAL.DAL.DB
    End Class

    ''' <summary>Database table names, for SQL written as text.</summary>
    Public Class Tables
        ''' <summary>
        ''' This must stay equal to the table name passed to TableSchema.Table in
        ''' IdentAluno.BuildSchema. It is a separate literal, so renaming the table in one place
        ''' only would leave SQL written as text pointing at the old name.
        ''' </summary>
        Public Const IdentAluno As String = "I_IdentAluno"
        ''' <summary>
        ''' This must match the table name in Professor.BuildSchema, "D_Professor", character for
        ''' character. Nothing ties the two literals together at compile time.
        ''' </summary>
        Public Const Professor As String = "D_Professor"
    End Class
End Module

''' <summary>
''' Each instance holds one row of I_BoletimVacinas. The values live in the ActiveRecord base's
''' column store, keyed by the names given in BuildSchema. Every property below reads and writes
''' that store by name and keeps no field of its own.
''' </summary>
Public Class BoletimVacina
    Inherits ActiveRecord(Of BoletimVacina)

    ''' <summary>
    ''' Leaves the record unloaded, for building a new row. The caller sets properties and then uses
    ''' the base class's persistence.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Runs a database query during construction through LoadByKey. The provider's connection must
    ''' be usable at that moment, and any failure of the load surfaces from the constructor. keyID
    ''' is compared against the schema's key column, PK_BoletimVacina, the only column added with
    ''' True.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    ''' <summary>
    ''' LoadByParam filters the table on columnName = columnValue. columnName is used as a column
    ''' name of I_BoletimVacinas, so it should be one of the Columns constants rather than a
    ''' property name. The property names happen to differ in case only, for example Id_Aluno versus
    ''' ID_Aluno.
    ''' </summary>
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' BuildSchema runs once, when the type is first used, and the resulting Table object is then
    ''' shared by every instance through GetSchema. Shared initialisers declared after this one may
    ''' call Schema.GetColumn only because VB runs shared initialisers in declaration order.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    ''' <summary>
    ''' The column names and DbTypes listed here are what the property getters and setters below
    ''' rely on. A property that names a column missing from this list has no entry in the column
    ''' store to read or write.
    ''' </summary>
    Private Shared Function BuildSchema() As TableSchema.Table
        ' The second argument picks the provider, SubSonicProviderIdentificacao. Every class in
        ' this namespace passes that same name, so all of them talk to the same database
        ' connection.
        Dim t As New TableSchema.Table("I_BoletimVacinas", "SubSonicProviderIdentificacao")
        ' True is passed only for the PK_ column here and in every other BuildSchema in this
        ' namespace. That is the one column LoadByKey's keyID is matched against.
        t.AddColumn("PK_BoletimVacina", DbType.Int32, True)
        t.AddColumn("ID_Aluno", DbType.Int32)
        t.AddColumn("ID_Vacina", DbType.Int32)
        t.AddColumn("Proxima_Dose", DbType.DateTime)
        t.AddColumn("Ultima_Dose", DbType.DateTime)
        Return t
    End Function
    ''' <summary>
    ''' The ActiveRecord base calls this hook to learn the table name, provider and columns.
    ''' Returning the cached shared Schema means no instance rebuilds the definition.
    ''' </summary>
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' These constants let callers name columns in queries and in LoadByParam without typing
    ''' literals. Each value must equal the string used in BuildSchema, because the base matches
    ''' columns by that text.
    ''' </summary>
    Public Class Columns
        Public Const Pk_BoletimVacina As String = "PK_BoletimVacina"
        Public Const Id_Aluno As String = "ID_Aluno"
        Public Const Id_Vacina As String = "ID_Vacina"
        Public Const Proxima_Dose As String = "Proxima_Dose"
        Public Const Ultima_Dose As String = "Ultima_Dose"
    End Class

    ''' <summary>
    ''' The literal "ID_Aluno" appears four times: in BuildSchema, in Columns, in this getter and in
    ''' this setter. Renaming the column means changing all four, since a typo in one compiles fine
    ''' and only fails when the column is accessed.
    ''' </summary>
    Public Property Id_Aluno As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Aluno")
        End Get
        Set
            SetColumnValue("ID_Aluno", Value)
        End Set
    End Property

    Public Property Id_Vacina As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Vacina")
        End Get
        Set
            SetColumnValue("ID_Vacina", Value)
        End Set
    End Property

    ''' <summary>
    ''' DateTime is a value type, so this property cannot report a null column by itself. Before
    ''' trusting the date read here, check Proxima_DoseHasValue.
    ''' </summary>
    Public Property Proxima_Dose As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Proxima_Dose")
        End Get
        Set
            SetColumnValue("Proxima_Dose", Value)
        End Set
    End Property
    ''' <summary>
    ''' The getter reports whether the column holds a value by negating IsColumnNull. The setter
    ''' only ever clears: False writes Nothing into Proxima_Dose, while True does nothing at all. To
    ''' give the column a date, assign Proxima_Dose itself.
    ''' </summary>
    Public Property Proxima_DoseHasValue As Boolean
        Get
            Return Not IsColumnNull("Proxima_Dose")
        End Get
        Set
            ' Nothing reaches SetColumnValue's Object parameter as a null reference rather than as
            ' the default Date value, so the column is cleared instead of receiving a date.
            If Not Value Then SetColumnValue("Proxima_Dose", Nothing)
        End Set
    End Property

    ''' <summary>
    ''' This follows the same pattern as Proxima_Dose: the value is a plain DateTime, and its
    ''' nullness is read through Ultima_DoseHasValue.
    ''' </summary>
    Public Property Ultima_Dose As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Ultima_Dose")
        End Get
        Set
            SetColumnValue("Ultima_Dose", Value)
        End Set
    End Property
    ''' <summary>
    ''' As with Proxima_DoseHasValue, setting True is a no-op and only False changes the row, by
    ''' clearing Ultima_Dose.
    ''' </summary>
    Public Property Ultima_DoseHasValue As Boolean
        Get
            Return Not IsColumnNull("Ultima_Dose")
        End Get
        Set
            If Not Value Then SetColumnValue("Ultima_Dose", Nothing)
        End Set
    End Property
End Class

''' <summary>
''' This record holds one row of P_EmailApagados. Its columns are all of EmailEnviado's non-key
''' columns plus Anexos, EnderecoIPApagou, FK_EmailEnviado, FK_UtilizadorApagou and
''' TipoUtilizadorApagou. The two types share no members beyond ActiveRecord, so values move between
''' them only property by property.
''' </summary>
Public Class EmailApagado
    Inherits ActiveRecord(Of EmailApagado)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' This constructor loads by PK_EmailApagados. No property here exposes that key, so keyID is
    ''' the only place it appears in this class.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    ''' <summary>
    ''' No Columns class is defined for this record, so columnName has to be written as a literal
    ''' exactly as listed in BuildSchema.
    ''' </summary>
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' The schema is built once and shared by all instances, in the same way as in BoletimVacina.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        ' The key column is PK_EmailApagados, in the plural, while the class name is singular.
        ' Queries that name the key must use the plural spelling.
        Dim t As New TableSchema.Table("P_EmailApagados", "SubSonicProviderIdentificacao")
        t.AddColumn("PK_EmailApagados", DbType.Int32, True)
        t.AddColumn("Anexos", DbType.String)
        t.AddColumn("Assunto", DbType.String)
        t.AddColumn("DataEnvio", DbType.DateTime)
        t.AddColumn("EmailDe", DbType.String)
        t.AddColumn("EmailPara", DbType.String)
        t.AddColumn("EnderecoIP", DbType.String)
        t.AddColumn("EnderecoIPApagou", DbType.String)
        t.AddColumn("EnvioComSucesso", DbType.Boolean)
        ' FK_EmailEnviado is Int32, the same type as PK_EmailEnviado in EmailEnviado.BuildSchema,
        ' so it can carry that key's values. Nothing in this class checks that a matching row
        ' exists.
        t.AddColumn("FK_EmailEnviado", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("FK_Utilizador", DbType.Int32)
        ' FK_UtilizadorApagou is a separate Int32 column from FK_Utilizador, so each row carries
        ' two user keys. Setting one never touches the other.
        t.AddColumn("FK_UtilizadorApagou", DbType.Int32)
        t.AddColumn("NIFProfessor", DbType.String)
        t.AddColumn("NomeDestinatario", DbType.String)
        t.AddColumn("Programa", DbType.String)
        t.AddColumn("TextoEmail", DbType.String)
        t.AddColumn("TipoUtilizador", DbType.String)
        t.AddColumn("TipoUtilizadorApagou", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Anexos is stored as one string. Any structure inside it is left to the code that writes and
    ''' reads it.
    ''' </summary>
    Public Property Anexos As String
        Get
            Return GetColumnValue(Of String)("Anexos")
        End Get
        Set
            SetColumnValue("Anexos", Value)
        End Set
    End Property

    Public Property Assunto As String
        Get
            Return GetColumnValue(Of String)("Assunto")
        End Get
        Set
            SetColumnValue("Assunto", Value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the dates in BoletimVacina, DataEnvio has no HasValue companion in this class.
    ''' Reading it always returns a DateTime.
    ''' </summary>
    Public Property DataEnvio As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataEnvio")
        End Get
        Set
            SetColumnValue("DataEnvio", Value)
        End Set
    End Property

    Public Property EmailDe As String
        Get
            Return GetColumnValue(Of String)("EmailDe")
        End Get
        Set
            SetColumnValue("EmailDe", Value)
        End Set
    End Property

    Public Property EmailPara As String
        Get
            Return GetColumnValue(Of String)("EmailPara")
        End Get
        Set
            SetColumnValue("EmailPara", Value)
        End Set
    End Property

    Public Property EnderecoIP As String
        Get
            Return GetColumnValue(Of String)("EnderecoIP")
        End Get
        Set
            SetColumnValue("EnderecoIP", Value)
        End Set
    End Property

    Public Property EnderecoIPApagou As String
        Get
            Return GetColumnValue(Of String)("EnderecoIPApagou")
        End Get
        Set
            SetColumnValue("EnderecoIPApagou", Value)
        End Set
    End Property

    ''' <summary>
    ''' EnvioComSucesso maps to a Boolean column. It is read through GetColumnValue(Of Boolean) with
    ''' no null check.
    ''' </summary>
    Public Property EnvioComSucesso As Boolean
        Get
            Return GetColumnValue(Of Boolean)("EnvioComSucesso")
        End Get
        Set
            SetColumnValue("EnvioComSucesso", Value)
        End Set
    End Property

    ''' <summary>
    ''' The value is read as a plain Integer. This class has no way to report whether the column is
    ''' null.
    ''' </summary>
    Public Property Fk_EmailEnviado As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_EmailEnviado")
        End Get
        Set
            SetColumnValue("FK_EmailEnviado", Value)
        End Set
    End Property

    Public Property Fk_Professor As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Professor")
        End Get
        Set
            SetColumnValue("FK_Professor", Value)
        End Set
    End Property

    Public Property Fk_Turma As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Turma")
        End Get
        Set
            SetColumnValue("FK_Turma", Value)
        End Set
    End Property

    Public Property Fk_Utilizador As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Utilizador")
        End Get
        Set
            SetColumnValue("FK_Utilizador", Value)
        End Set
    End Property

    ''' <summary>
    ''' This property writes only FK_UtilizadorApagou. Fk_Utilizador above keeps its own value.
    ''' </summary>
    Public Property Fk_UtilizadorApagou As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_UtilizadorApagou")
        End Get
        Set
            SetColumnValue("FK_UtilizadorApagou", Value)
        End Set
    End Property

    ''' <summary>
    ''' NIFProfessor is a String column here. Any leading zeros in the text are kept as written.
    ''' </summary>
    Public Property NIFProfessor As String
        Get
            Return GetColumnValue(Of String)("NIFProfessor")
        End Get
        Set
            SetColumnValue("NIFProfessor", Value)
        End Set
    End Property

    Public Property NomeDestinatario As String
        Get
            Return GetColumnValue(Of String)("NomeDestinatario")
        End Get
        Set
            SetColumnValue("NomeDestinatario", Value)
        End Set
    End Property

    Public Property Programa As String
        Get
            Return GetColumnValue(Of String)("Programa")
        End Get
        Set
            SetColumnValue("Programa", Value)
        End Set
    End Property

    ''' <summary>
    ''' TextoEmail holds the body as one string column, with no length rule applied in this class.
    ''' </summary>
    Public Property TextoEmail As String
        Get
            Return GetColumnValue(Of String)("TextoEmail")
        End Get
        Set
            SetColumnValue("TextoEmail", Value)
        End Set
    End Property

    Public Property TipoUtilizador As String
        Get
            Return GetColumnValue(Of String)("TipoUtilizador")
        End Get
        Set
            SetColumnValue("TipoUtilizador", Value)
        End Set
    End Property

    ''' <summary>
    ''' This is the last of the five columns that EmailEnviado does not have.
    ''' </summary>
    Public Property TipoUtilizadorApagou As String
        Get
            Return GetColumnValue(Of String)("TipoUtilizadorApagou")
        End Get
        Set
            SetColumnValue("TipoUtilizadorApagou", Value)
        End Set
    End Property
End Class

''' <summary>
''' This record holds one row of P_EmailEnviados. Its Columns class defines constants only for
''' DataEnvio, FK_Professor and Programa, so any other column named in a query or in LoadByParam
''' must be written as a literal that matches BuildSchema.
''' </summary>
Public Class EmailEnviado
    Inherits ActiveRecord(Of EmailEnviado)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' This constructor loads by PK_EmailEnviado, which the Pk_EmailEnviado property below also
    ''' exposes.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' The schema is built once and shared, as in the other records in this namespace.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        Dim t As New TableSchema.Table("P_EmailEnviados", "SubSonicProviderIdentificacao")
        ' PK_EmailEnviado is the only column flagged True. Its Int32 values are what
        ' EmailApagado's FK_EmailEnviado column can hold.
        t.AddColumn("PK_EmailEnviado", DbType.Int32, True)
        t.AddColumn("Assunto", DbType.String)
        t.AddColumn("DataEnvio", DbType.DateTime)
        t.AddColumn("EmailDe", DbType.String)
        t.AddColumn("EmailPara", DbType.String)
        t.AddColumn("EnderecoIP", DbType.String)
        t.AddColumn("EnvioComSucesso", DbType.Boolean)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("FK_Utilizador", DbType.Int32)
        t.AddColumn("NIFProfessor", DbType.String)
        t.AddColumn("NomeDestinatario", DbType.String)
        t.AddColumn("Programa", DbType.String)
        t.AddColumn("TextoEmail", DbType.String)
        t.AddColumn("TipoUtilizador", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Only these three column names have constants in this class.
    ''' </summary>
    Public Class Columns
        Public Const DataEnvio As String = "DataEnvio"
        Public Const Fk_Professor As String = "FK_Professor"
        Public Const Programa As String = "Programa"
    End Class

    ''' <summary>
    ''' The setter writes the key column like any other value. It changes the key held in this
    ''' record's column store and nothing else in this class.
    ''' </summary>
    Public Property Pk_EmailEnviado As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_EmailEnviado")
        End Get
        Set
            SetColumnValue("PK_EmailEnviado", Value)
        End Set
    End Property

    Public Property Assunto As String
        Get
            Return GetColumnValue(Of String)("Assunto")
        End Get
        Set
            SetColumnValue("Assunto", Value)
        End Set
    End Property

    ''' <summary>
    ''' DataEnvio is a DateTime with no HasValue pair in this class, matching
    ''' EmailApagado.DataEnvio.
    ''' </summary>
    Public Property DataEnvio As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataEnvio")
        End Get
        Set
            SetColumnValue("DataEnvio", Value)
        End Set
    End Property

    Public Property EmailDe As String
        Get
            Return GetColumnValue(Of String)("EmailDe")
        End Get
        Set
            SetColumnValue("EmailDe", Value)
        End Set
    End Property

    Public Property EmailPara As String
        Get
            Return GetColumnValue(Of String)("EmailPara")
        End Get
        Set
            SetColumnValue("EmailPara", Value)
        End Set
    End Property

    Public Property EnderecoIP As String
        Get
            Return GetColumnValue(Of String)("EnderecoIP")
        End Get
        Set
            SetColumnValue("EnderecoIP", Value)
        End Set
    End Property

    ''' <summary>
    ''' EnvioComSucesso is a Boolean column read with no null check.
    ''' </summary>
    Public Property EnvioComSucesso As Boolean
        Get
            Return GetColumnValue(Of Boolean)("EnvioComSucesso")
        End Get
        Set
            SetColumnValue("EnvioComSucesso", Value)
        End Set
    End Property

    ''' <summary>
    ''' FK_Professor is Int32. Its constant Columns.Fk_Professor lets queries filter on it by name.
    ''' </summary>
    Public Property Fk_Professor As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Professor")
        End Get
        Set
            SetColumnValue("FK_Professor", Value)
        End Set
    End Property

    Public Property Fk_Turma As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Turma")
        End Get
        Set
            SetColumnValue("FK_Turma", Value)
        End Set
    End Property

    Public Property Fk_Utilizador As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Utilizador")
        End Get
        Set
            SetColumnValue("FK_Utilizador", Value)
        End Set
    End Property

    Public Property NIFProfessor As String
        Get
            Return GetColumnValue(Of String)("NIFProfessor")
        End Get
        Set
            SetColumnValue("NIFProfessor", Value)
        End Set
    End Property

    Public Property NomeDestinatario As String
        Get
            Return GetColumnValue(Of String)("NomeDestinatario")
        End Get
        Set
            SetColumnValue("NomeDestinatario", Value)
        End Set
    End Property

    ''' <summary>
    ''' Programa is a String column. Columns.Programa is its query name.
    ''' </summary>
    Public Property Programa As String
        Get
            Return GetColumnValue(Of String)("Programa")
        End Get
        Set
            SetColumnValue("Programa", Value)
        End Set
    End Property

    Public Property TextoEmail As String
        Get
            Return GetColumnValue(Of String)("TextoEmail")
        End Get
        Set
            SetColumnValue("TextoEmail", Value)
        End Set
    End Property

    ''' <summary>
    ''' TipoUtilizador is free text. This class applies no set of allowed values.
    ''' </summary>
    Public Property TipoUtilizador As String
        Get
            Return GetColumnValue(Of String)("TipoUtilizador")
        End Get
        Set
            SetColumnValue("TipoUtilizador", Value)
        End Set
    End Property
End Class

''' <summary>
''' Each row of D_EquivEscalaoSIGE3 pairs an AnoLectivo and an FK_Escola with an escalão given
''' twice: as text in EscalaoNormalSIGE3 and as an Int32 in IDEscalaoNormalSIGE3. Nothing here keeps
''' the text and the number consistent, so both must be set together.
''' </summary>
Public Class EquivEscalaoSIGE3
    Inherits ActiveRecord(Of EquivEscalaoSIGE3)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' This constructor loads by PK_EquivEscalaoSIGE3, the same column the Pk_EquivEscalaoSIGE3
    ''' property reads.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' The schema is built once and shared by every instance.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        Dim t As New TableSchema.Table("D_EquivEscalaoSIGE3", "SubSonicProviderIdentificacao")
        ' This is the key column whose Int32 values EquivEscalaoSIGE3Escalo.FK_EquivEscalaoSIGE3
        ' can hold.
        t.AddColumn("PK_EquivEscalaoSIGE3", DbType.Int32, True)
        t.AddColumn("AnoLectivo", DbType.Int32)
        t.AddColumn("EscalaoNormalSIGE3", DbType.String)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("IDEscalaoNormalSIGE3", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Every column in BuildSchema has a constant here, so queries on this table never need literal
    ''' names.
    ''' </summary>
    Public Class Columns
        Public Const Pk_EquivEscalaoSIGE3 As String = "PK_EquivEscalaoSIGE3"
        Public Const AnoLectivo As String = "AnoLectivo"
        Public Const EscalaoNormalSIGE3 As String = "EscalaoNormalSIGE3"
        Public Const Fk_Escola As String = "FK_Escola"
        Public Const IDEscalaoNormalSIGE3 As String = "IDEscalaoNormalSIGE3"
    End Class

    Public Property Pk_EquivEscalaoSIGE3 As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_EquivEscalaoSIGE3")
        End Get
        Set
            SetColumnValue("PK_EquivEscalaoSIGE3", Value)
        End Set
    End Property

    ''' <summary>
    ''' AnoLectivo is Int32, so each row holds a single whole number for it. Any other
    ''' representation must be converted before assignment.
    ''' </summary>
    Public Property AnoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("AnoLectivo")
        End Get
        Set
            SetColumnValue("AnoLectivo", Value)
        End Set
    End Property

    ''' <summary>
    ''' This is the text form of the escalão. It is stored independently of IDEscalaoNormalSIGE3
    ''' below.
    ''' </summary>
    Public Property EscalaoNormalSIGE3 As String
        Get
            Return GetColumnValue(Of String)("EscalaoNormalSIGE3")
        End Get
        Set
            SetColumnValue("EscalaoNormalSIGE3", Value)
        End Set
    End Property

    Public Property Fk_Escola As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Escola")
        End Get
        Set
            SetColumnValue("FK_Escola", Value)
        End Set
    End Property

    ''' <summary>
    ''' This is the numeric form of the escalão. Changing it does not update EscalaoNormalSIGE3.
    ''' </summary>
    Public Property IDEscalaoNormalSIGE3 As Integer
        Get
            Return GetColumnValue(Of Integer)("IDEscalaoNormalSIGE3")
        End Get
        Set
            SetColumnValue("IDEscalaoNormalSIGE3", Value)
        End Set
    End Property
End Class

''' <summary>
''' Each row of D_EquivEscalaoSIGE3Escaloes pairs an EscalaoGalmelio text with an EscalaoSIGE3 text
''' and its Int32 id. FK_EquivEscalaoSIGE3 has the same type as EquivEscalaoSIGE3's key. The class
''' name is not the table name, so SQL written as text must use "D_EquivEscalaoSIGE3Escaloes".
''' </summary>
Public Class EquivEscalaoSIGE3Escalo
    Inherits ActiveRecord(Of EquivEscalaoSIGE3Escalo)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' keyID is matched against PK_EquivEscalaoSIGE3Escaloes. This class has no property for that
    ''' column, so the key is seen only through this constructor and the Columns constant.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' The schema is built once and shared by every instance.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        Dim t As New TableSchema.Table("D_EquivEscalaoSIGE3Escaloes", "SubSonicProviderIdentificacao")
        t.AddColumn("PK_EquivEscalaoSIGE3Escaloes", DbType.Int32, True)
        t.AddColumn("EscalaoGalmelio", DbType.String)
        t.AddColumn("EscalaoSIGE3", DbType.String)
        t.AddColumn("FK_EquivEscalaoSIGE3", DbType.Int32)
        t.AddColumn("IDEscalaoSIGE3", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' These constants cover every column in BuildSchema, including the key.
    ''' </summary>
    Public Class Columns
        Public Const Pk_EquivEscalaoSIGE3Escaloes As String = "PK_EquivEscalaoSIGE3Escaloes"
        Public Const EscalaoGalmelio As String = "EscalaoGalmelio"
        Public Const EscalaoSIGE3 As String = "EscalaoSIGE3"
        Public Const Fk_EquivEscalaoSIGE3 As String = "FK_EquivEscalaoSIGE3"
        Public Const IDEscalaoSIGE3 As String = "IDEscalaoSIGE3"
    End Class

    Public Property EscalaoGalmelio As String
        Get
            Return GetColumnValue(Of String)("EscalaoGalmelio")
        End Get
        Set
            SetColumnValue("EscalaoGalmelio", Value)
        End Set
    End Property

    Public Property EscalaoSIGE3 As String
        Get
            Return GetColumnValue(Of String)("EscalaoSIGE3")
        End Get
        Set
            SetColumnValue("EscalaoSIGE3", Value)
        End Set
    End Property

    ''' <summary>
    ''' This Int32 is compared with PK_EquivEscalaoSIGE3 values by whatever query joins the two
    ''' tables. This class itself does not look the parent row up.
    ''' </summary>
    Public Property Fk_EquivEscalaoSIGE3 As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_EquivEscalaoSIGE3")
        End Get
        Set
            SetColumnValue("FK_EquivEscalaoSIGE3", Value)
        End Set
    End Property

    ''' <summary>
    ''' IDEscalaoSIGE3 and the EscalaoSIGE3 text are separate columns and can drift apart if only
    ''' one is set.
    ''' </summary>
    Public Property IDEscalaoSIGE3 As Integer
        Get
            Return GetColumnValue(Of Integer)("IDEscalaoSIGE3")
        End Get
        Set
            SetColumnValue("IDEscalaoSIGE3", Value)
        End Set
    End Property
End Class

''' <summary>
''' This is the widest record here, one row of I_IdentAluno. Only ID_Nacionalidade,
''' ID_NaturalidadePais, Nascimento and NFiscal have HasValue companions. Every other Integer or
''' DateTime column is read as a plain value with no way through this class to tell a null apart.
''' </summary>
Public Class IdentAluno
    Inherits ActiveRecord(Of IdentAluno)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' This constructor loads by PK_IdentAluno, the column also exposed by Pk_IdentAluno and
    ''' Pk_IdentAlunoColumn.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' Schema must stay declared before the three shared ...Column properties further down, because
    ''' their initialisers call Schema.GetColumn.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        ' This table name is the same text as the constant Tables.IdentAluno in DBModule.
        Dim t As New TableSchema.Table("I_IdentAluno", "SubSonicProviderIdentificacao")
        t.AddColumn("PK_IdentAluno", DbType.Int32, True)
        ' BI is Int32, while Cedula and Passaporte are strings. A numeric value loses any leading
        ' zeros, so "0123" is stored as 123, and no value above 2,147,483,647 fits.
        t.AddColumn("BI", DbType.Int32)
        t.AddColumn("Cedula", DbType.String)
        t.AddColumn("Codigo_Nivel_Mae", DbType.Int32)
        t.AddColumn("Codigo_Nivel_Pai", DbType.Int32)
        t.AddColumn("Codigo_Socio_Mae", DbType.Int32)
        t.AddColumn("Codigo_Socio_Pai", DbType.Int32)
        t.AddColumn("Email", DbType.String)
        t.AddColumn("Email_Mae", DbType.String)
        t.AddColumn("Email_Pai", DbType.String)
        t.AddColumn("Fax", DbType.String)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("ID_Codigo_Postal", DbType.Int32)
        t.AddColumn("ID_Freguesia_Residencia", DbType.Int32)
        t.AddColumn("ID_Nacionalidade", DbType.Int32)
        t.AddColumn("ID_Nacionalidade_Mae", DbType.Int32)
        t.AddColumn("ID_Nacionalidade_Pai", DbType.Int32)
        t.AddColumn("ID_Naturalidade", DbType.Int32)
        t.AddColumn("ID_Naturalidade_Mae", DbType.Int32)
        t.AddColumn("ID_Naturalidade_Pai", DbType.Int32)
        t.AddColumn("ID_NaturalidadePais", DbType.Int32)
        t.AddColumn("ID_SituacaoEmp_Mae", DbType.Int32)
        t.AddColumn("ID_SituacaoEmp_Pai", DbType.Int32)
        t.AddColumn("Mae", DbType.String)
        t.AddColumn("N_Benef", DbType.String)
        t.AddColumn("NArquivoMorto", DbType.String)
        t.AddColumn("Nascimento", DbType.DateTime)
        ' NFiscal, NFiscalMAE and NFiscalPAI are all Int32, with the same leading-zero and
        ' 2,147,483,647 limits as BI. Only NFiscal has a HasValue pair.
        t.AddColumn("NFiscal", DbType.Int32)
        t.AddColumn("NFiscalMAE", DbType.Int32)
        t.AddColumn("NFiscalPAI", DbType.Int32)
        t.AddColumn("NIB", DbType.String)
        t.AddColumn("Nome", DbType.String)
        t.AddColumn("NumeroProcesso", DbType.Int32)
        t.AddColumn("Pai", DbType.String)
        t.AddColumn("Passaporte", DbType.String)
        t.AddColumn("Residencia", DbType.String)
        t.AddColumn("Sexo", DbType.String)
        t.AddColumn("TELEFONE1", DbType.String)
        t.AddColumn("Telemovel", DbType.String)
        t.AddColumn("Telemovel_Mae", DbType.String)
        t.AddColumn("Telemovel_Pai", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Not every schema column has a constant here. Email, Fax, ID_Codigo_Postal, ID_Nacionalidade,
    ''' ID_Naturalidade, ID_NaturalidadePais, Residencia, Sexo, TELEFONE1 and Telemovel must be
    ''' named by literal in queries.
    ''' </summary>
    Public Class Columns
        Public Const Pk_IdentAluno As String = "PK_IdentAluno"
        Public Const Bi As String = "BI"
        Public Const Cedula As String = "Cedula"
        Public Const Codigo_Nivel_Mae As String = "Codigo_Nivel_Mae"
        Public Const Codigo_Nivel_Pai As String = "Codigo_Nivel_Pai"
        Public Const Codigo_Socio_Mae As String = "Codigo_Socio_Mae"
        Public Const Codigo_Socio_Pai As String = "Codigo_Socio_Pai"
        Public Const Email_Mae As String = "Email_Mae"
        Public Const Email_Pai As String = "Email_Pai"
        Public Const Fk_Escola As String = "FK_Escola"
        Public Const Id_Freguesia_Residencia As String = "ID_Freguesia_Residencia"
        Public Const Id_Nacionalidade_Mae As String = "ID_Nacionalidade_Mae"
        Public Const Id_Nacionalidade_Pai As String = "ID_Nacionalidade_Pai"
        Public Const Id_Naturalidade_Mae As String = "ID_Naturalidade_Mae"
        Public Const Id_Naturalidade_Pai As String = "ID_Naturalidade_Pai"
        Public Const Id_SituacaoEmp_Mae As String = "ID_SituacaoEmp_Mae"
        Public Const Id_SituacaoEmp_Pai As String = "ID_SituacaoEmp_Pai"
        Public Const Mae As String = "Mae"
        Public Const N_Benef As String = "N_Benef"
        Public Const NArquivoMorto As String = "NArquivoMorto"
        Public Const Nascimento As String = "Nascimento"
        Public Const NFiscal As String = "NFiscal"
        Public Const NFiscalMAE As String = "NFiscalMAE"
        Public Const NFiscalPAI As String = "NFiscalPAI"
        Public Const Nib As String = "NIB"
        Public Const Nome As String = "Nome"
        Public Const NumeroProcesso As String = "NumeroProcesso"
        Public Const Pai As String = "Pai"
        Public Const Passaporte As String = "Passaporte"
        Public Const Telemovel_Mae As String = "Telemovel_Mae"
        Public Const Telemovel_Pai As String = "Telemovel_Pai"
    End Class

    ''' <summary>
    ''' These shared TableColumn objects come from the already built Schema, since VB runs shared
    ''' initialisers in declaration order. Moving any of them above Schema would call GetColumn on
    ''' Nothing and make the type initialiser throw the first time IdentAluno is touched.
    ''' </summary>
    Public Shared ReadOnly Property Pk_IdentAlunoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_IdentAluno")
    ''' <summary>
    ''' Each name passed to GetColumn must be spelled as in BuildSchema, here "Nome".
    ''' </summary>
    Public Shared ReadOnly Property NomeColumn As TableSchema.TableColumn = Schema.GetColumn("Nome")
    ''' <summary>
    ''' "NumeroProcesso" is the column this shared object refers to. It is Int32 in BuildSchema.
    ''' </summary>
    Public Shared ReadOnly Property NumeroProcessoColumn As TableSchema.TableColumn = Schema.GetColumn("NumeroProcesso")

    ''' <summary>
    ''' The setter writes the key column into the column store like any other value.
    ''' </summary>
    Public Property Pk_IdentAluno As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_IdentAluno")
        End Get
        Set
            SetColumnValue("PK_IdentAluno", Value)
        End Set
    End Property

    ''' <summary>
    ''' Bi reads the Int32 BI column. Textual identifiers with letters or leading zeros cannot be
    ''' held here.
    ''' </summary>
    Public Property Bi As Integer
        Get
            Return GetColumnValue(Of Integer)("BI")
        End Get
        Set
            SetColumnValue("BI", Value)
        End Set
    End Property

    Public Property Cedula As String
        Get
            Return GetColumnValue(Of String)("Cedula")
        End Get
        Set
            SetColumnValue("Cedula", Value)
        End Set
    End Property

    Public Property Codigo_Nivel_Mae As Integer
        Get
            Return GetColumnValue(Of Integer)("Codigo_Nivel_Mae")
        End Get
        Set
            SetColumnValue("Codigo_Nivel_Mae", Value)
        End Set
    End Property

    Public Property Codigo_Nivel_Pai As Integer
        Get
            Return GetColumnValue(Of Integer)("Codigo_Nivel_Pai")
        End Get
        Set
            SetColumnValue("Codigo_Nivel_Pai", Value)
        End Set
    End Property

    Public Property Codigo_Socio_Mae As Integer
        Get
            Return GetColumnValue(Of Integer)("Codigo_Socio_Mae")
        End Get
        Set
            SetColumnValue("Codigo_Socio_Mae", Value)
        End Set
    End Property

    Public Property Codigo_Socio_Pai As Integer
        Get
            Return GetColumnValue(Of Integer)("Codigo_Socio_Pai")
        End Get
        Set
            SetColumnValue("Codigo_Socio_Pai", Value)
        End Set
    End Property

    Public Property Email As String
        Get
            Return GetColumnValue(Of String)("Email")
        End Get
        Set
            SetColumnValue("Email", Value)
        End Set
    End Property

    Public Property Email_Mae As String
        Get
            Return GetColumnValue(Of String)("Email_Mae")
        End Get
        Set
            SetColumnValue("Email_Mae", Value)
        End Set
    End Property

    Public Property Email_Pai As String
        Get
            Return GetColumnValue(Of String)("Email_Pai")
        End Get
        Set
            SetColumnValue("Email_Pai", Value)
        End Set
    End Property

    Public Property Fax As String
        Get
            Return GetColumnValue(Of String)("Fax")
        End Get
        Set
            SetColumnValue("Fax", Value)
        End Set
    End Property

    Public Property Fk_Escola As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Escola")
        End Get
        Set
            SetColumnValue("FK_Escola", Value)
        End Set
    End Property

    Public Property Id_Codigo_Postal As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Codigo_Postal")
        End Get
        Set
            SetColumnValue("ID_Codigo_Postal", Value)
        End Set
    End Property

    Public Property Id_Freguesia_Residencia As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Freguesia_Residencia")
        End Get
        Set
            SetColumnValue("ID_Freguesia_Residencia", Value)
        End Set
    End Property

    ''' <summary>
    ''' Id_Nacionalidade has a HasValue pair, unlike Id_Nacionalidade_Mae and Id_Nacionalidade_Pai,
    ''' which read as plain Integers.
    ''' </summary>
    Public Property Id_Nacionalidade As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Nacionalidade")
        End Get
        Set
            SetColumnValue("ID_Nacionalidade", Value)
        End Set
    End Property
    ''' <summary>
    ''' The getter negates IsColumnNull. The setter clears ID_Nacionalidade only when given False,
    ''' and True changes nothing.
    ''' </summary>
    Public Property Id_NacionalidadeHasValue As Boolean
        Get
            Return Not IsColumnNull("ID_Nacionalidade")
        End Get
        Set
            If Not Value Then SetColumnValue("ID_Nacionalidade", Nothing)
        End Set
    End Property

    Public Property Id_Nacionalidade_Mae As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Nacionalidade_Mae")
        End Get
        Set
            SetColumnValue("ID_Nacionalidade_Mae", Value)
        End Set
    End Property

    Public Property Id_Nacionalidade_Pai As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Nacionalidade_Pai")
        End Get
        Set
            SetColumnValue("ID_Nacionalidade_Pai", Value)
        End Set
    End Property

    Public Property Id_Naturalidade As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Naturalidade")
        End Get
        Set
            SetColumnValue("ID_Naturalidade", Value)
        End Set
    End Property

    Public Property Id_Naturalidade_Mae As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Naturalidade_Mae")
        End Get
        Set
            SetColumnValue("ID_Naturalidade_Mae", Value)
        End Set
    End Property

    Public Property Id_Naturalidade_Pai As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_Naturalidade_Pai")
        End Get
        Set
            SetColumnValue("ID_Naturalidade_Pai", Value)
        End Set
    End Property

    ''' <summary>
    ''' Id_NaturalidadePais ("ID_NaturalidadePais") is a different column from Id_Naturalidade_Pai
    ''' ("ID_Naturalidade_Pai"). The two names differ only by an underscore and one letter, so check
    ''' which one a change is meant for.
    ''' </summary>
    Public Property Id_NaturalidadePais As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_NaturalidadePais")
        End Get
        Set
            SetColumnValue("ID_NaturalidadePais", Value)
        End Set
    End Property
    ''' <summary>
    ''' This follows the same clear-only pattern: False nulls ID_NaturalidadePais, and giving it a
    ''' value goes through Id_NaturalidadePais.
    ''' </summary>
    Public Property Id_NaturalidadePaisHasValue As Boolean
        Get
            Return Not IsColumnNull("ID_NaturalidadePais")
        End Get
        Set
            If Not Value Then SetColumnValue("ID_NaturalidadePais", Nothing)
        End Set
    End Property

    Public Property Id_SituacaoEmp_Mae As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_SituacaoEmp_Mae")
        End Get
        Set
            SetColumnValue("ID_SituacaoEmp_Mae", Value)
        End Set
    End Property

    Public Property Id_SituacaoEmp_Pai As Integer
        Get
            Return GetColumnValue(Of Integer)("ID_SituacaoEmp_Pai")
        End Get
        Set
            SetColumnValue("ID_SituacaoEmp_Pai", Value)
        End Set
    End Property

    Public Property Mae As String
        Get
            Return GetColumnValue(Of String)("Mae")
        End Get
        Set
            SetColumnValue("Mae", Value)
        End Set
    End Property

    Public Property N_Benef As String
        Get
            Return GetColumnValue(Of String)("N_Benef")
        End Get
        Set
            SetColumnValue("N_Benef", Value)
        End Set
    End Property

    Public Property NArquivoMorto As String
        Get
            Return GetColumnValue(Of String)("NArquivoMorto")
        End Get
        Set
            SetColumnValue("NArquivoMorto", Value)
        End Set
    End Property

    ''' <summary>
    ''' Nascimento is a DateTime. Read NascimentoHasValue first to know whether the column actually
    ''' holds a date.
    ''' </summary>
    Public Property Nascimento As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Nascimento")
        End Get
        Set
            SetColumnValue("Nascimento", Value)
        End Set
    End Property
    ''' <summary>
    ''' Setting this to False stores Nothing in Nascimento. Setting it to True leaves the column as
    ''' it was.
    ''' </summary>
    Public Property NascimentoHasValue As Boolean
        Get
            Return Not IsColumnNull("Nascimento")
        End Get
        Set
            If Not Value Then SetColumnValue("Nascimento", Nothing)
        End Set
    End Property

    ''' <summary>
    ''' NFiscal is an Integer whose nullness is reported by NFiscalHasValue below.
    ''' </summary>
    Public Property NFiscal As Integer
        Get
            Return GetColumnValue(Of Integer)("NFiscal")
        End Get
        Set
            SetColumnValue("NFiscal", Value)
        End Set
    End Property
    ''' <summary>
    ''' This clears NFiscal when given False. Otherwise it has no effect on the row.
    ''' </summary>
    Public Property NFiscalHasValue As Boolean
        Get
            Return Not IsColumnNull("NFiscal")
        End Get
        Set
            If Not Value Then SetColumnValue("NFiscal", Nothing)
        End Set
    End Property

    Public Property NFiscalMAE As Integer
        Get
            Return GetColumnValue(Of Integer)("NFiscalMAE")
        End Get
        Set
            SetColumnValue("NFiscalMAE", Value)
        End Set
    End Property

    Public Property NFiscalPAI As Integer
        Get
            Return GetColumnValue(Of Integer)("NFiscalPAI")
        End Get
        Set
            SetColumnValue("NFiscalPAI", Value)
        End Set
    End Property

    Public Property Nib As String
        Get
            Return GetColumnValue(Of String)("NIB")
        End Get
        Set
            SetColumnValue("NIB", Value)
        End Set
    End Property

    Public Property Nome As String
        Get
            Return GetColumnValue(Of String)("Nome")
        End Get
        Set
            SetColumnValue("Nome", Value)
        End Set
    End Property

    ''' <summary>
    ''' NumeroProcesso is Int32. NumeroProcessoColumn refers to this same column for query building.
    ''' </summary>
    Public Property NumeroProcesso As Integer
        Get
            Return GetColumnValue(Of Integer)("NumeroProcesso")
        End Get
        Set
            SetColumnValue("NumeroProcesso", Value)
        End Set
    End Property

    Public Property Pai As String
        Get
            Return GetColumnValue(Of String)("Pai")
        End Get
        Set
            SetColumnValue("Pai", Value)
        End Set
    End Property

    Public Property Passaporte As String
        Get
            Return GetColumnValue(Of String)("Passaporte")
        End Get
        Set
            SetColumnValue("Passaporte", Value)
        End Set
    End Property

    Public Property Residencia As String
        Get
            Return GetColumnValue(Of String)("Residencia")
        End Get
        Set
            SetColumnValue("Residencia", Value)
        End Set
    End Property

    Public Property Sexo As String
        Get
            Return GetColumnValue(Of String)("Sexo")
        End Get
        Set
            SetColumnValue("Sexo", Value)
        End Set
    End Property

    ''' <summary>
    ''' TELEFONE1 is spelled in capitals in BuildSchema, and this property uses that exact text. It
    ''' is a different column from Telemovel.
    ''' </summary>
    Public Property TELEFONE1 As String
        Get
            Return GetColumnValue(Of String)("TELEFONE1")
        End Get
        Set
            SetColumnValue("TELEFONE1", Value)
        End Set
    End Property

    Public Property Telemovel As String
        Get
            Return GetColumnValue(Of String)("Telemovel")
        End Get
        Set
            SetColumnValue("Telemovel", Value)
        End Set
    End Property

    Public Property Telemovel_Mae As String
        Get
            Return GetColumnValue(Of String)("Telemovel_Mae")
        End Get
        Set
            SetColumnValue("Telemovel_Mae", Value)
        End Set
    End Property

    Public Property Telemovel_Pai As String
        Get
            Return GetColumnValue(Of String)("Telemovel_Pai")
        End Get
        Set
            SetColumnValue("Telemovel_Pai", Value)
        End Set
    End Property
End Class

''' <summary>
''' This adds nothing to ActiveList, so loading, enumeration and indexing of IdentAluno rows all
''' come from the base generic list.
''' </summary>
Public Class IdentAlunoCollection
    Inherits ActiveList(Of IdentAluno, IdentAlunoCollection)
End Class

''' <summary>
''' Each row of D_LigacaoUtilizadorProfessor pairs one FK_Professor with one FK_Utilizador. Nothing
''' in this class stops the same pair, or the same professor with several users, from appearing in
''' more than one row.
''' </summary>
Public Class LigacaoUtilizadorProfessor
    Inherits ActiveRecord(Of LigacaoUtilizadorProfessor)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' This constructor loads by PK_LigacaoUtilizadorProfessor. This class has no property for that
    ''' column.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    ''' <summary>
    ''' Columns.Fk_Professor or Columns.Fk_Utilizador are the natural columnName values here. Both
    ''' are Int32 columns.
    ''' </summary>
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' The schema is built once and shared.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        Dim t As New TableSchema.Table("D_LigacaoUtilizadorProfessor", "SubSonicProviderIdentificacao")
        t.AddColumn("PK_LigacaoUtilizadorProfessor", DbType.Int32, True)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_Utilizador", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_Professor As String = "FK_Professor"
        Public Const Fk_Utilizador As String = "FK_Utilizador"
    End Class

    Public Property Fk_Professor As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Professor")
        End Get
        Set
            SetColumnValue("FK_Professor", Value)
        End Set
    End Property

    Public Property Fk_Utilizador As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Utilizador")
        End Get
        Set
            SetColumnValue("FK_Utilizador", Value)
        End Set
    End Property
End Class

''' <summary>
''' This is a typed list of LigacaoUtilizadorProfessor rows with no members of its own.
''' </summary>
Public Class LigacaoUtilizadorProfessorCollection
    Inherits ActiveList(Of LigacaoUtilizadorProfessor, LigacaoUtilizadorProfessorCollection)
End Class

''' <summary>
''' Each row of P_NotificacaoApagadaProfessorLog holds the columns of a NotificacaoProfessor row
''' except Apagado, ApagadoDestinatario and Data. It adds FK_NotificacaoProfessor, Ip and
''' Utilizador. There is no Columns class, so queries must name its columns by literal.
''' </summary>
Public Class NotificacaoApagadaProfessorLog
    Inherits ActiveRecord(Of NotificacaoApagadaProfessorLog)

    Public Sub New()
    End Sub
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' The schema is built once and shared by every instance.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        Dim t As New TableSchema.Table("P_NotificacaoApagadaProfessorLog", "SubSonicProviderIdentificacao")
        t.AddColumn("PK_NotificacaoApagadaProfessorLog", DbType.Int32, True)
        t.AddColumn("Assunto", DbType.String)
        ' FK_NotificacaoProfessor is Int32, the same type as PK_NotificacaoProfessor. It is the
        ' only column here tying a log row to a notification's key.
        t.AddColumn("FK_NotificacaoProfessor", DbType.Int32)
        t.AddColumn("FK_ProfessorAlunos", DbType.Int32)
        t.AddColumn("FK_ProfessorDestinatarioAlunos", DbType.Int32)
        t.AddColumn("FK_ProfessorDestinatarioProfissional", DbType.Int32)
        t.AddColumn("FK_ProfessorProfissional", DbType.Int32)
        ' Hora is a String here, as in NotificacaoProfessor, so its format is whatever the writer
        ' puts in.
        t.AddColumn("Hora", DbType.String)
        t.AddColumn("Ip", DbType.String)
        t.AddColumn("NIFProfessor", DbType.String)
        t.AddColumn("NIFProfessorDestinatario", DbType.String)
        t.AddColumn("Notificacao", DbType.String)
        ' Utilizador is text, not an Int32 key like FK_Utilizador in the email tables.
        t.AddColumn("Utilizador", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property Assunto As String
        Get
            Return GetColumnValue(Of String)("Assunto")
        End Get
        Set
            SetColumnValue("Assunto", Value)
        End Set
    End Property

    ''' <summary>
    ''' This reads FK_NotificacaoProfessor as a plain Integer with no null check.
    ''' </summary>
    Public Property Fk_NotificacaoProfessor As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_NotificacaoProfessor")
        End Get
        Set
            SetColumnValue("FK_NotificacaoProfessor", Value)
        End Set
    End Property

    Public Property Fk_ProfessorAlunos As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorAlunos")
        End Get
        Set
            SetColumnValue("FK_ProfessorAlunos", Value)
        End Set
    End Property

    Public Property Fk_ProfessorDestinatarioAlunos As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorDestinatarioAlunos")
        End Get
        Set
            SetColumnValue("FK_ProfessorDestinatarioAlunos", Value)
        End Set
    End Property

    Public Property Fk_ProfessorDestinatarioProfissional As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorDestinatarioProfissional")
        End Get
        Set
            SetColumnValue("FK_ProfessorDestinatarioProfissional", Value)
        End Set
    End Property

    Public Property Fk_ProfessorProfissional As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorProfissional")
        End Get
        Set
            SetColumnValue("FK_ProfessorProfissional", Value)
        End Set
    End Property

    Public Property Hora As String
        Get
            Return GetColumnValue(Of String)("Hora")
        End Get
        Set
            SetColumnValue("Hora", Value)
        End Set
    End Property

    Public Property Ip As String
        Get
            Return GetColumnValue(Of String)("Ip")
        End Get
        Set
            SetColumnValue("Ip", Value)
        End Set
    End Property

    Public Property NIFProfessor As String
        Get
            Return GetColumnValue(Of String)("NIFProfessor")
        End Get
        Set
            SetColumnValue("NIFProfessor", Value)
        End Set
    End Property

    Public Property NIFProfessorDestinatario As String
        Get
            Return GetColumnValue(Of String)("NIFProfessorDestinatario")
        End Get
        Set
            SetColumnValue("NIFProfessorDestinatario", Value)
        End Set
    End Property

    Public Property Notificacao As String
        Get
            Return GetColumnValue(Of String)("Notificacao")
        End Get
        Set
            SetColumnValue("Notificacao", Value)
        End Set
    End Property

    Public Property Utilizador As String
        Get
            Return GetColumnValue(Of String)("Utilizador")
        End Get
        Set
            SetColumnValue("Utilizador", Value)
        End Set
    End Property
End Class

''' <summary>
''' Each row of P_NotificacaoProfessor carries two independent deletion flags, Apagado and
''' ApagadoDestinatario, so one side can be marked without the other. The date is kept in Data as a
''' DateTime, while Hora is a separate String. There are four Int32 professor keys in Alunos and
''' Profissional pairs.
''' </summary>
Public Class NotificacaoProfessor
    Inherits ActiveRecord(Of NotificacaoProfessor)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' This constructor loads by PK_NotificacaoProfessor, which Pk_NotificacaoProfessor also
    ''' exposes.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' The schema is built once and shared.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        Dim t As New TableSchema.Table("P_NotificacaoProfessor", "SubSonicProviderIdentificacao")
        t.AddColumn("PK_NotificacaoProfessor", DbType.Int32, True)
        ' Apagado and ApagadoDestinatario are separate Boolean columns. Setting one leaves the row
        ' and the other flag untouched.
        t.AddColumn("Apagado", DbType.Boolean)
        t.AddColumn("ApagadoDestinatario", DbType.Boolean)
        t.AddColumn("Assunto", DbType.String)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("FK_ProfessorAlunos", DbType.Int32)
        t.AddColumn("FK_ProfessorDestinatarioAlunos", DbType.Int32)
        t.AddColumn("FK_ProfessorDestinatarioProfissional", DbType.Int32)
        t.AddColumn("FK_ProfessorProfissional", DbType.Int32)
        t.AddColumn("Hora", DbType.String)
        t.AddColumn("NIFProfessor", DbType.String)
        t.AddColumn("NIFProfessorDestinatario", DbType.String)
        t.AddColumn("Notificacao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Constants exist for the flags, the date, the four professor keys, Assunto and Notificacao.
    ''' Hora, NIFProfessor and NIFProfessorDestinatario must be named by literal.
    ''' </summary>
    Public Class Columns
        Public Const Apagado As String = "Apagado"
        Public Const ApagadoDestinatario As String = "ApagadoDestinatario"
        Public Const Assunto As String = "Assunto"
        Public Const Data As String = "Data"
        Public Const Fk_ProfessorAlunos As String = "FK_ProfessorAlunos"
        Public Const Fk_ProfessorDestinatarioAlunos As String = "FK_ProfessorDestinatarioAlunos"
        Public Const Fk_ProfessorDestinatarioProfissional As String = "FK_ProfessorDestinatarioProfissional"
        Public Const Fk_ProfessorProfissional As String = "FK_ProfessorProfissional"
        Public Const Notificacao As String = "Notificacao"
    End Class

    Public Property Pk_NotificacaoProfessor As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_NotificacaoProfessor")
        End Get
        Set
            SetColumnValue("PK_NotificacaoProfessor", Value)
        End Set
    End Property

    ''' <summary>
    ''' Apagado only flags the row. Writing it does not remove the row from P_NotificacaoProfessor.
    ''' </summary>
    Public Property Apagado As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Apagado")
        End Get
        Set
            SetColumnValue("Apagado", Value)
        End Set
    End Property

    Public Property ApagadoDestinatario As Boolean
        Get
            Return GetColumnValue(Of Boolean)("ApagadoDestinatario")
        End Get
        Set
            SetColumnValue("ApagadoDestinatario", Value)
        End Set
    End Property

    Public Property Assunto As String
        Get
            Return GetColumnValue(Of String)("Assunto")
        End Get
        Set
            SetColumnValue("Assunto", Value)
        End Set
    End Property

    ''' <summary>
    ''' Data has no HasValue pair, so a null date cannot be detected through this class.
    ''' </summary>
    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
        End Set
    End Property

    Public Property Fk_ProfessorAlunos As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorAlunos")
        End Get
        Set
            SetColumnValue("FK_ProfessorAlunos", Value)
        End Set
    End Property

    Public Property Fk_ProfessorDestinatarioAlunos As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorDestinatarioAlunos")
        End Get
        Set
            SetColumnValue("FK_ProfessorDestinatarioAlunos", Value)
        End Set
    End Property

    Public Property Fk_ProfessorDestinatarioProfissional As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorDestinatarioProfissional")
        End Get
        Set
            SetColumnValue("FK_ProfessorDestinatarioProfissional", Value)
        End Set
    End Property

    Public Property Fk_ProfessorProfissional As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorProfissional")
        End Get
        Set
            SetColumnValue("FK_ProfessorProfissional", Value)
        End Set
    End Property

    ''' <summary>
    ''' Hora is a String independent of Data. Keeping the two consistent is up to the caller.
    ''' </summary>
    Public Property Hora As String
        Get
            Return GetColumnValue(Of String)("Hora")
        End Get
        Set
            SetColumnValue("Hora", Value)
        End Set
    End Property

    Public Property NIFProfessor As String
        Get
            Return GetColumnValue(Of String)("NIFProfessor")
        End Get
        Set
            SetColumnValue("NIFProfessor", Value)
        End Set
    End Property

    Public Property NIFProfessorDestinatario As String
        Get
            Return GetColumnValue(Of String)("NIFProfessorDestinatario")
        End Get
        Set
            SetColumnValue("NIFProfessorDestinatario", Value)
        End Set
    End Property

    Public Property Notificacao As String
        Get
            Return GetColumnValue(Of String)("Notificacao")
        End Get
        Set
            SetColumnValue("Notificacao", Value)
        End Set
    End Property
End Class

''' <summary>
''' This is a typed list of NotificacaoProfessor rows whose behaviour comes entirely from
''' ActiveList.
''' </summary>
Public Class NotificacaoProfessorCollection
    Inherits ActiveList(Of NotificacaoProfessor, NotificacaoProfessorCollection)
End Class

''' <summary>
''' Each instance holds one row of D_Professor. The Apagado flag marks a row without removing it.
''' The key can be read through both Pk_Professor and IDProfessorDALIDEN.
''' </summary>
Public Class Professor
    Inherits ActiveRecord(Of Professor)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' This constructor loads by PK_Professor, the column flagged True in BuildSchema.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' Schema must stay declared before Fk_EscolaColumn, whose initialiser calls Schema.GetColumn.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        ' This table name is the same text as the constant Tables.Professor in DBModule.
        Dim t As New TableSchema.Table("D_Professor", "SubSonicProviderIdentificacao")
        t.AddColumn("PK_Professor", DbType.Int32, True)
        t.AddColumn("Apagado", DbType.Boolean)
        t.AddColumn("Email", DbType.String)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("Nome", DbType.String)
        t.AddColumn("NomeReduzido", DbType.String)
        ' NumeroContribuinte is a String, so leading zeros are kept, unlike the Int32 NFiscal
        ' columns in IdentAluno.
        t.AddColumn("NumeroContribuinte", DbType.String)
        t.AddColumn("NumID", DbType.String)
        t.AddColumn("ProfessorExternoEscola", DbType.Boolean)
        t.AddColumn("Telefone", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_Professor As String = "PK_Professor"
        Public Const Apagado As String = "Apagado"
        Public Const Fk_Escola As String = "FK_Escola"
        Public Const Nome As String = "Nome"
        Public Const NomeReduzido As String = "NomeReduzido"
        Public Const NumeroContribuinte As String = "NumeroContribuinte"
    End Class

    ''' <summary>
    ''' This is initialised after Schema by declaration order. It gives query builders the FK_Escola
    ''' column as a TableColumn object.
    ''' </summary>
    Public Shared ReadOnly Property Fk_EscolaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Escola")

    Public Property Pk_Professor As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_Professor")
        End Get
        Set
            SetColumnValue("PK_Professor", Value)
        End Set
    End Property

    ''' <summary>
    ''' Apagado flags the row but keeps it in D_Professor. Queries that should skip such rows must
    ''' filter on Columns.Apagado themselves.
    ''' </summary>
    Public Property Apagado As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Apagado")
        End Get
        Set
            SetColumnValue("Apagado", Value)
        End Set
    End Property

    Public Property Email As String
        Get
            Return GetColumnValue(Of String)("Email")
        End Get
        Set
            SetColumnValue("Email", Value)
        End Set
    End Property

    Public Property Fk_Escola As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Escola")
        End Get
        Set
            SetColumnValue("FK_Escola", Value)
        End Set
    End Property

    Public Property Nome As String
        Get
            Return GetColumnValue(Of String)("Nome")
        End Get
        Set
            SetColumnValue("Nome", Value)
        End Set
    End Property

    Public Property NomeReduzido As String
        Get
            Return GetColumnValue(Of String)("NomeReduzido")
        End Get
        Set
            SetColumnValue("NomeReduzido", Value)
        End Set
    End Property

    Public Property NumeroContribuinte As String
        Get
            Return GetColumnValue(Of String)("NumeroContribuinte")
        End Get
        Set
            SetColumnValue("NumeroContribuinte", Value)
        End Set
    End Property

    Public Property NumID As String
        Get
            Return GetColumnValue(Of String)("NumID")
        End Get
        Set
            SetColumnValue("NumID", Value)
        End Set
    End Property

    ''' <summary>
    ''' ProfessorExternoEscola is a plain Boolean column with no null check.
    ''' </summary>
    Public Property ProfessorExternoEscola As Boolean
        Get
            Return GetColumnValue(Of Boolean)("ProfessorExternoEscola")
        End Get
        Set
            SetColumnValue("ProfessorExternoEscola", Value)
        End Set
    End Property

    Public Property Telefone As String
        Get
            Return GetColumnValue(Of String)("Telefone")
        End Get
        Set
            SetColumnValue("Telefone", Value)
        End Set
    End Property

    ''' <summary>The same value as Pk_Professor.</summary>
    Public ReadOnly Property IDProfessorDALIDEN As Integer
        Get
            ' This reads "PK_Professor" directly instead of calling Pk_Professor. If the key
            ' column is ever renamed, this literal must change too. There is no setter, so the key
            ' can be written only through Pk_Professor.
            Return GetColumnValue(Of Integer)("PK_Professor")
        End Get
    End Property
End Class

''' <summary>
''' This is a typed list of Professor rows with no members beyond ActiveList.
''' </summary>
Public Class ProfessorCollection
    Inherits ActiveList(Of Professor, ProfessorCollection)
End Class

End Namespace
