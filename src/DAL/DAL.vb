' Data layer of the recurrent-teaching database (provider SubSonicProviderInovarRecorrente), written
' against the SubSonic stand-in: per table a record class (ActiveRecord) with only the columns the
' services use, a collection class where the services use one, plus DB (query entry) and Tables.
' Columns.X holds the database column name of property X.
Imports SubSonic

Namespace Global.InovarRecorrenteDAL.DAL

''' <summary>Entry point of queries: DB.Select(...).From(X.Schema)..., DB.Delete().From(X.Schema)...</summary>
Public Class DB
    ''' <summary>
    ''' Each overload builds and returns a new query object, so two query chains started from DB
    ''' never share state, and changing one leaves the other as it was. DB.Select() with no
    ''' arguments binds to this parameterless form. If it were removed, a call with no arguments
    ''' would fit all three ParamArray overloads equally in their expanded form and would not
    ''' compile.
    ''' </summary>
    Public Shared Function [Select]() As SubSonic.Select
        Return New SubSonic.Select()
    End Function
    ''' <summary>
    ''' Takes database column names as plain strings, for example Curso.Columns.Nome, which holds
    ''' "Nome". Because of ParamArray, the caller can pass either a list of names or a ready String
    ''' array. The names go on unchanged, so nothing at this point checks a misspelt name against
    ''' any schema.
    ''' </summary>
    Public Shared Function [Select](ParamArray columns As String()) As SubSonic.Select
        Return New SubSonic.Select(columns)
    End Function
    ''' <summary>
    ''' Starts a query whose select list is made of aggregates. The three ParamArray overloads
    ''' differ only in element type, and the compiler picks one from the argument types. One call
    ''' therefore cannot mix aggregates with strings or with TableColumn objects.
    ''' </summary>
    Public Shared Function [Select](ParamArray aggregates As SubSonic.Aggregate()) As SubSonic.Select
        Return New SubSonic.Select(aggregates)
    End Function
    ''' <summary>
    ''' Takes column objects such as Curso.NomeColumn or Turma.Pk_TurmaColumn. Each record class
    ''' gets these by calling GetColumn on its own shared Schema. Passing them keeps the column
    ''' spelling tied to what BuildSchema declared, rather than to a string typed by hand at the
    ''' call site.
    ''' </summary>
    Public Shared Function [Select](ParamArray columns As TableSchema.TableColumn()) As SubSonic.Select
        Return New SubSonic.Select(columns)
    End Function
    ''' <summary>
    ''' Returns a fresh delete builder with no table and no condition. Nothing here limits which
    ''' rows are affected: the table and any restriction come only from the calls chained after it.
    ''' </summary>
    Public Shared Function Delete() As SubSonic.Delete
        Return New SubSonic.Delete()
    End Function
End Class

''' <summary>Database table names, for SQL written as text.</summary>
Public Class Tables
    ''' <summary>
    ''' Each value in this class repeats a table name that is also passed to a TableSchema.Table
    ''' constructor in this namespace. This one matches the string in
    ''' ClasseProfissaoMISI.BuildSchema. The two spellings are separate constants, so renaming a
    ''' table means editing both places, or text SQL and the record class will point at different
    ''' tables.
    ''' </summary>
    Public Const ClasseProfissaoMISI As String = "D_ClasseProfissaoMISI"
    Public Const ConcelhosMISI As String = "D_ConcelhosMISI"
    ''' <summary>
    ''' Same string as the one Disciplina.BuildSchema passes. SQL written as text over
    ''' "C_Disciplina" can take its column names from Disciplina.Columns, which keeps both halves of
    ''' the statement in step.
    ''' </summary>
    Public Const Disciplina As String = "C_Disciplina"
    Public Const DistribuicaoCurricular As String = "C_DistribuicaoCurricular"
    Public Const DistritosMISI As String = "D_DistritosMISI"
    Public Const FreguesiasMISI As String = "D_FreguesiasMISI"
    ''' <summary>
    ''' The constant is named HorarioData, but the table it holds is the plural "M_HorarioDatas".
    ''' That is also the string HorarioData.BuildSchema uses, so text SQL must use this value and
    ''' not the class name.
    ''' </summary>
    Public Const HorarioData As String = "M_HorarioDatas"
    Public Const Matricula As String = "M_Matricula"
    Public Const MatriculaComportamentoAluno As String = "M_MatriculaComportamentoAluno"
    Public Const MatrizCurricular As String = "C_MatrizCurricular"
    Public Const NomeAnoEscolar As String = "D_NomeAnoEscolar"
    ''' <summary>
    ''' Matches the table of the OfertaCurricular class. OfertaTurno, named two lines below, has its
    ''' own table "M_OfertaTurno", and the two names differ only in the last word.
    ''' </summary>
    Public Const OfertaCurricular As String = "M_OfertaCurricular"
    Public Const OfertaTurno As String = "M_OfertaTurno"
    Public Const ProfessorAgenda As String = "P_ProfessorAgenda"
    Public Const ProfessorSumario As String = "P_ProfessorSumario"
    Public Const ProfessorTurno As String = "P_ProfessorTurno"
    ''' <summary>
    ''' The constant name ends in Postai, while its value is the upper-case "T_CODIGOS_POSTAIS".
    ''' That value is the exact string T_Codigos_Postai.BuildSchema uses, so keep this spelling when
    ''' writing SQL by hand.
    ''' </summary>
    Public Const T_Codigos_Postai As String = "T_CODIGOS_POSTAIS"
    ''' <summary>
    ''' "M_Turma" is the table behind the Turma record class. Text queries against it can use
    ''' Turma.Columns for column names such as "PK_Turma" and "AnoLectivo".
    ''' </summary>
    Public Const Turma As String = "M_Turma"
End Class

