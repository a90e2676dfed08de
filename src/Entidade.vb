' Holds one student's identification record and builds student searches against the IdentAluno
' table of the identification database. LoadAluno copies one row into private fields, which the
' read-only properties then expose. Existe tells whether that load found a row. The other members
' are independent lookups. Some use the SubSonic query builder. Others build SQL text that is
' fully qualified with the database name returned by UtilService.DaNomeBaseDados for the
' "SubSonicProviderIdentificacao" provider. They return a key, a key list, a DataSet or a query
' string for the caller to run.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DALIDENT
Imports RecorrenteService.Services
Imports SubSonic
Public Class Entidade
    Implements IEntidade
    ''' <summary>
    ''' Primary key of the last row read by LoadAluno.
    ''' </summary>
    Private _PK_Aluno As Integer
    ''' <summary>
    ''' Set to True only when LoadAluno reads a row, and reset to False at the start of every
    ''' LoadAluno call.
    ''' </summary>
    Private _Existe As Boolean = False
    Private _Processo As Integer
    Private _Nome As String
    Private _IDEncarregadoEducacao As Integer
    ''' <summary>
    ''' Birth date kept as the string form of the column value; an empty string means the column was
    ''' NULL.
    ''' </summary>
    Private _DataNascimento As String
    ''' <summary>
    ''' Age in whole years, worked out once when LoadAluno runs (0 when the birth date is NULL). It
    ''' is not recomputed when the property is read later.
    ''' </summary>
    Private _Idade As Integer
    Private _Pai As String
    Private _Mae As String
    Private _N_Benef As String
    Private _Cedula As String
    Private _Passaporte As String
    Private _NIB As String
    Private _BI As Integer
    Private _NFiscal As Integer
    Private _NFiscalPai As Integer
    Private _NFiscalMae As Integer


    Public ReadOnly Property DataNascimento() As String Implements IEntidade.DataNascimento
        Get
            Return _DataNascimento
        End Get
    End Property

    Public ReadOnly Property Existe() As Boolean Implements IEntidade.Existe
        Get
            Return _Existe
        End Get
    End Property
    ''' <summary>
    ''' Returns the key of the student with this process number in the given school, or 0 when no
    ''' row matches. If several rows match, the first row the database returns is used. The Object
    ''' value is converted implicitly to Integer.
    ''' </summary>
    Public Function DaPKAlunoPeloProcesso(ByVal NumeroProcesso As Integer, ByVal IDEscola As Integer) As Integer
        Dim iDataSet As DataSet
        iDataSet = DB.Select(IdentAluno.Columns.Pk_IdentAluno).From(IdentAluno.Schema).Where(IdentAluno.Columns.NumeroProcesso).IsEqualTo(NumeroProcesso).And(IdentAluno.Columns.Fk_Escola).IsEqualTo(IDEscola).ExecuteDataSet
        If iDataSet.Tables(0).Rows.Count <> 0 Then
            Return iDataSet.Tables(0).Rows(0)(0)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Fills the fields from the row whose key equals PK_Aluno. When no row matches, only _Existe
    ''' changes. The other fields keep whatever an earlier load left in them, so callers should
    ''' check Existe before reading them.
    ''' </summary>
    Public Sub LoadAluno(ByVal PK_Aluno As Integer) Implements IEntidade.LoadAluno
        Dim iDataSet As DataSet
        ' Cleared first so that Existe reflects this call only.
        _Existe = False
        iDataSet = DB.Select(IdentAluno.Columns.Pk_IdentAluno, IdentAluno.Columns.NumeroProcesso, IdentAluno.Columns.Nome, IdentAluno.Columns.Nascimento, IdentAluno.Columns.Pai, IdentAluno.Columns.Mae, IdentAluno.Columns.N_Benef, IdentAluno.Columns.Cedula, IdentAluno.Columns.Passaporte, IdentAluno.Columns.Nib, IdentAluno.Columns.Bi, IdentAluno.Columns.NFiscal, IdentAluno.Columns.NFiscalMAE, IdentAluno.Columns.NFiscalPAI).From(IdentAluno.Schema).Where(IdentAluno.Columns.Pk_IdentAluno).IsEqualTo(PK_Aluno).ExecuteDataSet
        ' If the query ever yields more than one row, each row overwrites the fields, so the last
        ' row read wins.
        For Each iDataRow As System.Data.DataRow In iDataSet.Tables(0).Rows
            _Existe = True
            ' DataRow column lookup by name is case-insensitive, so "PK_IdentAluno" here and
            ' "NFiscalPai" further down match the schema's spellings.
            _PK_Aluno = iDataRow("PK_IdentAluno")
            _Processo = iDataRow("NumeroProcesso")

            ' Each nullable text column is mapped to "" and each nullable number to 0. A stored
            ' empty string or zero therefore looks the same as NULL to callers.
            If iDataRow("Nome") Is DBNull.Value Then
                _Nome = ""
            Else
                _Nome = iDataRow("Nome")
            End If

            If iDataRow("Nascimento") Is DBNull.Value Then
                _DataNascimento = ""
                _Idade = 0
            Else
                _DataNascimento = iDataRow("Nascimento")
                Dim iUtilService As New UtilService
                ' The stored value is converted to text, parsed by UtilService.CDateMinha and
                ' compared with the current date and time. The resulting age is fixed at load
                ' time.
                _Idade = iUtilService.CalculaIdade(UtilService.CDateMinha(CStr(iDataRow("Nascimento"))), Date.Now)
            End If

            If iDataRow("Pai") Is DBNull.Value Then
                _Pai = ""
            Else
                _Pai = iDataRow("Pai")
            End If

            If iDataRow("Mae") Is DBNull.Value Then
                _Mae = ""
            Else
                _Mae = iDataRow("Mae")
            End If

            If iDataRow("N_Benef") Is DBNull.Value Then
                _N_Benef = ""
            Else
                _N_Benef = iDataRow("N_Benef")
            End If
            If iDataRow("Cedula") Is DBNull.Value Then
                _Cedula = ""
            Else
                _Cedula = iDataRow("Cedula")
            End If

            If iDataRow("Passaporte") Is DBNull.Value Then
                _Passaporte = ""
            Else
                _Passaporte = iDataRow("Passaporte")
            End If

            If iDataRow("NIB") Is DBNull.Value Then
                _NIB = ""
            Else
                _NIB = iDataRow("NIB")
            End If

            If iDataRow("BI") Is DBNull.Value Then
                _BI = 0
            Else
                _BI = iDataRow("BI")
            End If
            If iDataRow("NFiscal") Is DBNull.Value Then
                _NFiscal = 0
            Else
                _NFiscal = iDataRow("NFiscal")
            End If

            If iDataRow("NFiscalPai") Is DBNull.Value Then
                _NFiscalPai = 0
            Else
                _NFiscalPai = iDataRow("NFiscalPai")
            End If

            If iDataRow("NFiscalMae") Is DBNull.Value Then
                _NFiscalMae = 0
            Else
                _NFiscalMae = iDataRow("NFiscalMae")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the keys of every student whose name matches Letra with SQL LIKE, across all
    ''' schools. Letra is used as given, so the caller supplies any wildcards (for example "A%" for
    ''' names starting with A).
    ''' </summary>
    Public Function DaListaPKAlunosFiltroNome(ByVal Letra As String) As List(Of Integer)
        Dim iDataSet As DataSet
        Dim iLista As New List(Of Integer)
        iDataSet = DB.Select(IdentAluno.Columns.Pk_IdentAluno).From(IdentAluno.Schema).Where(IdentAluno.Columns.Nome).Like(Letra).ExecuteDataSet
        For Each iDataRow As System.Data.DataRow In iDataSet.Tables(0).Rows
            iLista.Add(iDataRow("Pk_IdentAluno"))
        Next
        Return iLista
    End Function
    ''' <summary>
    ''' Same LIKE filter on the name, but returns a DataSet. Grouping on key, process number and
    ''' name yields one row per distinct combination, with the columns aliased PK_Aluno, Processo
    ''' and Nome.
    ''' </summary>
    Public Function DaListaAlunosFiltroNome(ByVal Letra As String) As System.Data.DataSet
        Dim iDataSet As DataSet
        iDataSet = DB.Select(New [Aggregate](IdentAluno.Pk_IdentAlunoColumn, "PK_Aluno", AggregateFunction.GroupBy), New [Aggregate](IdentAluno.NumeroProcessoColumn, "Processo", AggregateFunction.GroupBy), New [Aggregate](IdentAluno.NomeColumn, "Nome", AggregateFunction.GroupBy)).From(IdentAluno.Schema).Where(IdentAluno.Columns.Nome).Like(Letra).ExecuteDataSet
        Return iDataSet
    End Function
    ''' <summary>
    ''' Paged variant of the previous overload: SubSonic's Paged limits the result to page
    ''' numeroPagina of size tamanhoPagina, with the same columns and grouping.
    ''' </summary>
    Public Function DaListaAlunosFiltroNome(ByVal Letra As String, ByVal numeroPagina As Integer, ByVal tamanhoPagina As Integer) As System.Data.DataSet
        Dim iDataSet As DataSet
        iDataSet = DB.Select(New [Aggregate](IdentAluno.Pk_IdentAlunoColumn, "PK_Aluno", AggregateFunction.GroupBy), New [Aggregate](IdentAluno.NumeroProcessoColumn, "Processo", AggregateFunction.GroupBy), New [Aggregate](IdentAluno.NomeColumn, "Nome", AggregateFunction.GroupBy)).From(IdentAluno.Schema).Where(IdentAluno.Columns.Nome).Like(Letra).Paged(numeroPagina, tamanhoPagina).ExecuteDataSet
        Return iDataSet
    End Function
    ''' <summary>
    ''' Returns students whose name starts with none of the letters A to Z, using one NOT LIKE
    ''' condition per letter joined with AND. Whether lower-case or accented initials count as
    ''' matching a letter depends on the database collation. A NULL name makes every NOT LIKE
    ''' unknown, so such rows are not returned.
    ''' </summary>
    Public Function DaListaAlunosFiltroNomeCaractEstranhos() As System.Data.DataSet
        Dim iDataSet As DataSet
        iDataSet = DB.Select(New [Aggregate](IdentAluno.Pk_IdentAlunoColumn, "PK_Aluno", AggregateFunction.GroupBy), New [Aggregate](IdentAluno.NumeroProcessoColumn, "Processo", AggregateFunction.GroupBy), New [Aggregate](IdentAluno.NomeColumn, "Nome", AggregateFunction.GroupBy)).From(IdentAluno.Schema).Where(IdentAluno.Columns.Nome).NotLike("A%").And(IdentAluno.Columns.Nome).NotLike("B%").And(IdentAluno.Columns.Nome).NotLike("C%").And(IdentAluno.Columns.Nome).NotLike("D%").And(IdentAluno.Columns.Nome).NotLike("E%").And(IdentAluno.Columns.Nome).NotLike("F%").And(IdentAluno.Columns.Nome).NotLike("G%").And(IdentAluno.Columns.Nome).NotLike("H%").And(IdentAluno.Columns.Nome).NotLike("I%").And(IdentAluno.Columns.Nome).NotLike("J%").And(IdentAluno.Columns.Nome).NotLike("K%").And(IdentAluno.Columns.Nome).NotLike("L%").And(IdentAluno.Columns.Nome).NotLike("M%").And(IdentAluno.Columns.Nome).NotLike("N%").And(IdentAluno.Columns.Nome).NotLike("O%").And(IdentAluno.Columns.Nome).NotLike("P%").And(IdentAluno.Columns.Nome).NotLike("Q%").And(IdentAluno.Columns.Nome).NotLike("R%").And(IdentAluno.Columns.Nome).NotLike("S%").And(IdentAluno.Columns.Nome).NotLike("T%").And(IdentAluno.Columns.Nome).NotLike("U%").And(IdentAluno.Columns.Nome).NotLike("V%").And(IdentAluno.Columns.Nome).NotLike("W%").And(IdentAluno.Columns.Nome).NotLike("X%").And(IdentAluno.Columns.Nome).NotLike("Y%").And(IdentAluno.Columns.Nome).NotLike("Z%").ExecuteDataSet
        Return iDataSet
    End Function

    ''' <summary>
    ''' Builds, but does not run, a query returning the key (aliased FK_Aluno) of each student in
    ''' IDEscola whose name, father, mother, N_Benef, Cedula, Passaporte or NIB matches the search
    ''' text.
    ''' </summary>
    Public Function DaQueryListaPK_AlunosFiltroTexto(ByVal Procura As String, ByVal IDEscola As Integer) As String
        Dim iUtilService As New Services.UtilService
        Dim iNomeBD As String = iUtilService.DaNomeBaseDados("SubSonicProviderIdentificacao")
        Dim iArray() As String
        Dim Str_Query As String
        Dim Str_Like = ""

        ' Each space-separated word is wrapped in % and the pieces are joined in order. For
        ' example, "Ana Silva" becomes "%Ana%%Silva%", which matches values containing "Ana"
        ' followed later by "Silva". Two consecutive spaces add an empty word, giving
        ' "%Ana%%%%Silva%", which matches the same values.
        iArray = Split(Procura, " ")
        For i As Integer = 0 To UBound(iArray)
            If Trim(Str_Like) = "" Then
                Str_Like = "%" & iArray(i) & "%"
            Else
                Str_Like = Str_Like & "%" & iArray(i) & "%"
            End If
        Next

        If Trim(Str_Like) = "" Then
            Str_Like = "%" & Procura & "%"
        End If
        ' The pattern is placed inside a single-quoted SQL literal, so each apostrophe is doubled.
        ' For example, "D'Ávila" becomes "%D''Ávila%".
        Str_Like = Replace(Str_Like, "'", "''")

        ' Every table and column reference is qualified as [database].[dbo].table, so the text can
        ' be run on a connection whose default database differs.
        Str_Query = "SELECT [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pk_IdentAluno & " AS FK_Aluno "
        Str_Query = Str_Query & "FROM [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & " "
        Str_Query = Str_Query & "WHERE ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Fk_Escola & " = " & IDEscola & ") "
        Str_Query = Str_Query & "AND (([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Nome & " LIKE '" & Str_Like & "') "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pai & " LIKE '" & Str_Like & "') "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Mae & " LIKE '" & Str_Like & "') "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.N_Benef & " LIKE '" & Str_Like & "') "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Cedula & " LIKE '" & Str_Like & "') "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Passaporte & " LIKE '" & Str_Like & "') "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Nib & " LIKE '" & Str_Like & "')) "
        ' Grouping by the key returns each student once, even when several columns match.
        Str_Query = Str_Query & "GROUP BY [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pk_IdentAluno & " "

        Return Str_Query

    End Function

    ''' <summary>
    ''' Builds, but does not run, a query returning the key (aliased FK_Aluno) of each student in
    ''' IDEscola whose process number, BI, NFiscal, NFiscalMAE or NFiscalPAI equals Procura. Both
    ''' integers are written into the text as literals.
    ''' </summary>
    Public Function DaQueryListaPK_AlunosFiltroNumero(ByVal Procura As Integer, ByVal IDEscola As Integer) As String
        Dim iUtilService As New Services.UtilService
        Dim iNomeBD As String = iUtilService.DaNomeBaseDados("SubSonicProviderIdentificacao")
        Dim Str_Query As String

        Str_Query = "SELECT [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pk_IdentAluno & " AS FK_Aluno "
        Str_Query = Str_Query & "FROM [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & " "
        Str_Query = Str_Query & "WHERE ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Fk_Escola & " = " & IDEscola & ") "
        Str_Query = Str_Query & "AND (([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.NumeroProcesso & " = " & Procura & ") "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Bi & " = " & Procura & ") "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.NFiscal & " = " & Procura & ") "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.NFiscalMAE & " = " & Procura & ") "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.NFiscalPAI & " = " & Procura & ")) "
        Str_Query = Str_Query & "GROUP BY [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pk_IdentAluno & " "
        Return Str_Query

    End Function


    ''' <summary>
    ''' Runs the same text search as DaQueryListaPK_AlunosFiltroTexto and returns the resulting
    ''' DataSet, with a single FK_Aluno column and one row per student.
    ''' </summary>
    Public Function DaDataSetListaPK_AlunosFiltroTexto(ByVal Procura As String, ByVal IDEscola As Integer) As DataSet
        Dim iQuery As QueryCommand
        Dim iDataSet As DataSet
        Dim iUtilService As New Services.UtilService
        Dim iNomeBD As String = iUtilService.DaNomeBaseDados("SubSonicProviderIdentificacao")
        Dim iArray() As String
        Dim Str_Query As String
        Dim Str_Like = ""

        ' The same word-by-word pattern is built as in DaQueryListaPK_AlunosFiltroTexto. Here it
        ' is passed as a parameter, so apostrophes are not doubled.
        iArray = Split(Procura, " ")
        For i As Integer = 0 To UBound(iArray)
            If Trim(Str_Like) = "" Then
                Str_Like = "%" & iArray(i) & "%"
            Else
                Str_Like = Str_Like & "%" & iArray(i) & "%"
            End If
        Next

        If Trim(Str_Like) = "" Then
            Str_Like = "%" & Procura & "%"
        End If

        Str_Query = "SELECT [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pk_IdentAluno & " AS FK_Aluno "
        Str_Query = Str_Query & "FROM [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & " "
        Str_Query = Str_Query & "WHERE ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Fk_Escola & " = " & IDEscola & ") "
        ' One @Procura parameter serves all seven LIKE conditions.
        Str_Query = Str_Query & "AND (([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Nome & " LIKE @Procura) "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pai & " LIKE @Procura) "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Mae & " LIKE @Procura) "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.N_Benef & " LIKE @Procura) "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Cedula & " LIKE @Procura) "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Passaporte & " LIKE @Procura) "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Nib & " LIKE @Procura)) "
        Str_Query = Str_Query & "GROUP BY [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pk_IdentAluno & " "

        ' The command is executed through the "SubSonicProviderIdentificacao" provider, the same
        ' one whose database name qualifies the table references.
        iQuery = New QueryCommand(Str_Query, "SubSonicProviderIdentificacao")
        iQuery.AddParameter("@Procura", Str_Like, System.Data.DbType.String)
        iDataSet = DataService.GetDataSet(iQuery)

        Return iDataSet

    End Function

    ''' <summary>
    ''' Runs the same numeric search as DaQueryListaPK_AlunosFiltroNumero and returns the DataSet.
    ''' No parameters are added because both integers are already in the query text.
    ''' </summary>
    Public Function DaDataSetListaPK_AlunosFiltroNumero(ByVal Procura As Integer, ByVal IDEscola As Integer) As DataSet
        Dim iQuery As QueryCommand
        Dim iDataSet As DataSet
        Dim iUtilService As New Services.UtilService
        Dim iNomeBD As String = iUtilService.DaNomeBaseDados("SubSonicProviderIdentificacao")
        Dim Str_Query As String

        Str_Query = "SELECT [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pk_IdentAluno & " AS FK_Aluno "
        Str_Query = Str_Query & "FROM [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & " "
        Str_Query = Str_Query & "WHERE ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Fk_Escola & " = " & IDEscola & ") "
        Str_Query = Str_Query & "AND (([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.NumeroProcesso & " = " & Procura & ") "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Bi & " = " & Procura & ") "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.NFiscal & " = " & Procura & ") "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.NFiscalMAE & " = " & Procura & ") "
        Str_Query = Str_Query & "OR ([" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.NFiscalPAI & " = " & Procura & ")) "
        Str_Query = Str_Query & "GROUP BY [" & iNomeBD & "].[dbo]." & DALIDENT.Tables.IdentAluno & "." & IdentAluno.Columns.Pk_IdentAluno & " "

        iQuery = New QueryCommand(Str_Query, "SubSonicProviderIdentificacao")
        iDataSet = DataService.GetDataSet(iQuery)

        Return iDataSet

    End Function

    ''' <summary>
    ''' This property and those below return the values stored by the last LoadAluno that found a
    ''' row; before any such load they hold the type defaults.
    ''' </summary>
    Public ReadOnly Property Nome() As String Implements IEntidade.Nome
        Get
            Return _Nome
        End Get
    End Property
    Public ReadOnly Property Processo() As Integer Implements IEntidade.Processo
        Get
            Return _Processo
        End Get
    End Property

    Public ReadOnly Property PK_Alunos() As Integer Implements IEntidade.PK_Alunos
        Get
            Return _PK_Aluno
        End Get
    End Property

    Public ReadOnly Property BI() As Integer Implements IEntidade.BI
        Get
            Return _BI
        End Get
    End Property

    Public ReadOnly Property Cedula() As String Implements IEntidade.Cedula
        Get
            Return _Cedula
        End Get
    End Property

    Public ReadOnly Property Mae() As String Implements IEntidade.Mae
        Get
            Return _Mae
        End Get
    End Property

    Public ReadOnly Property N_Benef() As String Implements IEntidade.N_Benef
        Get
            Return _N_Benef
        End Get
    End Property

    Public ReadOnly Property NFiscal() As Integer Implements IEntidade.NFiscal
        Get
            Return _NFiscal
        End Get
    End Property

    Public ReadOnly Property NFiscalMae() As Integer Implements IEntidade.NFiscalMae
        Get
            Return _NFiscalMae
        End Get
    End Property

    Public ReadOnly Property NFiscalPai() As Integer Implements IEntidade.NFiscalPai
        Get
            Return _NFiscalPai
        End Get
    End Property

    Public ReadOnly Property NIB() As String Implements IEntidade.NIB
        Get
            Return _NIB
        End Get
    End Property

    Public ReadOnly Property Pai() As String Implements IEntidade.Pai
        Get
            Return _Pai
        End Get
    End Property

    Public ReadOnly Property Passaporte() As String Implements IEntidade.Passaporte
        Get
            Return _Passaporte
        End Get
    End Property

    ''' <summary>
    ''' Age as computed during LoadAluno.
    ''' </summary>
    Public ReadOnly Property Idade() As Integer Implements IEntidade.Idade
        Get
            Return _Idade
        End Get
    End Property

End Class
