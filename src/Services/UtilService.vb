Imports InovarRecorrenteDAL
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports SubSonic
Imports InovarRecorrenteDAL.DAL
Imports System.Text
Imports System.IO
Imports System.Data.SqlClient

Namespace Services
''' <summary>
''' Combines Shared helpers with instance methods. The instance methods read no fields of the
''' object, so any New UtilService can run them, as EHora does when it needs TryGetValue.
''' </summary>
Public Class UtilService

#Region "Enumerados"
    ''' <summary>
    ''' The members take the values 0 to 3 in the order they are declared, so inserting or
    ''' reordering names changes the number each one converts to.
    ''' </summary>
    Public Enum ClassesEventos
        Falta
        Comportamento
        Agenda
        Notificacoes
    End Enum
#End Region

    ''' <summary>
    ''' Returns the text of a SQL IN list, parentheses included, so it can be appended straight
    ''' after "IN". toInclude is raw SQL text added after the numbers.
    ''' </summary>
    Public Shared Function BuildIN(values As IEnumerable(Of Integer), Optional toInclude As String = "") As String
        ' An empty list with nothing extra becomes "(-1)", which keeps the SQL valid. The query
        ' then matches nothing, provided no key is -1.
        If (values.Count = 0 AndAlso toInclude = "") Then
            Return "(-1)"
        End If

        ' For example, values {3, 5} give "3, 5". With toInclude "7" the result is "(3, 5, 7)".
        Dim sqlVersion As String = String.Join(", ", values)
        If toInclude <> "" Then
            ' With no values, sqlVersion is still "" and no leading comma is added, so {} plus "7"
            ' gives "(7)".
            sqlVersion &= If(sqlVersion = "", "", ", ") & toInclude
        End If
        Return "(" & sqlVersion & ")"
    End Function

    ''' <summary>
    ''' Each value is wrapped in single quotes and every embedded quote is doubled. {"O'Neil", "X"}
    ''' becomes "('O''Neil', 'X')". An empty list gives "('')", so the query matches only empty
    ''' strings.
    ''' </summary>
    Public Shared Function BuildIN(values As IEnumerable(Of String)) As String
        If (values.Count = 0) Then
            Return "('')"
        End If

        Dim result As String = ""
        For Each x In values
            result &= ", '" & x.Replace("'", "''") & "'"
        Next
        ' Every item was prefixed with ", ", so Substring(2) removes the separator in front of the
        ' first item.
        Return "(" & result.Substring(2) & ")"
    End Function

    ''' <summary>
    ''' An empty list gives "(GETDATE())", which is a valid list holding only the current server
    ''' time.
    ''' </summary>
    Public Shared Function BuildIN(values As IEnumerable(Of Date)) As String
        If (values.Count = 0) Then
            Return "(GETDATE())"
        End If

        Dim result As String = ""
        For Each x In values
            ' Only the date part is used. It is turned into text by VB conversion under the
            ' current culture, and SQL Server parses that text with CONVERT style 105, which reads
            ' dd-mm-yyyy.
            result &= ", CONVERT(DATETIME, '" & x.Date & "', 105)"
        Next
        Return "(" & result.Substring(2) & ")"
    End Function

    ''' <summary>
    ''' True when the date, ignoring its time, falls on one of the three movable days computed from
    ''' Easter or on one of the fixed day/month pairs below.
    ''' </summary>
    Function DiaFeriado(ByVal Data As Date) As Boolean
        Dim Dia As Integer = Data.Day
        Dim Mes As Integer = Data.Month
        Dim Ano As Integer = Data.Year

        ' Carnaval, SextaFeiraSanta and Pascoa each recompute Easter for the year, so one call
        ' runs the Easter arithmetic several times.
        If Data.Date = Carnaval(Ano).Date Then Return True
        If Data.Date = SextaFeiraSanta(Ano).Date Then Return True
        If Data.Date = Pascoa(Ano).Date Then Return True
        If Dia = 1 And Mes = 1 Then Return True 'Ano Novo
        If Dia = 25 And Mes = 4 Then Return True
        If Dia = 1 And Mes = 5 Then Return True
        If Dia = 10 And Mes = 6 Then Return True
        If Dia = 15 And Mes = 8 Then Return True
        If Dia = 1 And Mes = 11 Then Return True
        If Dia = 8 And Mes = 12 Then Return True
        If Dia = 25 And Mes = 12 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Easter minus 47 days. DateSerial rolls a zero or negative day back into earlier months. For
    ''' 2024, Easter is 31 March, so day 31 - 47 = -16 of March becomes 13 February.
    ''' </summary>
    Public Function Carnaval(ByVal ano As Integer) As Date
        Return DateSerial(ano, Pascoa(ano).Month, (Pascoa(ano).Day - 47))
    End Function
    ''' <summary>
    ''' Easter minus 2 days, using the same DateSerial rollover. An Easter on 1 April gives day -1
    ''' of April, which is 30 March.
    ''' </summary>
    Public Function SextaFeiraSanta(ByVal ano As Integer) As Date
        Return DateSerial(ano, Pascoa(ano).Month, Pascoa(ano).Day - 2)
    End Function
    ''' <summary>
    ''' Computes Gregorian Easter Sunday with the well-known anonymous integer algorithm. Fix
    ''' truncates each Double division to its integer part. Trace for 2024: a=10, B=20, C=24, D=5,
    ''' E=0, F=1, G=6, H=4, i=6, k=0, l=5, m=0. Then p=Fix(123/31)=3 and Dia_=1+(123 Mod 31)=31,
    ''' which gives 31 March 2024.
    ''' </summary>
    Function Pascoa(ByVal ano As Integer) As Date
        Dim a As Integer 'O Resto
        Dim B As Integer 'A parte inteira
        Dim C As Integer 'O resto
        Dim D As Integer 'A parte inteira
        Dim E As Integer 'O resto
        Dim F As Integer 'A parte inteira
        Dim G As Integer 'A parte inteira
        Dim H As Integer 'O resto
        Dim i As Integer 'A parte inteira
        Dim k As Integer 'O resto
        Dim l As Integer 'O resto
        Dim m As Integer 'A parte inteira
        Dim p As Integer
        Dim Dia_ As Integer

        a = ano Mod 19
        B = Fix(ano / 100)
        C = ano Mod 100
        D = Fix(B / 4)
        E = B Mod 4
        F = Fix((B + 8) / 25)
        G = Fix((B - F + 1) / 3)
        H = ((19 * a) + B - D - G + 15) Mod 30
        i = Fix(C / 4)
        k = C Mod 4
        l = (32 + (2 * E) + (2 * i) - H - k) Mod 7
        ' The 451 divisor makes m either 0 or 1. It subtracts a week in the few cases where the
        ' date found would otherwise run too late.
        m = Fix((a + 11 + H + (22 * l)) / 451)
        p = Fix((H + l - (7 * m) + 114) / 31)
        ' p is the month (3 or 4), and the remainder plus one is the day in that month.
        Dia_ = 1 + ((H + l - (7 * m) + 114) Mod 31)
        Return DateSerial(ano, p, Dia_)
    End Function
    ''' <summary>
    ''' Easter plus 60 days via DateSerial overflow. 2024 gives day 91 of March, which rolls over to
    ''' 30 May.
    ''' </summary>
    Function CorpoDeDeus(ByVal ano As Integer) As Date
        Return DateSerial(ano, Pascoa(ano).Month, Pascoa(ano).Day + 60)
    End Function

    ''' <summary>
    ''' Splits the list into consecutive slices of at most 2000 items, in the original order. 4500
    ''' items give slices of 2000, 2000 and 500. An empty list gives an empty result.
    ''' </summary>
    Public Shared Function GetSplitList(Of T)(list As List(Of T)) As List(Of List(Of T))
        Dim Resultado As New List(Of List(Of T))
        For i = 0 To list.Count - 1 Step 2000
            ' The last slice is shorter, so its length is the smaller of 2000 and the items left
            ' from position i.
            Dim Tamanho As Integer = {2000, list.Count - i}.Min()
            Resultado.Add(list.GetRange(i, Tamanho))
        Next
        Return Resultado
    End Function

    ''' <summary>
    ''' Works out which of the three periods of the class's school year a minutes document falls in.
    ''' ActaDT chooses which table IDActa is read from. PeriodoPorDefeito is returned whenever a
    ''' needed date is missing or the school year row is not found.
    ''' </summary>
    Public Function DaPeriodoImpressaoActa(IDTurma As Integer, PeriodoPorDefeito As Integer, ActaDT As Boolean, IDActa As Integer) As Integer
        Dim AnoLect As DAL.AnoLectivo
        Dim TurmaActa As New DAL.Turma(IDTurma)
        ' The school year is looked up through its Ano column, using the AnoLectivo value stored
        ' on the class.
        AnoLect = New DAL.AnoLectivo(DAL.AnoLectivo.Columns.Ano, TurmaActa.AnoLectivo)
        Dim P1Inicio As Date = Nothing
        Dim P1Fim As Date = Nothing
        Dim P2Inicio As Date = Nothing
        Dim P2Fim As Date = Nothing
        Dim P3Inicio As Date = Nothing
        Dim DataActa As Date = Nothing

        ' The minutes' date must be known before any comparison, so a missing date ends the method
        ' early with the default.
        If ActaDT Then
            Dim Acta As New DAL.EquipaPedagogicaActa(IDActa)
            If Acta.DataHasValue Then
                DataActa = Acta.Data
            Else
                Return PeriodoPorDefeito
            End If
        Else
            Dim ActaDC As New DAL.ActasDireccaoCurso(IDActa)
            If ActaDC.DataHasValue Then
                DataActa = ActaDC.Data
            Else
                Return PeriodoPorDefeito
            End If
        End If

        ' Every period date below has to be present, even though only P2Inicio and P3Inicio decide
        ' the result. Any missing one returns the default.
        If AnoLect.IsNew Then
            Return PeriodoPorDefeito
        Else
            If AnoLect.P1DataInicioHasValue Then
                P1Inicio = AnoLect.P1DataInicio
            Else
                Return PeriodoPorDefeito
            End If
            If AnoLect.P1DataFimHasValue Then
                P1Fim = AnoLect.P1DataFim
            Else
                Return PeriodoPorDefeito
            End If
            If AnoLect.P2DataInicioHasValue Then
                P2Inicio = AnoLect.P2DataInicio
            Else
                Return PeriodoPorDefeito
            End If
            If AnoLect.P2DataFimHasValue Then
                P2Fim = AnoLect.P2DataFim
            Else
                Return PeriodoPorDefeito
            End If
            If AnoLect.P3DataInicioHasValue Then
                P3Inicio = AnoLect.P3DataInicio
            Else
                Return PeriodoPorDefeito
            End If

            ' The cases are tested in order, and a date equal to a period's start date still
            ' counts as the earlier period. With P2 starting on 3 Jan and P3 on 8 Apr, minutes
            ' dated 3 Jan give 1, 10 Feb gives 2 and 9 Apr gives 3.
            Select Case True
                Case DataActa <= P2Inicio
                    Return 1
                Case DataActa <= P3Inicio
                    Return 2
                Case DataActa >= P3Inicio
                    Return 3
                Case Else
                    Return PeriodoPorDefeito
            End Select
        End If
    End Function

    ''' <summary>
    ''' Does the same as GetSplitList: it cuts the list into slices of at most 2000 items.
    ''' </summary>
    Public Shared Function GetSplittedList(Of T)(list As List(Of T)) As List(Of List(Of T))
        Dim Resultado As New List(Of List(Of T))
        For i = 0 To list.Count - 1 Step 2000
            Dim Tamanho As Integer = {2000, list.Count - i}.Min()
            Resultado.Add(list.GetRange(i, Tamanho))
        Next
        Return Resultado
    End Function

    ''' <summary>
    ''' Loads the subject record by ID and returns its long name.
    ''' </summary>
    Public Shared Function DaNomeDisciplina(IDDisciplina As Integer) As String
        Dim Disciplina As New DAL.Disciplina(IDDisciplina)
        Return Disciplina.NomeExtenso
    End Function

    ''' <summary>
    ''' Loads the teacher record through DALIDENT and returns its name.
    ''' </summary>
    Public Shared Function DaNomeProfessor(IDProfessor As Integer) As String
        Dim Professor As New DALIDENT.Professor(IDProfessor)
        Return Professor.Nome
    End Function

    ''' <summary>
    ''' Takes any sequence, copies it once with ToList, and slices it into chunks of count items.
    ''' count must be positive, because it is used as the For Step.
    ''' </summary>
    Public Shared Function GetSplittedList(Of T)(list As IEnumerable(Of T), Optional count As Integer = 2000) As List(Of List(Of T))
        Dim Resultado As List(Of List(Of T))
        Dim Lista As List(Of T) = list.ToList()
        Resultado = New List(Of List(Of T))
        For i = 0 To Lista.Count - 1 Step count
            Dim Tamanho As Integer = {count, Lista.Count - i}.Min()
            Resultado.Add(Lista.GetRange(i, Tamanho))
        Next
        Return Resultado
    End Function

    ''' <summary>
    ''' Age in whole years on DataDoCalculo. A year is subtracted when the birthday has not yet come
    ''' that year. Born 20 May 2010 and measured on 19 May 2024 gives 14 - 1 = 13. A birth year
    ''' after the calculation year returns -1.
    ''' </summary>
    Public Function CalculaIdade(DN As Date, DataDoCalculo As Date) As Integer
        Dim Idade As Integer = 0
        Dim AnoNascimento As Integer = Year(DN)

        If AnoNascimento <= Year(DataDoCalculo) Then
            Idade = Year(DataDoCalculo) - Year(DN)
            Dim MesNascimento As Integer = Month(DN)
            If MesNascimento > Month(DataDoCalculo) Then
                Idade = Idade - 1
            ElseIf MesNascimento = Month(DataDoCalculo) Then
                Dim DiaNascimento As Integer = Day(DN)
                If DiaNascimento > Day(DataDoCalculo) Then
                    Idade = Idade - 1
                End If
            End If
        ElseIf AnoNascimento > Year(DataDoCalculo) Then
            Idade = -1
        End If

        Return Idade
    End Function

    ''' <summary>
    ''' Copies the contract types into a two-column ID/Descricao table, sorted by description, in
    ''' the shape drop-down binding expects. A null ID or description makes CInt or CStr throw.
    ''' </summary>
    Public Function DaListaValoresContratoME() As DataTable
        Dim DS As DataSet
        Dim Tabela As New DataTable
        Tabela.Columns.Add("ID", GetType(Integer))
        Tabela.Columns.Add("Descricao", GetType(String))
        ' AcceptChanges marks the rows as unchanged, so a later GetChanges or update does not
        ' treat them as new inserts.
        Tabela.AcceptChanges()

        DS = DAL.DB.Select().From(DAL.TipoContratoMEMISI.Schema).OrderAsc(DAL.TipoContratoMEMISI.Columns.Descricao).ExecuteDataSet()

        For Each Linha As DataRow In DS.Tables(0).Rows
            Tabela.Rows.Add(CInt(Linha(DAL.TipoContratoMEMISI.Columns.Pk_TipoContratoME)), CStr(Linha(DAL.TipoContratoMEMISI.Columns.Descricao)))
            Tabela.AcceptChanges()
        Next

        Return Tabela
    End Function

    ''' <summary>
    ''' Builds the same ID/Descricao shape from the relationship table, sorted by the relationship
    ''' text.
    ''' </summary>
    Public Function DaListaValoresParentesco() As DataTable
        Dim DS As DataSet
        Dim Tabela As New DataTable
        Tabela.Columns.Add("ID", GetType(Integer))
        Tabela.Columns.Add("Descricao", GetType(String))
        Tabela.AcceptChanges()

        DS = DAL.DB.Select().From(DAL.ParentescoMISI.Schema).OrderAsc(DAL.ParentescoMISI.Columns.Parentesco).ExecuteDataSet()

        For Each Linha As DataRow In DS.Tables(0).Rows
            Tabela.Rows.Add(CInt(Linha(DAL.ParentescoMISI.Columns.Id)), CStr(Linha(DAL.ParentescoMISI.Columns.Parentesco)))
            Tabela.AcceptChanges()
        Next

        Return Tabela
    End Function

    ''' <summary>
    ''' Returns the postal code fields of one row packed as "Codigo#CP3#Localidade", for example
    ''' "1234#567#X". Null columns give empty pieces, and an unknown ID gives "##". Callers split
    ''' the result on "#".
    ''' </summary>
    Public Function DaDadosCodigoPostal(IDCodigo As Integer) As String
        Dim CP3 As String
        Dim Codigo As String = ""
        CP3 = ""
        Dim DS As DataSet
        Dim Localidade As String = ""

        Dim Qry As New SubSonic.Query(DAL.Tables.T_Codigos_Postai, "SubSonicProviderInovarRecorrente")
        With Qry
            .SelectList = DAL.T_Codigos_Postai.Columns.Id & "," & DAL.T_Codigos_Postai.Columns.CP3 & "," & DAL.T_Codigos_Postai.Columns.Codigo & "," & DAL.T_Codigos_Postai.Columns.Localidade
        End With
        ' The integer ID is put straight into the WHERE text. The IN list, district and parish
        ' lookups below build their filters the same way.
        Qry.WHERE(DAL.T_Codigos_Postai.Columns.Id & " = " & IDCodigo)
        DS = Qry.ExecuteDataSet()

        If DS.Tables(0).Rows.Count > 0 Then
            If Not DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.CP3) Is DBNull.Value Then CP3 = CStr(DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.CP3))
            If Not DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.Codigo) Is DBNull.Value Then Codigo = CStr(DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.Codigo))
            If Not DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.Localidade) Is DBNull.Value Then Localidade = CStr(DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.Localidade))
        End If

        Return Codigo & "#" & CP3 & "#" & Localidade
    End Function

    ''' <summary>
    ''' Looks up a postal code row by its four-digit part plus the optional CP3 and locality. It
    ''' returns Id, CP4, CP3, Localidade and the Winga ID in that fixed order. A blank CP4, or no
    ''' match, gives an empty list.
    ''' </summary>
    Public Function ValidaCodigoPostal(CP4 As String, CP3 As String, Localidade As String) As List(Of String)
        Dim ValorCP3 As String
        Dim ValorCP4 As String = ""
        ValorCP3 = ""
        Dim ValorLocalidade As String = ""
        Dim DS As DataSet
        Dim IDWinga As Integer = 0
        Dim Lista As New List(Of String)

        Dim Qry As New SubSonic.Query(DAL.Tables.T_Codigos_Postai, "SubSonicProviderInovarRecorrente")

        ' CP4 is required. The filters are then narrowed by CP3 and Localidade only when they are
        ' non-blank, so blank inputs act as wildcards.
        If Trim(CP4) <> "" Then
            Qry.WHERE(DAL.T_Codigos_Postai.Columns.Codigo, SubSonic.Comparison.Equals, CP4)
            If Trim(CP3) <> "" Then
                Qry.WHERE(DAL.T_Codigos_Postai.Columns.CP3, SubSonic.Comparison.Equals, CP3)
                If Trim(Localidade) <> "" Then Qry.[AND](DAL.T_Codigos_Postai.Columns.Localidade, SubSonic.Comparison.Equals, Localidade)
            ElseIf Trim(Localidade) <> "" Then
                Qry.WHERE(DAL.T_Codigos_Postai.Columns.Localidade, SubSonic.Comparison.Equals, Localidade)
            End If
        Else
            Return Lista
        End If

        DS = Qry.ExecuteDataSet()

        ' When several rows match, only the first one returned is used.
        If DS.Tables(0).Rows.Count > 0 Then
            If DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.CP3) Is DBNull.Value Then
                ValorCP3 = ""
            Else
                ValorCP3 = CStr(DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.CP3))
            End If
            If DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.Codigo) Is DBNull.Value Then
                ValorCP4 = ""
            Else
                ValorCP4 = CStr(DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.Codigo))
            End If
            If DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.Localidade) Is DBNull.Value Then
                ValorLocalidade = ""
            Else
                ValorLocalidade = CStr(DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.Localidade))
            End If
            ' A null Winga ID is reported as "0", so the fifth item is always numeric text.
            If DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.IDCodigoPostal_Winga) Is DBNull.Value Then
                IDWinga = 0
            Else
                IDWinga = CInt(DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.IDCodigoPostal_Winga))
            End If

            Lista.Add(CStr(DS.Tables(0).Rows(0)(DAL.T_Codigos_Postai.Columns.Id)))
            Lista.Add(ValorCP4)
            Lista.Add(ValorCP3)
            Lista.Add(ValorLocalidade)
            Lista.Add(CStr(IDWinga))
        End If

        Return Lista
    End Function

    ''' <summary>
    ''' Lists postal codes filtered by any mix of CP4, CP3 and locality, with blank inputs left out
    ''' of the WHERE clause. Codigo is shown as CP4 and CP3 joined by two spaces.
    ''' </summary>
    Public Function DaListaCodigosPostais(CP4 As String, CP3 As String, Localidade As String) As DataSet
        Dim Cmd As QueryCommand
        Dim SQL As String = "SELECT dbo.T_CODIGOS_POSTAIS.ID, CASE WHEN (dbo.T_CODIGOS_POSTAIS.codigo IS NULL) THEN '' ELSE dbo.T_CODIGOS_POSTAIS.codigo END AS CP4, CASE WHEN (dbo.T_CODIGOS_POSTAIS.CP3 IS NULL) THEN '' ELSE dbo.T_CODIGOS_POSTAIS.CP3 END AS CP3, CASE WHEN (dbo.T_CODIGOS_POSTAIS.codigo IS NULL) THEN '' ELSE dbo.T_CODIGOS_POSTAIS.codigo END + '  ' + CASE WHEN (dbo.T_CODIGOS_POSTAIS.CP3 IS NULL) THEN '' ELSE dbo.T_CODIGOS_POSTAIS.CP3 END AS Codigo, dbo.T_CODIGOS_POSTAIS.Localidade "
        SQL &= "FROM dbo.T_CODIGOS_POSTAIS "

        ' Select Case True takes the first branch whose condition holds, so the outer case finds
        ' the first blank input and the inner case handles the others. CP4="1234" with the rest
        ' blank reaches Case CP3="" and then Localidade="", which gives "WHERE(Codigo = @CP4)".
        ' All blank adds no WHERE.
        Select Case True
            Case CP4 = ""
                Select Case True
                    Case CP3 = ""
                        If Localidade <> "" Then SQL = SQL & "WHERE(Localidade Like @Localidade) "
                    Case Localidade = ""
                        SQL = SQL & "WHERE(CP3 = @CP3) "
                    Case Else
                        SQL = SQL & "WHERE(CP3 = @CP3) AND (Localidade Like @Localidade) "
                End Select
            Case CP3 = ""
                Select Case True
                    Case CP4 = ""
                        If Localidade <> "" Then SQL = SQL & "WHERE(Localidade Like @Localidade) "
                    Case Localidade = ""
                        SQL = SQL & "WHERE(Codigo = @CP4) "
                    Case Else
                        SQL = SQL & "WHERE(Codigo = @CP4) AND (Localidade Like @Localidade) "
                End Select
            Case Localidade = ""
                Select Case True
                    Case CP4 = ""
                        If CP3 <> "" Then SQL = SQL & "WHERE(CP3 = @CP3) "
                    Case CP3 = ""
                        SQL = SQL & "WHERE(Codigo = @CP4) "
                    Case Else
                        SQL = SQL & "WHERE(Codigo = @CP4) AND (CP3 = @CP3) "
                End Select
            Case Else
                SQL = SQL & "WHERE(Codigo = @CP4) AND (CP3 = @CP3) AND (Localidade Like  @Localidade) "
        End Select

        SQL &= "ORDER BY Codigo, CP3, Localidade "

        Cmd = New QueryCommand(SQL, "SubSonicProviderInovarRecorrente")
        ' Each parameter is added under the same non-blank test that put it into the SQL, so the
        ' placeholders and parameters always match.
        If CP4 <> "" Then Cmd.AddParameter("@CP4", CP4, DbType.String)
        If CP3 <> "" Then Cmd.AddParameter("@CP3", CP3, DbType.String)
        ' The locality is wrapped in % so LIKE matches it anywhere in the name. "bra" matches any
        ' locality containing that text.
        If Localidade <> "" Then Cmd.AddParameter("@Localidade", "%" & Localidade & "%", DbType.String)
        Return DataService.GetDataSet(Cmd)
    End Function

    ''' <summary>
    ''' Reads the named SubSonic provider's connection string and returns the text after the first
    ''' 10 characters of the segment that contains "Database", ignoring case. " Database=Escola",
    ''' with the space that follows a "; " separator, gives "Escola". If several segments match, the
    ''' last one wins. If none matches, the result is "".
    ''' </summary>
    Public Function DaNomeBaseDados(NomeProvider As String) As String
        Dim NomeBD As String
        Dim Partes As String()
        Dim ConnString As String = DataService.Providers(NomeProvider).DefaultConnectionString
        NomeBD = ""
        Partes = Split(ConnString, ";")

        For i = 0 To UBound(Partes)
            If InStr(Partes(i), "Database", CompareMethod.Text) <> 0 Then NomeBD = Mid(Partes(i), 11, Len(Partes(i)))
        Next

        Return NomeBD
    End Function

    ''' <summary>
    ''' Generic two-column query for filling combo boxes. Tabela, the column names, CondicaoWhere
    ''' and ValorOrdenar are all used as raw SQL text. Nothing is returned only when the result has
    ''' no tables.
    ''' </summary>
    Public Function PreencheDSComboBoxes(Tabela As String, ValorID As String, ValorTexto As String, CondicaoWhere As String, ValorOrdenar As String) As DataSet
        Dim DS As DataSet
        Dim Qry As New SubSonic.Query(Tabela, "SubSonicProviderInovarRecorrente")
        Qry.SelectList = ValorID & "," & ValorTexto
        If CondicaoWhere <> "" Then Qry.WHERE(CondicaoWhere)
        Qry.OrderBy = SubSonic.OrderBy.Asc(ValorOrdenar)
        DS = Qry.ExecuteDataSet()

        If DS.Tables.Count > 0 Then
            Return DS
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Municipality codes are matched by prefix against the district's code, so district code "01"
    ''' returns the municipalities whose CodConc starts with "01". An unknown district gives code
    ''' "", and the pattern "%" then matches every non-null code.
    ''' </summary>
    Public Function DaConcelhos(IDDistrito As Integer) As DataSet
        Dim Qry As New SubSonic.Query(DAL.Tables.ConcelhosMISI, "SubSonicProviderInovarRecorrente")
        Qry.SelectList = DAL.ConcelhosMISI.Columns.Pk_ConcelhosMISI & "," & DAL.ConcelhosMISI.Columns.Concelho
        Qry.WHERE(DAL.ConcelhosMISI.Columns.CodConc, SubSonic.Comparison.Like, DaCodDistrito(IDDistrito) & "%")
        Qry.OrderBy = SubSonic.OrderBy.Asc(DAL.ConcelhosMISI.Columns.Concelho)
        Return Qry.ExecuteDataSet()
    End Function

    ''' <summary>
    ''' Same prefix rule one level down: parishes whose CodFreg starts with the municipality's code.
    ''' </summary>
    Public Function DaFreguesias(IDConcelho As Integer) As DataSet
        Dim Qry As New SubSonic.Query(DAL.Tables.FreguesiasMISI, "SubSonicProviderInovarRecorrente")
        Qry.SelectList = DAL.FreguesiasMISI.Columns.Pk_FreguesiasMISI & "," & DAL.FreguesiasMISI.Columns.Freguesia
        Qry.WHERE(DAL.FreguesiasMISI.Columns.CodFreg, SubSonic.Comparison.Like, DaCodConcelho(IDConcelho) & "%")
        Qry.OrderBy = SubSonic.OrderBy.Asc(DAL.FreguesiasMISI.Columns.Freguesia)
        Return Qry.ExecuteDataSet()
    End Function

    ''' <summary>
    ''' Returns the district's code as text, or "" when no row has that key. DaCodConcelho and
    ''' DaCodFreguesia follow the same pattern for their tables.
    ''' </summary>
    Public Function DaCodDistrito(IDDistrito As Long) As String
        Dim Codigo As String = ""
        Dim DS As DataSet
        Dim Qry As New SubSonic.Query(DAL.Tables.DistritosMISI, "SubSonicProviderInovarRecorrente")
        Qry.SelectList = DAL.DistritosMISI.Columns.CodDist
        Qry.WHERE(DAL.DistritosMISI.Columns.Pk_DistritosMISI & " = " & IDDistrito)
        DS = Qry.ExecuteDataSet()
        If DS.Tables(0).Rows.Count > 0 Then Codigo = DS.Tables(0).Rows(0)(DAL.DistritosMISI.Columns.CodDist).ToString()
        Return Codigo
    End Function

    Public Function DaCodConcelho(IDConcelho As Long) As String
        Dim Codigo As String = ""
        Dim DS As DataSet
        Dim Qry As New SubSonic.Query(DAL.Tables.ConcelhosMISI, "SubSonicProviderInovarRecorrente")
        Qry.SelectList = DAL.ConcelhosMISI.Columns.CodConc
        Qry.WHERE(DAL.ConcelhosMISI.Columns.Pk_ConcelhosMISI & " = " & IDConcelho)
        DS = Qry.ExecuteDataSet()
        If DS.Tables(0).Rows.Count > 0 Then Codigo = DS.Tables(0).Rows(0)(DAL.ConcelhosMISI.Columns.CodConc).ToString()
        Return Codigo
    End Function

    Public Function DaCodFreguesia(IDFreguesia As Long) As String
        Dim Codigo As String = ""
        Dim DS As DataSet
        Dim Qry As New SubSonic.Query(DAL.Tables.FreguesiasMISI, "SubSonicProviderInovarRecorrente")
        Qry.SelectList = DAL.FreguesiasMISI.Columns.CodFreg
        Qry.WHERE(DAL.FreguesiasMISI.Columns.Pk_FreguesiasMISI & " = " & IDFreguesia)
        DS = Qry.ExecuteDataSet()
        If DS.Tables(0).Rows.Count > 0 Then Codigo = DS.Tables(0).Rows(0)(DAL.FreguesiasMISI.Columns.CodFreg).ToString()
        Return Codigo
    End Function

    ''' <summary>
    ''' The reverse lookup: from code to primary key. It returns 0 when the code is not found, and
    ''' the Integer value is widened to Long on return.
    ''' </summary>
    Public Function DaIDDistrito(CodDistrito As String) As Long
        Dim DS As DataSet
        Dim ID As Integer = 0
        Dim Qry As New SubSonic.Query(DAL.Tables.DistritosMISI, "SubSonicProviderInovarRecorrente")
        Qry.SelectList = DAL.DistritosMISI.Columns.Pk_DistritosMISI
        Qry.WHERE(DAL.DistritosMISI.Columns.CodDist, SubSonic.Comparison.Equals, CodDistrito)
        DS = Qry.ExecuteDataSet()
        If DS.Tables(0).Rows.Count > 0 Then ID = CInt(DS.Tables(0).Rows(0)(DAL.DistritosMISI.Columns.Pk_DistritosMISI))
        Return ID
    End Function

    Public Function DaIDConcelho(CodConcelho As String) As Long
        Dim DS As DataSet
        Dim ID As Integer = 0
        Dim Qry As New SubSonic.Query(DAL.Tables.ConcelhosMISI, "SubSonicProviderInovarRecorrente")
        Qry.SelectList = DAL.ConcelhosMISI.Columns.Pk_ConcelhosMISI
        Qry.WHERE(DAL.ConcelhosMISI.Columns.CodConc, SubSonic.Comparison.Equals, CodConcelho)
        DS = Qry.ExecuteDataSet()
        If DS.Tables(0).Rows.Count > 0 Then ID = CInt(DS.Tables(0).Rows(0)(DAL.ConcelhosMISI.Columns.Pk_ConcelhosMISI))
        Return ID
    End Function

    Public Function DaIDFreguesia(CodFreguesia As String) As Long
        Dim DS As DataSet
        Dim ID As Integer = 0
        Dim Qry As New SubSonic.Query(DAL.Tables.FreguesiasMISI, "SubSonicProviderInovarRecorrente")
        Qry.SelectList = DAL.FreguesiasMISI.Columns.Pk_FreguesiasMISI
        Qry.WHERE(DAL.FreguesiasMISI.Columns.CodFreg, SubSonic.Comparison.Equals, CodFreguesia)
        DS = Qry.ExecuteDataSet()
        If DS.Tables(0).Rows.Count > 0 Then ID = CInt(DS.Tables(0).Rows(0)(DAL.FreguesiasMISI.Columns.Pk_FreguesiasMISI))
        Return ID
    End Function

    ''' <summary>
    ''' With no search text, every class is returned ordered by name. Otherwise the DISTINCT query
    ''' returns each class whose own name, any of its professions, or any example profession
    ''' contains the text.
    ''' </summary>
    Public Function DaListaClasseProfissoes(Profissao As String) As DataSet
        If Profissao = "" Then
            Dim Qry As New SubSonic.Query(DAL.Tables.ClasseProfissaoMISI, "SubSonicProviderInovarRecorrente")
            Qry.ORDER_BY(DAL.ClasseProfissaoMISI.Columns.Classe_Profissao)
            Return Qry.ExecuteDataSet()
        Else
            Dim Cmd As QueryCommand
            Dim SQL As String = "SELECT DISTINCT dbo.D_ClasseProfissaoMISI.PK_ClasseProfissaoMISI, dbo.D_ClasseProfissaoMISI.Classe_Profissao "
            ' LEFT OUTER JOINs keep classes that have no professions or examples, so those can
            ' still match on their own name.
            SQL &= "FROM dbo.D_ClasseProfissaoMISI LEFT OUTER JOIN dbo.D_ProfissaoMISI ON dbo.D_ClasseProfissaoMISI.CodClasseProf = dbo.D_ProfissaoMISI.Classe_id LEFT OUTER JOIN dbo.D_ProfissoesExemplosMISI ON dbo.D_ProfissaoMISI.IDWingaT = dbo.D_ProfissoesExemplosMISI.ID_Prof_4 "
            SQL = SQL & "WHERE(Classe_Profissao Like  @Profissao) OR (D_ProfissaoMISI.Profissao Like @Profissao) OR (D_ProfissoesExemplosMISI.Profissao Like @Profissao) "
            SQL &= "ORDER BY Classe_Profissao "
            Cmd = New QueryCommand(SQL, "SubSonicProviderInovarRecorrente")
            Cmd.AddParameter("@Profissao", "%" & Profissao & "%", DbType.String)
            Return DataService.GetDataSet(Cmd)
        End If
    End Function

    ''' <summary>
    ''' IDClasse 0 means no class filter: every profession is returned together with its class key.
    ''' </summary>
    Public Function DaListaProfissoesSemProcura(IDClasse As Integer) As DataSet
        Dim Cmd As QueryCommand
        Dim SQL As String = "SELECT dbo.D_ProfissaoMISI.*, dbo.D_ClasseProfissaoMISI.PK_ClasseProfissaoMISI AS IDClasseProfissao "
        SQL &= "FROM dbo.D_ProfissaoMISI INNER JOIN dbo.D_ClasseProfissaoMISI ON dbo.D_ProfissaoMISI.Classe_id = dbo.D_ClasseProfissaoMISI.CodClasseProf "
        If IDClasse <> 0 Then SQL = SQL & "WHERE (D_ClasseProfissaoMISI.PK_ClasseProfissaoMISI = " & IDClasse & ") "
        SQL &= "ORDER BY Classe_Profissao "
        Cmd = New QueryCommand(SQL, "SubSonicProviderInovarRecorrente")
        Return DataService.GetDataSet(Cmd)
    End Function

    ''' <summary>
    ''' Returns the distinct professions of one class whose name, or one of whose example names,
    ''' contains the search text. The class test is repeated in both OR branches so the text match
    ''' cannot escape the class.
    ''' </summary>
    Public Function DaListaProfissoesComProcura(IDClasse As Integer, Profissao As String) As DataSet
        Dim Cmd As QueryCommand
        Dim SQL As String = "SELECT DISTINCT dbo.D_ProfissaoMISI.PK_ProfissaoMISI, dbo.D_ProfissaoMISI.Profissao "
        SQL &= "FROM dbo.D_ClasseProfissaoMISI LEFT OUTER JOIN dbo.D_ProfissaoMISI ON dbo.D_ClasseProfissaoMISI.CodClasseProf = dbo.D_ProfissaoMISI.Classe_id LEFT OUTER JOIN dbo.D_ProfissoesExemplosMISI ON dbo.D_ProfissaoMISI.IDWingaT = dbo.D_ProfissoesExemplosMISI.ID_Prof_4 "
        SQL = SQL & "WHERE ((D_ClasseProfissaoMISI.PK_ClasseProfissaoMISI = " & IDClasse & ") AND (D_ProfissaoMISI.Profissao Like @Profissao)) OR ((D_ClasseProfissaoMISI.PK_ClasseProfissaoMISI = " & IDClasse & ") AND (D_ProfissoesExemplosMISI.Profissao Like @Profissao)) "
        SQL &= "ORDER BY D_ProfissaoMISI.Profissao "
        Cmd = New QueryCommand(SQL, "SubSonicProviderInovarRecorrente")
        Cmd.AddParameter("@Profissao", "%" & Profissao & "%", DbType.String)
        Return DataService.GetDataSet(Cmd)
    End Function

    ''' <summary>
    ''' Example professions are linked to a profession through IDWingaT = ID_Prof_4. The
    ''' profession's key and name come back aliased as IDMISIProfissao and MISIProfisao.
    ''' </summary>
    Public Function DaListaProfissoesExemplos(IDProfissao As Integer) As DataSet
        Dim Cmd As QueryCommand
        Dim SQL As String = "SELECT dbo.D_ProfissoesExemplosMISI.*, dbo.D_ProfissaoMISI.PK_ProfissaoMISI AS IDMISIProfissao, dbo.D_ProfissaoMISI.Profissao AS MISIProfisao "
        SQL &= "FROM dbo.D_ProfissaoMISI INNER JOIN dbo.D_ProfissoesExemplosMISI ON dbo.D_ProfissaoMISI.IDWingaT = dbo.D_ProfissoesExemplosMISI.ID_Prof_4 "
        SQL = SQL & "WHERE (D_ProfissaoMISI.PK_ProfissaoMISI = " & IDProfissao & ") "
        SQL &= "ORDER BY D_ProfissaoMISI.Profissao "
        Cmd = New QueryCommand(SQL, "SubSonicProviderInovarRecorrente")
        Return DataService.GetDataSet(Cmd)
    End Function

    ''' <summary>
    ''' SqlDataAdapter.Fill opens and closes the connection itself, so no connection handling is
    ''' needed here. SQL errors propagate to the caller.
    ''' </summary>
    Public Function GetDataSet(connectionString As String, query As String) As DataSet
        Dim adapter As SqlDataAdapter
        Dim ds As New DataSet
        adapter = New SqlDataAdapter(query, connectionString)
        adapter.Fill(ds)
        Return ds
    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows. Using disposes the connection even if ExecuteNonQuery
    ''' throws, so the explicit Close only matters on success.
    ''' </summary>
    Public Shared Sub ExecuteSQL(connectionString As String, query As String)
        Dim command As SqlCommand
        Using connection As New SqlConnection(connectionString)
            command = New SqlCommand(query, connection)
            connection.Open()
            command.ExecuteNonQuery()
            connection.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Same as above, but with a command timeout in seconds. A value of 0 lets the command wait
    ''' with no limit.
    ''' </summary>
    Public Shared Sub ExecuteSQL(connectionString As String, query As String, TimeOut As Integer)
        Dim command As SqlCommand
        Using connection As New SqlConnection(connectionString)
            command = New SqlCommand(query, connection)
            connection.Open()
            command.CommandTimeout = TimeOut
            command.ExecuteNonQuery()
            connection.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Asks SQL Server for the session language on every call, then writes the date in the order
    ''' that language expects, without zero padding. 5 March 2024 gives "5/3/2024" under a
    ''' Portuguese language setting and "3/5/2024" otherwise.
    ''' </summary>
    Public Function DaFormatoDataCorrecto(Dia As Date) As String
        Dim DataFormatada, Lingua As String
        Dim Query As String = "SELECT @@LANGUAGE AS Lingua"
        Lingua = CStr(GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, Query).Tables(0).Rows(0)(0))
        DataFormatada = ""
        Dim Formato As Integer = 0

        If InStr(UCase(Lingua), "PORTUGU", CompareMethod.Text) <> 0 Then
            Formato = 1
            DataFormatada = Day(Dia) & "/" & Month(Dia) & "/" & Year(Dia)
        Else
            Formato = 2
            DataFormatada = Month(Dia) & "/" & Day(Dia) & "/" & Year(Dia)
        End If

        Return DataFormatada
    End Function

    ''' <summary>
    ''' Nothing, an empty array, and any decoding failure all return Nothing instead of throwing.
    ''' </summary>
    Public Function ConvertByteArrayToImage(byteArrayIn As Byte()) As System.Drawing.Image
        Try
            If byteArrayIn Is Nothing Then Return Nothing
            If byteArrayIn.Length = 0 Then Return Nothing
            ' The MemoryStream is not disposed, because Image.FromStream needs its stream to stay
            ' open for as long as the image is used.
            Dim ms As New MemoryStream(byteArrayIn)
            Dim returnImage As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
            Return returnImage
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the bytes into a new stream and rewinds it, so the reader starts at the first byte
    ''' rather than at the end. A Nothing array throws.
    ''' </summary>
    Public Function ByteArrayToStream(X As Byte()) As Stream
        Dim ms As New MemoryStream()
        ms.Write(X, 0, X.Length)
        ms.Position = 0
        Return ms
    End Function

    ''' <summary>
    ''' Writes an integer out in Portuguese words, capitalised, working through the decimal digits
    ''' in groups of three from the right. 1234 becomes "mil e Duzentos e Trinta e Quatro".
    ''' </summary>
    Public Function PorExtenso2(Num As Integer) As String
        Dim Plural As Boolean
        Dim Resultado As String
        Dim i, Grupo, NumGrupos, NumPalavras As Integer
        Dim Palavras As String()
        Dim Texto As String
        Dim Parcela As String = ""
        Palavras = New String() {}
        Texto = ""
        Resultado = ""

        Dim Unidades As String() = {"Zero", "Um", "Dois", "Três", "Quatro", "Cinco", "Seis", "Sete", "Oito", "Nove"}
        Dim DezADezanove As String() = {"Dez", "Onze", "Doze", "Treze", "Catorze", "Quinze", "Dezasseis", "Dezassete", "Dezoito", "Dezanove"}
        Dim Dezenas As String() = {"", "", "Vinte", "Trinta", "Quarenta", "Cinquenta", "Sessenta", "Setenta", "Oitenta", "Noventa"}
        Dim Centenas As String() = {"", "Cento", "Duzentos", "Trezentos", "Quatrocentos", "Quinhentos", "Seiscentos", "Setecentos", "Oitocentos", "Novecentos"}

        NumPalavras = 0
        ' Number of three-digit groups, rounded up. CInt alone may round down, so the next line
        ' adds one when digits remain: four digits give 1.33, then 2.
        NumGrupos = CInt(Len(Trim(CStr(Num))) / 3)
        If NumGrupos < Len(Trim(CStr(Num))) / 3 Then NumGrupos = NumGrupos + 1

        For Grupo = 1 To NumGrupos
            ' Group 1 is the rightmost three digits. The leftmost group may be shorter, so its
            ' length is whatever is left. For 1234, group 1 is "234" and group 2 is "1".
            If Len(Trim(CStr(Num))) < Grupo * 3 Then
                Parcela = Mid(Trim(CStr(Num)), 1, 3 - (Grupo * 3 - Len(Trim(CStr(Num)))))
            Else
                Parcela = Mid(Trim(CStr(Num)), Len(Trim(CStr(Num))) - Grupo * 3 + 1, 3)
            End If

            ' Words are stored from index 1 upward as units, tens, then hundreds. The loop below
            ' reads them from the highest index down, so they come out in spoken order.
            Select Case True
                Case CInt(Right(Parcela, 2)) >= 0 And CInt(Right(Parcela, 2)) <= 9
                    NumPalavras = NumPalavras + 1
                    ReDim Preserve Palavras(NumPalavras)
                    Palavras(NumPalavras) = Unidades(CInt(Right(Parcela, 2)))
                    ' Plural records whether the last group's units word was "Um". Only the
                    ' millions case uses it, to choose between "milhão" and "milhões".
                    If CInt(Right(Parcela, 2)) = 1 Then
                        Plural = False
                    Else
                        Plural = True
                    End If
                Case CInt(Right(Parcela, 2)) >= 10 And CInt(Right(Parcela, 2)) <= 19
                    NumPalavras = NumPalavras + 1
                    ReDim Preserve Palavras(NumPalavras)
                    Palavras(NumPalavras) = DezADezanove(CInt(Right(Parcela, 2)) - 10)
                    Plural = True
                Case CInt(Right(Parcela, 2)) >= 20 And CInt(Right(Parcela, 2)) <= 99
                    If CInt(Right(Parcela, 1)) <> 0 Then
                        NumPalavras = NumPalavras + 1
                        ReDim Preserve Palavras(NumPalavras)
                        Palavras(NumPalavras) = Unidades(CInt(Right(Parcela, 1)))
                    End If
                    If CInt(Right(Parcela, 1)) = 1 Then
                        Plural = False
                    Else
                        Plural = True
                    End If
                    NumPalavras = NumPalavras + 1
                    ReDim Preserve Palavras(NumPalavras)
                    ' The tens digit is the middle character of a three-digit group, or the first
                    ' character of a two-digit one.
                    Palavras(NumPalavras) = Dezenas(CInt(Mid(Parcela, CInt(IIf(Len(Parcela) = 3, 2, 1)), 1)))
            End Select

            If CInt(Parcela) >= 100 Then
                NumPalavras = NumPalavras + 1
                ReDim Preserve Palavras(NumPalavras)
                Palavras(NumPalavras) = Centenas(CInt(Left(Parcela, 1)))
                Plural = True
            End If

            ' " e " is placed only before the last two words read, so 234 reads "Duzentos e Trinta
            ' e Quatro".
            For i = NumPalavras To 1 Step -1
                If i = 1 Or i = 2 Then
                    If Texto <> "" Then Texto &= " e "
                End If
                Texto &= Palavras(i)
            Next

            Texto = Trim(Texto)

            Select Case Grupo
                Case 1
                    Resultado = Texto & Resultado
                Case 2
                    If Texto <> "" Then
                        ' A thousands group of exactly 1, when it is also the leftmost group, is
                        ' written as a bare "mil", not "Um mil".
                        If Not (CLng(Parcela) = 1 And Grupo = NumGrupos) Then
                            Resultado = Texto & " mil" & CStr(IIf(Resultado <> "", " e ", "")) & Resultado
                        Else
                            Resultado = "mil" & CStr(IIf(Resultado <> "", " e ", "")) & Resultado
                        End If
                    End If
                Case 3
                    If Not Plural Then
                        Resultado = Texto & " milhão " & Trim(Resultado)
                    Else
                        Resultado = Texto & " milhões " & Trim(Resultado)
                    End If
            End Select

            ' The word list and text are reset so each group starts fresh. The prefixing above
            ' then puts higher groups in front of lower ones.
            NumPalavras = 0
            Texto = ""
        Next

        Return Resultado
    End Function

    ''' <summary>
    ''' Months listed in school-year order, September through August. PK_Mes keeps the calendar
    ''' month number, so binding by key still works.
    ''' </summary>
    Public Function DaTabelaMesesLectivos() As DataTable
        Dim Tabela As New DataTable
        Tabela.Columns.Add("PK_Mes", GetType(Integer))
        Tabela.Columns.Add("Mes", GetType(String))
        Tabela.Columns.Add("MesReduzido", GetType(String))
        Tabela.AcceptChanges()

        Tabela.Rows.Add(9, "Setembro", "Set")
        Tabela.Rows.Add(10, "Outubro", "Out")
        Tabela.Rows.Add(11, "Novembro", "Nov")
        Tabela.Rows.Add(12, "Dezembro", "Dez")
        Tabela.Rows.Add(1, "Janeiro", "Jan")
        Tabela.Rows.Add(2, "Fevereiro", "Fev")
        Tabela.Rows.Add(3, "Março", "Mar")
        Tabela.Rows.Add(4, "Abril", "Abr")
        Tabela.Rows.Add(5, "Maio", "Mai")
        Tabela.Rows.Add(6, "Junho", "Jun")
        Tabela.Rows.Add(7, "Julho", "Jul")
        Tabela.Rows.Add(8, "Agosto", "Ago")
        Tabela.AcceptChanges()

        Return Tabela
    End Function

    ''' <summary>
    ''' Shortens a name to its first, second and last words. When the second word is DE, DA or DO
    ''' (any case), the third word is used in its place, so "A de B C" gives "A B C". The name is
    ''' split on single spaces, so double spaces count as empty words.
    ''' </summary>
    Public Function DaNomeReduzido(Nome As String) As String
        Dim Nomes As String() = Split(Nome, " ")

        Select Case UBound(Nomes)
            Case 0
                Return Nomes(0)
            Case 1
                Return Nomes(0) & " " & Nomes(UBound(Nomes))
            Case Else
                If UCase(Nomes(1)) <> "DE" And UCase(Nomes(1)) <> "DA" And UCase(Nomes(1)) <> "DO" Then
                    Return Nomes(0) & " " & Nomes(1) & " " & Nomes(UBound(Nomes))
                Else
                    Return Nomes(0) & " " & Nomes(2) & " " & Nomes(UBound(Nomes))
                End If
        End Select
    End Function

    ''' <summary>
    ''' Keeps the first and last space-separated words. A single word is returned unchanged.
    ''' </summary>
    Public Function DaPrimeiroUltimoNome(Nome As String) As String
        Dim Nomes As String() = Split(Nome, " ")

        Select Case UBound(Nomes)
            Case 0
                Return Nomes(0)
            Case 1
                Return Nomes(0) & " " & Nomes(UBound(Nomes))
            Case Else
                Return Nomes(0) & " " & Nomes(UBound(Nomes))
        End Select
    End Function

    ''' <summary>
    ''' Copies the school typologies into an ID/Tipologia table. No ORDER BY is set, so rows come in
    ''' whatever order the database returns them.
    ''' </summary>
    Public Function DaDataTableTipologiasEscolaMISI() As DataTable
        Dim DS As DataSet
        Dim Tabela As New DataTable
        Tabela.Columns.Add("ID", GetType(Integer))
        Tabela.Columns.Add("Tipologia", GetType(String))
        Tabela.AcceptChanges()

        DS = DAL.DB.Select().From(DAL.TipologiaEscolaMISI.Schema).ExecuteDataSet()

        For Each Linha As DataRow In DS.Tables(0).Rows
            Tabela.Rows.Add(CInt(Linha("Pk_TipologiaEscolaMISI")), CStr(Linha("Descricao")))
            Tabela.AcceptChanges()
        Next

        Return Tabela
    End Function

    ''' <summary>
    ''' Lists the day numbers, as text, of the weekdays Monday to Friday in the month. The list is
    ''' then padded with "0" to a fixed length of 23.
    ''' </summary>
    Public Function ConstroiListaDiasMes(IDMes As Integer, Ano As Integer) As List(Of String)
        Dim Data, Dia As String
        Dim NumDias As Integer
        Dim Lista As New List(Of String)
        Dia = ""
        Data = ""
        NumDias = 0

        Select Case IDMes
            Case 2
                ' February is always given 29 days. The IsDate check below drops 29 February in
                ' years where that date does not exist.
                NumDias = 29
            Case 4, 6, 9, 11
                NumDias = 30
            Case Else
                NumDias = 31
        End Select

        For i As Integer = 1 To NumDias
            If i < 10 Then
                Dia = "0" & i
            Else
                Dia = CStr(i)
            End If
            ' Builds zero-padded dd-MM-yyyy text, for example "05-03-2024", which CDateMinha can
            ' parse even when the culture rejects it.
            Data = Dia & "-" & CStr(IIf(IDMes < 10, "0", "")) & IDMes & "-" & Ano
            If IsDate(Data) Then
                Dim DataDia As Date = CDateMinha(Data)
                If DataDia.DayOfWeek <> DayOfWeek.Saturday And DataDia.DayOfWeek <> DayOfWeek.Sunday Then Lista.Add(CStr(i))
            End If
        Next

        ' Adds "0" entries until the list holds 23 items. A month with 21 weekdays gets two zeros,
        ' and one that already has 23 gets none.
        For x As Integer = Lista.Count To 22
            Lista.Add("0")
        Next

        Return Lista
    End Function

    ''' <summary>
    ''' Rewrites quotes and CR/LF pairs as concatenations with chr() so the text can sit inside a
    ''' single-quoted literal. "O'Neil" becomes "O' + chr(39) + 'Neil". A lone line feed is left as
    ''' it is.
    ''' </summary>
    Public Function FazTexto(Txt As String) As String
        Dim Texto As String = Txt
        Texto = Replace(Texto, "'", "' + chr(39) + '")
        Texto = Replace(Texto, """", "' + chr(34) + '")
        Texto = Replace(Texto, vbCrLf, "' + chr(13) + chr(10) + '")
        Return Texto
    End Function

    ''' <summary>
    ''' Same as FazTexto but uses T-SQL char(). Inside '...' the text "O'Neil" becomes 'O' +
    ''' char(39) + 'Neil', which SQL Server joins back into the original.
    ''' </summary>
    Public Function FazTextoSQL(Txt As String) As String
        Dim Texto As String = Txt
        Texto = Replace(Texto, "'", "' + char(39) + '")
        Texto = Replace(Texto, """", "' + char(34) + '")
        Texto = Replace(Texto, vbCrLf, "' + char(13) + char(10) + '")
        Return Texto
    End Function

    ''' <summary>
    ''' Cuts off extra decimals toward zero instead of rounding. 2.789 with 2 places gives
    ''' Fix(278.9)/100 = 2.78, and -2.789 gives -2.78.
    ''' </summary>
    Public Function F_Truncate(Valor As Double, NumeroCasasDecimais As Integer) As Double
        Return Fix(Valor * Math.Pow(10, NumeroCasasDecimais)) / Math.Pow(10, NumeroCasasDecimais)
    End Function

    ''' <summary>
    ''' Tries CDate under the current culture first. Only when that throws does it split the text by
    ''' hand. Text with neither "-" nor "/" ends up as Date's default value, and errors inside the
    ''' fallback propagate.
    ''' </summary>
    Friend Shared Function CDateMinha(ByVal Data As String) As Date
        Dim DataFinal As Date
        Dim Resultado As Date = Nothing
        Try
            Dim DataTeste As Date = CDate("31-08-2009")
            DataFinal = CDate(Data)
        Catch ex As Exception
            Dim Partes As String() = Nothing
            Dim Ano As Integer = 0
            Dim Mes As Integer = 0
            Dim Dia As Integer = 0

            Select Case True
                Case InStr(Data, "-", CompareMethod.Text) <> 0
                    Partes = Split(Data, "-")
                    ' A first part above 100 can only be a year, so the text is read as
                    ' year-month-day. Otherwise it is day-month-year.
                    If CInt(Partes(0)) > 100 Then
                        Dia = CInt(Partes(2))
                        Mes = CInt(Partes(1))
                        If Len(Partes(0)) > 4 Then
                            Ano = CInt(Mid(Partes(0), 1, 4))
                        Else
                            Ano = CInt(Partes(0))
                        End If
                    Else
                        Dia = CInt(Partes(0))
                        Mes = CInt(Partes(1))
                        ' Any text after a four-digit year, such as a time in "05-03-2024 10:30",
                        ' is dropped by keeping only the first four characters.
                        If Len(Partes(2)) > 4 Then
                            Ano = CInt(Mid(Partes(2), 1, 4))
                        Else
                            Ano = CInt(Partes(2))
                        End If
                    End If
                    Resultado = New Date(Ano, Mes, Dia)
                Case InStr(Data, "/", CompareMethod.Text) <> 0
                    Partes = Split(Data, "/")
                    If Len(Partes(2)) > 4 Then
                        Ano = CInt(Mid(Partes(2), 1, 4))
                    Else
                        Ano = CInt(Partes(2))
                    End If
                    ' Slash-separated text is read as month/day/year.
                    Resultado = New Date(Ano, CInt(Partes(0)), CInt(Partes(1)))
            End Select

            DataFinal = Resultado
        End Try
        Return DataFinal
    End Function

    ''' <summary>
    ''' Date-and-time version. When CDate fails, the date is parsed by the overload above from the
    ''' whole text, and the piece after the first space is added back as the time. "05-03-2024
    ''' 10:30" gives 5 March 2024 at 10:30.
    ''' </summary>
    Friend Shared Function CDateMinha(ByVal Data As String, ByVal ComHoras As Boolean) As Date
        Dim DataFinal As Date
        Try
            Dim DataTeste As Date = CDate("31-08-2009")
            DataFinal = CDate(Data)
        Catch ex As Exception
            Dim Resultado As Date
            Dim Partes As String() = Split(Data, " ")
            If UBound(Partes) < 1 Then
                Resultado = CDateMinha(Data)
            Else
                Resultado = CDate(CDateMinha(Data) & " " & Partes(1))
            End If
            DataFinal = Resultado
        End Try
        Return DataFinal
    End Function

    ''' <summary>
    ''' Always zero-padded dd-MM-yyyy whatever the culture: 5 March 2024 gives "05-03-2024". This
    ''' matches CONVERT style 105 and the pattern CDateMinha reads.
    ''' </summary>
    Public Shared Function CDateSQL(ByVal Data As Date) As String
        Dim Resultado As String
        Resultado = CStr(IIf(Data.Day < 10, "0", "")) & Data.Day & "-" & CStr(IIf(Data.Month < 10, "0", "")) & Data.Month & "-" & Data.Year
        Return Resultado
    End Function

    ''' <summary>
    ''' Reads the school's configuration. When SumariosPorHoraInicioFim is true it returns 1.
    ''' Otherwise it returns the length of one class period in hours, rounded to two places: 50
    ''' minutes gives 0.83. A missing minutes value counts as 0.
    ''' </summary>
    Public Function DaValorFormulaParaMinutosTempoLectivo(ByVal IDEscola As Integer) As Double
        Dim Conf As New Configuracao(Configuracao.Columns.Fk_Escola, IDEscola)
        Dim Tempo As Integer = 0
        If Conf.NumMinutosUmTempoHasValue = True Then Tempo = Conf.NumMinutosUmTempo
        If Conf.SumariosPorHoraInicioFimHasValue = True Then
            If Conf.SumariosPorHoraInicioFim = True Then
                Return 1
            Else
                'Duração do tempo lectivo
                Return Math.Round(Tempo / 60, 2)
            End If
        Else
            'Duração do tempo lectivo
            Return Math.Round(Tempo / 60, 2)
        End If
    End Function
    ''' <summary>
    ''' Uses Sunday-first numbering, so 1 is Domingo and 7 is Sábado. Any other value gives "".
    ''' </summary>
    Public Function DaDiaSemanaTexto(ByVal Dia As Integer) As String
        Dim DiaS As String = ""
        Select Case Dia
            Case 1
                DiaS = "Domingo"
            Case 2
                DiaS = "Segunda-Feira"
            Case 3
                DiaS = "Terça-Feira"
            Case 4
                DiaS = "Quarta-Feira"
            Case 5
                DiaS = "Quinta-Feira"
            Case 6
                DiaS = "Sexta-Feira"
            Case 7
                DiaS = "Sábado"
        End Select
        Return DiaS
    End Function
    ''' <summary>
    ''' Maps identification document type IDs 1 to 6 to a full or abbreviated label. Unknown IDs
    ''' give "".
    ''' </summary>
    Public Shared Function DaTipoIdentificacao(ID As Integer, Abrev As Boolean) As String
        Select Case ID
            Case 1
                Return If(Abrev, "B.Ident.", "Bilhete de Identidade")
            Case 2
                Return If(Abrev, "Céd. Pess.", "Cédula Pessoal")
            Case 3
                Return If(Abrev, "Pass.", "Passaporte")
            Case 4
                Return If(Abrev, "Aut. Resid.", "Autorização de Residência")
            Case 5
                Return If(Abrev, "C. Cid.", "Cartão do Cidadão")
            Case 6
                Return If(Abrev, "Outro", "Outro")
            Case Else
                Return ""
        End Select

    End Function
    ''' <summary>
    ''' Nothing gives "". FormKD splits each accented letter into its base letter plus a combining
    ''' mark, and the marks are filtered out, so "São" becomes "Sao". FormKD also folds
    ''' compatibility characters such as ligatures into plain letters.
    ''' </summary>
    Function StripAccents(ByVal text As String) As String
        If text Is Nothing Then
            Return ""
        End If

        ' Mono's iso-8859-8 has no best-fit mapping, so the marks are dropped first as .NET Framework's would.
        text = New String(text.Normalize(NormalizationForm.FormKD).Where(Function(c) Globalization.CharUnicodeInfo.GetUnicodeCategory(c) <> Globalization.UnicodeCategory.NonSpacingMark).ToArray())
        ' Round-tripping through this single-byte encoding replaces any character it cannot
        ' represent with the encoder's fallback, which for these built-in encodings is "?".
        Dim builtEncoding As Encoding = Encoding.GetEncoding("iso-8859-8")
        Dim bytes As Byte() = Encoding.Convert(Encoding.UTF8, builtEncoding, Encoding.UTF8.GetBytes(text))
        Return builtEncoding.GetString(bytes)
    End Function
    ''' <summary>
    ''' Returns Monday to Saturday of the week containing data, plus the following Sunday when
    ''' trazDomingo is set. Each date keeps data's time of day.
    ''' </summary>
    Public Function DaDatasSemana(data As Date, Optional trazDomingo As Boolean = False) As List(Of DateTime)
        Dim datas As New List(Of DateTime)
        For i = 1 To 7
            ' Index 7 is the Sunday after the Saturday, not the one before the Monday. It is
            ' skipped unless requested.
            If trazDomingo = False And i = 7 Then
                Continue For
            End If
            '0 domingo 
            '1 segunda
            '2 terça .....
            '6 sabado

            datas.Add(DateAdd("D", data.DayOfWeek * -1 + i, data))
        Next
        Return datas
    End Function
    'Criado para corrigir os valores no exporta.dat para a FSE em relação a segurança social
    Public Function ArredondaParaValoresFSE(ByVal Valor As Double) As Double
        ' The decimal separator comes from the current culture, because Valor is split as text and
        ' CStr uses that same culture.
        Dim Separador As String
        Separador = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator '= ","

        ' Whole numbers have no separator in their text and come back unchanged.
        If InStr(CStr(Valor), Separador, CompareMethod.Text) = 0 Then
            Return Valor
        Else
            Dim Inteiro As String
            Dim Decimal_ As String

            Inteiro = Split(Valor, Separador)(0)
            Decimal_ = Split(Valor, Separador)(1)

            Dim ValorArredondado As Double = 0

            ' The fraction is cut down to .0 or .5, never rounded up to the next unit. 12.3 gives
            ' 12, 12.5 gives 12.5, 12.74 gives 12.5 and 12.37 gives 12.
            If Decimal_.Length = 1 Then

                Select Case CDbl(Decimal_)
                    Case Is >= 5
                        ValorArredondado = 5
                    Case Is < 5
                        ValorArredondado = 0
                End Select

            Else

                ' Only the first two decimal digits are looked at, so 12.499 reads as 49 and gives
                ' 12.
                Select Case CDbl(Left(Decimal_, 2))
                    Case Is >= 50
                        ValorArredondado = 5
                    Case Is < 50
                        ValorArredondado = 0
                End Select

            End If

            If ValorArredondado = 0 Then
                Return CDbl(Inteiro)
            Else
                ' The text is put back together with the culture's separator, so CDbl parses it
                ' the same way the value was split.
                Return CDbl(Inteiro + Separador + CStr(ValorArredondado))
            End If

        End If

    End Function

    ''' <summary>
    ''' Uses a full read of DisciplinasMISI as a probe. The first connection where that read
    ''' succeeds is returned, with the Misi connection tried before the Ident one. If both fail, the
    ''' result is "".
    ''' </summary>
    Public Function DaConnectionStringInovarMISI() As String
        Dim Query As String = "SELECT * FROM DisciplinasMISI"

        Try
            Dim DS As DataSet = GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Misi, Query)
            Return SubSonicHelper.ConnString.SubsonicProviderHelpers.Misi
        Catch ex As Exception
            Try
                Dim Ds As DataSet = GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident, Query)
                Return SubSonicHelper.ConnString.SubsonicProviderHelpers.Ident
            Catch exx As Exception
                Return ""
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Loads the requested students in one IN query, keyed by primary key. Every requested ID, plus
    ''' key 0, is then guaranteed a value, with empty IdentAluno objects for the ones not found.
    ''' Callers can index the result without a missing-key check.
    ''' </summary>
    Public Shared Function DaIdentAlunos(idsAlunos As List(Of Integer)) As Dictionary(Of Integer, DALIDENT.IdentAluno)
        Dim identAlunos = (From aluno In (New SubSonic.Select).From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(idsAlunos).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection)()
                               Select aluno).ToDictionary(Function(x) x.Pk_IdentAluno)

        ' Where is evaluated lazily while the loop adds keys, so an ID listed twice but missing
        ' from the table is added only once instead of raising a duplicate-key error.
        For Each idAluno In idsAlunos.Where(Function(x) Not identAlunos.Keys.Contains(x))
            identAlunos.Add(idAluno, New DALIDENT.IdentAluno)
        Next
        ' Key 0 is always set to a fresh empty object, replacing any loaded row with that key.
        identAlunos(0) = New DALIDENT.IdentAluno()

        Return identAlunos
    End Function

    ''' <summary>
    ''' Saves a new log row for an interaction with a class. The key 0 constructor gives a new
    ''' record, so Save inserts it, stamped with the server's local time.
    ''' </summary>
    Sub GravaLOGSige(IDTurma As Integer, AnoLectivo As Integer, Tipo As String, Utilizador As String, EnderecoIP As String)
        Dim NovogLOGSige As New DAL.InteracaoSIGELOG(0)

        NovogLOGSige.Fk_Turma = IDTurma
        NovogLOGSige.AnoLectivo = AnoLectivo
        NovogLOGSige.Tipo = Tipo
        NovogLOGSige.DataInteracao = Date.Now
        NovogLOGSige.Utilizador = Utilizador
        NovogLOGSige.EnderecoIP = EnderecoIP

        NovogLOGSige.Save()
    End Sub

    ''' <summary>
    ''' Keeps the leading run of digits and stops at the first non-digit. "12345678 9 ZZ1" gives
    ''' 12345678. Blank text, or text that starts with a non-digit, gives 0. Digits beyond the
    ''' Integer range make the final conversion throw.
    ''' </summary>
    Public Function ConvertCartaoCidadaoEmBI(Numero As String) As Integer
        If Trim(Numero) = "" Then Return 0

        Dim NovoNumero As String = ""
        For i = 1 To Len(Numero)
            Dim Letra As String = Mid(Numero, i, 1)
            If IsNumeric(Letra) Then
                NovoNumero &= Letra
            Else
                Exit For
            End If
        Next
        If Trim(NovoNumero) = "" Then Return 0

        Return NovoNumero
    End Function

    ''' <summary>
    ''' 1 January 1900 at midnight is treated as "no date" and replaced by dataDefault. Any other
    ''' value is formatted through Dates.To_ddmmyyyy_ZeroPadded.
    ''' </summary>
    Function IfDefaultDataReturnVal(val As DateTime, Optional dataDefault As String = "") As String
        If val = New DateTime(1900, 1, 1) Then
            Return dataDefault
        End If
        Return Dates.To_ddmmyyyy_ZeroPadded(val)
    End Function

    Function TrataAvaliacao(val As Integer, data As DateTime, Optional valDefault As String = "") As String
        If Not IsDate(data) Then
            If val <= 0 Then
                Return valDefault
            End If
            Return val.ToString
        End If

        ' A grade only counts when its date falls after 1900. A date of 1 January 1900 returns
        ' valDefault even if val is 15.
        If data.Year > 1900 Then
            Return val.ToString
        End If

        Return valDefault
    End Function

    ''' <summary>
    ''' Zero is replaced by valDefault. Any other value comes back as its decimal text.
    ''' </summary>
    Function IfZeroReturnVal(val As Integer, Optional valDefault As String = "") As String
        If val = 0 Then
            Return valDefault
        End If
        Return val
    End Function

    ''' <summary>
    ''' Parses with the current culture's number format, so "1,5" reads as 1.5 under a Portuguese
    ''' culture. Nothing or unparsable text gives 0.
    ''' </summary>
    Public Function CDouble(Valor As String) As Double
        Dim Resultado As Double
        If Not Double.TryParse(Valor, Resultado) Then
            Return 0
        Else
            Return Resultado
        End If
    End Function

    ''' <summary>
    ''' The text is trimmed first. Nothing, non-numeric text and out-of-range values all give 0.
    ''' </summary>
    Public Function CInteger(Valor As String) As Integer
        Dim Resultado As Integer
        If Not Integer.TryParse(Trim(Valor), Resultado) Then
            Return 0
        Else
            Return Resultado
        End If
    End Function

    ''' <summary>
    ''' Treats both Nothing and database nulls as missing. Any other value is converted with CType,
    ''' which throws when the types are incompatible.
    ''' </summary>
    Public Function TryGetValue(Of T)(value As Object, defaultValue As T) As T
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return defaultValue
        Else
            Return CType(value, T)
        End If
    End Function

    ''' <summary>
    ''' Returns the time as "HH:MM". hora is ByRef, so when EHora accepts it the caller's variable
    ''' is also rewritten in that normalised form. Invalid text gives "00:00".
    ''' </summary>
    Public Shared Function ListarHora(ByRef hora As String) As String
        If Not EHora(hora) Then
            Return "00:00"
        End If

        ' After EHora has succeeded, the first non-digit is always ":", so the Replace keeps the
        ' normalised text.
        Dim separadorInvalido As Char = hora.FirstOrDefault(Function(x) Not IsNumeric(x))
        If separadorInvalido = Nothing OrElse separadorInvalido = "" Then
            Return "00:00"
        End If

        Return hora.Replace(separadorInvalido, ":")
    End Function

    ''' <summary>
    ''' Accepts "h&lt;sep&gt;m" where the separator is the first non-digit character, so "9h5",
    ''' "9.05" and "09:05" all qualify. Hours 0 to 24 and minutes 0 to 59 are allowed. On success
    ''' hora is rewritten ByRef as "09:05".
    ''' </summary>
    Public Shared Function EHora(ByRef hora As String) As Boolean
        ' TryGetValue is an instance method and this one is Shared, so a temporary instance is
        ' created just to turn Nothing into "".
        Dim hora_ As String = (New Services.UtilService).TryGetValue(Of String)(hora, "")
        Dim hora_Temp = Trim(hora_)

        Dim separador As String = ":"
        Dim naoDigitos = Trim(hora_Temp).Where(Function(x) Not IsNumeric(x))
        If naoDigitos.Count > 0 Then
            Dim separadorInvalido As Char = naoDigitos(0)
            separador = separadorInvalido.ToString
        End If
        Dim horas = Split(hora_Temp, separador)

        ' Only the first two parts are used, so "10:30:45" is accepted and shortened to "10:30".
        ' Text with no separator gives a single part and is rejected.
        If horas.Length < 2 Then
            Return False
        End If

        Dim h = horas(0).Trim()
        Dim m = horas(1).Trim()

        If h = "" OrElse m = "" Then
            Return False
        End If

        Dim h0 = h.PadLeft(2, "0")
        Dim m0 = m.PadLeft(2, "0")

        ' With late binding, the padded strings are compared to the numbers as numeric values, so
        ' "07" passes as 7.
        If Not IsNumeric(h0) OrElse Not IsNumeric(m0) OrElse _
            h0 < 0 OrElse h0 > 24 OrElse _
            m0 < 0 OrElse m0 > 59 Then

            Return False
        End If

        Dim validHH As Date
        ' A last check that the hour and minute text parses as a time. Any parse exception rejects
        ' the input.
        Try
            validHH = Date.Parse("{0}:{1}".FormatWith(h0, m0))
            validHH.ToShortTimeString()
        Catch ex As Exception
            Return False
        End Try


        ' hora is only rewritten after every check has passed, so rejected input leaves the
        ' caller's text untouched.
        hora = h0 & ":" & m0
        Return True
    End Function

End Class
End Namespace