''' <summary>
''' Record class for the M_ActasDireccaoCurso table. Its schema declares eight columns, but only
''' Data has a typed property, with a null check beside it. Acta, FK_Curso, FK_Presidente,
''' FK_Secretario, Hora and ActaBloqueada are reached by column name, and four names are listed in
''' Columns. Passing the class itself as the type argument of ActiveRecord lets the inherited
''' members work in terms of ActasDireccaoCurso.
''' </summary>
Public Class ActasDireccaoCurso
    Inherits ActiveRecord(Of ActasDireccaoCurso)

    ''' <summary>
    ''' Builds a record without reading any row. Its column values start as ActiveRecord sets them
    ''' for a new record, and callers fill them through the property setters.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Loads one row by its key. keyID is typed Object, so the compiler accepts any value; whether
    ''' it fits the Int32 PK_ActaDireccaoCurso column only shows when LoadByKey runs.
    ''' </summary>
    Public Sub New(keyID As Object)
        LoadByKey(keyID)
    End Sub
    ''' <summary>
    ''' Loads by a column other than the key. columnName is the database spelling, for example
    ''' ActasDireccaoCurso.Columns.Fk_Curso ("FK_Curso"), and columnValue is the value to match. The
    ''' name travels as text, so a misspelling compiles without complaint.
    ''' </summary>
    Public Sub New(columnName As String, columnValue As Object)
        LoadByParam(columnName, columnValue)
    End Sub

    ''' <summary>
    ''' The property is shared, so BuildSchema runs once for the class while its shared initializers
    ''' run, not once per record. Every instance, and every query that names
    ''' ActasDireccaoCurso.Schema, uses this single Table object.
    ''' </summary>
    Public Shared ReadOnly Property Schema As TableSchema.Table = BuildSchema()
    Private Shared Function BuildSchema() As TableSchema.Table
        ' The first argument is the database table and the second is the provider string. Every
        ' record class in this namespace passes the same provider string.
        Dim t As New TableSchema.Table("M_ActasDireccaoCurso", "SubSonicProviderInovarRecorrente")
        ' Only this first column gets True as the third AddColumn argument; every other column
        ' here uses the two-argument form. The DbType given should agree with the type the
        ' matching property reads, for example Int32 with Integer, or DateTime with DateTime for
        ' Data.
        t.AddColumn("PK_ActaDireccaoCurso", DbType.Int32, True)
        t.AddColumn("Acta", DbType.String)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("FK_Curso", DbType.Int32)
        t.AddColumn("FK_Presidente", DbType.Int32)
        t.AddColumn("FK_Secretario", DbType.Int32)
        t.AddColumn("Hora", DbType.String)
        t.AddColumn("ActaBloqueada", DbType.Boolean)
        Return t
    End Function
    ''' <summary>
    ''' ActiveRecord calls this override to find the table and its columns. Returning the shared
    ''' Schema means the base class sees the same column list as any code that uses
    ''' ActasDireccaoCurso.Schema directly.
    ''' </summary>
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Constants that give the exact database spelling of four of the eight columns, for
    ''' LoadByParam calls and query conditions. They are compile-time constants, so moving this
    ''' nested class within the record class changes nothing.
    ''' </summary>
    Public Class Columns
        Public Const Pk_ActaDireccaoCurso As String = "PK_ActaDireccaoCurso"
        Public Const Acta As String = "Acta"
        Public Const Data As String = "Data"
        Public Const Fk_Curso As String = "FK_Curso"
    End Class

    ''' <summary>
    ''' The getter asks ActiveRecord for the stored Data value converted to DateTime. The setter
    ''' stores the new value under the same "Data" name that BuildSchema declared.
    ''' </summary>
    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
        End Set
    End Property
    ''' <summary>
    ''' Tells whether Data holds a value: the getter is True exactly when IsColumnNull("Data") is
    ''' False. Because the getter reads the column itself, it reflects an assignment to Data at
    ''' once, even before anything is written back.
    ''' </summary>
    Public Property DataHasValue As Boolean
        Get
            Return Not IsColumnNull("Data")
        End Get
        Set
            ' Only False has an effect here: it stores Nothing, which makes Data null. Assigning
            ' True leaves the column as it was, so a null Data stays null until a date is assigned
            ' through Data, after which DataHasValue reads True.
            If Not Value Then SetColumnValue("Data", Nothing)
        End Set
    End Property
End Class

''' <summary>
''' Record class over "M_ActasDireccaoCursoOrdemTrabalhos". The class name is singular, while the
''' table and its key column are plural. It declares three columns and no typed properties, so
''' values are read and written by column name; Columns spells the key and FK_ActaDireccaoCurso.
''' </summary>
Public Class ActasDireccaoCursoOrdemTrabalho
    Inherits ActiveRecord(Of ActasDireccaoCursoOrdemTrabalho)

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
        Dim t As New TableSchema.Table("M_ActasDireccaoCursoOrdemTrabalhos", "SubSonicProviderInovarRecorrente")
        ' The key column keeps the plural "OrdemTrabalhos" ending of the table, so
        ' Columns.Pk_ActaDireccaoCursoOrdemTrabalhos must be spelled out in full when it is used
        ' as a query condition.
        t.AddColumn("PK_ActaDireccaoCursoOrdemTrabalhos", DbType.Int32, True)
        t.AddColumn("FK_ActaDireccaoCurso", DbType.Int32)
        t.AddColumn("OrdemTrabalhos", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_ActaDireccaoCursoOrdemTrabalhos As String = "PK_ActaDireccaoCursoOrdemTrabalhos"
        ''' <summary>
        ''' FK_ActaDireccaoCurso has the same spelling here as in
        ''' ActasDireccaoCursoOutrosElemento.Columns, so a filter built on this name works against
        ''' either table.
        ''' </summary>
        Public Const Fk_ActaDireccaoCurso As String = "FK_ActaDireccaoCurso"
    End Class
End Class

''' <summary>
''' Record class over M_ActasDireccaoCursoOutrosElementos, with four columns and no typed
''' properties. Disciplina and Professor are declared as String here, not Int32, so a condition on
''' them compares text rather than keys.
''' </summary>
Public Class ActasDireccaoCursoOutrosElemento
    Inherits ActiveRecord(Of ActasDireccaoCursoOutrosElemento)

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
        Dim t As New TableSchema.Table("M_ActasDireccaoCursoOutrosElementos", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ActaDireccaoCursoOutrosElementos", DbType.Int32, True)
        t.AddColumn("Disciplina", DbType.String)
        t.AddColumn("FK_ActaDireccaoCurso", DbType.Int32)
        t.AddColumn("Professor", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        ''' <summary>
        ''' Inside this nested Columns class, the constant named Disciplina hides the Disciplina
        ''' record class of the same namespace. Code written here that needs the class must qualify
        ''' it.
        ''' </summary>
        Public Const Disciplina As String = "Disciplina"
        Public Const Fk_ActaDireccaoCurso As String = "FK_ActaDireccaoCurso"
    End Class
End Class

''' <summary>
''' Record class for D_Alineas. Each of its three columns has a read/write property, and Pk_Alineas
''' is a read-only alias of the key. There is no Columns class, so code that filters on these
''' columns writes "PK_Alinea", "Descricao" or "Sigla" itself.
''' </summary>
Public Class Alinea
    Inherits ActiveRecord(Of Alinea)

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
        Dim t As New TableSchema.Table("D_Alineas", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Alinea", DbType.Int32, True)
        t.AddColumn("Descricao", DbType.String)
        t.AddColumn("Sigla", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Reads and writes the key column directly. After Pk_Alinea = 5, both this property and
    ''' Pk_Alineas return 5, because both go to "PK_Alinea".
    ''' </summary>
    Public Property Pk_Alinea As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_Alinea")
        End Get
        Set
            SetColumnValue("PK_Alinea", Value)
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

    Public Property Sigla As String
        Get
            Return GetColumnValue(Of String)("Sigla")
        End Get
        Set
            SetColumnValue("Sigla", Value)
        End Set
    End Property

    ''' <summary>The same value as Pk_Alinea.</summary>
    Public ReadOnly Property Pk_Alineas As Integer
        Get
            ' Read-only: there is no setter, so an assignment has to go through Pk_Alinea. The
            ' column name here is the singular "PK_Alinea", not a plural form that the property
            ' name might suggest.
            Return GetColumnValue(Of Integer)("PK_Alinea")
        End Get
    End Property
End Class

''' <summary>
''' A typed list of Alinea records with no members of its own. It passes itself as the second type
''' argument of ActiveList, so members that ActiveList declares in terms of that parameter deal in
''' AlineaCollection.
''' </summary>
Public Class AlineaCollection
    Inherits ActiveList(Of Alinea, AlineaCollection)
End Class

''' <summary>
''' Record class for D_AnoLectivo. Each of its twelve columns has a typed property, and each of the
''' six period dates has a HasValue companion. Three shared column objects give queries typed
''' handles on the key, Ano and FK_Escola.
''' </summary>
Public Class AnoLectivo
    Inherits ActiveRecord(Of AnoLectivo)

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
        Dim t As New TableSchema.Table("D_AnoLectivo", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_AnoLectivo", DbType.Int32, True)
        t.AddColumn("Activo", DbType.Boolean)
        t.AddColumn("Ano", DbType.Int32)
        t.AddColumn("AnoLectivo", DbType.String)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("P1DataFim", DbType.DateTime)
        t.AddColumn("P1DataInicio", DbType.DateTime)
        t.AddColumn("P2DataFim", DbType.DateTime)
        t.AddColumn("P2DataInicio", DbType.DateTime)
        t.AddColumn("P3DataFim", DbType.DateTime)
        t.AddColumn("P3DataInicio", DbType.DateTime)
        ' PeriodoActivo is an Int32 column read through a plain Integer property. No null check
        ' sits beside it, unlike the six date columns above it.
        t.AddColumn("PeriodoActivo", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Four of the twelve column names, all with exactly the spelling used in BuildSchema; only the
    ''' property-style names change the case of PK_ and FK_.
    ''' </summary>
    Public Class Columns
        Public Const Pk_AnoLectivo As String = "PK_AnoLectivo"
        Public Const Activo As String = "Activo"
        Public Const Ano As String = "Ano"
        Public Const Fk_Escola As String = "FK_Escola"
    End Class

    ''' <summary>
    ''' These shared properties call Schema.GetColumn while the class's shared initializers run, and
    ''' those run in declaration order. Schema is declared above them, so it is already built at
    ''' that point. If one of these lines were moved above Schema, GetColumn would be called on a
    ''' Schema that is still Nothing.
    ''' </summary>
    Public Shared ReadOnly Property Pk_AnoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_AnoLectivo")
    ''' <summary>
    ''' Column object for Ano, for the DB.Select overload and query methods that take a TableColumn
    ''' rather than a string.
    ''' </summary>
    Public Shared ReadOnly Property AnoColumn As TableSchema.TableColumn = Schema.GetColumn("Ano")
    Public Shared ReadOnly Property Fk_EscolaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Escola")

    Public Property Pk_AnoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_AnoLectivo")
        End Get
        Set
            SetColumnValue("PK_AnoLectivo", Value)
        End Set
    End Property

    Public Property Activo As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Activo")
        End Get
        Set
            SetColumnValue("Activo", Value)
        End Set
    End Property

    Public Property Ano As Integer
        Get
            Return GetColumnValue(Of Integer)("Ano")
        End Get
        Set
            SetColumnValue("Ano", Value)
        End Set
    End Property

    ''' <summary>
    ''' The property is named AnoLectivoX, but the column is "AnoLectivo", the same word as the
    ''' class name. Code that goes through column names must use "AnoLectivo", and Columns has no
    ''' constant for it.
    ''' </summary>
    Public Property AnoLectivoX As String
        Get
            Return GetColumnValue(Of String)("AnoLectivo")
        End Get
        Set
            SetColumnValue("AnoLectivo", Value)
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
    ''' Like the other five period dates, this is read as a plain DateTime. The companion
    ''' P1DataFimHasValue is how a caller tells whether the column holds a date at all.
    ''' </summary>
    Public Property P1DataFim As DateTime
        Get
            Return GetColumnValue(Of DateTime)("P1DataFim")
        End Get
        Set
            SetColumnValue("P1DataFim", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while the P1DataFim column is not null. Assigning False nulls only P1DataFim;
    ''' P1DataInicio and the other four dates each need their own companion set.
    ''' </summary>
    Public Property P1DataFimHasValue As Boolean
        Get
            Return Not IsColumnNull("P1DataFim")
        End Get
        Set
            ' Because only False triggers a write, P1DataFimHasValue = True on a record whose
            ' P1DataFim is null keeps it null. Assigning a DateTime to P1DataFim is what makes
            ' this companion read True.
            If Not Value Then SetColumnValue("P1DataFim", Nothing)
        End Set
    End Property

    Public Property P1DataInicio As DateTime
        Get
            Return GetColumnValue(Of DateTime)("P1DataInicio")
        End Get
        Set
            SetColumnValue("P1DataInicio", Value)
        End Set
    End Property
    Public Property P1DataInicioHasValue As Boolean
        Get
            Return Not IsColumnNull("P1DataInicio")
        End Get
        Set
            If Not Value Then SetColumnValue("P1DataInicio", Nothing)
        End Set
    End Property

    Public Property P2DataFim As DateTime
        Get
            Return GetColumnValue(Of DateTime)("P2DataFim")
        End Get
        Set
            SetColumnValue("P2DataFim", Value)
        End Set
    End Property
    Public Property P2DataFimHasValue As Boolean
        Get
            Return Not IsColumnNull("P2DataFim")
        End Get
        Set
            If Not Value Then SetColumnValue("P2DataFim", Nothing)
        End Set
    End Property

    Public Property P2DataInicio As DateTime
        Get
            Return GetColumnValue(Of DateTime)("P2DataInicio")
        End Get
        Set
            SetColumnValue("P2DataInicio", Value)
        End Set
    End Property
    Public Property P2DataInicioHasValue As Boolean
        Get
            Return Not IsColumnNull("P2DataInicio")
        End Get
        Set
            If Not Value Then SetColumnValue("P2DataInicio", Nothing)
        End Set
    End Property

    Public Property P3DataFim As DateTime
        Get
            Return GetColumnValue(Of DateTime)("P3DataFim")
        End Get
        Set
            SetColumnValue("P3DataFim", Value)
        End Set
    End Property
    Public Property P3DataFimHasValue As Boolean
        Get
            Return Not IsColumnNull("P3DataFim")
        End Get
        Set
            If Not Value Then SetColumnValue("P3DataFim", Nothing)
        End Set
    End Property

    Public Property P3DataInicio As DateTime
        Get
            Return GetColumnValue(Of DateTime)("P3DataInicio")
        End Get
        Set
            SetColumnValue("P3DataInicio", Value)
        End Set
    End Property
    ''' <summary>
    ''' Same companion pattern for the third start date. Clearing it leaves P3DataFim untouched, so
    ''' a record can end up with an end date and no start date unless the caller clears both.
    ''' </summary>
    Public Property P3DataInicioHasValue As Boolean
        Get
            Return Not IsColumnNull("P3DataInicio")
        End Get
        Set
            If Not Value Then SetColumnValue("P3DataInicio", Nothing)
        End Set
    End Property

    Public Property PeriodoActivo As Integer
        Get
            Return GetColumnValue(Of Integer)("PeriodoActivo")
        End Get
        Set
            SetColumnValue("PeriodoActivo", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_AnoLectivoTempoLectivo, with five columns. Four of them have typed
''' properties; the key is reached through Columns or Pk_AnoLectivoTempoLectivoColumn. Tempo is the
''' only column with a null check, and the two hour columns are strings.
''' </summary>
Public Class AnoLectivoTempoLectivo
    Inherits ActiveRecord(Of AnoLectivoTempoLectivo)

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
        Dim t As New TableSchema.Table("D_AnoLectivoTempoLectivo", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_AnoLectivoTempoLectivo", DbType.Int32, True)
        t.AddColumn("FK_AnoLectivo", DbType.Int32)
        t.AddColumn("Tempo", DbType.Int32)
        t.AddColumn("HoraInicio", DbType.String)
        t.AddColumn("HoraTermo", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' All five column names are listed, so every column of this table can be used in LoadByParam
    ''' and query conditions without a hand-typed string.
    ''' </summary>
    Public Class Columns
        Public Const Pk_AnoLectivoTempoLectivo As String = "PK_AnoLectivoTempoLectivo"
        Public Const Fk_AnoLectivo As String = "FK_AnoLectivo"
        Public Const HoraInicio As String = "HoraInicio"
        Public Const HoraTermo As String = "HoraTermo"
        Public Const Tempo As String = "Tempo"
    End Class

    ''' <summary>
    ''' Shared column objects built from Schema during type initialization. They depend on Schema
    ''' being declared above them.
    ''' </summary>
    Public Shared ReadOnly Property Pk_AnoLectivoTempoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_AnoLectivoTempoLectivo")
    Public Shared ReadOnly Property Fk_AnoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_AnoLectivo")

    Public Property Fk_AnoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_AnoLectivo")
        End Get
        Set
            SetColumnValue("FK_AnoLectivo", Value)
        End Set
    End Property

    ''' <summary>
    ''' The hour is stored and returned as text, with no parsing or format check here. Comparing two
    ''' values compares strings, so "9:00" orders after "10:00" unless the stored values are
    ''' zero-padded.
    ''' </summary>
    Public Property HoraInicio As String
        Get
            Return GetColumnValue(Of String)("HoraInicio")
        End Get
        Set
            SetColumnValue("HoraInicio", Value)
        End Set
    End Property

    Public Property HoraTermo As String
        Get
            Return GetColumnValue(Of String)("HoraTermo")
        End Get
        Set
            SetColumnValue("HoraTermo", Value)
        End Set
    End Property

    ''' <summary>
    ''' Tempo is Int32 in the schema. Its companion below is the only way this class offers to tell
    ''' a null Tempo from a stored number.
    ''' </summary>
    Public Property Tempo As Integer
        Get
            Return GetColumnValue(Of Integer)("Tempo")
        End Get
        Set
            SetColumnValue("Tempo", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while Tempo is not null. Assigning False writes Nothing to Tempo, and assigning True
    ''' changes nothing; a number has to be assigned through Tempo instead.
    ''' </summary>
    Public Property TempoHasValue As Boolean
        Get
            Return Not IsColumnNull("Tempo")
        End Get
        Set
            If Not Value Then SetColumnValue("Tempo", Nothing)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_Cae, with two Int32 columns and no typed properties. FK_Dre is read or
''' matched by name, through Columns.Fk_Dre.
''' </summary>
Public Class Cae
    Inherits ActiveRecord(Of Cae)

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
        Dim t As New TableSchema.Table("D_Cae", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Cae", DbType.Int32, True)
        t.AddColumn("FK_Dre", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_Cae As String = "PK_Cae"
        Public Const Fk_Dre As String = "FK_Dre"
    End Class
End Class

''' <summary>
''' Record class for D_ClasseProfissaoMISI, with a key and one string column and no typed
''' properties. Columns spells only Classe_Profissao, so loading by that text goes through
''' LoadByParam(Columns.Classe_Profissao, value).
''' </summary>
Public Class ClasseProfissaoMISI
    Inherits ActiveRecord(Of ClasseProfissaoMISI)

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
        Dim t As New TableSchema.Table("D_ClasseProfissaoMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ClasseProfissaoMISI", DbType.Int32, True)
        t.AddColumn("Classe_Profissao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Classe_Profissao As String = "Classe_Profissao"
    End Class
End Class

''' <summary>
''' Record class for C_ComponenteFormacao. Both of its columns have typed properties, and there is
''' no Columns class; a collection class follows for lists of these records.
''' </summary>
Public Class ComponenteFormacao
    Inherits ActiveRecord(Of ComponenteFormacao)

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
        Dim t As New TableSchema.Table("C_ComponenteFormacao", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ComponenteFormacao", DbType.Int32, True)
        t.AddColumn("Designacao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property Pk_ComponenteFormacao As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_ComponenteFormacao")
        End Get
        Set
            SetColumnValue("PK_ComponenteFormacao", Value)
        End Set
    End Property

    Public Property Designacao As String
        Get
            Return GetColumnValue(Of String)("Designacao")
        End Get
        Set
            SetColumnValue("Designacao", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of ComponenteFormacao records that adds no members; it names itself as the second
''' ActiveList type argument.
''' </summary>
Public Class ComponenteFormacaoCollection
    Inherits ActiveList(Of ComponenteFormacao, ComponenteFormacaoCollection)
End Class

''' <summary>
''' Record class for D_ConcelhosMISI, with three columns, all listed in Columns and none with a
''' typed property. CodConc is a String column, so "07" and "7" are different values to any
''' condition on it.
''' </summary>
Public Class ConcelhosMISI
    Inherits ActiveRecord(Of ConcelhosMISI)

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
        Dim t As New TableSchema.Table("D_ConcelhosMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ConcelhosMISI", DbType.Int32, True)
        t.AddColumn("CodConc", DbType.String)
        t.AddColumn("Concelho", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_ConcelhosMISI As String = "PK_ConcelhosMISI"
        Public Const CodConc As String = "CodConc"
        Public Const Concelho As String = "Concelho"
    End Class
End Class

''' <summary>
''' Record class for D_Configuracao, with seven columns. Five of them have typed properties, and two
''' of those have null checks. FK_Escola has only a Columns constant, so the way to reach it is a
''' call such as LoadByParam(Configuracao.Columns.Fk_Escola, id).
''' </summary>
Public Class Configuracao
    Inherits ActiveRecord(Of Configuracao)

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
        Dim t As New TableSchema.Table("D_Configuracao", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Configuracao", DbType.Int32, True)
        t.AddColumn("DocenteLancaNotasExames", DbType.Boolean)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("NumMinutosUmTempo", DbType.Int32)
        t.AddColumn("OrdemPautasAlfabetica", DbType.Boolean)
        t.AddColumn("OrdemTurmaPeloNumeroMatricula", DbType.Boolean)
        t.AddColumn("SumariosPorHoraInicioFim", DbType.Boolean)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_Escola As String = "FK_Escola"
    End Class

    ''' <summary>
    ''' A plain Boolean read. Unlike NumMinutosUmTempo and SumariosPorHoraInicioFim, this flag has
    ''' no HasValue companion here.
    ''' </summary>
    Public Property DocenteLancaNotasExames As Boolean
        Get
            Return GetColumnValue(Of Boolean)("DocenteLancaNotasExames")
        End Get
        Set
            SetColumnValue("DocenteLancaNotasExames", Value)
        End Set
    End Property

    ''' <summary>
    ''' The number is held as Int32 and returned as Integer. The companion below reports whether the
    ''' column is null.
    ''' </summary>
    Public Property NumMinutosUmTempo As Integer
        Get
            Return GetColumnValue(Of Integer)("NumMinutosUmTempo")
        End Get
        Set
            SetColumnValue("NumMinutosUmTempo", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while NumMinutosUmTempo is not null. Assigning False nulls the column, and assigning
    ''' True has no effect; to give it a value, assign the number.
    ''' </summary>
    Public Property NumMinutosUmTempoHasValue As Boolean
        Get
            Return Not IsColumnNull("NumMinutosUmTempo")
        End Get
        Set
            If Not Value Then SetColumnValue("NumMinutosUmTempo", Nothing)
        End Set
    End Property

    Public Property OrdemPautasAlfabetica As Boolean
        Get
            Return GetColumnValue(Of Boolean)("OrdemPautasAlfabetica")
        End Get
        Set
            SetColumnValue("OrdemPautasAlfabetica", Value)
        End Set
    End Property

    Public Property OrdemTurmaPeloNumeroMatricula As Boolean
        Get
            Return GetColumnValue(Of Boolean)("OrdemTurmaPeloNumeroMatricula")
        End Get
        Set
            SetColumnValue("OrdemTurmaPeloNumeroMatricula", Value)
        End Set
    End Property

    Public Property SumariosPorHoraInicioFim As Boolean
        Get
            Return GetColumnValue(Of Boolean)("SumariosPorHoraInicioFim")
        End Get
        Set
            SetColumnValue("SumariosPorHoraInicioFim", Value)
        End Set
    End Property
    ''' <summary>
    ''' Companion of SumariosPorHoraInicioFim. Only this Boolean, and none of the other three flags
    ''' in the class, can be checked or cleared to null through a property.
    ''' </summary>
    Public Property SumariosPorHoraInicioFimHasValue As Boolean
        Get
            Return Not IsColumnNull("SumariosPorHoraInicioFim")
        End Get
        Set
            If Not Value Then SetColumnValue("SumariosPorHoraInicioFim", Nothing)
        End Set
    End Property
End Class

''' <summary>
''' Record class for RM_ControloAcesso. Each of its six columns has a typed property, and Columns
''' lists two of them. Both DataEntrada and DataSaida are plain DateTime properties without null
''' companions.
''' </summary>
Public Class ControloAcesso
    Inherits ActiveRecord(Of ControloAcesso)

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
        Dim t As New TableSchema.Table("RM_ControloAcesso", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ControloAcesso", DbType.Int32, True)
        t.AddColumn("DataEntrada", DbType.DateTime)
        t.AddColumn("DataSaida", DbType.DateTime)
        t.AddColumn("EnderecoIP", DbType.String)
        t.AddColumn("FK_Utilizador", DbType.Int32)
        t.AddColumn("TipoUtilizador", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const DataEntrada As String = "DataEntrada"
        Public Const Fk_Utilizador As String = "FK_Utilizador"
    End Class

    ''' <summary>
    ''' Typed handle on FK_Utilizador, built from Schema once the class's shared initializers reach
    ''' this line.
    ''' </summary>
    Public Shared ReadOnly Property Fk_UtilizadorColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Utilizador")

    Public Property Pk_ControloAcesso As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_ControloAcesso")
        End Get
        Set
            SetColumnValue("PK_ControloAcesso", Value)
        End Set
    End Property

    Public Property DataEntrada As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataEntrada")
        End Get
        Set
            SetColumnValue("DataEntrada", Value)
        End Set
    End Property

    Public Property DataSaida As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataSaida")
        End Get
        Set
            SetColumnValue("DataSaida", Value)
        End Set
    End Property

    ''' <summary>
    ''' The address is stored as text exactly as assigned; this class does no parsing or format
    ''' check.
    ''' </summary>
    Public Property EnderecoIP As String
        Get
            Return GetColumnValue(Of String)("EnderecoIP")
        End Get
        Set
            SetColumnValue("EnderecoIP", Value)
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
''' Record class for C_Curso. Each of its nineteen columns has a typed property, six names appear in
''' Columns, and three shared column objects serve typed queries on the key, FK_SistemaEnsino and
''' Nome.
''' </summary>
Public Class Curso
    Inherits ActiveRecord(Of Curso)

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
        Dim t As New TableSchema.Table("C_Curso", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Curso", DbType.Int32, True)
        t.AddColumn("Abreviatura", DbType.String)
        t.AddColumn("AnoInicial", DbType.Int32)
        t.AddColumn("Cod_Me", DbType.Int32)
        t.AddColumn("CodigoInterno", DbType.String)
        t.AddColumn("CursoOficial", DbType.Boolean)
        ' DataPortaria is declared as String in the schema, so this property returns text and no
        ' date conversion happens in either direction.
        t.AddColumn("DataPortaria", DbType.String)
        t.AddColumn("Duracao", DbType.Int32)
        t.AddColumn("FamiliaProfissional", DbType.String)
        t.AddColumn("FK_AreaFormacao", DbType.Int32)
        t.AddColumn("FK_AreaFormacaoMisi", DbType.Int32)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("FK_NivelEnsino", DbType.Int32)
        t.AddColumn("FK_SistemaEnsino", DbType.Int32)
        t.AddColumn("FK_TipoAvaliacao", DbType.Int32)
        t.AddColumn("FK_TipologiaCurso", DbType.Int32)
        t.AddColumn("Nome", DbType.String)
        t.AddColumn("Portaria", DbType.String)
        t.AddColumn("SaidaProfissional", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' Six of the nineteen column names. Cod_Me keeps its mixed case exactly as in BuildSchema,
    ''' while the other names use the PK_/FK_ spelling of the table.
    ''' </summary>
    Public Class Columns
        Public Const Pk_Curso As String = "PK_Curso"
        Public Const Cod_Me As String = "Cod_Me"
        Public Const CodigoInterno As String = "CodigoInterno"
        Public Const CursoOficial As String = "CursoOficial"
        Public Const Fk_SistemaEnsino As String = "FK_SistemaEnsino"
        Public Const Nome As String = "Nome"
    End Class

    ''' <summary>
    ''' Shared column objects that depend on Schema being initialised first. They are declared below
    ''' it, which is what keeps GetColumn from being called on Nothing.
    ''' </summary>
    Public Shared ReadOnly Property Pk_CursoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Curso")
    Public Shared ReadOnly Property Fk_SistemaEnsinoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_SistemaEnsino")
    Public Shared ReadOnly Property NomeColumn As TableSchema.TableColumn = Schema.GetColumn("Nome")

    Public Property Pk_Curso As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_Curso")
        End Get
        Set
            SetColumnValue("PK_Curso", Value)
        End Set
    End Property

    Public Property Abreviatura As String
        Get
            Return GetColumnValue(Of String)("Abreviatura")
        End Get
        Set
            SetColumnValue("Abreviatura", Value)
        End Set
    End Property

    Public Property AnoInicial As Integer
        Get
            Return GetColumnValue(Of Integer)("AnoInicial")
        End Get
        Set
            SetColumnValue("AnoInicial", Value)
        End Set
    End Property

    ''' <summary>
    ''' Cod_Me is an Int32 column, while CodigoInterno two properties below is a String, so the two
    ''' codes cannot be compared directly.
    ''' </summary>
    Public Property Cod_Me As Integer
        Get
            Return GetColumnValue(Of Integer)("Cod_Me")
        End Get
        Set
            SetColumnValue("Cod_Me", Value)
        End Set
    End Property

    Public Property CodigoInterno As String
        Get
            Return GetColumnValue(Of String)("CodigoInterno")
        End Get
        Set
            SetColumnValue("CodigoInterno", Value)
        End Set
    End Property

    Public Property CursoOficial As Boolean
        Get
            Return GetColumnValue(Of Boolean)("CursoOficial")
        End Get
        Set
            SetColumnValue("CursoOficial", Value)
        End Set
    End Property

    Public Property DataPortaria As String
        Get
            Return GetColumnValue(Of String)("DataPortaria")
        End Get
        Set
            SetColumnValue("DataPortaria", Value)
        End Set
    End Property

    Public Property Duracao As Integer
        Get
            Return GetColumnValue(Of Integer)("Duracao")
        End Get
        Set
            SetColumnValue("Duracao", Value)
        End Set
    End Property

    Public Property FamiliaProfissional As String
        Get
            Return GetColumnValue(Of String)("FamiliaProfissional")
        End Get
        Set
            SetColumnValue("FamiliaProfissional", Value)
        End Set
    End Property

    Public Property Fk_AreaFormacao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_AreaFormacao")
        End Get
        Set
            SetColumnValue("FK_AreaFormacao", Value)
        End Set
    End Property

    Public Property Fk_AreaFormacaoMisi As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_AreaFormacaoMisi")
        End Get
        Set
            SetColumnValue("FK_AreaFormacaoMisi", Value)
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

    Public Property Fk_NivelEnsino As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_NivelEnsino")
        End Get
        Set
            SetColumnValue("FK_NivelEnsino", Value)
        End Set
    End Property

    Public Property Fk_SistemaEnsino As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_SistemaEnsino")
        End Get
        Set
            SetColumnValue("FK_SistemaEnsino", Value)
        End Set
    End Property

    Public Property Fk_TipoAvaliacao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TipoAvaliacao")
        End Get
        Set
            SetColumnValue("FK_TipoAvaliacao", Value)
        End Set
    End Property

    Public Property Fk_TipologiaCurso As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TipologiaCurso")
        End Get
        Set
            SetColumnValue("FK_TipologiaCurso", Value)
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

    Public Property Portaria As String
        Get
            Return GetColumnValue(Of String)("Portaria")
        End Get
        Set
            SetColumnValue("Portaria", Value)
        End Set
    End Property

    Public Property SaidaProfissional As String
        Get
            Return GetColumnValue(Of String)("SaidaProfissional")
        End Get
        Set
            SetColumnValue("SaidaProfissional", Value)
        End Set
    End Property
End Class

Public Class CursoCollection
    Inherits ActiveList(Of Curso, CursoCollection)
End Class

''' <summary>
''' Record class for C_Disciplina, with six columns. Five of them have typed properties.
''' PodeMexerCodMISI has no property, and is named only through its Columns constant and its shared
''' column object. One shared column object exists for each of the six columns.
''' </summary>
Public Class Disciplina
    Inherits ActiveRecord(Of Disciplina)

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
        Dim t As New TableSchema.Table("C_Disciplina", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Disciplina", DbType.Int32, True)
        t.AddColumn("Cod_Misi", DbType.String)
        t.AddColumn("NomeExtenso", DbType.String)
        t.AddColumn("ParametroDisciplinaMISI", DbType.String)
        t.AddColumn("PodeMexerCodMISI", DbType.Boolean)
        t.AddColumn("Sigla", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_Disciplina As String = "PK_Disciplina"
        Public Const Cod_Misi As String = "Cod_Misi"
        Public Const NomeExtenso As String = "NomeExtenso"
        Public Const PodeMexerCodMISI As String = "PodeMexerCodMISI"
        Public Const Sigla As String = "Sigla"
    End Class

    Public Shared ReadOnly Property Pk_DisciplinaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Disciplina")
    Public Shared ReadOnly Property Cod_MisiColumn As TableSchema.TableColumn = Schema.GetColumn("Cod_Misi")
    Public Shared ReadOnly Property NomeExtensoColumn As TableSchema.TableColumn = Schema.GetColumn("NomeExtenso")
    Public Shared ReadOnly Property ParametroDisciplinaMISIColumn As TableSchema.TableColumn = Schema.GetColumn("ParametroDisciplinaMISI")
    ''' <summary>
    ''' The Boolean PodeMexerCodMISI column has no property, so this handle and
    ''' Columns.PodeMexerCodMISI are the only names for it that this class offers.
    ''' </summary>
    Public Shared ReadOnly Property PodeMexerCodMISIColumn As TableSchema.TableColumn = Schema.GetColumn("PodeMexerCodMISI")
    Public Shared ReadOnly Property SiglaColumn As TableSchema.TableColumn = Schema.GetColumn("Sigla")

    Public Property Pk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_Disciplina")
        End Get
        Set
            SetColumnValue("PK_Disciplina", Value)
        End Set
    End Property

    ''' <summary>
    ''' Cod_Misi is text; Disciplina.Columns.Cod_Misi holds the same "Cod_Misi" spelling for
    ''' conditions.
    ''' </summary>
    Public Property Cod_Misi As String
        Get
            Return GetColumnValue(Of String)("Cod_Misi")
        End Get
        Set
            SetColumnValue("Cod_Misi", Value)
        End Set
    End Property

    Public Property NomeExtenso As String
        Get
            Return GetColumnValue(Of String)("NomeExtenso")
        End Get
        Set
            SetColumnValue("NomeExtenso", Value)
        End Set
    End Property

    Public Property ParametroDisciplinaMISI As String
        Get
            Return GetColumnValue(Of String)("ParametroDisciplinaMISI")
        End Get
        Set
            SetColumnValue("ParametroDisciplinaMISI", Value)
        End Set
    End Property

    Public Property Sigla As String
        Get
            Return GetColumnValue(Of String)("Sigla")
        End Get
        Set
            SetColumnValue("Sigla", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of Disciplina records; its only content is the ActiveList base with itself as the
''' second type argument.
''' </summary>
Public Class DisciplinaCollection
    Inherits ActiveList(Of Disciplina, DisciplinaCollection)
End Class

''' <summary>
''' Record class for the "DisciplinasMISI" table. Unlike the other table names in this namespace it
''' has no letter-and-underscore prefix. Its four columns have no typed properties, and three of
''' them are named in Columns.
''' </summary>
Public Class DisciplinasMISI
    Inherits ActiveRecord(Of DisciplinasMISI)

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
        Dim t As New TableSchema.Table("DisciplinasMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_DisciplinasMISI", DbType.Int32, True)
        t.AddColumn("CodDisc", DbType.String)
        t.AddColumn("Disciplina", DbType.String)
        t.AddColumn("Sec_Profissional", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const CodDisc As String = "CodDisc"
        Public Const Disciplina As String = "Disciplina"
        Public Const Sec_Profissional As String = "Sec_Profissional"
    End Class
End Class

''' <summary>
''' Record class for C_DistribuicaoCurricular. Each of its six columns has a typed property, four
''' names are in Columns, and one shared column object gives a typed handle on FK_MatrizCurricular.
''' </summary>
Public Class DistribuicaoCurricular
    Inherits ActiveRecord(Of DistribuicaoCurricular)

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
        Dim t As New TableSchema.Table("C_DistribuicaoCurricular", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_DistribuicaoCurricular", DbType.Int32, True)
        t.AddColumn("Ano", DbType.Int32)
        t.AddColumn("CargaHorariaMaxima", DbType.Int32)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("FK_MatrizCurricular", DbType.Int32)
        t.AddColumn("Ordem", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_DistribuicaoCurricular As String = "PK_DistribuicaoCurricular"
        Public Const Ano As String = "Ano"
        Public Const CargaHorariaMaxima As String = "CargaHorariaMaxima"
        Public Const Fk_MatrizCurricular As String = "FK_MatrizCurricular"
    End Class

    ''' <summary>
    ''' Built from Schema during type initialization; it has to stay below the Schema declaration.
    ''' </summary>
    Public Shared ReadOnly Property Fk_MatrizCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("FK_MatrizCurricular")

    Public Property Pk_DistribuicaoCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_DistribuicaoCurricular")
        End Get
        Set
            SetColumnValue("PK_DistribuicaoCurricular", Value)
        End Set
    End Property

    Public Property Ano As Integer
        Get
            Return GetColumnValue(Of Integer)("Ano")
        End Get
        Set
            SetColumnValue("Ano", Value)
        End Set
    End Property

    ''' <summary>
    ''' CargaHorariaMaxima is an Int32 column read as Integer, with no null companion.
    ''' </summary>
    Public Property CargaHorariaMaxima As Integer
        Get
            Return GetColumnValue(Of Integer)("CargaHorariaMaxima")
        End Get
        Set
            SetColumnValue("CargaHorariaMaxima", Value)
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

    Public Property Fk_MatrizCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_MatrizCurricular")
        End Get
        Set
            SetColumnValue("FK_MatrizCurricular", Value)
        End Set
    End Property

    Public Property Ordem As Integer
        Get
            Return GetColumnValue(Of Integer)("Ordem")
        End Get
        Set
            SetColumnValue("Ordem", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of DistribuicaoCurricular records, adding nothing beyond ActiveList.
''' </summary>
Public Class DistribuicaoCurricularCollection
    Inherits ActiveList(Of DistribuicaoCurricular, DistribuicaoCurricularCollection)
End Class

''' <summary>
''' Record class for D_DistritosMISI, with a key and a String CodDist column and no typed
''' properties; both names are in Columns.
''' </summary>
Public Class DistritosMISI
    Inherits ActiveRecord(Of DistritosMISI)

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
        Dim t As New TableSchema.Table("D_DistritosMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_DistritosMISI", DbType.Int32, True)
        t.AddColumn("CodDist", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_DistritosMISI As String = "PK_DistritosMISI"
        Public Const CodDist As String = "CodDist"
    End Class
End Class

''' <summary>
''' Record class for D_EncarregadoEducacao. All eighteen columns have both a typed property and a
''' Columns constant, and five shared column objects cover the key, Email, FK_CodigoPostal, Nome and
''' Tipo.
''' </summary>
Public Class EncarregadoEducacao
    Inherits ActiveRecord(Of EncarregadoEducacao)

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
        Dim t As New TableSchema.Table("D_EncarregadoEducacao", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_EncarregadoEducacao", DbType.Int32, True)
        t.AddColumn("Email", DbType.String)
        t.AddColumn("Fax", DbType.String)
        t.AddColumn("FK_CodigoPostal", DbType.Int32)
        t.AddColumn("FK_Concelho", DbType.Int32)
        t.AddColumn("FK_Distrito", DbType.Int32)
        t.AddColumn("FK_FormacaoProfissional", DbType.Int32)
        t.AddColumn("FK_Freguesia", DbType.Int32)
        t.AddColumn("FK_Nacionalidade", DbType.Int32)
        t.AddColumn("FK_Naturalidade", DbType.Int32)
        t.AddColumn("FK_Profissao", DbType.Int32)
        t.AddColumn("FK_SituacaoEmprego", DbType.Int32)
        ' NIF is declared Int32, so it holds whole numbers up to 2,147,483,647 and drops any
        ' leading zeros: a stored 012345678 reads back as 12345678.
        t.AddColumn("NIF", DbType.Int32)
        t.AddColumn("Nome", DbType.String)
        t.AddColumn("Residencia", DbType.String)
        t.AddColumn("Telefone", DbType.String)
        t.AddColumn("Telemovel", DbType.String)
        t.AddColumn("Tipo", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_EncarregadoEducacao As String = "PK_EncarregadoEducacao"
        Public Const Email As String = "Email"
        Public Const Fax As String = "Fax"
        Public Const Fk_CodigoPostal As String = "FK_CodigoPostal"
        Public Const Fk_Concelho As String = "FK_Concelho"
        Public Const Fk_Distrito As String = "FK_Distrito"
        Public Const Fk_FormacaoProfissional As String = "FK_FormacaoProfissional"
        Public Const Fk_Freguesia As String = "FK_Freguesia"
        Public Const Fk_Nacionalidade As String = "FK_Nacionalidade"
        Public Const Fk_Naturalidade As String = "FK_Naturalidade"
        Public Const Fk_Profissao As String = "FK_Profissao"
        Public Const Fk_SituacaoEmprego As String = "FK_SituacaoEmprego"
        ''' <summary>
        ''' The constant is named Nif but holds the upper-case "NIF" used in BuildSchema. Conditions
        ''' must use this value, not the constant's name.
        ''' </summary>
        Public Const Nif As String = "NIF"
        Public Const Nome As String = "Nome"
        Public Const Residencia As String = "Residencia"
        Public Const Telefone As String = "Telefone"
        Public Const Telemovel As String = "Telemovel"
        Public Const Tipo As String = "Tipo"
    End Class

    ''' <summary>
    ''' Five shared column objects, each taken from Schema by name during type initialization; a
    ''' name not declared in BuildSchema would reach GetColumn unchanged.
    ''' </summary>
    Public Shared ReadOnly Property Pk_EncarregadoEducacaoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_EncarregadoEducacao")
    Public Shared ReadOnly Property EmailColumn As TableSchema.TableColumn = Schema.GetColumn("Email")
    Public Shared ReadOnly Property Fk_CodigoPostalColumn As TableSchema.TableColumn = Schema.GetColumn("FK_CodigoPostal")
    Public Shared ReadOnly Property NomeColumn As TableSchema.TableColumn = Schema.GetColumn("Nome")
    Public Shared ReadOnly Property TipoColumn As TableSchema.TableColumn = Schema.GetColumn("Tipo")

    Public Property Pk_EncarregadoEducacao As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_EncarregadoEducacao")
        End Get
        Set
            SetColumnValue("PK_EncarregadoEducacao", Value)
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

    Public Property Fax As String
        Get
            Return GetColumnValue(Of String)("Fax")
        End Get
        Set
            SetColumnValue("Fax", Value)
        End Set
    End Property

    Public Property Fk_CodigoPostal As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_CodigoPostal")
        End Get
        Set
            SetColumnValue("FK_CodigoPostal", Value)
        End Set
    End Property

    Public Property Fk_Concelho As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Concelho")
        End Get
        Set
            SetColumnValue("FK_Concelho", Value)
        End Set
    End Property

    Public Property Fk_Distrito As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Distrito")
        End Get
        Set
            SetColumnValue("FK_Distrito", Value)
        End Set
    End Property

    Public Property Fk_FormacaoProfissional As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_FormacaoProfissional")
        End Get
        Set
            SetColumnValue("FK_FormacaoProfissional", Value)
        End Set
    End Property

    Public Property Fk_Freguesia As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Freguesia")
        End Get
        Set
            SetColumnValue("FK_Freguesia", Value)
        End Set
    End Property

    Public Property Fk_Nacionalidade As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Nacionalidade")
        End Get
        Set
            SetColumnValue("FK_Nacionalidade", Value)
        End Set
    End Property

    Public Property Fk_Naturalidade As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Naturalidade")
        End Get
        Set
            SetColumnValue("FK_Naturalidade", Value)
        End Set
    End Property

    Public Property Fk_Profissao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Profissao")
        End Get
        Set
            SetColumnValue("FK_Profissao", Value)
        End Set
    End Property

    Public Property Fk_SituacaoEmprego As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_SituacaoEmprego")
        End Get
        Set
            SetColumnValue("FK_SituacaoEmprego", Value)
        End Set
    End Property

    ''' <summary>
    ''' Reads NIF as Integer; see the schema line for the range this gives.
    ''' </summary>
    Public Property Nif As Integer
        Get
            Return GetColumnValue(Of Integer)("NIF")
        End Get
        Set
            SetColumnValue("NIF", Value)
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

    Public Property Residencia As String
        Get
            Return GetColumnValue(Of String)("Residencia")
        End Get
        Set
            SetColumnValue("Residencia", Value)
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

    Public Property Telemovel As String
        Get
            Return GetColumnValue(Of String)("Telemovel")
        End Get
        Set
            SetColumnValue("Telemovel", Value)
        End Set
    End Property

    ''' <summary>
    ''' Tipo is Int32 in this table, while InteracaoSIGELOG declares a column of the same name as
    ''' String.
    ''' </summary>
    Public Property Tipo As Integer
        Get
            Return GetColumnValue(Of Integer)("Tipo")
        End Get
        Set
            SetColumnValue("Tipo", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of EncarregadoEducacao records with no members of its own.
''' </summary>
Public Class EncarregadoEducacaoCollection
    Inherits ActiveList(Of EncarregadoEducacao, EncarregadoEducacaoCollection)
End Class

''' <summary>
''' Record class for M_EpocaRecuperacao. Each of its seven columns has a typed property, and Columns
''' names Activo, Ano and NomeEpoca.
''' </summary>
Public Class EpocaRecuperacao
    Inherits ActiveRecord(Of EpocaRecuperacao)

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
        Dim t As New TableSchema.Table("M_EpocaRecuperacao", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_EpocaRecuperacao", DbType.Int32, True)
        t.AddColumn("Activo", DbType.Boolean)
        t.AddColumn("Ano", DbType.Int32)
        t.AddColumn("AnoLectivo", DbType.String)
        t.AddColumn("Bloqueado", DbType.Boolean)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("NomeEpoca", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Activo As String = "Activo"
        Public Const Ano As String = "Ano"
        Public Const NomeEpoca As String = "NomeEpoca"
    End Class

    ''' <summary>
    ''' The only shared column object here is for the key; Columns has no constant for it.
    ''' </summary>
    Public Shared ReadOnly Property Pk_EpocaRecuperacaoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_EpocaRecuperacao")

    Public Property Pk_EpocaRecuperacao As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_EpocaRecuperacao")
        End Get
        Set
            SetColumnValue("PK_EpocaRecuperacao", Value)
        End Set
    End Property

    Public Property Activo As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Activo")
        End Get
        Set
            SetColumnValue("Activo", Value)
        End Set
    End Property

    Public Property Ano As Integer
        Get
            Return GetColumnValue(Of Integer)("Ano")
        End Get
        Set
            SetColumnValue("Ano", Value)
        End Set
    End Property

    ''' <summary>
    ''' AnoLectivo is a String column in this table, while Turma and InteracaoSIGELOG declare a
    ''' column of the same name as Int32, so values cannot be compared across them without
    ''' conversion.
    ''' </summary>
    Public Property AnoLectivo As String
        Get
            Return GetColumnValue(Of String)("AnoLectivo")
        End Get
        Set
            SetColumnValue("AnoLectivo", Value)
        End Set
    End Property

    Public Property Bloqueado As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Bloqueado")
        End Get
        Set
            SetColumnValue("Bloqueado", Value)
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

    Public Property NomeEpoca As String
        Get
            Return GetColumnValue(Of String)("NomeEpoca")
        End Get
        Set
            SetColumnValue("NomeEpoca", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of EpocaRecuperacao records that adds nothing to ActiveList.
''' </summary>
Public Class EpocaRecuperacaoCollection
    Inherits ActiveList(Of EpocaRecuperacao, EpocaRecuperacaoCollection)
End Class

''' <summary>
''' Record class for M_EquipaPedagogicaActas. Each of its eight columns has a typed property. It has
''' the same shape as ActasDireccaoCurso, with FK_Turma in place of FK_Curso, and only Data has a
''' null companion.
''' </summary>
Public Class EquipaPedagogicaActa
    Inherits ActiveRecord(Of EquipaPedagogicaActa)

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
        Dim t As New TableSchema.Table("M_EquipaPedagogicaActas", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_EquipaPedagogicaActas", DbType.Int32, True)
        t.AddColumn("Acta", DbType.String)
        t.AddColumn("ActaBloqueada", DbType.Boolean)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("FK_Presidente", DbType.Int32)
        t.AddColumn("FK_Secretario", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("Hora", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_EquipaPedagogicaActas As String = "PK_EquipaPedagogicaActas"
        Public Const Acta As String = "Acta"
        Public Const Data As String = "Data"
        Public Const Fk_Turma As String = "FK_Turma"
    End Class

    Public Property Pk_EquipaPedagogicaActas As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_EquipaPedagogicaActas")
        End Get
        Set
            SetColumnValue("PK_EquipaPedagogicaActas", Value)
        End Set
    End Property

    Public Property Acta As String
        Get
            Return GetColumnValue(Of String)("Acta")
        End Get
        Set
            SetColumnValue("Acta", Value)
        End Set
    End Property

    ''' <summary>
    ''' Plain Boolean read of ActaBloqueada, without a null companion.
    ''' </summary>
    Public Property ActaBloqueada As Boolean
        Get
            Return GetColumnValue(Of Boolean)("ActaBloqueada")
        End Get
        Set
            SetColumnValue("ActaBloqueada", Value)
        End Set
    End Property

    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while Data is not null; assigning False nulls it, and assigning True leaves it
    ''' unchanged.
    ''' </summary>
    Public Property DataHasValue As Boolean
        Get
            Return Not IsColumnNull("Data")
        End Get
        Set
            If Not Value Then SetColumnValue("Data", Nothing)
        End Set
    End Property

    Public Property Fk_Presidente As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Presidente")
        End Get
        Set
            SetColumnValue("FK_Presidente", Value)
        End Set
    End Property

    Public Property Fk_Secretario As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Secretario")
        End Get
        Set
            SetColumnValue("FK_Secretario", Value)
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

    Public Property Hora As String
        Get
            Return GetColumnValue(Of String)("Hora")
        End Get
        Set
            SetColumnValue("Hora", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for M_EquipaPedagogicaActasOrdemTrabalhos, with three columns. Two of them have
''' typed properties; the key has only a Columns constant.
''' </summary>
Public Class EquipaPedagogicaActasOrdemTrabalho
    Inherits ActiveRecord(Of EquipaPedagogicaActasOrdemTrabalho)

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
        Dim t As New TableSchema.Table("M_EquipaPedagogicaActasOrdemTrabalhos", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_EquipaPedagogicaActasOrdemTrabalhos", DbType.Int32, True)
        t.AddColumn("FK_EquipaPedagogicaActas", DbType.Int32)
        t.AddColumn("OrdemTrabalhos", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_EquipaPedagogicaActasOrdemTrabalhos As String = "PK_EquipaPedagogicaActasOrdemTrabalhos"
        Public Const Fk_EquipaPedagogicaActas As String = "FK_EquipaPedagogicaActas"
    End Class

    Public Property Fk_EquipaPedagogicaActas As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_EquipaPedagogicaActas")
        End Get
        Set
            SetColumnValue("FK_EquipaPedagogicaActas", Value)
        End Set
    End Property

    Public Property OrdemTrabalhos As String
        Get
            Return GetColumnValue(Of String)("OrdemTrabalhos")
        End Get
        Set
            SetColumnValue("OrdemTrabalhos", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of EquipaPedagogicaActasOrdemTrabalho records with no members of its own.
''' </summary>
Public Class EquipaPedagogicaActasOrdemTrabalhoCollection
    Inherits ActiveList(Of EquipaPedagogicaActasOrdemTrabalho, EquipaPedagogicaActasOrdemTrabalhoCollection)
End Class

''' <summary>
''' Record class for M_EquipaPedagogicaActasOutrosElementos, with four columns; three of them,
''' including the String Disciplina and Professor columns, have typed properties.
''' </summary>
Public Class EquipaPedagogicaActasOutrosElemento
    Inherits ActiveRecord(Of EquipaPedagogicaActasOutrosElemento)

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
        Dim t As New TableSchema.Table("M_EquipaPedagogicaActasOutrosElementos", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_EquipaPedagogicaActasOutrosElementos", DbType.Int32, True)
        t.AddColumn("Disciplina", DbType.String)
        t.AddColumn("FK_EquipaPedagogicaActas", DbType.Int32)
        t.AddColumn("Professor", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Disciplina As String = "Disciplina"
        Public Const Fk_EquipaPedagogicaActas As String = "FK_EquipaPedagogicaActas"
    End Class

    ''' <summary>
    ''' Disciplina here is a String property. Inside this class the name refers to it rather than to
    ''' the Disciplina record class, so code added here that means the class needs to qualify it.
    ''' </summary>
    Public Property Disciplina As String
        Get
            Return GetColumnValue(Of String)("Disciplina")
        End Get
        Set
            SetColumnValue("Disciplina", Value)
        End Set
    End Property

    Public Property Fk_EquipaPedagogicaActas As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_EquipaPedagogicaActas")
        End Get
        Set
            SetColumnValue("FK_EquipaPedagogicaActas", Value)
        End Set
    End Property

    Public Property Professor As String
        Get
            Return GetColumnValue(Of String)("Professor")
        End Get
        Set
            SetColumnValue("Professor", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_Escola, with four columns; three of them have typed properties. There is no
''' Columns class. EscolaPrivada and FK_EscolaMISI each have a null companion.
''' </summary>
Public Class Escola
    Inherits ActiveRecord(Of Escola)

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
        Dim t As New TableSchema.Table("D_Escola", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Escola", DbType.Int32, True)
        t.AddColumn("CodigoEscola", DbType.String)
        t.AddColumn("EscolaPrivada", DbType.Boolean)
        t.AddColumn("FK_EscolaMISI", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    ''' <summary>
    ''' CodigoEscola is String here, while MatriculaTransferida declares its CodigoEscola column as
    ''' Int32.
    ''' </summary>
    Public Property CodigoEscola As String
        Get
            Return GetColumnValue(Of String)("CodigoEscola")
        End Get
        Set
            SetColumnValue("CodigoEscola", Value)
        End Set
    End Property

    Public Property EscolaPrivada As Boolean
        Get
            Return GetColumnValue(Of Boolean)("EscolaPrivada")
        End Get
        Set
            SetColumnValue("EscolaPrivada", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while EscolaPrivada is not null. Setting False nulls the flag, and setting True leaves
    ''' it as it was, so a null flag becomes True or False only through EscolaPrivada.
    ''' </summary>
    Public Property EscolaPrivadaHasValue As Boolean
        Get
            Return Not IsColumnNull("EscolaPrivada")
        End Get
        Set
            If Not Value Then SetColumnValue("EscolaPrivada", Nothing)
        End Set
    End Property

    Public Property Fk_EscolaMISI As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_EscolaMISI")
        End Get
        Set
            SetColumnValue("FK_EscolaMISI", Value)
        End Set
    End Property
    ''' <summary>
    ''' Companion of Fk_EscolaMISI. Assigning False writes Nothing to FK_EscolaMISI, and the getter
    ''' then reads False until an Integer is assigned.
    ''' </summary>
    Public Property Fk_EscolaMISIHasValue As Boolean
        Get
            Return Not IsColumnNull("FK_EscolaMISI")
        End Get
        Set
            If Not Value Then SetColumnValue("FK_EscolaMISI", Nothing)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_EscolasMISI. All three columns are named in Columns, and only Nome has a
''' typed property. The key column is the singular "PK_EscolaMISI" under the plural table name.
''' </summary>
Public Class EscolasMISI
    Inherits ActiveRecord(Of EscolasMISI)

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
        Dim t As New TableSchema.Table("D_EscolasMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_EscolaMISI", DbType.Int32, True)
        t.AddColumn("Cod_Escola", DbType.Int32)
        t.AddColumn("Nome", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_EscolaMISI As String = "PK_EscolaMISI"
        ''' <summary>
        ''' Cod_Escola is Int32 in this table, so conditions on it need a number, not text.
        ''' </summary>
        Public Const Cod_Escola As String = "Cod_Escola"
        Public Const Nome As String = "Nome"
    End Class

    Public Property Nome As String
        Get
            Return GetColumnValue(Of String)("Nome")
        End Get
        Set
            SetColumnValue("Nome", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_EscolasPrivadoMISI, with three columns, all named in Columns; only Designacao
''' has a typed property. Codigo is a String column.
''' </summary>
Public Class EscolasPrivadoMISI
    Inherits ActiveRecord(Of EscolasPrivadoMISI)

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
        Dim t As New TableSchema.Table("D_EscolasPrivadoMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_EscolasPrivadoMISI", DbType.Int32, True)
        t.AddColumn("Codigo", DbType.String)
        t.AddColumn("Designacao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_EscolasPrivadoMISI As String = "PK_EscolasPrivadoMISI"
        Public Const Codigo As String = "Codigo"
        Public Const Designacao As String = "Designacao"
    End Class

    Public Property Designacao As String
        Get
            Return GetColumnValue(Of String)("Designacao")
        End Get
        Set
            SetColumnValue("Designacao", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for M_EstatutoAlunoMedidasCorrectivas. Every column except the key has a typed
''' property, and Columns names all eight. EstatutoAlunoProvasRecuperacao uses the same column
''' layout over another table.
''' </summary>
Public Class EstatutoAlunoMedidasCorrectiva
    Inherits ActiveRecord(Of EstatutoAlunoMedidasCorrectiva)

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
        Dim t As New TableSchema.Table("M_EstatutoAlunoMedidasCorrectivas", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_EstatutoAlunoMedidasCorrectivas", DbType.Int32, True)
        t.AddColumn("Avaliacao", DbType.String)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("FaltasInJustificadasRecupera", DbType.Int32)
        t.AddColumn("FaltasJustificadasRecupera", DbType.Int32)
        t.AddColumn("FK_Matricula", DbType.Int32)
        t.AddColumn("FK_MatrizCurricular", DbType.Int32)
        t.AddColumn("Modalidade", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_EstatutoAlunoMedidasCorrectivas As String = "PK_EstatutoAlunoMedidasCorrectivas"
        Public Const Avaliacao As String = "Avaliacao"
        Public Const Data As String = "Data"
        Public Const FaltasInJustificadasRecupera As String = "FaltasInJustificadasRecupera"
        Public Const FaltasJustificadasRecupera As String = "FaltasJustificadasRecupera"
        Public Const Fk_Matricula As String = "FK_Matricula"
        Public Const Fk_MatrizCurricular As String = "FK_MatrizCurricular"
        Public Const Modalidade As String = "Modalidade"
    End Class

    ''' <summary>
    ''' Typed handle on FK_MatrizCurricular, built from Schema during type initialization.
    ''' </summary>
    Public Shared ReadOnly Property Fk_MatrizCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("FK_MatrizCurricular")

    Public Property Avaliacao As String
        Get
            Return GetColumnValue(Of String)("Avaliacao")
        End Get
        Set
            SetColumnValue("Avaliacao", Value)
        End Set
    End Property

    ''' <summary>
    ''' Data is a plain DateTime here, without a HasValue companion.
    ''' </summary>
    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
        End Set
    End Property

    Public Property FaltasInJustificadasRecupera As Integer
        Get
            Return GetColumnValue(Of Integer)("FaltasInJustificadasRecupera")
        End Get
        Set
            SetColumnValue("FaltasInJustificadasRecupera", Value)
        End Set
    End Property

    Public Property FaltasJustificadasRecupera As Integer
        Get
            Return GetColumnValue(Of Integer)("FaltasJustificadasRecupera")
        End Get
        Set
            SetColumnValue("FaltasJustificadasRecupera", Value)
        End Set
    End Property

    Public Property Fk_Matricula As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Matricula")
        End Get
        Set
            SetColumnValue("FK_Matricula", Value)
        End Set
    End Property

    Public Property Fk_MatrizCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_MatrizCurricular")
        End Get
        Set
            SetColumnValue("FK_MatrizCurricular", Value)
        End Set
    End Property

    Public Property Modalidade As String
        Get
            Return GetColumnValue(Of String)("Modalidade")
        End Get
        Set
            SetColumnValue("Modalidade", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for M_EstatutoAlunoProvasRecuperacao. Apart from the table and key names, its
''' columns, types and properties are the same as EstatutoAlunoMedidasCorrectiva's, so a change to
''' one layout has to be repeated by hand in the other.
''' </summary>
Public Class EstatutoAlunoProvasRecuperacao
    Inherits ActiveRecord(Of EstatutoAlunoProvasRecuperacao)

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
        Dim t As New TableSchema.Table("M_EstatutoAlunoProvasRecuperacao", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_EstatutoAlunoProvasRecuperacao", DbType.Int32, True)
        t.AddColumn("Avaliacao", DbType.String)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("FaltasInJustificadasRecupera", DbType.Int32)
        t.AddColumn("FaltasJustificadasRecupera", DbType.Int32)
        t.AddColumn("FK_Matricula", DbType.Int32)
        t.AddColumn("FK_MatrizCurricular", DbType.Int32)
        t.AddColumn("Modalidade", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_EstatutoAlunoProvasRecuperacao As String = "PK_EstatutoAlunoProvasRecuperacao"
        Public Const Avaliacao As String = "Avaliacao"
        Public Const Data As String = "Data"
        Public Const FaltasInJustificadasRecupera As String = "FaltasInJustificadasRecupera"
        Public Const FaltasJustificadasRecupera As String = "FaltasJustificadasRecupera"
        Public Const Fk_Matricula As String = "FK_Matricula"
        Public Const Fk_MatrizCurricular As String = "FK_MatrizCurricular"
        Public Const Modalidade As String = "Modalidade"
    End Class

    ''' <summary>
    ''' Shared column object for FK_MatrizCurricular, declared after Schema as the initialization
    ''' order requires.
    ''' </summary>
    Public Shared ReadOnly Property Fk_MatrizCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("FK_MatrizCurricular")

    Public Property Avaliacao As String
        Get
            Return GetColumnValue(Of String)("Avaliacao")
        End Get
        Set
            SetColumnValue("Avaliacao", Value)
        End Set
    End Property

    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
        End Set
    End Property

    Public Property FaltasInJustificadasRecupera As Integer
        Get
            Return GetColumnValue(Of Integer)("FaltasInJustificadasRecupera")
        End Get
        Set
            SetColumnValue("FaltasInJustificadasRecupera", Value)
        End Set
    End Property

    Public Property FaltasJustificadasRecupera As Integer
        Get
            Return GetColumnValue(Of Integer)("FaltasJustificadasRecupera")
        End Get
        Set
            SetColumnValue("FaltasJustificadasRecupera", Value)
        End Set
    End Property

    Public Property Fk_Matricula As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Matricula")
        End Get
        Set
            SetColumnValue("FK_Matricula", Value)
        End Set
    End Property

    Public Property Fk_MatrizCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_MatrizCurricular")
        End Get
        Set
            SetColumnValue("FK_MatrizCurricular", Value)
        End Set
    End Property

    Public Property Modalidade As String
        Get
            Return GetColumnValue(Of String)("Modalidade")
        End Get
        Set
            SetColumnValue("Modalidade", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for M_ExameRecuperacao. Each of its twelve columns has a typed property, the two
''' exam dates have null companions, and ToXML renders the whole record.
''' </summary>
Public Class ExameRecuperacao
    Inherits ActiveRecord(Of ExameRecuperacao)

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
        Dim t As New TableSchema.Table("M_ExameRecuperacao", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ExameRecuperacao", DbType.Int32, True)
        t.AddColumn("DataExEscrito", DbType.DateTime)
        t.AddColumn("DataExOral", DbType.DateTime)
        t.AddColumn("FK_Disciplina", DbType.Int32)
        t.AddColumn("FK_EpocaRecuperacao", DbType.Int32)
        t.AddColumn("FK_GrupoOpcaoDisciplinar", DbType.Int32)
        t.AddColumn("HoraExEscrito", DbType.String)
        t.AddColumn("HoraExOral", DbType.String)
        t.AddColumn("IDsModulos", DbType.String)
        t.AddColumn("SalaExEscrito", DbType.String)
        t.AddColumn("SalaExOral", DbType.String)
        t.AddColumn("SujeitoExameOral", DbType.Boolean)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_ExameRecuperacao As String = "PK_ExameRecuperacao"
        Public Const Fk_Disciplina As String = "FK_Disciplina"
        Public Const Fk_EpocaRecuperacao As String = "FK_EpocaRecuperacao"
        Public Const Fk_GrupoOpcaoDisciplinar As String = "FK_GrupoOpcaoDisciplinar"
        Public Const IDsModulos As String = "IDsModulos"
        Public Const SujeitoExameOral As String = "SujeitoExameOral"
    End Class

    ''' <summary>
    ''' Typed handles on the key and on FK_EpocaRecuperacao, both taken from Schema once it has been
    ''' built.
    ''' </summary>
    Public Shared ReadOnly Property Pk_ExameRecuperacaoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_ExameRecuperacao")
    Public Shared ReadOnly Property Fk_EpocaRecuperacaoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_EpocaRecuperacao")

    Public Property Pk_ExameRecuperacao As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_ExameRecuperacao")
        End Get
        Set
            SetColumnValue("PK_ExameRecuperacao", Value)
        End Set
    End Property

    Public Property DataExEscrito As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataExEscrito")
        End Get
        Set
            SetColumnValue("DataExEscrito", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while DataExEscrito is not null. Assigning False nulls that date only; DataExOral has
    ''' its own companion.
    ''' </summary>
    Public Property DataExEscritoHasValue As Boolean
        Get
            Return Not IsColumnNull("DataExEscrito")
        End Get
        Set
            If Not Value Then SetColumnValue("DataExEscrito", Nothing)
        End Set
    End Property

    Public Property DataExOral As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataExOral")
        End Get
        Set
            SetColumnValue("DataExOral", Value)
        End Set
    End Property
    ''' <summary>
    ''' Companion of DataExOral. Assigning True does nothing, so making the date non-null means
    ''' assigning a DateTime to DataExOral.
    ''' </summary>
    Public Property DataExOralHasValue As Boolean
        Get
            Return Not IsColumnNull("DataExOral")
        End Get
        Set
            If Not Value Then SetColumnValue("DataExOral", Nothing)
        End Set
    End Property

    Public Property Fk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Disciplina")
        End Get
        Set
            SetColumnValue("FK_Disciplina", Value)
        End Set
    End Property

    Public Property Fk_EpocaRecuperacao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_EpocaRecuperacao")
        End Get
        Set
            SetColumnValue("FK_EpocaRecuperacao", Value)
        End Set
    End Property

    Public Property Fk_GrupoOpcaoDisciplinar As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_GrupoOpcaoDisciplinar")
        End Get
        Set
            SetColumnValue("FK_GrupoOpcaoDisciplinar", Value)
        End Set
    End Property

    Public Property HoraExEscrito As String
        Get
            Return GetColumnValue(Of String)("HoraExEscrito")
        End Get
        Set
            SetColumnValue("HoraExEscrito", Value)
        End Set
    End Property

    Public Property HoraExOral As String
        Get
            Return GetColumnValue(Of String)("HoraExOral")
        End Get
        Set
            SetColumnValue("HoraExOral", Value)
        End Set
    End Property

    ''' <summary>
    ''' IDsModulos is kept as one String column; this class does no splitting or validation of its
    ''' content.
    ''' </summary>
    Public Property IDsModulos As String
        Get
            Return GetColumnValue(Of String)("IDsModulos")
        End Get
        Set
            SetColumnValue("IDsModulos", Value)
        End Set
    End Property

    Public Property SalaExEscrito As String
        Get
            Return GetColumnValue(Of String)("SalaExEscrito")
        End Get
        Set
            SetColumnValue("SalaExEscrito", Value)
        End Set
    End Property

    Public Property SalaExOral As String
        Get
            Return GetColumnValue(Of String)("SalaExOral")
        End Get
        Set
            SetColumnValue("SalaExOral", Value)
        End Set
    End Property

    Public Property SujeitoExameOral As Boolean
        Get
            Return GetColumnValue(Of Boolean)("SujeitoExameOral")
        End Get
        Set
            SetColumnValue("SujeitoExameOral", Value)
        End Set
    End Property

    ''' <summary>The record as XML: one element per column, named after it.</summary>
    Public Function ToXML() As String
        ' Schema.Columns.Select here is the LINQ projection over the schema's column list, not
        ' DB.Select. Children appear in BuildSchema order, starting with PK_ExameRecuperacao.
        ' XElement renders content through XmlConvert, so True becomes "true", a DateTime becomes
        ' its ISO 8601 form, and a null value yields an empty element such as <DataExOral />. A
        ' column whose name is not a valid XML name would make this throw.
        Return New XElement("ExameRecuperacao", Schema.Columns.Select(Function(c) New XElement(c.ColumnName, GetColumnValue(Of Object)(c.ColumnName)))).ToString()
    End Function
End Class

''' <summary>
''' A typed list of ExameRecuperacao records with no members of its own.
''' </summary>
Public Class ExameRecuperacaoCollection
    Inherits ActiveList(Of ExameRecuperacao, ExameRecuperacaoCollection)
End Class

''' <summary>
''' Record class for D_FormacaoAcademicaMISI, with two columns. Only CodFormacao has a typed
''' property, read as Integer, and there is no Columns class.
''' </summary>
Public Class FormacaoAcademicaMISI
    Inherits ActiveRecord(Of FormacaoAcademicaMISI)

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
        Dim t As New TableSchema.Table("D_FormacaoAcademicaMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_FormacaoAcademicaMISI", DbType.Int32, True)
        t.AddColumn("CodFormacao", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property CodFormacao As Integer
        Get
            Return GetColumnValue(Of Integer)("CodFormacao")
        End Get
        Set
            SetColumnValue("CodFormacao", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_FreguesiasMISI, with three columns, all named in Columns and none with a
''' typed property. CodFreg is a String column.
''' </summary>
Public Class FreguesiasMISI
    Inherits ActiveRecord(Of FreguesiasMISI)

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
        Dim t As New TableSchema.Table("D_FreguesiasMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_FreguesiasMISI", DbType.Int32, True)
        t.AddColumn("CodFreg", DbType.String)
        t.AddColumn("Freguesia", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_FreguesiasMISI As String = "PK_FreguesiasMISI"
        Public Const CodFreg As String = "CodFreg"
        Public Const Freguesia As String = "Freguesia"
    End Class
End Class

''' <summary>
''' Record class for D_GamaIP, with six columns. Five of them have typed properties, and Columns
''' names only FK_Escola. The three IPParte columns keep their upper-case Roman-numeral spelling in
''' the database.
''' </summary>
Public Class GamaIP
    Inherits ActiveRecord(Of GamaIP)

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
        Dim t As New TableSchema.Table("D_GamaIP", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_GamaIP", DbType.Int32, True)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("IPFixo", DbType.Boolean)
        t.AddColumn("IPParte_I_II_III", DbType.String)
        t.AddColumn("IPParte_IV_Fim", DbType.Int32)
        t.AddColumn("IPParte_IV_Inicio", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_Escola As String = "FK_Escola"
    End Class

    Public Property Fk_Escola As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Escola")
        End Get
        Set
            SetColumnValue("FK_Escola", Value)
        End Set
    End Property

    Public Property IPFixo As Boolean
        Get
            Return GetColumnValue(Of Boolean)("IPFixo")
        End Get
        Set
            SetColumnValue("IPFixo", Value)
        End Set
    End Property

    ''' <summary>
    ''' The property name mixes case (I_Ii_Iii), while the column is "IPParte_I_II_III". Code
    ''' working by column name must use the upper-case form.
    ''' </summary>
    Public Property IPParte_I_Ii_Iii As String
        Get
            Return GetColumnValue(Of String)("IPParte_I_II_III")
        End Get
        Set
            SetColumnValue("IPParte_I_II_III", Value)
        End Set
    End Property

    ''' <summary>
    ''' Reads "IPParte_IV_Fim" as Integer; the property's Iv spelling differs from the column's IV.
    ''' </summary>
    Public Property IPParte_Iv_Fim As Integer
        Get
            Return GetColumnValue(Of Integer)("IPParte_IV_Fim")
        End Get
        Set
            SetColumnValue("IPParte_IV_Fim", Value)
        End Set
    End Property

    Public Property IPParte_Iv_Inicio As Integer
        Get
            Return GetColumnValue(Of Integer)("IPParte_IV_Inicio")
        End Get
        Set
            SetColumnValue("IPParte_IV_Inicio", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for M_GrupoAulasConjuntas. All three columns have a typed property, a Columns
''' constant and a shared column object.
''' </summary>
Public Class GrupoAulasConjunta
    Inherits ActiveRecord(Of GrupoAulasConjunta)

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
        Dim t As New TableSchema.Table("M_GrupoAulasConjuntas", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_GrupoAulasConjuntas", DbType.Int32, True)
        t.AddColumn("FK_OfertaTurnoProfessor", DbType.Int32)
        t.AddColumn("Grupo", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_GrupoAulasConjuntas As String = "PK_GrupoAulasConjuntas"
        Public Const Fk_OfertaTurnoProfessor As String = "FK_OfertaTurnoProfessor"
        Public Const Grupo As String = "Grupo"
    End Class

    ''' <summary>
    ''' Three shared column objects, one for each column, all taken from Schema during type
    ''' initialization.
    ''' </summary>
    Public Shared ReadOnly Property Pk_GrupoAulasConjuntasColumn As TableSchema.TableColumn = Schema.GetColumn("PK_GrupoAulasConjuntas")
    Public Shared ReadOnly Property Fk_OfertaTurnoProfessorColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaTurnoProfessor")
    Public Shared ReadOnly Property GrupoColumn As TableSchema.TableColumn = Schema.GetColumn("Grupo")

    Public Property Pk_GrupoAulasConjuntas As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_GrupoAulasConjuntas")
        End Get
        Set
            SetColumnValue("PK_GrupoAulasConjuntas", Value)
        End Set
    End Property

    Public Property Fk_OfertaTurnoProfessor As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_OfertaTurnoProfessor")
        End Get
        Set
            SetColumnValue("FK_OfertaTurnoProfessor", Value)
        End Set
    End Property

    Public Property Grupo As Integer
        Get
            Return GetColumnValue(Of Integer)("Grupo")
        End Get
        Set
            SetColumnValue("Grupo", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of GrupoAulasConjunta records that adds nothing to ActiveList.
''' </summary>
Public Class GrupoAulasConjuntaCollection
    Inherits ActiveList(Of GrupoAulasConjunta, GrupoAulasConjuntaCollection)
End Class

''' <summary>
''' Record class for M_Habilitacao, with three columns. Only MediaCurso has a typed property, and it
''' has a null companion; Columns names FK_Matricula.
''' </summary>
Public Class Habilitacao
    Inherits ActiveRecord(Of Habilitacao)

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
        Dim t As New TableSchema.Table("M_Habilitacao", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Habilitacao", DbType.Int32, True)
        t.AddColumn("FK_Matricula", DbType.Int32)
        t.AddColumn("MediaCurso", DbType.Decimal)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_Matricula As String = "FK_Matricula"
    End Class

    ''' <summary>
    ''' MediaCurso is Decimal here, read without rounding.
    ''' </summary>
    Public Property MediaCurso As Decimal
        Get
            Return GetColumnValue(Of Decimal)("MediaCurso")
        End Get
        Set
            SetColumnValue("MediaCurso", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while MediaCurso is not null. Assigning False writes Nothing, and assigning True leaves
    ''' the column unchanged.
    ''' </summary>
    Public Property MediaCursoHasValue As Boolean
        Get
            Return Not IsColumnNull("MediaCurso")
        End Get
        Set
            If Not Value Then SetColumnValue("MediaCurso", Nothing)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of Habilitacao records with no members of its own.
''' </summary>
Public Class HabilitacaoCollection
    Inherits ActiveList(Of Habilitacao, HabilitacaoCollection)
End Class

''' <summary>
''' Record class for M_HabilitacoesRecorrente. Each of its eleven columns has a typed property, and
''' Columns names the key, FK_Aluno and FK_Curso. Its Decimal columns MediaAcessoES and MediaCurso
''' have no null companions, unlike Habilitacao.MediaCurso.
''' </summary>
Public Class HabilitacoesRecorrente
    Inherits ActiveRecord(Of HabilitacoesRecorrente)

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
        Dim t As New TableSchema.Table("M_HabilitacoesRecorrente", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_HabilitacoesRecorrente", DbType.Int32, True)
        t.AddColumn("AnoLectivoConclusao", DbType.Int32)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("DataCartaCurso", DbType.DateTime)
        t.AddColumn("FK_Aluno", DbType.Int32)
        t.AddColumn("FK_Curso", DbType.Int32)
        t.AddColumn("MediaAcessoES", DbType.Decimal)
        t.AddColumn("MediaCurso", DbType.Decimal)
        t.AddColumn("NomeCurso", DbType.String)
        t.AddColumn("TermoFolha", DbType.String)
        t.AddColumn("TermoLivro", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_HabilitacoesRecorrente As String = "PK_HabilitacoesRecorrente"
        Public Const Fk_Aluno As String = "FK_Aluno"
        Public Const Fk_Curso As String = "FK_Curso"
    End Class

    ''' <summary>
    ''' Typed handle on the key column, built from Schema once that property has been initialised.
    ''' </summary>
    Public Shared ReadOnly Property Pk_HabilitacoesRecorrenteColumn As TableSchema.TableColumn = Schema.GetColumn("PK_HabilitacoesRecorrente")

    Public Property Pk_HabilitacoesRecorrente As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_HabilitacoesRecorrente")
        End Get
        Set
            SetColumnValue("PK_HabilitacoesRecorrente", Value)
        End Set
    End Property

    Public Property AnoLectivoConclusao As Integer
        Get
            Return GetColumnValue(Of Integer)("AnoLectivoConclusao")
        End Get
        Set
            SetColumnValue("AnoLectivoConclusao", Value)
        End Set
    End Property

    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
        End Set
    End Property

    ''' <summary>
    ''' DataCartaCurso is a plain DateTime property without a null companion.
    ''' </summary>
    Public Property DataCartaCurso As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataCartaCurso")
        End Get
        Set
            SetColumnValue("DataCartaCurso", Value)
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

    Public Property Fk_Curso As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Curso")
        End Get
        Set
            SetColumnValue("FK_Curso", Value)
        End Set
    End Property

    Public Property MediaAcessoES As Decimal
        Get
            Return GetColumnValue(Of Decimal)("MediaAcessoES")
        End Get
        Set
            SetColumnValue("MediaAcessoES", Value)
        End Set
    End Property

    Public Property MediaCurso As Decimal
        Get
            Return GetColumnValue(Of Decimal)("MediaCurso")
        End Get
        Set
            SetColumnValue("MediaCurso", Value)
        End Set
    End Property

    Public Property NomeCurso As String
        Get
            Return GetColumnValue(Of String)("NomeCurso")
        End Get
        Set
            SetColumnValue("NomeCurso", Value)
        End Set
    End Property

    Public Property TermoFolha As String
        Get
            Return GetColumnValue(Of String)("TermoFolha")
        End Get
        Set
            SetColumnValue("TermoFolha", Value)
        End Set
    End Property

    Public Property TermoLivro As String
        Get
            Return GetColumnValue(Of String)("TermoLivro")
        End Get
        Set
            SetColumnValue("TermoLivro", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of HabilitacoesRecorrente records that adds no members.
''' </summary>
Public Class HabilitacoesRecorrenteCollection
    Inherits ActiveList(Of HabilitacoesRecorrente, HabilitacoesRecorrenteCollection)
End Class

''' <summary>
''' Record class for M_HabilitacoesRecorrenteDisciplinas. Each of its nine columns has a typed
''' property. FK_GrupoOpcaoDisciplina and FK_GrupoOpcaoDisciplinar are two separate columns whose
''' names differ only in the final r, and their properties have different types.
''' </summary>
Public Class HabilitacoesRecorrenteDisciplina
    Inherits ActiveRecord(Of HabilitacoesRecorrenteDisciplina)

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
        Dim t As New TableSchema.Table("M_HabilitacoesRecorrenteDisciplinas", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_HabilitacoesRecorrenteDisciplinas", DbType.Int32, True)
        t.AddColumn("ClassificacaoFinal", DbType.Int32)
        t.AddColumn("FK_Componente", DbType.Int32)
        t.AddColumn("FK_Disciplina", DbType.Int32)
        t.AddColumn("FK_DisciplinaDisciplina", DbType.Int32)
        t.AddColumn("FK_GrupoOpcaoDisciplina", DbType.Int32)
        ' This column differs from FK_GrupoOpcaoDisciplina above only in its final r; Columns has
        ' a constant for the other one, not for this one.
        t.AddColumn("FK_GrupoOpcaoDisciplinar", DbType.Int32)
        t.AddColumn("FK_HabilitacoesRecorrente", DbType.Int32)
        t.AddColumn("NomeDisciplina", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_HabilitacoesRecorrenteDisciplinas As String = "PK_HabilitacoesRecorrenteDisciplinas"
        Public Const ClassificacaoFinal As String = "ClassificacaoFinal"
        Public Const Fk_Componente As String = "FK_Componente"
        Public Const Fk_Disciplina As String = "FK_Disciplina"
        Public Const Fk_GrupoOpcaoDisciplina As String = "FK_GrupoOpcaoDisciplina"
        Public Const Fk_HabilitacoesRecorrente As String = "FK_HabilitacoesRecorrente"
        Public Const NomeDisciplina As String = "NomeDisciplina"
    End Class

    Public Shared ReadOnly Property Pk_HabilitacoesRecorrenteDisciplinasColumn As TableSchema.TableColumn = Schema.GetColumn("PK_HabilitacoesRecorrenteDisciplinas")
    Public Shared ReadOnly Property Fk_HabilitacoesRecorrenteColumn As TableSchema.TableColumn = Schema.GetColumn("FK_HabilitacoesRecorrente")

    Public Property Pk_HabilitacoesRecorrenteDisciplinas As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_HabilitacoesRecorrenteDisciplinas")
        End Get
        Set
            SetColumnValue("PK_HabilitacoesRecorrenteDisciplinas", Value)
        End Set
    End Property

    Public Property ClassificacaoFinal As Integer
        Get
            Return GetColumnValue(Of Integer)("ClassificacaoFinal")
        End Get
        Set
            SetColumnValue("ClassificacaoFinal", Value)
        End Set
    End Property

    Public Property Fk_Componente As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Componente")
        End Get
        Set
            SetColumnValue("FK_Componente", Value)
        End Set
    End Property

    Public Property Fk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Disciplina")
        End Get
        Set
            SetColumnValue("FK_Disciplina", Value)
        End Set
    End Property

    Public Property Fk_DisciplinaDisciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_DisciplinaDisciplina")
        End Get
        Set
            SetColumnValue("FK_DisciplinaDisciplina", Value)
        End Set
    End Property

    Public Property Fk_GrupoOpcaoDisciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_GrupoOpcaoDisciplina")
        End Get
        Set
            SetColumnValue("FK_GrupoOpcaoDisciplina", Value)
        End Set
    End Property

    ''' <summary>
    ''' Typed as Nullable(Of Integer), so the property itself carries a missing value. Assigning
    ''' Nothing boxes to a null reference, which is what reaches SetColumnValue; no HasValue
    ''' companion is needed.
    ''' </summary>
    Public Property Fk_GrupoOpcaoDisciplinar As Nullable(Of Integer)
        Get
            Return GetColumnValue(Of Nullable(Of Integer))("FK_GrupoOpcaoDisciplinar")
        End Get
        Set
            SetColumnValue("FK_GrupoOpcaoDisciplinar", Value)
        End Set
    End Property

    Public Property Fk_HabilitacoesRecorrente As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_HabilitacoesRecorrente")
        End Get
        Set
            SetColumnValue("FK_HabilitacoesRecorrente", Value)
        End Set
    End Property

    Public Property NomeDisciplina As String
        Get
            Return GetColumnValue(Of String)("NomeDisciplina")
        End Get
        Set
            SetColumnValue("NomeDisciplina", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of HabilitacoesRecorrenteDisciplina records with no members of its own.
''' </summary>
Public Class HabilitacoesRecorrenteDisciplinaCollection
    Inherits ActiveList(Of HabilitacoesRecorrenteDisciplina, HabilitacoesRecorrenteDisciplinaCollection)
End Class

''' <summary>
''' Record class for M_HabilitacoesRecorrenteDisciplinasModulos. Each of its twelve columns has a
''' typed property, and eight are named in Columns. None of them has a null companion, so DataNota
''' and Nota read as plain values.
''' </summary>
Public Class HabilitacoesRecorrenteDisciplinasModulo
    Inherits ActiveRecord(Of HabilitacoesRecorrenteDisciplinasModulo)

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
        Dim t As New TableSchema.Table("M_HabilitacoesRecorrenteDisciplinasModulos", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_HabilitacoesRecorrenteDisciplinasModulos", DbType.Int32, True)
        t.AddColumn("AprovacaoAdministrativa", DbType.Boolean)
        t.AddColumn("DataNota", DbType.DateTime)
        t.AddColumn("FK_Alinea", DbType.Int32)
        t.AddColumn("FK_HabilitacoesRecorrenteDisciplinas", DbType.Int32)
        t.AddColumn("FK_Modulo", DbType.Int32)
        t.AddColumn("FK_ModuloDisciplina", DbType.Int32)
        t.AddColumn("FK_Situacao", DbType.Int32)
        t.AddColumn("Nome", DbType.String)
        t.AddColumn("Nota", DbType.Int32)
        t.AddColumn("NotaEquivalencia", DbType.Boolean)
        t.AddColumn("ProvaRecuperacao", DbType.Boolean)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_HabilitacoesRecorrenteDisciplinasModulos As String = "PK_HabilitacoesRecorrenteDisciplinasModulos"
        Public Const DataNota As String = "DataNota"
        Public Const Fk_Alinea As String = "FK_Alinea"
        Public Const Fk_HabilitacoesRecorrenteDisciplinas As String = "FK_HabilitacoesRecorrenteDisciplinas"
        Public Const Fk_Modulo As String = "FK_Modulo"
        Public Const Fk_Situacao As String = "FK_Situacao"
        Public Const Nota As String = "Nota"
        Public Const NotaEquivalencia As String = "NotaEquivalencia"
    End Class

    ''' <summary>
    ''' Typed handle on FK_HabilitacoesRecorrenteDisciplinas, declared below Schema as the shared
    ''' initialization order requires.
    ''' </summary>
    Public Shared ReadOnly Property Fk_HabilitacoesRecorrenteDisciplinasColumn As TableSchema.TableColumn = Schema.GetColumn("FK_HabilitacoesRecorrenteDisciplinas")

    Public Property Pk_HabilitacoesRecorrenteDisciplinasModulos As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_HabilitacoesRecorrenteDisciplinasModulos")
        End Get
        Set
            SetColumnValue("PK_HabilitacoesRecorrenteDisciplinasModulos", Value)
        End Set
    End Property

    Public Property AprovacaoAdministrativa As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AprovacaoAdministrativa")
        End Get
        Set
            SetColumnValue("AprovacaoAdministrativa", Value)
        End Set
    End Property

    Public Property DataNota As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataNota")
        End Get
        Set
            SetColumnValue("DataNota", Value)
        End Set
    End Property

    ''' <summary>
    ''' FK_Alinea is an Int32 column read as Integer; its name matches the key naming of the Alinea
    ''' class, but no link between the tables is declared here.
    ''' </summary>
    Public Property Fk_Alinea As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Alinea")
        End Get
        Set
            SetColumnValue("FK_Alinea", Value)
        End Set
    End Property

    Public Property Fk_HabilitacoesRecorrenteDisciplinas As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_HabilitacoesRecorrenteDisciplinas")
        End Get
        Set
            SetColumnValue("FK_HabilitacoesRecorrenteDisciplinas", Value)
        End Set
    End Property

    Public Property Fk_Modulo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Modulo")
        End Get
        Set
            SetColumnValue("FK_Modulo", Value)
        End Set
    End Property

    Public Property Fk_ModuloDisciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ModuloDisciplina")
        End Get
        Set
            SetColumnValue("FK_ModuloDisciplina", Value)
        End Set
    End Property

    Public Property Fk_Situacao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Situacao")
        End Get
        Set
            SetColumnValue("FK_Situacao", Value)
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

    Public Property Nota As Integer
        Get
            Return GetColumnValue(Of Integer)("Nota")
        End Get
        Set
            SetColumnValue("Nota", Value)
        End Set
    End Property

    Public Property NotaEquivalencia As Boolean
        Get
            Return GetColumnValue(Of Boolean)("NotaEquivalencia")
        End Get
        Set
            SetColumnValue("NotaEquivalencia", Value)
        End Set
    End Property

    Public Property ProvaRecuperacao As Boolean
        Get
            Return GetColumnValue(Of Boolean)("ProvaRecuperacao")
        End Get
        Set
            SetColumnValue("ProvaRecuperacao", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of HabilitacoesRecorrenteDisciplinasModulo records that adds nothing to ActiveList.
''' </summary>
Public Class HabilitacoesRecorrenteDisciplinasModuloCollection
    Inherits ActiveList(Of HabilitacoesRecorrenteDisciplinasModulo, HabilitacoesRecorrenteDisciplinasModuloCollection)
End Class

''' <summary>
''' Record class for M_HorarioDatas. All six columns are named in Columns and none has a typed
''' property, so values are handled by column name, with Tables.HorarioData giving the table for
''' text SQL.
''' </summary>
Public Class HorarioData
    Inherits ActiveRecord(Of HorarioData)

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
        Dim t As New TableSchema.Table("M_HorarioDatas", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_HorarioDatas", DbType.Int32, True)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("FK_OfertaCurricular", DbType.Int32)
        t.AddColumn("FK_OfertaTurno", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("TempoLectivo", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_HorarioDatas As String = "PK_HorarioDatas"
        Public Const Data As String = "Data"
        Public Const Fk_OfertaCurricular As String = "FK_OfertaCurricular"
        Public Const Fk_OfertaTurno As String = "FK_OfertaTurno"
        Public Const Fk_Turma As String = "FK_Turma"
        Public Const TempoLectivo As String = "TempoLectivo"
    End Class
End Class

''' <summary>
''' Record class for M_InscricaoExame, with ten columns. Eight have typed properties, and each of
''' the three grades has a null companion. FK_Aluno is reached only through Columns.Fk_Aluno, and
''' the key only by name or through LoadByKey.
''' </summary>
Public Class InscricaoExame
    Inherits ActiveRecord(Of InscricaoExame)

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
        Dim t As New TableSchema.Table("M_InscricaoExame", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_InscricaoExame", DbType.Int32, True)
        t.AddColumn("AdmitidoExameOral", DbType.Boolean)
        t.AddColumn("DataAvaliacao", DbType.DateTime)
        t.AddColumn("Faltou", DbType.Boolean)
        t.AddColumn("FaltouOral", DbType.Boolean)
        t.AddColumn("FK_Aluno", DbType.Int32)
        t.AddColumn("FK_ExameRecuperacao", DbType.Int32)
        t.AddColumn("Nota", DbType.Int32)
        t.AddColumn("NotaEscrita", DbType.Int32)
        t.AddColumn("NotaOral", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_InscricaoExame As String = "PK_InscricaoExame"
        Public Const AdmitidoExameOral As String = "AdmitidoExameOral"
        Public Const DataAvaliacao As String = "DataAvaliacao"
        Public Const Fk_Aluno As String = "FK_Aluno"
        Public Const Fk_ExameRecuperacao As String = "FK_ExameRecuperacao"
        Public Const Nota As String = "Nota"
    End Class

    ''' <summary>
    ''' Typed handle on FK_ExameRecuperacao, built from Schema during type initialization.
    ''' </summary>
    Public Shared ReadOnly Property Fk_ExameRecuperacaoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_ExameRecuperacao")

    Public Property AdmitidoExameOral As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AdmitidoExameOral")
        End Get
        Set
            SetColumnValue("AdmitidoExameOral", Value)
        End Set
    End Property

    Public Property DataAvaliacao As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataAvaliacao")
        End Get
        Set
            SetColumnValue("DataAvaliacao", Value)
        End Set
    End Property

    Public Property Faltou As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Faltou")
        End Get
        Set
            SetColumnValue("Faltou", Value)
        End Set
    End Property

    Public Property FaltouOral As Boolean
        Get
            Return GetColumnValue(Of Boolean)("FaltouOral")
        End Get
        Set
            SetColumnValue("FaltouOral", Value)
        End Set
    End Property

    Public Property Fk_ExameRecuperacao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ExameRecuperacao")
        End Get
        Set
            SetColumnValue("FK_ExameRecuperacao", Value)
        End Set
    End Property

    ''' <summary>
    ''' Nota is read as Integer; the companion below is how a caller tells whether a grade is stored
    ''' at all.
    ''' </summary>
    Public Property Nota As Integer
        Get
            Return GetColumnValue(Of Integer)("Nota")
        End Get
        Set
            SetColumnValue("Nota", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while Nota is not null. Assigning False nulls Nota only, leaving NotaEscrita and
    ''' NotaOral as they are; assigning True changes nothing.
    ''' </summary>
    Public Property NotaHasValue As Boolean
        Get
            Return Not IsColumnNull("Nota")
        End Get
        Set
            If Not Value Then SetColumnValue("Nota", Nothing)
        End Set
    End Property

    Public Property NotaEscrita As Integer
        Get
            Return GetColumnValue(Of Integer)("NotaEscrita")
        End Get
        Set
            SetColumnValue("NotaEscrita", Value)
        End Set
    End Property
    Public Property NotaEscritaHasValue As Boolean
        Get
            Return Not IsColumnNull("NotaEscrita")
        End Get
        Set
            If Not Value Then SetColumnValue("NotaEscrita", Nothing)
        End Set
    End Property

    Public Property NotaOral As Integer
        Get
            Return GetColumnValue(Of Integer)("NotaOral")
        End Get
        Set
            SetColumnValue("NotaOral", Value)
        End Set
    End Property
    ''' <summary>
    ''' Companion of NotaOral. Clearing it does not touch FaltouOral or AdmitidoExameOral, which are
    ''' separate Boolean columns.
    ''' </summary>
    Public Property NotaOralHasValue As Boolean
        Get
            Return Not IsColumnNull("NotaOral")
        End Get
        Set
            If Not Value Then SetColumnValue("NotaOral", Nothing)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of InscricaoExame records with no members of its own.
''' </summary>
Public Class InscricaoExameCollection
    Inherits ActiveList(Of InscricaoExame, InscricaoExameCollection)
End Class

''' <summary>
''' Record class for M_InteracaoSIGELOG, with seven columns. Six have typed properties, the key is
''' not exposed, and there is no Columns class. Here AnoLectivo is Int32 and Tipo is String.
''' </summary>
Public Class InteracaoSIGELOG
    Inherits ActiveRecord(Of InteracaoSIGELOG)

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
        Dim t As New TableSchema.Table("M_InteracaoSIGELOG", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_InteracaoSIGELOG", DbType.Int32, True)
        t.AddColumn("AnoLectivo", DbType.Int32)
        t.AddColumn("DataInteracao", DbType.DateTime)
        t.AddColumn("EnderecoIP", DbType.String)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("Tipo", DbType.String)
        t.AddColumn("Utilizador", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property AnoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("AnoLectivo")
        End Get
        Set
            SetColumnValue("AnoLectivo", Value)
        End Set
    End Property

    Public Property DataInteracao As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataInteracao")
        End Get
        Set
            SetColumnValue("DataInteracao", Value)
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

    Public Property Fk_Turma As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Turma")
        End Get
        Set
            SetColumnValue("FK_Turma", Value)
        End Set
    End Property

    Public Property Tipo As String
        Get
            Return GetColumnValue(Of String)("Tipo")
        End Get
        Set
            SetColumnValue("Tipo", Value)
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
''' Record class for M_LinhaMatricula. Each of its thirteen columns has a typed property. Two ways
''' of handling null appear side by side: DataSituacao uses a HasValue companion, while DataEstado
''' and OrigemEstado are typed Nullable.
''' </summary>
Public Class LinhaMatricula
    Inherits ActiveRecord(Of LinhaMatricula)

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
        Dim t As New TableSchema.Table("M_LinhaMatricula", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_LinhaMatricula", DbType.Int32, True)
        t.AddColumn("Activo", DbType.Boolean)
        t.AddColumn("ClassificacaoFinal", DbType.Int32)
        t.AddColumn("DataEstado", DbType.DateTime)
        t.AddColumn("DataSituacao", DbType.DateTime)
        t.AddColumn("EstadoMatricula", DbType.String)
        t.AddColumn("FK_Matricula", DbType.Int32)
        t.AddColumn("FK_OfertaTurno", DbType.Int32)
        t.AddColumn("FK_SituacaoMatricula", DbType.Int32)
        t.AddColumn("OrigemEstado", DbType.Int32)
        t.AddColumn("Sintese1Periodo", DbType.String)
        t.AddColumn("Sintese2Periodo", DbType.String)
        t.AddColumn("Sintese3Periodo", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_LinhaMatricula As String = "PK_LinhaMatricula"
        Public Const ClassificacaoFinal As String = "ClassificacaoFinal"
        Public Const DataSituacao As String = "DataSituacao"
        Public Const Fk_Matricula As String = "FK_Matricula"
        Public Const Fk_OfertaTurno As String = "FK_OfertaTurno"
        Public Const Fk_SituacaoMatricula As String = "FK_SituacaoMatricula"
    End Class

    ''' <summary>
    ''' Five shared column objects, each taken from Schema by name once Schema has been built above
    ''' them.
    ''' </summary>
    Public Shared ReadOnly Property Pk_LinhaMatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_LinhaMatricula")
    Public Shared ReadOnly Property DataSituacaoColumn As TableSchema.TableColumn = Schema.GetColumn("DataSituacao")
    Public Shared ReadOnly Property Fk_MatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Matricula")
    Public Shared ReadOnly Property Fk_OfertaTurnoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaTurno")
    Public Shared ReadOnly Property Fk_SituacaoMatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_SituacaoMatricula")

    Public Property Pk_LinhaMatricula As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_LinhaMatricula")
        End Get
        Set
            SetColumnValue("PK_LinhaMatricula", Value)
        End Set
    End Property

    Public Property Activo As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Activo")
        End Get
        Set
            SetColumnValue("Activo", Value)
        End Set
    End Property

    Public Property ClassificacaoFinal As Integer
        Get
            Return GetColumnValue(Of Integer)("ClassificacaoFinal")
        End Get
        Set
            SetColumnValue("ClassificacaoFinal", Value)
        End Set
    End Property

    ''' <summary>
    ''' Nullable(Of DateTime), so a missing date is Nothing in the property itself. Assigning
    ''' Nothing hands SetColumnValue a null reference, because a Nullable without a value boxes to
    ''' null.
    ''' </summary>
    Public Property DataEstado As Nullable(Of DateTime)
        Get
            Return GetColumnValue(Of Nullable(Of DateTime))("DataEstado")
        End Get
        Set
            SetColumnValue("DataEstado", Value)
        End Set
    End Property

    Public Property DataSituacao As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataSituacao")
        End Get
        Set
            SetColumnValue("DataSituacao", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while DataSituacao is not null. Assigning False nulls it, assigning True does nothing,
    ''' and DataEstado above needs no such companion because its type already allows Nothing.
    ''' </summary>
    Public Property DataSituacaoHasValue As Boolean
        Get
            Return Not IsColumnNull("DataSituacao")
        End Get
        Set
            If Not Value Then SetColumnValue("DataSituacao", Nothing)
        End Set
    End Property

    Public Property EstadoMatricula As String
        Get
            Return GetColumnValue(Of String)("EstadoMatricula")
        End Get
        Set
            SetColumnValue("EstadoMatricula", Value)
        End Set
    End Property

    Public Property Fk_Matricula As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Matricula")
        End Get
        Set
            SetColumnValue("FK_Matricula", Value)
        End Set
    End Property

    Public Property Fk_OfertaTurno As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_OfertaTurno")
        End Get
        Set
            SetColumnValue("FK_OfertaTurno", Value)
        End Set
    End Property

    Public Property Fk_SituacaoMatricula As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_SituacaoMatricula")
        End Get
        Set
            SetColumnValue("FK_SituacaoMatricula", Value)
        End Set
    End Property

    ''' <summary>
    ''' OrigemEstado is Nullable(Of Integer), read and written like DataEstado: no value means a
    ''' null column.
    ''' </summary>
    Public Property OrigemEstado As Nullable(Of Integer)
        Get
            Return GetColumnValue(Of Nullable(Of Integer))("OrigemEstado")
        End Get
        Set
            SetColumnValue("OrigemEstado", Value)
        End Set
    End Property

    Public Property Sintese1Periodo As String
        Get
            Return GetColumnValue(Of String)("Sintese1Periodo")
        End Get
        Set
            SetColumnValue("Sintese1Periodo", Value)
        End Set
    End Property

    Public Property Sintese2Periodo As String
        Get
            Return GetColumnValue(Of String)("Sintese2Periodo")
        End Get
        Set
            SetColumnValue("Sintese2Periodo", Value)
        End Set
    End Property

    Public Property Sintese3Periodo As String
        Get
            Return GetColumnValue(Of String)("Sintese3Periodo")
        End Get
        Set
            SetColumnValue("Sintese3Periodo", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of LinhaMatricula records with no members of its own.
''' </summary>
Public Class LinhaMatriculaCollection
    Inherits ActiveList(Of LinhaMatricula, LinhaMatriculaCollection)
End Class

''' <summary>
''' Record class for M_LinhaMatriculaFalta. The class name ends in Faltum while the table ends in
''' Falta. All three columns have typed properties and Columns constants.
''' </summary>
Public Class LinhaMatriculaFaltum
    Inherits ActiveRecord(Of LinhaMatriculaFaltum)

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
        Dim t As New TableSchema.Table("M_LinhaMatriculaFalta", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_LinhaMatriculaFalta", DbType.Int32, True)
        t.AddColumn("DataFalta", DbType.DateTime)
        t.AddColumn("FK_LinhaMatricula", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_LinhaMatriculaFalta As String = "PK_LinhaMatriculaFalta"
        Public Const DataFalta As String = "DataFalta"
        Public Const Fk_LinhaMatricula As String = "FK_LinhaMatricula"
    End Class

    ''' <summary>
    ''' Typed handles on the key and on FK_LinhaMatricula, taken from Schema after it has been
    ''' built.
    ''' </summary>
    Public Shared ReadOnly Property Pk_LinhaMatriculaFaltaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_LinhaMatriculaFalta")
    Public Shared ReadOnly Property Fk_LinhaMatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_LinhaMatricula")

    Public Property Pk_LinhaMatriculaFalta As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_LinhaMatriculaFalta")
        End Get
        Set
            SetColumnValue("PK_LinhaMatriculaFalta", Value)
        End Set
    End Property

    Public Property DataFalta As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataFalta")
        End Get
        Set
            SetColumnValue("DataFalta", Value)
        End Set
    End Property

    Public Property Fk_LinhaMatricula As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_LinhaMatricula")
        End Get
        Set
            SetColumnValue("FK_LinhaMatricula", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for M_LinhaMatriculaModulo. All five columns have typed properties and Columns
''' constants, and one shared column object covers FK_LinhaMatricula.
''' </summary>
Public Class LinhaMatriculaModulo
    Inherits ActiveRecord(Of LinhaMatriculaModulo)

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
        Dim t As New TableSchema.Table("M_LinhaMatriculaModulo", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_LinhaMatriculaModulo", DbType.Int32, True)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("FK_LinhaMatricula", DbType.Int32)
        t.AddColumn("FK_Modulo", DbType.Int32)
        t.AddColumn("Nota", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_LinhaMatriculaModulo As String = "PK_LinhaMatriculaModulo"
        Public Const Data As String = "Data"
        Public Const Fk_LinhaMatricula As String = "FK_LinhaMatricula"
        Public Const Fk_Modulo As String = "FK_Modulo"
        Public Const Nota As String = "Nota"
    End Class

    Public Shared ReadOnly Property Fk_LinhaMatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_LinhaMatricula")

    Public Property Pk_LinhaMatriculaModulo As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_LinhaMatriculaModulo")
        End Get
        Set
            SetColumnValue("PK_LinhaMatriculaModulo", Value)
        End Set
    End Property

    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
        End Set
    End Property

    Public Property Fk_LinhaMatricula As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_LinhaMatricula")
        End Get
        Set
            SetColumnValue("FK_LinhaMatricula", Value)
        End Set
    End Property

    Public Property Fk_Modulo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Modulo")
        End Get
        Set
            SetColumnValue("FK_Modulo", Value)
        End Set
    End Property

    Public Property Nota As Integer
        Get
            Return GetColumnValue(Of Integer)("Nota")
        End Get
        Set
            SetColumnValue("Nota", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of LinhaMatriculaModulo records that adds nothing to ActiveList.
''' </summary>
Public Class LinhaMatriculaModuloCollection
    Inherits ActiveList(Of LinhaMatriculaModulo, LinhaMatriculaModuloCollection)
End Class

''' <summary>
''' Record class for M_Log, with nine columns. Typed properties cover Assuntos, CreatedBy, Data,
''' Descricao and ProgressKey, while CreatedOn, ModifiedOn and ModifiedBy are declared in the schema
''' only. Columns names only ProgressKey.
''' </summary>
Public Class Log
    Inherits ActiveRecord(Of Log)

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
        Dim t As New TableSchema.Table("M_Log", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Log", DbType.Int32, True)
        t.AddColumn("Assuntos", DbType.String)
        t.AddColumn("CreatedBy", DbType.String)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("Descricao", DbType.String)
        t.AddColumn("ProgressKey", DbType.String)
        t.AddColumn("CreatedOn", DbType.DateTime)
        t.AddColumn("ModifiedOn", DbType.DateTime)
        t.AddColumn("ModifiedBy", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const ProgressKey As String = "ProgressKey"
    End Class

    Public Property Assuntos As String
        Get
            Return GetColumnValue(Of String)("Assuntos")
        End Get
        Set
            SetColumnValue("Assuntos", Value)
        End Set
    End Property

    Public Property CreatedBy As String
        Get
            Return GetColumnValue(Of String)("CreatedBy")
        End Get
        Set
            SetColumnValue("CreatedBy", Value)
        End Set
    End Property

    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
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

    ''' <summary>
    ''' ProgressKey is plain text, and it is the one column of this table that Columns spells out
    ''' for conditions.
    ''' </summary>
    Public Property ProgressKey As String
        Get
            Return GetColumnValue(Of String)("ProgressKey")
        End Get
        Set
            SetColumnValue("ProgressKey", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for M_Matricula, with forty-four columns. Every column except CreatedOn, CreatedBy,
''' ModifiedOn and ModifiedBy has a typed property. Eight of the properties have null companions,
''' and eight shared column objects give typed query handles.
''' </summary>
Public Class Matricula
    Inherits ActiveRecord(Of Matricula)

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
        Dim t As New TableSchema.Table("M_Matricula", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Matricula", DbType.Int32, True)
        t.AddColumn("AbandonouApoio", DbType.Boolean)
        t.AddColumn("ActividadeOrientacao", DbType.Boolean)
        t.AddColumn("AlunoComNEE", DbType.Boolean)
        t.AddColumn("AutorizaSairAcompanhado", DbType.Boolean)
        t.AddColumn("AutorizaSairAlmoco", DbType.Boolean)
        t.AddColumn("AutorizaSairFuros", DbType.Boolean)
        t.AddColumn("AutorizaSairIntervalos", DbType.Boolean)
        t.AddColumn("AutorizaSairLivre", DbType.Boolean)
        t.AddColumn("AutorizaSairTempo", DbType.Boolean)
        t.AddColumn("Capitacao_Desenvolvimento", DbType.Double)
        t.AddColumn("CreatedOn", DbType.DateTime)
        t.AddColumn("DataInicioContrato", DbType.DateTime)
        t.AddColumn("DataMatricula", DbType.DateTime)
        t.AddColumn("DataTrabalhadorEstudante", DbType.DateTime)
        t.AddColumn("Despacho50_2005", DbType.Int32)
        t.AddColumn("Encaminhamento_Cooperacao", DbType.String)
        ' This Int32 column is named EncarregadoEducacao with no FK_ prefix, so the property of
        ' the same name below is an Integer and not an EncarregadoEducacao record.
        t.AddColumn("EncarregadoEducacao", DbType.Int32)
        t.AddColumn("EscalaoAbonoFamilia", DbType.Int32)
        t.AddColumn("EscalaoAse", DbType.String)
        t.AddColumn("EscalaoEIniciativas", DbType.String)
        t.AddColumn("EscolaEnsinoRegular_Patrocinio", DbType.String)
        t.AddColumn("ExportarAlunoMISI", DbType.Boolean)
        t.AddColumn("FK_Aluno", DbType.Int32)
        t.AddColumn("FK_ContratoME", DbType.Int32)
        t.AddColumn("Grau_Patrocinio", DbType.String)
        t.AddColumn("HorasActividade", DbType.Int32)
        t.AddColumn("HorasApoio", DbType.Double)
        t.AddColumn("IDRegime_Patrocinio", DbType.Int32)
        t.AddColumn("Inicio_Cooperacao", DbType.DateTime)
        t.AddColumn("MatriculaActiva", DbType.Boolean)
        t.AddColumn("NumeroOrdemTurma", DbType.Int32)
        t.AddColumn("Observacoes", DbType.String)
        t.AddColumn("Presencial", DbType.Boolean)
        t.AddColumn("ReduzTurma", DbType.Int32)
        t.AddColumn("TemComputador", DbType.Boolean)
        t.AddColumn("TemInternet", DbType.Boolean)
        t.AddColumn("TrabalhadorEstudante", DbType.Boolean)
        t.AddColumn("UsaTransporte", DbType.Boolean)
        t.AddColumn("Validade_Cooperacao", DbType.DateTime)
        t.AddColumn("Zona", DbType.Int32)
        t.AddColumn("CreatedBy", DbType.String)
        t.AddColumn("ModifiedOn", DbType.DateTime)
        t.AddColumn("ModifiedBy", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_Matricula As String = "PK_Matricula"
        Public Const DataInicioContrato As String = "DataInicioContrato"
        Public Const DataMatricula As String = "DataMatricula"
        Public Const EncarregadoEducacao As String = "EncarregadoEducacao"
        Public Const Fk_Aluno As String = "FK_Aluno"
        Public Const MatriculaActiva As String = "MatriculaActiva"
        Public Const NumeroOrdemTurma As String = "NumeroOrdemTurma"
        Public Const Presencial As String = "Presencial"
    End Class

    Public Shared ReadOnly Property Pk_MatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Matricula")
    ''' <summary>
    ''' CreatedOn has this shared column object and no typed property, so queries can name it while
    ''' records cannot read it through a property.
    ''' </summary>
    Public Shared ReadOnly Property CreatedOnColumn As TableSchema.TableColumn = Schema.GetColumn("CreatedOn")
    Public Shared ReadOnly Property EncarregadoEducacaoColumn As TableSchema.TableColumn = Schema.GetColumn("EncarregadoEducacao")
    Public Shared ReadOnly Property EscalaoAseColumn As TableSchema.TableColumn = Schema.GetColumn("EscalaoAse")
    Public Shared ReadOnly Property Fk_AlunoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Aluno")
    Public Shared ReadOnly Property Fk_ContratoMEColumn As TableSchema.TableColumn = Schema.GetColumn("FK_ContratoME")
    Public Shared ReadOnly Property NumeroOrdemTurmaColumn As TableSchema.TableColumn = Schema.GetColumn("NumeroOrdemTurma")
    Public Shared ReadOnly Property PresencialColumn As TableSchema.TableColumn = Schema.GetColumn("Presencial")

    Public Property Pk_Matricula As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_Matricula")
        End Get
        Set
            SetColumnValue("PK_Matricula", Value)
        End Set
    End Property

    Public Property AbandonouApoio As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AbandonouApoio")
        End Get
        Set
            SetColumnValue("AbandonouApoio", Value)
        End Set
    End Property

    Public Property ActividadeOrientacao As Boolean
        Get
            Return GetColumnValue(Of Boolean)("ActividadeOrientacao")
        End Get
        Set
            SetColumnValue("ActividadeOrientacao", Value)
        End Set
    End Property

    Public Property AlunoComNEE As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AlunoComNEE")
        End Get
        Set
            SetColumnValue("AlunoComNEE", Value)
        End Set
    End Property

    Public Property AutorizaSairAcompanhado As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AutorizaSairAcompanhado")
        End Get
        Set
            SetColumnValue("AutorizaSairAcompanhado", Value)
        End Set
    End Property

    Public Property AutorizaSairAlmoco As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AutorizaSairAlmoco")
        End Get
        Set
            SetColumnValue("AutorizaSairAlmoco", Value)
        End Set
    End Property
    ''' <summary>
    ''' Companion of AutorizaSairAlmoco. Of the six AutorizaSair flags, only Almoco, Livre and Tempo
    ''' have companions; the other three read as plain Booleans.
    ''' </summary>
    Public Property AutorizaSairAlmocoHasValue As Boolean
        Get
            Return Not IsColumnNull("AutorizaSairAlmoco")
        End Get
        Set
            ' Assigning False stores Nothing in AutorizaSairAlmoco; assigning True leaves a null
            ' flag null until True or False is assigned to the flag itself.
            If Not Value Then SetColumnValue("AutorizaSairAlmoco", Nothing)
        End Set
    End Property

    Public Property AutorizaSairFuros As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AutorizaSairFuros")
        End Get
        Set
            SetColumnValue("AutorizaSairFuros", Value)
        End Set
    End Property

    Public Property AutorizaSairIntervalos As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AutorizaSairIntervalos")
        End Get
        Set
            SetColumnValue("AutorizaSairIntervalos", Value)
        End Set
    End Property

    Public Property AutorizaSairLivre As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AutorizaSairLivre")
        End Get
        Set
            SetColumnValue("AutorizaSairLivre", Value)
        End Set
    End Property
    Public Property AutorizaSairLivreHasValue As Boolean
        Get
            Return Not IsColumnNull("AutorizaSairLivre")
        End Get
        Set
            If Not Value Then SetColumnValue("AutorizaSairLivre", Nothing)
        End Set
    End Property

    Public Property AutorizaSairTempo As Boolean
        Get
            Return GetColumnValue(Of Boolean)("AutorizaSairTempo")
        End Get
        Set
            SetColumnValue("AutorizaSairTempo", Value)
        End Set
    End Property
    Public Property AutorizaSairTempoHasValue As Boolean
        Get
            Return Not IsColumnNull("AutorizaSairTempo")
        End Get
        Set
            If Not Value Then SetColumnValue("AutorizaSairTempo", Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Capitacao_Desenvolvimento is a Double, like HorasApoio further down, while HorasActividade
    ''' is an Integer.
    ''' </summary>
    Public Property Capitacao_Desenvolvimento As Double
        Get
            Return GetColumnValue(Of Double)("Capitacao_Desenvolvimento")
        End Get
        Set
            SetColumnValue("Capitacao_Desenvolvimento", Value)
        End Set
    End Property

    Public Property DataInicioContrato As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataInicioContrato")
        End Get
        Set
            SetColumnValue("DataInicioContrato", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while DataInicioContrato is not null. The same companion pattern covers DataMatricula,
    ''' DataTrabalhadorEstudante, Inicio_Cooperacao and Validade_Cooperacao.
    ''' </summary>
    Public Property DataInicioContratoHasValue As Boolean
        Get
            Return Not IsColumnNull("DataInicioContrato")
        End Get
        Set
            If Not Value Then SetColumnValue("DataInicioContrato", Nothing)
        End Set
    End Property

    Public Property DataMatricula As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataMatricula")
        End Get
        Set
            SetColumnValue("DataMatricula", Value)
        End Set
    End Property
    Public Property DataMatriculaHasValue As Boolean
        Get
            Return Not IsColumnNull("DataMatricula")
        End Get
        Set
            If Not Value Then SetColumnValue("DataMatricula", Nothing)
        End Set
    End Property

    Public Property DataTrabalhadorEstudante As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataTrabalhadorEstudante")
        End Get
        Set
            SetColumnValue("DataTrabalhadorEstudante", Value)
        End Set
    End Property
    Public Property DataTrabalhadorEstudanteHasValue As Boolean
        Get
            Return Not IsColumnNull("DataTrabalhadorEstudante")
        End Get
        Set
            If Not Value Then SetColumnValue("DataTrabalhadorEstudante", Nothing)
        End Set
    End Property

    Public Property Despacho50_2005 As Integer
        Get
            Return GetColumnValue(Of Integer)("Despacho50_2005")
        End Get
        Set
            SetColumnValue("Despacho50_2005", Value)
        End Set
    End Property

    Public Property Encaminhamento_Cooperacao As String
        Get
            Return GetColumnValue(Of String)("Encaminhamento_Cooperacao")
        End Get
        Set
            SetColumnValue("Encaminhamento_Cooperacao", Value)
        End Set
    End Property

    ''' <summary>
    ''' Inside Matricula, the simple name EncarregadoEducacao refers to this Integer property, so
    ''' code added to this class that means the EncarregadoEducacao record class has to qualify it
    ''' with its namespace.
    ''' </summary>
    Public Property EncarregadoEducacao As Integer
        Get
            Return GetColumnValue(Of Integer)("EncarregadoEducacao")
        End Get
        Set
            SetColumnValue("EncarregadoEducacao", Value)
        End Set
    End Property

    Public Property EscalaoAbonoFamilia As Integer
        Get
            Return GetColumnValue(Of Integer)("EscalaoAbonoFamilia")
        End Get
        Set
            SetColumnValue("EscalaoAbonoFamilia", Value)
        End Set
    End Property

    Public Property EscalaoAse As String
        Get
            Return GetColumnValue(Of String)("EscalaoAse")
        End Get
        Set
            SetColumnValue("EscalaoAse", Value)
        End Set
    End Property

    Public Property EscalaoEIniciativas As String
        Get
            Return GetColumnValue(Of String)("EscalaoEIniciativas")
        End Get
        Set
            SetColumnValue("EscalaoEIniciativas", Value)
        End Set
    End Property

    Public Property EscolaEnsinoRegular_Patrocinio As String
        Get
            Return GetColumnValue(Of String)("EscolaEnsinoRegular_Patrocinio")
        End Get
        Set
            SetColumnValue("EscolaEnsinoRegular_Patrocinio", Value)
        End Set
    End Property

    Public Property ExportarAlunoMISI As Boolean
        Get
            Return GetColumnValue(Of Boolean)("ExportarAlunoMISI")
        End Get
        Set
            SetColumnValue("ExportarAlunoMISI", Value)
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

    Public Property Fk_ContratoME As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ContratoME")
        End Get
        Set
            SetColumnValue("FK_ContratoME", Value)
        End Set
    End Property

    Public Property Grau_Patrocinio As String
        Get
            Return GetColumnValue(Of String)("Grau_Patrocinio")
        End Get
        Set
            SetColumnValue("Grau_Patrocinio", Value)
        End Set
    End Property

    Public Property HorasActividade As Integer
        Get
            Return GetColumnValue(Of Integer)("HorasActividade")
        End Get
        Set
            SetColumnValue("HorasActividade", Value)
        End Set
    End Property

    Public Property HorasApoio As Double
        Get
            Return GetColumnValue(Of Double)("HorasApoio")
        End Get
        Set
            SetColumnValue("HorasApoio", Value)
        End Set
    End Property

    Public Property IDRegime_Patrocinio As Integer
        Get
            Return GetColumnValue(Of Integer)("IDRegime_Patrocinio")
        End Get
        Set
            SetColumnValue("IDRegime_Patrocinio", Value)
        End Set
    End Property

    Public Property Inicio_Cooperacao As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Inicio_Cooperacao")
        End Get
        Set
            SetColumnValue("Inicio_Cooperacao", Value)
        End Set
    End Property
    Public Property Inicio_CooperacaoHasValue As Boolean
        Get
            Return Not IsColumnNull("Inicio_Cooperacao")
        End Get
        Set
            If Not Value Then SetColumnValue("Inicio_Cooperacao", Nothing)
        End Set
    End Property

    ''' <summary>
    ''' MatriculaActiva is a plain Boolean without a companion, and its name is spelled out in
    ''' Columns.MatriculaActiva.
    ''' </summary>
    Public Property MatriculaActiva As Boolean
        Get
            Return GetColumnValue(Of Boolean)("MatriculaActiva")
        End Get
        Set
            SetColumnValue("MatriculaActiva", Value)
        End Set
    End Property

    Public Property NumeroOrdemTurma As Integer
        Get
            Return GetColumnValue(Of Integer)("NumeroOrdemTurma")
        End Get
        Set
            SetColumnValue("NumeroOrdemTurma", Value)
        End Set
    End Property

    Public Property Observacoes As String
        Get
            Return GetColumnValue(Of String)("Observacoes")
        End Get
        Set
            SetColumnValue("Observacoes", Value)
        End Set
    End Property

    Public Property Presencial As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Presencial")
        End Get
        Set
            SetColumnValue("Presencial", Value)
        End Set
    End Property

    Public Property ReduzTurma As Integer
        Get
            Return GetColumnValue(Of Integer)("ReduzTurma")
        End Get
        Set
            SetColumnValue("ReduzTurma", Value)
        End Set
    End Property

    Public Property TemComputador As Boolean
        Get
            Return GetColumnValue(Of Boolean)("TemComputador")
        End Get
        Set
            SetColumnValue("TemComputador", Value)
        End Set
    End Property

    Public Property TemInternet As Boolean
        Get
            Return GetColumnValue(Of Boolean)("TemInternet")
        End Get
        Set
            SetColumnValue("TemInternet", Value)
        End Set
    End Property

    Public Property TrabalhadorEstudante As Boolean
        Get
            Return GetColumnValue(Of Boolean)("TrabalhadorEstudante")
        End Get
        Set
            SetColumnValue("TrabalhadorEstudante", Value)
        End Set
    End Property

    Public Property UsaTransporte As Boolean
        Get
            Return GetColumnValue(Of Boolean)("UsaTransporte")
        End Get
        Set
            SetColumnValue("UsaTransporte", Value)
        End Set
    End Property

    Public Property Validade_Cooperacao As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Validade_Cooperacao")
        End Get
        Set
            SetColumnValue("Validade_Cooperacao", Value)
        End Set
    End Property
    ''' <summary>
    ''' Companion of Validade_Cooperacao. Clearing it leaves Inicio_Cooperacao untouched, since each
    ''' date has its own companion.
    ''' </summary>
    Public Property Validade_CooperacaoHasValue As Boolean
        Get
            Return Not IsColumnNull("Validade_Cooperacao")
        End Get
        Set
            If Not Value Then SetColumnValue("Validade_Cooperacao", Nothing)
        End Set
    End Property

    Public Property Zona As Integer
        Get
            Return GetColumnValue(Of Integer)("Zona")
        End Get
        Set
            SetColumnValue("Zona", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of Matricula records with no members of its own.
''' </summary>
Public Class MatriculaCollection
    Inherits ActiveList(Of Matricula, MatriculaCollection)
End Class

''' <summary>
''' Record class for M_MatriculaComportamentoAluno. Every column except the key has a typed
''' property, all eight names are in Columns, and two shared column objects cover FK_Disciplina and
''' FK_Matricula.
''' </summary>
Public Class MatriculaComportamentoAluno
    Inherits ActiveRecord(Of MatriculaComportamentoAluno)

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
        Dim t As New TableSchema.Table("M_MatriculaComportamentoAluno", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_MatriculaComportamentoAluno", DbType.Int32, True)
        t.AddColumn("Comportamento", DbType.String)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("FK_Disciplina", DbType.Int32)
        t.AddColumn("FK_Matricula", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("Grau", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_MatriculaComportamentoAluno As String = "PK_MatriculaComportamentoAluno"
        Public Const Comportamento As String = "Comportamento"
        Public Const Data As String = "Data"
        Public Const Fk_Disciplina As String = "FK_Disciplina"
        Public Const Fk_Matricula As String = "FK_Matricula"
        Public Const Fk_Professor As String = "FK_Professor"
        Public Const Fk_Turma As String = "FK_Turma"
        Public Const Grau As String = "Grau"
    End Class

    ''' <summary>
    ''' Shared column objects taken from Schema during type initialization. They rely on Schema
    ''' being declared above them.
    ''' </summary>
    Public Shared ReadOnly Property Fk_DisciplinaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Disciplina")
    Public Shared ReadOnly Property Fk_MatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Matricula")

    Public Property Comportamento As String
        Get
            Return GetColumnValue(Of String)("Comportamento")
        End Get
        Set
            SetColumnValue("Comportamento", Value)
        End Set
    End Property

    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
        End Set
    End Property

    Public Property Fk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Disciplina")
        End Get
        Set
            SetColumnValue("FK_Disciplina", Value)
        End Set
    End Property

    Public Property Fk_Matricula As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Matricula")
        End Get
        Set
            SetColumnValue("FK_Matricula", Value)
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

    Public Property Grau As Integer
        Get
            Return GetColumnValue(Of Integer)("Grau")
        End Get
        Set
            SetColumnValue("Grau", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for M_MatriculaTransferida. All five columns have typed properties, and two shared
''' column objects cover FK_Matricula and NomeEscola.
''' </summary>
Public Class MatriculaTransferida
    Inherits ActiveRecord(Of MatriculaTransferida)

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
        Dim t As New TableSchema.Table("M_MatriculaTransferida", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_MatriculaTransferida", DbType.Int32, True)
        t.AddColumn("CodigoEscola", DbType.Int32)
        t.AddColumn("FK_Matricula", DbType.Int32)
        t.AddColumn("FK_TipologiaEscolaMISI", DbType.Int32)
        t.AddColumn("NomeEscola", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_MatriculaTransferida As String = "PK_MatriculaTransferida"
        Public Const Fk_Matricula As String = "FK_Matricula"
    End Class

    Public Shared ReadOnly Property Fk_MatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Matricula")
    Public Shared ReadOnly Property NomeEscolaColumn As TableSchema.TableColumn = Schema.GetColumn("NomeEscola")

    Public Property Pk_MatriculaTransferida As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_MatriculaTransferida")
        End Get
        Set
            SetColumnValue("PK_MatriculaTransferida", Value)
        End Set
    End Property

    ''' <summary>
    ''' CodigoEscola is Int32 here, but String in Escola, so copying one into the other needs a
    ''' conversion.
    ''' </summary>
    Public Property CodigoEscola As Integer
        Get
            Return GetColumnValue(Of Integer)("CodigoEscola")
        End Get
        Set
            SetColumnValue("CodigoEscola", Value)
        End Set
    End Property

    Public Property Fk_Matricula As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Matricula")
        End Get
        Set
            SetColumnValue("FK_Matricula", Value)
        End Set
    End Property

    Public Property Fk_TipologiaEscolaMISI As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TipologiaEscolaMISI")
        End Get
        Set
            SetColumnValue("FK_TipologiaEscolaMISI", Value)
        End Set
    End Property

    Public Property NomeEscola As String
        Get
            Return GetColumnValue(Of String)("NomeEscola")
        End Get
        Set
            SetColumnValue("NomeEscola", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for C_MatrizCurricular. Each of its eleven columns has a typed property, eight
''' names are in Columns, and six shared column objects give typed handles for queries.
''' </summary>
Public Class MatrizCurricular
    Inherits ActiveRecord(Of MatrizCurricular)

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
        Dim t As New TableSchema.Table("C_MatrizCurricular", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_MatrizCurricular", DbType.Int32, True)
        t.AddColumn("Ativo", DbType.Boolean)
        t.AddColumn("CargaHorariaTotal", DbType.Double)
        t.AddColumn("FK_ComponenteFormacao", DbType.Int32)
        t.AddColumn("FK_Curso", DbType.Int32)
        t.AddColumn("FK_Disciplina", DbType.Int32)
        t.AddColumn("FK_GrupoOpcaoDisciplinar", DbType.Int32)
        t.AddColumn("FK_TipoAvaliacao", DbType.Int32)
        t.AddColumn("MatrizOficial", DbType.Boolean)
        t.AddColumn("Ordem", DbType.Int32)
        t.AddColumn("TemAvaliacaoExterna", DbType.Boolean)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_MatrizCurricular As String = "PK_MatrizCurricular"
        Public Const Ativo As String = "Ativo"
        Public Const Fk_ComponenteFormacao As String = "FK_ComponenteFormacao"
        Public Const Fk_Curso As String = "FK_Curso"
        Public Const Fk_Disciplina As String = "FK_Disciplina"
        Public Const Fk_GrupoOpcaoDisciplinar As String = "FK_GrupoOpcaoDisciplinar"
        Public Const MatrizOficial As String = "MatrizOficial"
        Public Const Ordem As String = "Ordem"
    End Class

    ''' <summary>
    ''' Six shared column objects built from Schema. Their order among themselves doesn't matter,
    ''' but all must stay below Schema.
    ''' </summary>
    Public Shared ReadOnly Property Pk_MatrizCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("PK_MatrizCurricular")
    Public Shared ReadOnly Property Fk_ComponenteFormacaoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_ComponenteFormacao")
    Public Shared ReadOnly Property Fk_CursoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Curso")
    Public Shared ReadOnly Property Fk_DisciplinaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Disciplina")
    Public Shared ReadOnly Property Fk_GrupoOpcaoDisciplinarColumn As TableSchema.TableColumn = Schema.GetColumn("FK_GrupoOpcaoDisciplinar")
    Public Shared ReadOnly Property OrdemColumn As TableSchema.TableColumn = Schema.GetColumn("Ordem")

    Public Property Pk_MatrizCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_MatrizCurricular")
        End Get
        Set
            SetColumnValue("PK_MatrizCurricular", Value)
        End Set
    End Property

    ''' <summary>
    ''' This column is spelled "Ativo", not "Activo" as in AnoLectivo, EpocaRecuperacao,
    ''' LinhaMatricula and ProfessorTurno, so copied conditions must keep each spelling.
    ''' </summary>
    Public Property Ativo As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Ativo")
        End Get
        Set
            SetColumnValue("Ativo", Value)
        End Set
    End Property

    ''' <summary>
    ''' CargaHorariaTotal is a Double, while OfertaCurricular.CargaHoraria and
    ''' DistribuicaoCurricular.CargaHorariaMaxima are Integers.
    ''' </summary>
    Public Property CargaHorariaTotal As Double
        Get
            Return GetColumnValue(Of Double)("CargaHorariaTotal")
        End Get
        Set
            SetColumnValue("CargaHorariaTotal", Value)
        End Set
    End Property

    Public Property Fk_ComponenteFormacao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ComponenteFormacao")
        End Get
        Set
            SetColumnValue("FK_ComponenteFormacao", Value)
        End Set
    End Property

    Public Property Fk_Curso As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Curso")
        End Get
        Set
            SetColumnValue("FK_Curso", Value)
        End Set
    End Property

    Public Property Fk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Disciplina")
        End Get
        Set
            SetColumnValue("FK_Disciplina", Value)
        End Set
    End Property

    ''' <summary>
    ''' Here FK_GrupoOpcaoDisciplinar is a plain Integer, while HabilitacoesRecorrenteDisciplina
    ''' types a column of the same name as Nullable(Of Integer).
    ''' </summary>
    Public Property Fk_GrupoOpcaoDisciplinar As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_GrupoOpcaoDisciplinar")
        End Get
        Set
            SetColumnValue("FK_GrupoOpcaoDisciplinar", Value)
        End Set
    End Property

    Public Property Fk_TipoAvaliacao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TipoAvaliacao")
        End Get
        Set
            SetColumnValue("FK_TipoAvaliacao", Value)
        End Set
    End Property

    Public Property MatrizOficial As Boolean
        Get
            Return GetColumnValue(Of Boolean)("MatrizOficial")
        End Get
        Set
            SetColumnValue("MatrizOficial", Value)
        End Set
    End Property

    Public Property Ordem As Integer
        Get
            Return GetColumnValue(Of Integer)("Ordem")
        End Get
        Set
            SetColumnValue("Ordem", Value)
        End Set
    End Property

    Public Property TemAvaliacaoExterna As Boolean
        Get
            Return GetColumnValue(Of Boolean)("TemAvaliacaoExterna")
        End Get
        Set
            SetColumnValue("TemAvaliacaoExterna", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of MatrizCurricular records that adds nothing to ActiveList.
''' </summary>
Public Class MatrizCurricularCollection
    Inherits ActiveList(Of MatrizCurricular, MatrizCurricularCollection)
End Class

''' <summary>
''' Record class for C_ModuloCurricular. All four columns have typed properties, and Columns names
''' only the key. Codigo is text, Numero an Integer.
''' </summary>
Public Class ModuloCurricular
    Inherits ActiveRecord(Of ModuloCurricular)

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
        Dim t As New TableSchema.Table("C_ModuloCurricular", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ModuloCurricular", DbType.Int32, True)
        t.AddColumn("Codigo", DbType.String)
        t.AddColumn("Designacao", DbType.String)
        t.AddColumn("Numero", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_ModuloCurricular As String = "PK_ModuloCurricular"
    End Class

    Public Property Pk_ModuloCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_ModuloCurricular")
        End Get
        Set
            SetColumnValue("PK_ModuloCurricular", Value)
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

    Public Property Designacao As String
        Get
            Return GetColumnValue(Of String)("Designacao")
        End Get
        Set
            SetColumnValue("Designacao", Value)
        End Set
    End Property

    Public Property Numero As Integer
        Get
            Return GetColumnValue(Of Integer)("Numero")
        End Get
        Set
            SetColumnValue("Numero", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of ModuloCurricular records with no members of its own.
''' </summary>
Public Class ModuloCurricularCollection
    Inherits ActiveList(Of ModuloCurricular, ModuloCurricularCollection)
End Class

''' <summary>
''' Record class for C_ModuloDisciplina, with three columns. The two foreign-key columns have typed
''' properties, and the key is reached through LoadByKey.
''' </summary>
Public Class ModuloDisciplina
    Inherits ActiveRecord(Of ModuloDisciplina)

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
        Dim t As New TableSchema.Table("C_ModuloDisciplina", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ModuloDisciplina", DbType.Int32, True)
        t.AddColumn("FK_MatrizCurricular", DbType.Int32)
        t.AddColumn("FK_ModuloCurricular", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property Fk_MatrizCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_MatrizCurricular")
        End Get
        Set
            SetColumnValue("FK_MatrizCurricular", Value)
        End Set
    End Property

    Public Property Fk_ModuloCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ModuloCurricular")
        End Get
        Set
            SetColumnValue("FK_ModuloCurricular", Value)
        End Set
    End Property

    ''' <summary>
    ''' The Columns class sits after the properties here. Its members are compile-time constants, so
    ''' unlike the shared column objects, their position has no effect on initialization order.
    ''' </summary>
    Public Class Columns
        Public Const Fk_MatrizCurricular As String = "FK_MatrizCurricular"
    End Class
End Class

''' <summary>
''' A typed list of ModuloDisciplina records; the only code is the ActiveList base with itself as
''' the second type argument.
''' </summary>
Public Class ModuloDisciplinaCollection
    Inherits ActiveList(Of ModuloDisciplina, ModuloDisciplinaCollection)
End Class

''' <summary>
''' Record class for D_NacionalidadeMISI, with two columns; only Sigla has a typed property, and
''' there is no Columns class.
''' </summary>
Public Class NacionalidadeMISI
    Inherits ActiveRecord(Of NacionalidadeMISI)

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
        Dim t As New TableSchema.Table("D_NacionalidadeMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_NacionalidadeMISI", DbType.Int32, True)
        t.AddColumn("Sigla", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property Sigla As String
        Get
            Return GetColumnValue(Of String)("Sigla")
        End Get
        Set
            SetColumnValue("Sigla", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_NomeAnoEscolar, with two columns and no typed properties. Both columns have a
''' Columns constant and a shared column object, so they are used in queries rather than read
''' through records.
''' </summary>
Public Class NomeAnoEscolar
    Inherits ActiveRecord(Of NomeAnoEscolar)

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
        Dim t As New TableSchema.Table("D_NomeAnoEscolar", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_NomeAnoEscolar", DbType.Int32, True)
        t.AddColumn("Designacao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_NomeAnoEscolar As String = "PK_NomeAnoEscolar"
        Public Const Designacao As String = "Designacao"
    End Class

    ''' <summary>
    ''' Shared column objects for the key and Designacao, taken from Schema after it is built.
    ''' </summary>
    Public Shared ReadOnly Property Pk_NomeAnoEscolarColumn As TableSchema.TableColumn = Schema.GetColumn("PK_NomeAnoEscolar")
    Public Shared ReadOnly Property DesignacaoColumn As TableSchema.TableColumn = Schema.GetColumn("Designacao")
End Class

''' <summary>
''' Record class for M_OfertaCurricular, with eight columns. Five have typed properties.
''' NumMaxFaltInjustificadas, NumMaximoFaltas and Ordem are reached only by name or, for Ordem,
''' through OrdemColumn.
''' </summary>
Public Class OfertaCurricular
    Inherits ActiveRecord(Of OfertaCurricular)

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
        Dim t As New TableSchema.Table("M_OfertaCurricular", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_OfertaCurricular", DbType.Int32, True)
        t.AddColumn("CargaHoraria", DbType.Int32)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("FK_MatrizCurricular", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("NumMaxFaltInjustificadas", DbType.Int32)
        t.AddColumn("NumMaximoFaltas", DbType.Int32)
        t.AddColumn("Ordem", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_OfertaCurricular As String = "PK_OfertaCurricular"
        Public Const CargaHoraria As String = "CargaHoraria"
        Public Const Fk_Escola As String = "FK_Escola"
        Public Const Fk_MatrizCurricular As String = "FK_MatrizCurricular"
        Public Const Fk_Turma As String = "FK_Turma"
        Public Const NumMaxFaltInjustificadas As String = "NumMaxFaltInjustificadas"
        Public Const NumMaximoFaltas As String = "NumMaximoFaltas"
        Public Const Ordem As String = "Ordem"
    End Class

    Public Shared ReadOnly Property Pk_OfertaCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("PK_OfertaCurricular")
    Public Shared ReadOnly Property CargaHorariaColumn As TableSchema.TableColumn = Schema.GetColumn("CargaHoraria")
    Public Shared ReadOnly Property Fk_EscolaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Escola")
    Public Shared ReadOnly Property Fk_MatrizCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("FK_MatrizCurricular")
    Public Shared ReadOnly Property Fk_TurmaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Turma")
    ''' <summary>
    ''' Ordem has this shared column object and a Columns constant but no property, so records
    ''' cannot read it through a typed getter.
    ''' </summary>
    Public Shared ReadOnly Property OrdemColumn As TableSchema.TableColumn = Schema.GetColumn("Ordem")

    Public Property Pk_OfertaCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_OfertaCurricular")
        End Get
        Set
            SetColumnValue("PK_OfertaCurricular", Value)
        End Set
    End Property

    Public Property CargaHoraria As Integer
        Get
            Return GetColumnValue(Of Integer)("CargaHoraria")
        End Get
        Set
            SetColumnValue("CargaHoraria", Value)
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

    Public Property Fk_MatrizCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_MatrizCurricular")
        End Get
        Set
            SetColumnValue("FK_MatrizCurricular", Value)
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
End Class

''' <summary>
''' A typed list of OfertaCurricular records with no members of its own.
''' </summary>
Public Class OfertaCurricularCollection
    Inherits ActiveList(Of OfertaCurricular, OfertaCurricularCollection)
End Class

''' <summary>
''' Record class for M_OfertaTurno. All three columns have typed properties, Columns constants and
''' shared column objects.
''' </summary>
Public Class OfertaTurno
    Inherits ActiveRecord(Of OfertaTurno)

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
        Dim t As New TableSchema.Table("M_OfertaTurno", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_OfertaTurno", DbType.Int32, True)
        t.AddColumn("FK_OfertaCurricular", DbType.Int32)
        t.AddColumn("Numero", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_OfertaTurno As String = "PK_OfertaTurno"
        Public Const Fk_OfertaCurricular As String = "FK_OfertaCurricular"
        Public Const Numero As String = "Numero"
    End Class

    Public Shared ReadOnly Property Pk_OfertaTurnoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_OfertaTurno")
    Public Shared ReadOnly Property Fk_OfertaCurricularColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaCurricular")
    Public Shared ReadOnly Property NumeroColumn As TableSchema.TableColumn = Schema.GetColumn("Numero")

    Public Property Pk_OfertaTurno As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_OfertaTurno")
        End Get
        Set
            SetColumnValue("PK_OfertaTurno", Value)
        End Set
    End Property

    Public Property Fk_OfertaCurricular As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_OfertaCurricular")
        End Get
        Set
            SetColumnValue("FK_OfertaCurricular", Value)
        End Set
    End Property

    Public Property Numero As Integer
        Get
            Return GetColumnValue(Of Integer)("Numero")
        End Get
        Set
            SetColumnValue("Numero", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of OfertaTurno records that adds nothing to ActiveList.
''' </summary>
Public Class OfertaTurnoCollection
    Inherits ActiveList(Of OfertaTurno, OfertaTurnoCollection)
End Class

''' <summary>
''' Record class for D_ParentescoMISI. Its key column is named "ID" instead of a PK_ name. Neither
''' column has a typed property; both are named in Columns, and the key also has a shared column
''' object.
''' </summary>
Public Class ParentescoMISI
    Inherits ActiveRecord(Of ParentescoMISI)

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
        Dim t As New TableSchema.Table("D_ParentescoMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("ID", DbType.Int32, True)
        t.AddColumn("Parentesco", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Id As String = "ID"
        Public Const Parentesco As String = "Parentesco"
    End Class

    Public Shared ReadOnly Property IdColumn As TableSchema.TableColumn = Schema.GetColumn("ID")
End Class

''' <summary>
''' Record class for RM_Perfil, with two columns; only the key has a typed property, and Designacao
''' is reached through Columns.Designacao.
''' </summary>
Public Class Perfil
    Inherits ActiveRecord(Of Perfil)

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
        Dim t As New TableSchema.Table("RM_Perfil", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Perfil", DbType.Int32, True)
        t.AddColumn("Designacao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_Perfil As String = "PK_Perfil"
        Public Const Designacao As String = "Designacao"
    End Class

    ''' <summary>
    ''' Typed handle on PK_Perfil, built once Schema exists.
    ''' </summary>
    Public Shared ReadOnly Property Pk_PerfilColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Perfil")

    Public Property Pk_Perfil As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_Perfil")
        End Get
        Set
            SetColumnValue("PK_Perfil", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for P_Professor, with thirteen columns and no typed properties. Columns spells nine
''' of them. CreatedOn, CreatedBy, ModifiedOn and ModifiedBy are declared in the schema only.
''' </summary>
Public Class Professor
    Inherits ActiveRecord(Of Professor)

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
        Dim t As New TableSchema.Table("P_Professor", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Professor", DbType.Int32, True)
        t.AddColumn("Apagado", DbType.Boolean)
        t.AddColumn("Email", DbType.String)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("Nome", DbType.String)
        t.AddColumn("NomeReduzido", DbType.String)
        t.AddColumn("NumBI", DbType.String)
        t.AddColumn("NumeroContribuinte", DbType.String)
        t.AddColumn("Telefone", DbType.String)
        t.AddColumn("CreatedOn", DbType.DateTime)
        t.AddColumn("CreatedBy", DbType.String)
        t.AddColumn("ModifiedOn", DbType.DateTime)
        t.AddColumn("ModifiedBy", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_Professor As String = "PK_Professor"
        Public Const Apagado As String = "Apagado"
        Public Const Email As String = "Email"
        Public Const Fk_Escola As String = "FK_Escola"
        Public Const Nome As String = "Nome"
        Public Const NomeReduzido As String = "NomeReduzido"
        Public Const NumBI As String = "NumBI"
        Public Const NumeroContribuinte As String = "NumeroContribuinte"
        Public Const Telefone As String = "Telefone"
    End Class
End Class

''' <summary>
''' Record class for P_ProfessorAgenda, with thirteen columns. Eight have typed properties; the key
''' and the four Created/Modified columns do not. Columns spells ten names, including CreatedOn.
''' </summary>
Public Class ProfessorAgenda
    Inherits ActiveRecord(Of ProfessorAgenda)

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
        Dim t As New TableSchema.Table("P_ProfessorAgenda", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ProfessorAgenda", DbType.Int32, True)
        t.AddColumn("CreatedOn", DbType.DateTime)
        t.AddColumn("Data", DbType.DateTime)
        t.AddColumn("Descricao", DbType.String)
        t.AddColumn("FK_AnoLectivoTempoLectivo", DbType.Int32)
        t.AddColumn("FK_Disciplina", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("HoraInicio", DbType.String)
        t.AddColumn("HoraTermo", DbType.String)
        t.AddColumn("CreatedBy", DbType.String)
        t.AddColumn("ModifiedOn", DbType.DateTime)
        t.AddColumn("ModifiedBy", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_ProfessorAgenda As String = "PK_ProfessorAgenda"
        Public Const CreatedOn As String = "CreatedOn"
        Public Const Data As String = "Data"
        Public Const Descricao As String = "Descricao"
        Public Const Fk_AnoLectivoTempoLectivo As String = "FK_AnoLectivoTempoLectivo"
        Public Const Fk_Disciplina As String = "FK_Disciplina"
        Public Const Fk_Professor As String = "FK_Professor"
        Public Const Fk_Turma As String = "FK_Turma"
        Public Const HoraInicio As String = "HoraInicio"
        Public Const HoraTermo As String = "HoraTermo"
    End Class

    ''' <summary>
    ''' Typed handle on FK_Disciplina, the one shared column object of this class.
    ''' </summary>
    Public Shared ReadOnly Property Fk_DisciplinaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Disciplina")

    Public Property Data As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Data")
        End Get
        Set
            SetColumnValue("Data", Value)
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

    Public Property Fk_AnoLectivoTempoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_AnoLectivoTempoLectivo")
        End Get
        Set
            SetColumnValue("FK_AnoLectivoTempoLectivo", Value)
        End Set
    End Property

    Public Property Fk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Disciplina")
        End Get
        Set
            SetColumnValue("FK_Disciplina", Value)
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

    ''' <summary>
    ''' Like HoraTermo below, the hour is a String: no time parsing is done here, and comparisons
    ''' are textual.
    ''' </summary>
    Public Property HoraInicio As String
        Get
            Return GetColumnValue(Of String)("HoraInicio")
        End Get
        Set
            SetColumnValue("HoraInicio", Value)
        End Set
    End Property

    Public Property HoraTermo As String
        Get
            Return GetColumnValue(Of String)("HoraTermo")
        End Get
        Set
            SetColumnValue("HoraTermo", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for P_ProfessorCargaHoraria. The class name ends in Horarium while the table ends
''' in Horaria. Its five non-key columns have typed properties.
''' </summary>
Public Class ProfessorCargaHorarium
    Inherits ActiveRecord(Of ProfessorCargaHorarium)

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
        Dim t As New TableSchema.Table("P_ProfessorCargaHoraria", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ProfessorCargaHoraria", DbType.Int32, True)
        t.AddColumn("CargaHoraria", DbType.Int32)
        t.AddColumn("FK_Disciplina", DbType.Int32)
        t.AddColumn("FK_OfertaTurno", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_Disciplina As String = "FK_Disciplina"
        Public Const Fk_OfertaTurno As String = "FK_OfertaTurno"
        Public Const Fk_Professor As String = "FK_Professor"
        Public Const Fk_Turma As String = "FK_Turma"
    End Class

    ''' <summary>
    ''' CargaHoraria is Int32, read as Integer without a null companion.
    ''' </summary>
    Public Property CargaHoraria As Integer
        Get
            Return GetColumnValue(Of Integer)("CargaHoraria")
        End Get
        Set
            SetColumnValue("CargaHoraria", Value)
        End Set
    End Property

    Public Property Fk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Disciplina")
        End Get
        Set
            SetColumnValue("FK_Disciplina", Value)
        End Set
    End Property

    Public Property Fk_OfertaTurno As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_OfertaTurno")
        End Get
        Set
            SetColumnValue("FK_OfertaTurno", Value)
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
End Class

''' <summary>
''' Record class for P_ProfessorExameRecuperacao. All three columns have typed properties and
''' Columns constants, with a shared column object for FK_ExameRecuperacao.
''' </summary>
Public Class ProfessorExameRecuperacao
    Inherits ActiveRecord(Of ProfessorExameRecuperacao)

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
        Dim t As New TableSchema.Table("P_ProfessorExameRecuperacao", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ProfessorExameRecuperacao", DbType.Int32, True)
        t.AddColumn("FK_ExameRecuperacao", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_ProfessorExameRecuperacao As String = "PK_ProfessorExameRecuperacao"
        Public Const Fk_ExameRecuperacao As String = "FK_ExameRecuperacao"
        Public Const Fk_Professor As String = "FK_Professor"
    End Class

    Public Shared ReadOnly Property Fk_ExameRecuperacaoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_ExameRecuperacao")

    Public Property Pk_ProfessorExameRecuperacao As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_ProfessorExameRecuperacao")
        End Get
        Set
            SetColumnValue("PK_ProfessorExameRecuperacao", Value)
        End Set
    End Property

    Public Property Fk_ExameRecuperacao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ExameRecuperacao")
        End Get
        Set
            SetColumnValue("FK_ExameRecuperacao", Value)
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
End Class

''' <summary>
''' A typed list of ProfessorExameRecuperacao records with no members of its own.
''' </summary>
Public Class ProfessorExameRecuperacaoCollection
    Inherits ActiveList(Of ProfessorExameRecuperacao, ProfessorExameRecuperacaoCollection)
End Class

''' <summary>
''' Record class for P_ProfessorSumario, with eighteen columns. Fifteen have typed properties, and
''' ModifiedOn is the only audit column among them. CreatedOn, CreatedBy and ModifiedBy are declared
''' in the schema only.
''' </summary>
Public Class ProfessorSumario
    Inherits ActiveRecord(Of ProfessorSumario)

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
        Dim t As New TableSchema.Table("P_ProfessorSumario", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ProfessorSumario", DbType.Int32, True)
        t.AddColumn("DataGravacao", DbType.DateTime)
        t.AddColumn("DataSumario", DbType.DateTime)
        t.AddColumn("DescricaoSumario", DbType.String)
        t.AddColumn("FK_Disciplina", DbType.Int32)
        t.AddColumn("FK_DistribuicaoModulo", DbType.Int32)
        t.AddColumn("FK_OfertaTurno", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_TempoLectivo", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("HoraFim", DbType.String)
        t.AddColumn("HoraInicio", DbType.String)
        t.AddColumn("ModifiedOn", DbType.DateTime)
        t.AddColumn("NumeroSumario", DbType.Int32)
        t.AddColumn("SumarioAulasConjuntas", DbType.String)
        t.AddColumn("CreatedOn", DbType.DateTime)
        t.AddColumn("CreatedBy", DbType.String)
        t.AddColumn("ModifiedBy", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_ProfessorSumario As String = "PK_ProfessorSumario"
        Public Const DataGravacao As String = "DataGravacao"
        Public Const DataSumario As String = "DataSumario"
        Public Const DescricaoSumario As String = "DescricaoSumario"
        Public Const Fk_Disciplina As String = "FK_Disciplina"
        Public Const Fk_DistribuicaoModulo As String = "FK_DistribuicaoModulo"
        Public Const Fk_OfertaTurno As String = "FK_OfertaTurno"
        Public Const Fk_Professor As String = "FK_Professor"
        Public Const Fk_TempoLectivo As String = "FK_TempoLectivo"
        Public Const Fk_Turma As String = "FK_Turma"
        Public Const HoraFim As String = "HoraFim"
        Public Const HoraInicio As String = "HoraInicio"
        Public Const NumeroSumario As String = "NumeroSumario"
        Public Const SumarioAulasConjuntas As String = "SumarioAulasConjuntas"
    End Class

    ''' <summary>
    ''' Five shared column objects taken from Schema. As in the other classes, they must stay after
    ''' the Schema declaration.
    ''' </summary>
    Public Shared ReadOnly Property Pk_ProfessorSumarioColumn As TableSchema.TableColumn = Schema.GetColumn("PK_ProfessorSumario")
    Public Shared ReadOnly Property Fk_DisciplinaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Disciplina")
    Public Shared ReadOnly Property Fk_OfertaTurnoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaTurno")
    Public Shared ReadOnly Property Fk_TempoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_TempoLectivo")
    Public Shared ReadOnly Property Fk_TurmaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Turma")

    Public Property Pk_ProfessorSumario As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_ProfessorSumario")
        End Get
        Set
            SetColumnValue("PK_ProfessorSumario", Value)
        End Set
    End Property

    Public Property DataGravacao As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataGravacao")
        End Get
        Set
            SetColumnValue("DataGravacao", Value)
        End Set
    End Property

    Public Property DataSumario As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataSumario")
        End Get
        Set
            SetColumnValue("DataSumario", Value)
        End Set
    End Property

    ''' <summary>
    ''' The text column here is DescricaoSumario, while ProfessorSumarioApagado and
    ''' ProfessorSumarioLog call theirs Descricao, so copying between them maps one name to the
    ''' other.
    ''' </summary>
    Public Property DescricaoSumario As String
        Get
            Return GetColumnValue(Of String)("DescricaoSumario")
        End Get
        Set
            SetColumnValue("DescricaoSumario", Value)
        End Set
    End Property

    Public Property Fk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Disciplina")
        End Get
        Set
            SetColumnValue("FK_Disciplina", Value)
        End Set
    End Property

    Public Property Fk_DistribuicaoModulo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_DistribuicaoModulo")
        End Get
        Set
            SetColumnValue("FK_DistribuicaoModulo", Value)
        End Set
    End Property

    Public Property Fk_OfertaTurno As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_OfertaTurno")
        End Get
        Set
            SetColumnValue("FK_OfertaTurno", Value)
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

    Public Property Fk_TempoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TempoLectivo")
        End Get
        Set
            SetColumnValue("FK_TempoLectivo", Value)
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

    Public Property HoraFim As String
        Get
            Return GetColumnValue(Of String)("HoraFim")
        End Get
        Set
            SetColumnValue("HoraFim", Value)
        End Set
    End Property

    Public Property HoraInicio As String
        Get
            Return GetColumnValue(Of String)("HoraInicio")
        End Get
        Set
            SetColumnValue("HoraInicio", Value)
        End Set
    End Property

    ''' <summary>
    ''' ModifiedOn is exposed as a plain DateTime, unlike the other audit columns of this table,
    ''' which have no property.
    ''' </summary>
    Public Property ModifiedOn As DateTime
        Get
            Return GetColumnValue(Of DateTime)("ModifiedOn")
        End Get
        Set
            SetColumnValue("ModifiedOn", Value)
        End Set
    End Property

    Public Property NumeroSumario As Integer
        Get
            Return GetColumnValue(Of Integer)("NumeroSumario")
        End Get
        Set
            SetColumnValue("NumeroSumario", Value)
        End Set
    End Property

    Public Property SumarioAulasConjuntas As String
        Get
            Return GetColumnValue(Of String)("SumarioAulasConjuntas")
        End Get
        Set
            SetColumnValue("SumarioAulasConjuntas", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of ProfessorSumario records that adds nothing to ActiveList.
''' </summary>
Public Class ProfessorSumarioCollection
    Inherits ActiveList(Of ProfessorSumario, ProfessorSumarioCollection)
End Class

''' <summary>
''' Record class for P_ProfessorSumarioApagados. It repeats most ProfessorSumario columns and adds
''' FK_Sumario, EnderecoIP, FK_Utilizador and TipoUtilizador. All sixteen columns except the key
''' have typed properties, and there is no Columns class.
''' </summary>
Public Class ProfessorSumarioApagado
    Inherits ActiveRecord(Of ProfessorSumarioApagado)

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
        Dim t As New TableSchema.Table("P_ProfessorSumarioApagados", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ProfessorSumarioApagados", DbType.Int32, True)
        t.AddColumn("DataSumario", DbType.DateTime)
        t.AddColumn("Descricao", DbType.String)
        t.AddColumn("EnderecoIP", DbType.String)
        t.AddColumn("FK_Disciplina", DbType.Int32)
        t.AddColumn("FK_DistribuicaoModulo", DbType.Int32)
        t.AddColumn("FK_OfertaTurno", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_Sumario", DbType.Int32)
        t.AddColumn("FK_TempoLectivo", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("FK_Utilizador", DbType.Int32)
        t.AddColumn("HoraFim", DbType.String)
        t.AddColumn("HoraInicio", DbType.String)
        t.AddColumn("NumeroSumario", DbType.Int32)
        t.AddColumn("TipoUtilizador", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property DataSumario As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataSumario")
        End Get
        Set
            SetColumnValue("DataSumario", Value)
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

    Public Property EnderecoIP As String
        Get
            Return GetColumnValue(Of String)("EnderecoIP")
        End Get
        Set
            SetColumnValue("EnderecoIP", Value)
        End Set
    End Property

    Public Property Fk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Disciplina")
        End Get
        Set
            SetColumnValue("FK_Disciplina", Value)
        End Set
    End Property

    Public Property Fk_DistribuicaoModulo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_DistribuicaoModulo")
        End Get
        Set
            SetColumnValue("FK_DistribuicaoModulo", Value)
        End Set
    End Property

    Public Property Fk_OfertaTurno As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_OfertaTurno")
        End Get
        Set
            SetColumnValue("FK_OfertaTurno", Value)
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

    ''' <summary>
    ''' FK_Sumario is a separate Int32 column; its name follows ProfessorSumario's key, but no link
    ''' between the tables is declared here.
    ''' </summary>
    Public Property Fk_Sumario As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Sumario")
        End Get
        Set
            SetColumnValue("FK_Sumario", Value)
        End Set
    End Property

    Public Property Fk_TempoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TempoLectivo")
        End Get
        Set
            SetColumnValue("FK_TempoLectivo", Value)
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

    Public Property HoraFim As String
        Get
            Return GetColumnValue(Of String)("HoraFim")
        End Get
        Set
            SetColumnValue("HoraFim", Value)
        End Set
    End Property

    Public Property HoraInicio As String
        Get
            Return GetColumnValue(Of String)("HoraInicio")
        End Get
        Set
            SetColumnValue("HoraInicio", Value)
        End Set
    End Property

    Public Property NumeroSumario As Integer
        Get
            Return GetColumnValue(Of Integer)("NumeroSumario")
        End Get
        Set
            SetColumnValue("NumeroSumario", Value)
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
End Class

''' <summary>
''' Record class for P_ProfessorSumarioLog. Each of its twenty-seven columns has a typed property,
''' and most values come in pairs, X and XInicial. DataSumarioInicial is the only column with a null
''' companion.
''' </summary>
Public Class ProfessorSumarioLog
    Inherits ActiveRecord(Of ProfessorSumarioLog)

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
        Dim t As New TableSchema.Table("P_ProfessorSumarioLog", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ProfessorSumarioLog", DbType.Int32, True)
        t.AddColumn("DataSumario", DbType.DateTime)
        t.AddColumn("DataSumarioInicial", DbType.DateTime)
        t.AddColumn("Descricao", DbType.String)
        t.AddColumn("DescricaoInicial", DbType.String)
        t.AddColumn("EnderecoIP", DbType.String)
        t.AddColumn("FK_Disciplina", DbType.Int32)
        t.AddColumn("FK_DisciplinaInicial", DbType.Int32)
        t.AddColumn("FK_DistribuicaoModulo", DbType.Int32)
        t.AddColumn("FK_DistribuicaoModuloInicial", DbType.Int32)
        t.AddColumn("FK_OfertaTurno", DbType.Int32)
        t.AddColumn("FK_OfertaTurnoInicial", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_ProfessorInicial", DbType.Int32)
        t.AddColumn("FK_Sumario", DbType.Int32)
        t.AddColumn("FK_TempoLectivo", DbType.Int32)
        t.AddColumn("FK_TempoLectivoInicial", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("FK_TurmaInicial", DbType.Int32)
        t.AddColumn("FK_Utilizador", DbType.Int32)
        t.AddColumn("HoraFim", DbType.String)
        t.AddColumn("HoraFimInicial", DbType.String)
        t.AddColumn("HoraInicio", DbType.String)
        t.AddColumn("HoraInicioInicial", DbType.String)
        t.AddColumn("NumeroSumario", DbType.Int32)
        t.AddColumn("NumeroSumarioInicial", DbType.Int32)
        t.AddColumn("TipoUtilizador", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property Pk_ProfessorSumarioLog As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_ProfessorSumarioLog")
        End Get
        Set
            SetColumnValue("PK_ProfessorSumarioLog", Value)
        End Set
    End Property

    Public Property DataSumario As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataSumario")
        End Get
        Set
            SetColumnValue("DataSumario", Value)
        End Set
    End Property

    ''' <summary>
    ''' DataSumarioInicial has a null companion below, while DataSumario above has none, so only the
    ''' initial date can be checked for null through this class.
    ''' </summary>
    Public Property DataSumarioInicial As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataSumarioInicial")
        End Get
        Set
            SetColumnValue("DataSumarioInicial", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while DataSumarioInicial is not null. Assigning False nulls it, and assigning True
    ''' changes nothing.
    ''' </summary>
    Public Property DataSumarioInicialHasValue As Boolean
        Get
            Return Not IsColumnNull("DataSumarioInicial")
        End Get
        Set
            If Not Value Then SetColumnValue("DataSumarioInicial", Nothing)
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

    Public Property DescricaoInicial As String
        Get
            Return GetColumnValue(Of String)("DescricaoInicial")
        End Get
        Set
            SetColumnValue("DescricaoInicial", Value)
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

    Public Property Fk_Disciplina As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Disciplina")
        End Get
        Set
            SetColumnValue("FK_Disciplina", Value)
        End Set
    End Property

    Public Property Fk_DisciplinaInicial As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_DisciplinaInicial")
        End Get
        Set
            SetColumnValue("FK_DisciplinaInicial", Value)
        End Set
    End Property

    Public Property Fk_DistribuicaoModulo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_DistribuicaoModulo")
        End Get
        Set
            SetColumnValue("FK_DistribuicaoModulo", Value)
        End Set
    End Property

    Public Property Fk_DistribuicaoModuloInicial As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_DistribuicaoModuloInicial")
        End Get
        Set
            SetColumnValue("FK_DistribuicaoModuloInicial", Value)
        End Set
    End Property

    Public Property Fk_OfertaTurno As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_OfertaTurno")
        End Get
        Set
            SetColumnValue("FK_OfertaTurno", Value)
        End Set
    End Property

    Public Property Fk_OfertaTurnoInicial As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_OfertaTurnoInicial")
        End Get
        Set
            SetColumnValue("FK_OfertaTurnoInicial", Value)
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

    Public Property Fk_ProfessorInicial As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorInicial")
        End Get
        Set
            SetColumnValue("FK_ProfessorInicial", Value)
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

    Public Property Fk_TempoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TempoLectivo")
        End Get
        Set
            SetColumnValue("FK_TempoLectivo", Value)
        End Set
    End Property

    Public Property Fk_TempoLectivoInicial As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TempoLectivoInicial")
        End Get
        Set
            SetColumnValue("FK_TempoLectivoInicial", Value)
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

    Public Property Fk_TurmaInicial As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TurmaInicial")
        End Get
        Set
            SetColumnValue("FK_TurmaInicial", Value)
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

    Public Property HoraFim As String
        Get
            Return GetColumnValue(Of String)("HoraFim")
        End Get
        Set
            SetColumnValue("HoraFim", Value)
        End Set
    End Property

    Public Property HoraFimInicial As String
        Get
            Return GetColumnValue(Of String)("HoraFimInicial")
        End Get
        Set
            SetColumnValue("HoraFimInicial", Value)
        End Set
    End Property

    Public Property HoraInicio As String
        Get
            Return GetColumnValue(Of String)("HoraInicio")
        End Get
        Set
            SetColumnValue("HoraInicio", Value)
        End Set
    End Property

    Public Property HoraInicioInicial As String
        Get
            Return GetColumnValue(Of String)("HoraInicioInicial")
        End Get
        Set
            SetColumnValue("HoraInicioInicial", Value)
        End Set
    End Property

    Public Property NumeroSumario As Integer
        Get
            Return GetColumnValue(Of Integer)("NumeroSumario")
        End Get
        Set
            SetColumnValue("NumeroSumario", Value)
        End Set
    End Property

    Public Property NumeroSumarioInicial As Integer
        Get
            Return GetColumnValue(Of Integer)("NumeroSumarioInicial")
        End Get
        Set
            SetColumnValue("NumeroSumarioInicial", Value)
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
End Class

''' <summary>
''' Record class for P_ProfessorTurno, with seven columns. Six have typed properties.
''' FK_ProfessorSubstitui is named only through Columns, and six shared column objects cover the
''' remaining columns.
''' </summary>
Public Class ProfessorTurno
    Inherits ActiveRecord(Of ProfessorTurno)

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
        Dim t As New TableSchema.Table("P_ProfessorTurno", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ProfessorTurno", DbType.Int32, True)
        t.AddColumn("Activo", DbType.Boolean)
        t.AddColumn("Fim", DbType.DateTime)
        t.AddColumn("FK_OfertaTurno", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_ProfessorSubstitui", DbType.Int32)
        t.AddColumn("Inicio", DbType.DateTime)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_ProfessorTurno As String = "PK_ProfessorTurno"
        Public Const Activo As String = "Activo"
        Public Const Fim As String = "Fim"
        Public Const Fk_OfertaTurno As String = "FK_OfertaTurno"
        Public Const Fk_Professor As String = "FK_Professor"
        Public Const Fk_ProfessorSubstitui As String = "FK_ProfessorSubstitui"
        Public Const Inicio As String = "Inicio"
    End Class

    ''' <summary>
    ''' Six shared column objects, one for each column except FK_ProfessorSubstitui. Schema has to
    ''' be declared above them for GetColumn to work.
    ''' </summary>
    Public Shared ReadOnly Property Pk_ProfessorTurnoColumn As TableSchema.TableColumn = Schema.GetColumn("PK_ProfessorTurno")
    Public Shared ReadOnly Property ActivoColumn As TableSchema.TableColumn = Schema.GetColumn("Activo")
    Public Shared ReadOnly Property FimColumn As TableSchema.TableColumn = Schema.GetColumn("Fim")
    Public Shared ReadOnly Property Fk_OfertaTurnoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_OfertaTurno")
    Public Shared ReadOnly Property Fk_ProfessorColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Professor")
    Public Shared ReadOnly Property InicioColumn As TableSchema.TableColumn = Schema.GetColumn("Inicio")

    Public Property Pk_ProfessorTurno As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_ProfessorTurno")
        End Get
        Set
            SetColumnValue("PK_ProfessorTurno", Value)
        End Set
    End Property

    Public Property Activo As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Activo")
        End Get
        Set
            SetColumnValue("Activo", Value)
        End Set
    End Property

    ''' <summary>
    ''' Fim is a plain DateTime without a null companion, as is Inicio.
    ''' </summary>
    Public Property Fim As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Fim")
        End Get
        Set
            SetColumnValue("Fim", Value)
        End Set
    End Property

    Public Property Fk_OfertaTurno As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_OfertaTurno")
        End Get
        Set
            SetColumnValue("FK_OfertaTurno", Value)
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

    Public Property Inicio As DateTime
        Get
            Return GetColumnValue(Of DateTime)("Inicio")
        End Get
        Set
            SetColumnValue("Inicio", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of ProfessorTurno records with no members of its own.
''' </summary>
Public Class ProfessorTurnoCollection
    Inherits ActiveList(Of ProfessorTurno, ProfessorTurnoCollection)
End Class

''' <summary>
''' Record class for D_ProfissaoMISI. All four columns have typed properties, and there is no
''' Columns class.
''' </summary>
Public Class ProfissaoMISI
    Inherits ActiveRecord(Of ProfissaoMISI)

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
        Dim t As New TableSchema.Table("D_ProfissaoMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_ProfissaoMISI", DbType.Int32, True)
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

    ''' <summary>
    ''' The property is Classe_Id, but the column is "Classe_id" with a lower-case d; code working
    ''' by column name has to use the lower-case form.
    ''' </summary>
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
''' A typed list of ProfissaoMISI records that adds nothing to ActiveList.
''' </summary>
Public Class ProfissaoMISICollection
    Inherits ActiveList(Of ProfissaoMISI, ProfissaoMISICollection)
End Class

''' <summary>
''' Record class for M_SalaNoExame. All five columns have typed properties, and Columns names its
''' two foreign keys.
''' </summary>
Public Class SalaNoExame
    Inherits ActiveRecord(Of SalaNoExame)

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
        Dim t As New TableSchema.Table("M_SalaNoExame", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_SalaNoExame", DbType.Int32, True)
        t.AddColumn("FK_ExameRecuperacao", DbType.Int32)
        t.AddColumn("FK_SalaParaExame", DbType.Int32)
        t.AddColumn("Lutacao", DbType.Int32)
        t.AddColumn("Ordem", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_ExameRecuperacao As String = "FK_ExameRecuperacao"
        Public Const Fk_SalaParaExame As String = "FK_SalaParaExame"
    End Class

    Public Property Pk_SalaNoExame As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_SalaNoExame")
        End Get
        Set
            SetColumnValue("PK_SalaNoExame", Value)
        End Set
    End Property

    Public Property Fk_ExameRecuperacao As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ExameRecuperacao")
        End Get
        Set
            SetColumnValue("FK_ExameRecuperacao", Value)
        End Set
    End Property

    Public Property Fk_SalaParaExame As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_SalaParaExame")
        End Get
        Set
            SetColumnValue("FK_SalaParaExame", Value)
        End Set
    End Property

    ''' <summary>
    ''' Lutacao is an Integer column, also present under the same name in SalaParaExame; nothing in
    ''' this class relates the two values.
    ''' </summary>
    Public Property Lutacao As Integer
        Get
            Return GetColumnValue(Of Integer)("Lutacao")
        End Get
        Set
            SetColumnValue("Lutacao", Value)
        End Set
    End Property

    Public Property Ordem As Integer
        Get
            Return GetColumnValue(Of Integer)("Ordem")
        End Get
        Set
            SetColumnValue("Ordem", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of SalaNoExame records with no members of its own.
''' </summary>
Public Class SalaNoExameCollection
    Inherits ActiveList(Of SalaNoExame, SalaNoExameCollection)
End Class

''' <summary>
''' Record class for D_SalaParaExame. All four columns have typed properties, and Columns names
''' three of them.
''' </summary>
Public Class SalaParaExame
    Inherits ActiveRecord(Of SalaParaExame)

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
        Dim t As New TableSchema.Table("D_SalaParaExame", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_SalaParaExame", DbType.Int32, True)
        t.AddColumn("Designacao", DbType.String)
        t.AddColumn("Disponivel", DbType.Boolean)
        t.AddColumn("Lutacao", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_SalaParaExame As String = "PK_SalaParaExame"
        Public Const Designacao As String = "Designacao"
        Public Const Disponivel As String = "Disponivel"
    End Class

    Public Property Pk_SalaParaExame As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_SalaParaExame")
        End Get
        Set
            SetColumnValue("PK_SalaParaExame", Value)
        End Set
    End Property

    Public Property Designacao As String
        Get
            Return GetColumnValue(Of String)("Designacao")
        End Get
        Set
            SetColumnValue("Designacao", Value)
        End Set
    End Property

    ''' <summary>
    ''' Disponivel is a plain Boolean without a null companion.
    ''' </summary>
    Public Property Disponivel As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Disponivel")
        End Get
        Set
            SetColumnValue("Disponivel", Value)
        End Set
    End Property

    Public Property Lutacao As Integer
        Get
            Return GetColumnValue(Of Integer)("Lutacao")
        End Get
        Set
            SetColumnValue("Lutacao", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of SalaParaExame records that adds nothing to ActiveList.
''' </summary>
Public Class SalaParaExameCollection
    Inherits ActiveList(Of SalaParaExame, SalaParaExameCollection)
End Class

''' <summary>
''' Record class for D_SituacaoEmpregoMISI, with two columns; only CodSitEmp has a typed property,
''' read as Integer.
''' </summary>
Public Class SituacaoEmpregoMISI
    Inherits ActiveRecord(Of SituacaoEmpregoMISI)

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
        Dim t As New TableSchema.Table("D_SituacaoEmpregoMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_SituacaoEmpregoMISI", DbType.Int32, True)
        t.AddColumn("CodSitEmp", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property CodSitEmp As Integer
        Get
            Return GetColumnValue(Of Integer)("CodSitEmp")
        End Get
        Set
            SetColumnValue("CodSitEmp", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_SituacaoMatricula. All three columns have typed properties, with shared
''' column objects for the key and Abreviatura.
''' </summary>
Public Class SituacaoMatricula
    Inherits ActiveRecord(Of SituacaoMatricula)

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
        Dim t As New TableSchema.Table("D_SituacaoMatricula", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_SituacaoMatricula", DbType.Int32, True)
        t.AddColumn("Abreviatura", DbType.String)
        t.AddColumn("Descricao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Abreviatura As String = "Abreviatura"
    End Class

    ''' <summary>
    ''' Typed handles on the key and Abreviatura, built from Schema during type initialization.
    ''' </summary>
    Public Shared ReadOnly Property Pk_SituacaoMatriculaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_SituacaoMatricula")
    Public Shared ReadOnly Property AbreviaturaColumn As TableSchema.TableColumn = Schema.GetColumn("Abreviatura")

    Public Property Pk_SituacaoMatricula As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_SituacaoMatricula")
        End Get
        Set
            SetColumnValue("PK_SituacaoMatricula", Value)
        End Set
    End Property

    Public Property Abreviatura As String
        Get
            Return GetColumnValue(Of String)("Abreviatura")
        End Get
        Set
            SetColumnValue("Abreviatura", Value)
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
End Class

''' <summary>
''' A typed list of SituacaoMatricula records with no members of its own.
''' </summary>
Public Class SituacaoMatriculaCollection
    Inherits ActiveList(Of SituacaoMatricula, SituacaoMatriculaCollection)
End Class

''' <summary>
''' Record class for P_SumarioDTurmaDCurso. Every column except the key has a typed property, and
''' Columns names five of them. AnoLectivo is Int32 and TipoSumario is String.
''' </summary>
Public Class SumarioDTurmaDCurso
    Inherits ActiveRecord(Of SumarioDTurmaDCurso)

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
        Dim t As New TableSchema.Table("P_SumarioDTurmaDCurso", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_SumarioDTurmaDCurso", DbType.Int32, True)
        t.AddColumn("AnoLectivo", DbType.Int32)
        t.AddColumn("DataSumario", DbType.DateTime)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_Turma", DbType.Int32)
        t.AddColumn("Sumario", DbType.String)
        t.AddColumn("TipoSumario", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const AnoLectivo As String = "AnoLectivo"
        Public Const DataSumario As String = "DataSumario"
        Public Const Fk_Professor As String = "FK_Professor"
        Public Const Fk_Turma As String = "FK_Turma"
        Public Const TipoSumario As String = "TipoSumario"
    End Class

    Public Property AnoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("AnoLectivo")
        End Get
        Set
            SetColumnValue("AnoLectivo", Value)
        End Set
    End Property

    Public Property DataSumario As DateTime
        Get
            Return GetColumnValue(Of DateTime)("DataSumario")
        End Get
        Set
            SetColumnValue("DataSumario", Value)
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

    Public Property Sumario As String
        Get
            Return GetColumnValue(Of String)("Sumario")
        End Get
        Set
            SetColumnValue("Sumario", Value)
        End Set
    End Property

    Public Property TipoSumario As String
        Get
            Return GetColumnValue(Of String)("TipoSumario")
        End Get
        Set
            SetColumnValue("TipoSumario", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of SumarioDTurmaDCurso records that adds nothing to ActiveList.
''' </summary>
Public Class SumarioDTurmaDCursoCollection
    Inherits ActiveList(Of SumarioDTurmaDCurso, SumarioDTurmaDCursoCollection)
End Class

''' <summary>
''' Record class for T_CODIGOS_POSTAIS, whose key is "ID". None of its five columns has a typed
''' property; all are named in Columns, and the key has a shared column object.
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
        Dim t As New TableSchema.Table("T_CODIGOS_POSTAIS", "SubSonicProviderInovarRecorrente")
        t.AddColumn("ID", DbType.Int32, True)
        t.AddColumn("Codigo", DbType.String)
        t.AddColumn("CP3", DbType.String)
        t.AddColumn("IDCodigoPostal_Winga", DbType.Int32)
        t.AddColumn("Localidade", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Id As String = "ID"
        Public Const Codigo As String = "Codigo"
        Public Const CP3 As String = "CP3"
        Public Const IDCodigoPostal_Winga As String = "IDCodigoPostal_Winga"
        Public Const Localidade As String = "Localidade"
    End Class

    Public Shared ReadOnly Property IdColumn As TableSchema.TableColumn = Schema.GetColumn("ID")
End Class

''' <summary>
''' Record class for M_TempoTipoFalta. The class name ends in Faltum, the table in Falta. Three of
''' its four columns have typed properties, and two shared column objects cover the foreign keys.
''' </summary>
Public Class TempoTipoFaltum
    Inherits ActiveRecord(Of TempoTipoFaltum)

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
        Dim t As New TableSchema.Table("M_TempoTipoFalta", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_TempoTipoFalta", DbType.Int32, True)
        t.AddColumn("FK_LinhaMatriculaFalta", DbType.Int32)
        t.AddColumn("FK_TipoFalta", DbType.Int32)
        t.AddColumn("Tempo", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_TempoTipoFalta As String = "PK_TempoTipoFalta"
        Public Const Fk_LinhaMatriculaFalta As String = "FK_LinhaMatriculaFalta"
        Public Const Fk_TipoFalta As String = "FK_TipoFalta"
        Public Const Tempo As String = "Tempo"
    End Class

    ''' <summary>
    ''' Typed handles on FK_LinhaMatriculaFalta and FK_TipoFalta, taken from Schema once it is
    ''' built.
    ''' </summary>
    Public Shared ReadOnly Property Fk_LinhaMatriculaFaltaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_LinhaMatriculaFalta")
    Public Shared ReadOnly Property Fk_TipoFaltaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_TipoFalta")

    Public Property Fk_LinhaMatriculaFalta As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_LinhaMatriculaFalta")
        End Get
        Set
            SetColumnValue("FK_LinhaMatriculaFalta", Value)
        End Set
    End Property

    Public Property Fk_TipoFalta As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TipoFalta")
        End Get
        Set
            SetColumnValue("FK_TipoFalta", Value)
        End Set
    End Property

    Public Property Tempo As Integer
        Get
            Return GetColumnValue(Of Integer)("Tempo")
        End Get
        Set
            SetColumnValue("Tempo", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_TipoContratoMEMISI. Its key is "PK_TipoContratoME", without the MISI ending
''' of the table. Only CodME has a typed property.
''' </summary>
Public Class TipoContratoMEMISI
    Inherits ActiveRecord(Of TipoContratoMEMISI)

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
        Dim t As New TableSchema.Table("D_TipoContratoMEMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_TipoContratoME", DbType.Int32, True)
        t.AddColumn("CodME", DbType.Int32)
        t.AddColumn("Descricao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_TipoContratoME As String = "PK_TipoContratoME"
        Public Const Descricao As String = "Descricao"
    End Class

    Public Property CodME As Integer
        Get
            Return GetColumnValue(Of Integer)("CodME")
        End Get
        Set
            SetColumnValue("CodME", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_TipoFalta, with three columns and no typed properties. Columns names Letra
''' and TipoFalta, and the key has only a shared column object.
''' </summary>
Public Class TipoFaltum
    Inherits ActiveRecord(Of TipoFaltum)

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
        Dim t As New TableSchema.Table("D_TipoFalta", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_TipoFalta", DbType.Int32, True)
        t.AddColumn("Letra", DbType.String)
        t.AddColumn("TipoFalta", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Letra As String = "Letra"
        Public Const TipoFalta As String = "TipoFalta"
    End Class

    ''' <summary>
    ''' The key's shared column object; Columns has no constant for PK_TipoFalta, so a string
    ''' condition on it has to spell the name out.
    ''' </summary>
    Public Shared ReadOnly Property Pk_TipoFaltaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_TipoFalta")
End Class

''' <summary>
''' Record class for D_TipologiaEscolaMISI, with three columns; only CodigoMISI has a typed
''' property, and it is text.
''' </summary>
Public Class TipologiaEscolaMISI
    Inherits ActiveRecord(Of TipologiaEscolaMISI)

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
        Dim t As New TableSchema.Table("D_TipologiaEscolaMISI", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_TipologiaEscolaMISI", DbType.Int32, True)
        t.AddColumn("CodigoMISI", DbType.String)
        t.AddColumn("Descricao", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property CodigoMISI As String
        Get
            Return GetColumnValue(Of String)("CodigoMISI")
        End Get
        Set
            SetColumnValue("CodigoMISI", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for D_TipoVacina. All three columns have typed properties, there is no Columns
''' class, and a collection class follows.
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
        Dim t As New TableSchema.Table("D_TipoVacina", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_TipoVacina", DbType.Int32, True)
        t.AddColumn("Obrigatoria", DbType.Boolean)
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

    Public Property Obrigatoria As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Obrigatoria")
        End Get
        Set
            SetColumnValue("Obrigatoria", Value)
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
''' A typed list of TipoVacina records with no members of its own.
''' </summary>
Public Class TipoVacinaCollection
    Inherits ActiveList(Of TipoVacina, TipoVacinaCollection)
End Class

''' <summary>
''' Record class for M_Turma. Each of its eleven columns has a typed property, and the two director
''' columns have null companions. Columns names nine of the columns, and six shared column objects
''' cover the most used ones.
''' </summary>
Public Class Turma
    Inherits ActiveRecord(Of Turma)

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
        Dim t As New TableSchema.Table("M_Turma", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Turma", DbType.Int32, True)
        t.AddColumn("AnoLectivo", DbType.Int32)
        t.AddColumn("Designacao", DbType.String)
        t.AddColumn("DTDiaSemanaAtende", DbType.Int32)
        t.AddColumn("ExportarMISI", DbType.Boolean)
        t.AddColumn("FK_Ano", DbType.Int32)
        t.AddColumn("FK_ProfessorDirectorCurso", DbType.Int32)
        t.AddColumn("FK_ProfessorDirectorTurma", DbType.Int32)
        t.AddColumn("FK_TempoLectivoDTTempoAtende", DbType.Int32)
        t.AddColumn("Global", DbType.Boolean)
        t.AddColumn("NumeroOfertaCurso", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_Turma As String = "PK_Turma"
        Public Const AnoLectivo As String = "AnoLectivo"
        Public Const Designacao As String = "Designacao"
        Public Const DTDiaSemanaAtende As String = "DTDiaSemanaAtende"
        Public Const Fk_Ano As String = "FK_Ano"
        Public Const Fk_ProfessorDirectorCurso As String = "FK_ProfessorDirectorCurso"
        Public Const Fk_ProfessorDirectorTurma As String = "FK_ProfessorDirectorTurma"
        Public Const Fk_TempoLectivoDTTempoAtende As String = "FK_TempoLectivoDTTempoAtende"
        Public Const NumeroOfertaCurso As String = "NumeroOfertaCurso"
    End Class

    ''' <summary>
    ''' Six shared column objects taken from Schema. They depend on Schema being declared first in
    ''' this class.
    ''' </summary>
    Public Shared ReadOnly Property Pk_TurmaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Turma")
    Public Shared ReadOnly Property AnoLectivoColumn As TableSchema.TableColumn = Schema.GetColumn("AnoLectivo")
    Public Shared ReadOnly Property DesignacaoColumn As TableSchema.TableColumn = Schema.GetColumn("Designacao")
    Public Shared ReadOnly Property Fk_AnoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Ano")
    Public Shared ReadOnly Property Fk_ProfessorDirectorCursoColumn As TableSchema.TableColumn = Schema.GetColumn("FK_ProfessorDirectorCurso")
    Public Shared ReadOnly Property Fk_ProfessorDirectorTurmaColumn As TableSchema.TableColumn = Schema.GetColumn("FK_ProfessorDirectorTurma")

    Public Property Pk_Turma As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_Turma")
        End Get
        Set
            SetColumnValue("PK_Turma", Value)
        End Set
    End Property

    Public Property AnoLectivo As Integer
        Get
            Return GetColumnValue(Of Integer)("AnoLectivo")
        End Get
        Set
            SetColumnValue("AnoLectivo", Value)
        End Set
    End Property

    Public Property Designacao As String
        Get
            Return GetColumnValue(Of String)("Designacao")
        End Get
        Set
            SetColumnValue("Designacao", Value)
        End Set
    End Property

    Public Property DTDiaSemanaAtende As Integer
        Get
            Return GetColumnValue(Of Integer)("DTDiaSemanaAtende")
        End Get
        Set
            SetColumnValue("DTDiaSemanaAtende", Value)
        End Set
    End Property

    Public Property ExportarMISI As Boolean
        Get
            Return GetColumnValue(Of Boolean)("ExportarMISI")
        End Get
        Set
            SetColumnValue("ExportarMISI", Value)
        End Set
    End Property

    Public Property Fk_Ano As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Ano")
        End Get
        Set
            SetColumnValue("FK_Ano", Value)
        End Set
    End Property

    Public Property Fk_ProfessorDirectorCurso As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorDirectorCurso")
        End Get
        Set
            SetColumnValue("FK_ProfessorDirectorCurso", Value)
        End Set
    End Property
    ''' <summary>
    ''' True while FK_ProfessorDirectorCurso is not null. Assigning False nulls it, while
    ''' FK_ProfessorDirectorTurma keeps its own companion and is not affected.
    ''' </summary>
    Public Property Fk_ProfessorDirectorCursoHasValue As Boolean
        Get
            Return Not IsColumnNull("FK_ProfessorDirectorCurso")
        End Get
        Set
            If Not Value Then SetColumnValue("FK_ProfessorDirectorCurso", Nothing)
        End Set
    End Property

    Public Property Fk_ProfessorDirectorTurma As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_ProfessorDirectorTurma")
        End Get
        Set
            SetColumnValue("FK_ProfessorDirectorTurma", Value)
        End Set
    End Property
    Public Property Fk_ProfessorDirectorTurmaHasValue As Boolean
        Get
            Return Not IsColumnNull("FK_ProfessorDirectorTurma")
        End Get
        Set
            If Not Value Then SetColumnValue("FK_ProfessorDirectorTurma", Nothing)
        End Set
    End Property

    Public Property Fk_TempoLectivoDTTempoAtende As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_TempoLectivoDTTempoAtende")
        End Get
        Set
            SetColumnValue("FK_TempoLectivoDTTempoAtende", Value)
        End Set
    End Property

    ''' <summary>
    ''' The column is "Global", which is a keyword in Visual Basic; the property is exposed as
    ''' GlobalX, and code working by column name uses "Global".
    ''' </summary>
    Public Property GlobalX As Boolean
        Get
            Return GetColumnValue(Of Boolean)("Global")
        End Get
        Set
            SetColumnValue("Global", Value)
        End Set
    End Property

    Public Property NumeroOfertaCurso As Integer
        Get
            Return GetColumnValue(Of Integer)("NumeroOfertaCurso")
        End Get
        Set
            SetColumnValue("NumeroOfertaCurso", Value)
        End Set
    End Property
End Class

''' <summary>
''' A typed list of Turma records that adds nothing to ActiveList.
''' </summary>
Public Class TurmaCollection
    Inherits ActiveList(Of Turma, TurmaCollection)
End Class

''' <summary>
''' Record class for RM_Utilizador. All seven columns have typed properties and Columns constants,
''' with shared column objects for the key and NomeUtilizador.
''' </summary>
Public Class Utilizador
    Inherits ActiveRecord(Of Utilizador)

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
        Dim t As New TableSchema.Table("RM_Utilizador", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_Utilizador", DbType.Int32, True)
        t.AddColumn("Email", DbType.String)
        t.AddColumn("Escola", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("Login", DbType.String)
        t.AddColumn("NomeUtilizador", DbType.String)
        t.AddColumn("Password", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Pk_Utilizador As String = "PK_Utilizador"
        Public Const Email As String = "Email"
        Public Const Escola As String = "Escola"
        Public Const Fk_Professor As String = "FK_Professor"
        Public Const Login As String = "Login"
        Public Const NomeUtilizador As String = "NomeUtilizador"
        Public Const Password As String = "Password"
    End Class

    Public Shared ReadOnly Property Pk_UtilizadorColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Utilizador")
    Public Shared ReadOnly Property NomeUtilizadorColumn As TableSchema.TableColumn = Schema.GetColumn("NomeUtilizador")

    Public Property Pk_Utilizador As Integer
        Get
            Return GetColumnValue(Of Integer)("PK_Utilizador")
        End Get
        Set
            SetColumnValue("PK_Utilizador", Value)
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

    ''' <summary>
    ''' The Int32 column is named Escola without an FK_ prefix. Inside Utilizador the simple name
    ''' Escola refers to this property, so code added here that means the Escola record class has to
    ''' qualify it.
    ''' </summary>
    Public Property Escola As Integer
        Get
            Return GetColumnValue(Of Integer)("Escola")
        End Get
        Set
            SetColumnValue("Escola", Value)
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

    Public Property Login As String
        Get
            Return GetColumnValue(Of String)("Login")
        End Get
        Set
            SetColumnValue("Login", Value)
        End Set
    End Property

    Public Property NomeUtilizador As String
        Get
            Return GetColumnValue(Of String)("NomeUtilizador")
        End Get
        Set
            SetColumnValue("NomeUtilizador", Value)
        End Set
    End Property

    ''' <summary>
    ''' The value goes to the Password column exactly as assigned; this class applies no conversion
    ''' in either direction.
    ''' </summary>
    Public Property Password As String
        Get
            Return GetColumnValue(Of String)("Password")
        End Get
        Set
            SetColumnValue("Password", Value)
        End Set
    End Property
End Class

''' <summary>
''' Record class for RM_UtilizadorEmPerfil. Its two foreign-key columns have typed properties, and
''' there is a shared column object for FK_Perfil.
''' </summary>
Public Class UtilizadorEmPerfil
    Inherits ActiveRecord(Of UtilizadorEmPerfil)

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
        Dim t As New TableSchema.Table("RM_UtilizadorEmPerfil", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_UtilizadorEmPerfil", DbType.Int32, True)
        t.AddColumn("FK_Perfil", DbType.Int32)
        t.AddColumn("FK_Utilizador", DbType.Int32)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Class Columns
        Public Const Fk_Utilizador As String = "FK_Utilizador"
    End Class

    ''' <summary>
    ''' Typed handle on FK_Perfil, built from Schema during type initialization.
    ''' </summary>
    Public Shared ReadOnly Property Fk_PerfilColumn As TableSchema.TableColumn = Schema.GetColumn("FK_Perfil")

    Public Property Fk_Perfil As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Perfil")
        End Get
        Set
            SetColumnValue("FK_Perfil", Value)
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
''' Record class for RM_UtilizadoresApagados. Every column except the key has a typed property, and
''' there is no Columns class. Its columns repeat Utilizador's Login, NomeUtilizador and Password,
''' and add FK_Escola, FK_Utilizador and Perfis.
''' </summary>
Public Class UtilizadoresApagado
    Inherits ActiveRecord(Of UtilizadoresApagado)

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
        Dim t As New TableSchema.Table("RM_UtilizadoresApagados", "SubSonicProviderInovarRecorrente")
        t.AddColumn("PK_UtilizadoresApagados", DbType.Int32, True)
        t.AddColumn("FK_Escola", DbType.Int32)
        t.AddColumn("FK_Professor", DbType.Int32)
        t.AddColumn("FK_Utilizador", DbType.Int32)
        t.AddColumn("Login", DbType.String)
        t.AddColumn("NomeUtilizador", DbType.String)
        t.AddColumn("Password", DbType.String)
        t.AddColumn("Perfis", DbType.String)
        Return t
    End Function
    Protected Overrides Function GetSchema() As TableSchema.Table
        Return Schema
    End Function

    Public Property Fk_Escola As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Escola")
        End Get
        Set
            SetColumnValue("FK_Escola", Value)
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

    Public Property Fk_Utilizador As Integer
        Get
            Return GetColumnValue(Of Integer)("FK_Utilizador")
        End Get
        Set
            SetColumnValue("FK_Utilizador", Value)
        End Set
    End Property

    Public Property Login As String
        Get
            Return GetColumnValue(Of String)("Login")
        End Get
        Set
            SetColumnValue("Login", Value)
        End Set
    End Property

    Public Property NomeUtilizador As String
        Get
            Return GetColumnValue(Of String)("NomeUtilizador")
        End Get
        Set
            SetColumnValue("NomeUtilizador", Value)
        End Set
    End Property

    Public Property Password As String
        Get
            Return GetColumnValue(Of String)("Password")
        End Get
        Set
            SetColumnValue("Password", Value)
        End Set
    End Property

    ''' <summary>
    ''' Perfis is a single String column; this class does no splitting or parsing of its content.
    ''' </summary>
    Public Property Perfis As String
        Get
            Return GetColumnValue(Of String)("Perfis")
        End Get
        Set
            SetColumnValue("Perfis", Value)
        End Set
    End Property
End Class

End Namespace
