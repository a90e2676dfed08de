' Data layer of the images and documents database (provider SubSonicProviderImagens). DB sits in a
' module, as in DALIDENT.
Imports SubSonic

Namespace Global.InovarRecorrenteDAL.DALIMAGENS

''' <summary>
''' Maps six tables of the images and documents database to SubSonic ActiveRecord classes. Each
''' class builds its TableSchema.Table once in a shared Schema property and returns that instance
''' from GetSchema, so loading, saving and queries all use the same column names and the
''' SubSonicProviderImagens connection entry. The typed properties read and write through
''' GetColumnValue and SetColumnValue by the column-name strings given in BuildSchema. A renamed
''' column must therefore be changed in the schema, in the property and in any Columns constant
''' together. The nested Columns classes expose some of those names as constants for queries built
''' through DB, and the one collection class holds many attachment records as a typed ActiveList.
''' </summary>
Public Module DBModule
    ''' <summary>Entry point of queries, the same as DAL.DB's: DB.Select(...).From(X.Schema)...</summary>
    Public Class DB
        Inherits Global.InovarRecorrenteDAL.DAL.DB
    End Class
End Module

''' <summary>
''' Attachment file of a teacher notification, stored as bytes with its name; each row points at its
''' notification through FK_NotificacaoProfessor. The key column PK_AnexosNotificacoesProfessores is
''' in the schema but has no typed property in this class.
''' </summary>
Public Class AnexosNotificacoesProfessore
    Inherits ActiveRecord(Of AnexosNotificacoesProfessore)

    ''' <summary>
    ''' Empty record to fill in for a new row; no database read happens here.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Loads the row whose key column equals keyID; every class in this file has these same three
    ''' constructors.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    ''' <summary>
    ''' Loads a row by the value of one column, named as in BuildSchema and not by its property
    ''' name, for example New AnexosNotificacoesProfessore("FK_NotificacaoProfessor", 12).
    ''' </summary>
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' Built once per type on first use; GetSchema hands this same instance to the base class, so
    ''' every record and query of the type shares one table description.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        ' The second argument is the provider name, which ties this table to the
        ' SubSonicProviderImagens connection entry.
        Dim t As New TableSchema.Table("I_AnexosNotificacoesProfessores", "SubSonicProviderImagens")
        ' True is passed only for the key column; no other column of any table in this file gets
        ' it.
        t.AddColumn("PK_AnexosNotificacoesProfessores", DbType.Int32, True)
        ' Binary column holding the whole attachment file, read and written as a Byte array.
        t.AddColumn("FicheiroAnexo", DbType.Binary)
        t.AddColumn("FK_NotificacaoProfessor", DbType.Int32)
        t.AddColumn("NomeAnexo", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Column names as constants for building queries; each must equal its string in BuildSchema,
    ''' and the compiler cannot check that the two agree.
    ''' </summary>
    Public Class Columns
        Public Const Fk_NotificacaoProfessor As String = "FK_NotificacaoProfessor"
    End Class

    Public Property FicheiroAnexo As Byte()
        Get
            ' Reads by column name, so this string must match BuildSchema exactly; a typo here
            ' compiles without complaint.
            Return GetColumnValue(Of Byte())("FicheiroAnexo")
        End Get
        Set
            SetColumnValue("FicheiroAnexo", Value)
        End Set
    End Property

    ''' <summary>
    ''' Integer reference to the notification that owns this attachment.
    ''' </summary>
    Public Property Fk_NotificacaoProfessor As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_NotificacaoProfessor")
        End Get
        Set
            SetColumnValue("FK_NotificacaoProfessor", Value)
        End Set
    End Property

    Public Property NomeAnexo As String
        Get
            Return GetColumnValue(Of String)("NomeAnexo")
        End Get
        Set
            SetColumnValue("NomeAnexo", Value)
        End Set
    End Property
End Class

Public Class AnexosNotificacoesProfessoreCollection
    Inherits ActiveList(Of AnexosNotificacoesProfessore, AnexosNotificacoesProfessoreCollection)
End Class

''' <summary>
''' Document filed for a student through FK_Aluno, with its subject, date, Entidade text, file name
''' and the file bytes in Documento.
''' </summary>
Public Class DocumentosAluno
    Inherits ActiveRecord(Of DocumentosAluno)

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
        Dim t As New TableSchema.Table("I_DocumentosAluno", "SubSonicProviderImagens")
        t.AddColumn("PK_DocumentoAluno", DbType.Int32, True)
        t.AddColumn("Assunto", DbType.String)
        t.AddColumn("DataDocumento", DbType.DateTime)
        t.AddColumn("Documento", DbType.Binary)
        t.AddColumn("Entidade", DbType.String)
        t.AddColumn("FK_Aluno", DbType.Int32)
        t.AddColumn("NomeFicheiro", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const DataDocumento As String = "DataDocumento"
        Public Const Fk_Aluno As String = "FK_Aluno"
    End Class

    ''' <summary>
    ''' Unlike the two attachment classes, this one exposes its key, so callers can read and set it
    ''' as a typed Integer.
    ''' </summary>
    Public Property Pk_DocumentoAluno As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_DocumentoAluno")
        End Get
        Set
            SetColumnValue("PK_DocumentoAluno", Value)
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

    Public Property DataDocumento As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataDocumento")
        End Get
        Set
            SetColumnValue("DataDocumento", Value)
        End Set
    End Property

    Public Property Documento As Byte()
        Get
            Return GetColumnValue(Of Byte())("Documento")
        End Get
        Set
            SetColumnValue("Documento", Value)
        End Set
    End Property

    Public Property Entidade As String
        Get
            Return GetColumnValue(Of String)("Entidade")
        End Get
        Set
            SetColumnValue("Entidade", Value)
        End Set
    End Property

    Public Property Fk_Aluno As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Aluno")
        End Get
        Set
            SetColumnValue("FK_Aluno", Value)
        End Set
    End Property

    Public Property NomeFicheiro As String
        Get
            Return GetColumnValue(Of String)("NomeFicheiro")
        End Get
        Set
            SetColumnValue("NomeFicheiro", Value)
        End Set
    End Property
End Class

''' <summary>
''' Document attached to a summary through FK_Sumario, with a description, file name and bytes; its
''' key column is named PK_DocumentoSumarioProfissional, not after the table.
''' </summary>
Public Class DocumentosSumariosRecorrente
    Inherits ActiveRecord(Of DocumentosSumariosRecorrente)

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
        Dim t As New TableSchema.Table("I_DocumentosSumariosRecorrente", "SubSonicProviderImagens")
        t.AddColumn("PK_DocumentoSumarioProfissional", DbType.Int32, True)
        t.AddColumn("Descricao", DbType.String)
        t.AddColumn("Documento", DbType.Binary)
        t.AddColumn("FK_Sumario", DbType.Int32)
        t.AddColumn("NomeFicheiro", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Unlike the other Columns classes, this one also names the key and the file name, so queries
    ''' can refer to them by constant.
    ''' </summary>
    Public Class Columns
        Public Const Pk_DocumentoSumarioProfissional As String = "PK_DocumentoSumarioProfissional"
        Public Const Fk_Sumario As String = "FK_Sumario"
        Public Const NomeFicheiro As String = "NomeFicheiro"
    End Class

    Public Property Pk_DocumentoSumarioProfissional As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_DocumentoSumarioProfissional")
        End Get
        Set
            SetColumnValue("PK_DocumentoSumarioProfissional", Value)
        End Set
    End Property

    Public Property Descricao As String
        Get
            Return GetColumnValue(Of String)("Descricao")
        End Get
        Set
            SetColumnValue("Descricao", Value)
        End Set
    End Property

    Public Property Documento As Byte()
        Get
            Return GetColumnValue(Of Byte())("Documento")
        End Get
        Set
            SetColumnValue("Documento", Value)
        End Set
    End Property

    Public Property Fk_Sumario As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Sumario")
        End Get
        Set
            SetColumnValue("FK_Sumario", Value)
        End Set
    End Property

    Public Property NomeFicheiro As String
        Get
            Return GetColumnValue(Of String)("NomeFicheiro")
        End Get
        Set
            SetColumnValue("NomeFicheiro", Value)
        End Set
    End Property
End Class

''' <summary>
''' Attachment of a sent e-mail, laid out like the teacher-notification attachment but pointing at
''' FK_EmailEnviado; here too the key has no typed property.
''' </summary>
Public Class EmailEnviadoAnexo
    Inherits ActiveRecord(Of EmailEnviadoAnexo)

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
        Dim t As New TableSchema.Table("I_EmailEnviadoAnexos", "SubSonicProviderImagens")
        t.AddColumn("PK_EmailEnviadoAnexo", DbType.Int32, True)
        t.AddColumn("FicheiroAnexo", DbType.Binary)
        t.AddColumn("FK_EmailEnviado", DbType.Int32)
        t.AddColumn("NomeAnexo", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_EmailEnviado As String = "FK_EmailEnviado"
    End Class

    Public Property FicheiroAnexo As Byte()
        Get
            Return GetColumnValue(Of Byte())("FicheiroAnexo")
        End Get
        Set
            SetColumnValue("FicheiroAnexo", Value)
        End Set
    End Property

    Public Property Fk_EmailEnviado As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_EmailEnviado")
        End Get
        Set
            SetColumnValue("FK_EmailEnviado", Value)
        End Set
    End Property

    Public Property NomeAnexo As String
        Get
            Return GetColumnValue(Of String)("NomeAnexo")
        End Get
        Set
            SetColumnValue("NomeAnexo", Value)
        End Set
    End Property
End Class

''' <summary>
''' Image of a student, held as bytes in the Imagem column and linked through FK_Aluno.
''' </summary>
Public Class Imagem
    Inherits ActiveRecord(Of Imagem)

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
        Dim t As New TableSchema.Table("I_Imagem", "SubSonicProviderImagens")
        t.AddColumn("PK_Imagem", DbType.Int32, True)
        t.AddColumn("FK_Aluno", DbType.Int32)
        t.AddColumn("Imagem", DbType.Binary)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_Aluno As String = "FK_Aluno"
        ''' <summary>
        ''' The constant and the property are called ImagemX while the column stays "Imagem", so
        ''' code that names the column must pass this constant or the plain string, not the property
        ''' name.
        ''' </summary>
        Public Const ImagemX As String = "Imagem"
    End Class

    ''' <summary>
    ''' Shared initialisers run in the order they are written, so this line must stay below Schema.
    ''' Moved above it, Schema would still be Nothing here, and GetColumn would throw when the type
    ''' is first used.
    ''' </summary>
    Public Shared ReadOnly Property Fk_AlunoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Aluno")

    Public Property Pk_Imagem As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_Imagem")
        End Get
        Set
            SetColumnValue("PK_Imagem", Value)
        End Set
    End Property

    Public Property Fk_Aluno As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Aluno")
        End Get
        Set
            SetColumnValue("FK_Aluno", Value)
        End Set
    End Property

    ''' <summary>
    ''' Maps the column "Imagem"; see the ImagemX constant.
    ''' </summary>
    Public Property ImagemX As Byte()
        Get
            Return GetColumnValue(Of Byte())("Imagem")
        End Get
        Set
            SetColumnValue("Imagem", Value)
        End Set
    End Property
End Class

''' <summary>
''' Report logos for one school through FK_Escola: four image columns plus the Boolean
''' LogotipoEscolaDireita. FK_Escola has a constant but no typed property in this class.
''' </summary>
Public Class LogotiposRelatoriosRecorrente
    Inherits ActiveRecord(Of LogotiposRelatoriosRecorrente)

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
        Dim t As New TableSchema.Table("I_LogotiposRelatoriosRecorrente", "SubSonicProviderImagens")
        t.AddColumn("PK_LogotiposRelatoriosRecorrente", DbType.Int32, True)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("LogotipoEscola", DbType.Binary)
        ' The only column in this file with a companion HasValue property.
        t.AddColumn("LogotipoEscolaDireita", DbType.Boolean)
        t.AddColumn("LogotipoFundoSocialEuropeu", DbType.Binary)
        t.AddColumn("LogotipoMinisterio", DbType.Binary)
        t.AddColumn("LogotipoMinisterioTrabalho", DbType.Binary)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_Escola As String = "FK_Escola"
        Public Const LogotipoEscola As String = "LogotipoEscola"
        Public Const LogotipoFundoSocialEuropeu As String = "LogotipoFundoSocialEuropeu"
        Public Const LogotipoMinisterio As String = "LogotipoMinisterio"
        Public Const LogotipoMinisterioTrabalho As String = "LogotipoMinisterioTrabalho"
    End Class

    Public Property LogotipoEscola As Byte()
        Get
            Return GetColumnValue(Of Byte())("LogotipoEscola")
        End Get
        Set
            SetColumnValue("LogotipoEscola", Value)
        End Set
    End Property

    ''' <summary>
    ''' A Boolean cannot hold null, so this getter alone cannot show that the column is empty; check
    ''' LogotipoEscolaDireitaHasValue first.
    ''' </summary>
    Public Property LogotipoEscolaDireita As Boolean
        Get
            Return GetColumnValue(Of Boolean)("LogotipoEscolaDireita")
        End Get
        Set
            SetColumnValue("LogotipoEscolaDireita", Value)
        End Set
    End Property
    ''' <summary>
    ''' Reports whether the flag column holds a value. Setting False writes Nothing to clear the
    ''' column. Setting True does nothing, so to store a value assign LogotipoEscolaDireita instead:
    ''' after LogotipoEscolaDireita = True, this property reads True.
    ''' </summary>
    Public Property LogotipoEscolaDireitaHasValue As Boolean
        Get
            Return Not IsColumnNull("LogotipoEscolaDireita")
        End Get
        Set
            If Not Value Then SetColumnValue("LogotipoEscolaDireita", Nothing)
        End Set
    End Property

    Public Property LogotipoFundoSocialEuropeu As Byte()
        Get
            Return GetColumnValue(Of Byte())("LogotipoFundoSocialEuropeu")
        End Get
        Set
            SetColumnValue("LogotipoFundoSocialEuropeu", Value)
        End Set
    End Property

    Public Property LogotipoMinisterio As Byte()
        Get
            Return GetColumnValue(Of Byte())("LogotipoMinisterio")
        End Get
        Set
            SetColumnValue("LogotipoMinisterio", Value)
        End Set
    End Property

    Public Property LogotipoMinisterioTrabalho As Byte()
        Get
            Return GetColumnValue(Of Byte())("LogotipoMinisterioTrabalho")
        End Get
        Set
            SetColumnValue("LogotipoMinisterioTrabalho", Value)
        End Set
    End Property
End Class

End Namespace
