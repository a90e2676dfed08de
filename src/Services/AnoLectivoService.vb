' Manages school years and their class periods for a school through SubSonic queries and
' active-record objects. Years are found by school and year number, created or updated with three
' term date ranges, and marked active one at a time. Each year owns numbered periods with start
' and end times. When a year has no stored periods, the period lists fall back to a default
' timetable. DaListaTemposLectivosDataSet produces the table shape that GravaDadosAnoLectivo reads
' back, so the two form a load-and-save round trip.
Imports InovarRecorrenteDAL
Imports SubSonic
Imports RecorrenteService.DALDTOs

Namespace Services

    Public Class AnoLectivoService

#Region "Anos Letivos"

        ''' <summary>
        ''' Finds the year record by matching the Ano column alone, with no school filter, and then
        ''' delegates to DaListaTemposLectivos with that record's key.
        ''' </summary>
        Public Function DaListaTemposLectivosByAnoLectivo(ByVal AnoLectivo As Integer) As List(Of DTOTemposLectivos)
            Dim PKAno As Integer = New DAL.AnoLectivo(DAL.AnoLectivo.Columns.Ano, AnoLectivo).Pk_AnoLectivo
            Return DaListaTemposLectivos(PKAno)
        End Function

        ''' <summary>
        ''' Returns every year of the school, newest first, as the raw query DataSet.
        ''' </summary>
        Public Function DaListaAnosLectivos(ByVal IDEscola As Integer) As DataSet
            Return DAL.DB.Select().From(DAL.AnoLectivo.Schema).Where(DAL.AnoLectivo.Columns.Fk_Escola) _
                .IsEqualTo(IDEscola) _
                .OrderDesc(DAL.AnoLectivo.Columns.Ano).ExecuteDataSet
        End Function

        ''' <summary>
        ''' Creates or updates the year identified by school and year number, then saves its periods
        ''' when DSTempos is given, and returns the year's primary key. An empty date string clears
        ''' that date instead of converting it.
        ''' </summary>
        Public Function GravaDadosAnoLectivo(ByVal IDEscola As Integer, ByVal Ano As Integer, ByVal Periodo As Integer, _
                                    ByVal Inicio1 As String, ByVal Fim1 As String, ByVal Inicio2 As String, _
                                    ByVal Fim2 As String, ByVal Inicio3 As String, ByVal Fim3 As String, ByVal DSTempos As DataSet) As Integer
            ' Stays 0 when the year does not exist yet, so the record built below starts as a new
            ' one.
            Dim PK As Integer = 0
            '-------------------------------------------------------------------------------------------------
            'Caso se queira gravar um Ano que já exista e que não seja o Ano activo verifica se o Ano é igual
            Dim Dt As DataTable = DAL.DB.Select(DAL.AnoLectivo.Columns.Pk_AnoLectivo).From(DAL.AnoLectivo.Schema) _
                .Where(DAL.AnoLectivo.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .And(DAL.AnoLectivo.Columns.Ano).IsEqualTo(Ano).ExecuteDataSet.Tables(0)
            If Dt.Rows.Count <> 0 Then 'Não é um ano novo
                ' If several rows matched, the first one is taken.
                PK = Dt.Rows.Item(0).Item(0)
            End If
            '---------------------------------------------------------------------------------------------------
            Dim Ano_Letivo As New DAL.AnoLectivo(PK)
            ' Number, school, label and Activo are set only on creation, so updating an existing
            ' year leaves its active flag untouched.
            If Ano_Letivo.IsNew Then
                Ano_Letivo.Ano = Ano
                Ano_Letivo.Fk_Escola = IDEscola
                ' Builds the label from the next year's last two digits: for 2023, Mid("2024", 3,
                ' 2) gives "24" and the label becomes "2023/24".
                Ano_Letivo.AnoLectivoX = Ano & "/" & Mid(Ano + 1, 3, 2)
                Ano_Letivo.Activo = False
            End If
            ' The active term and all six dates are overwritten on every call, for new and
            ' existing years alike.
            Ano_Letivo.PeriodoActivo = Periodo
            If Inicio1 = "" Then
                Ano_Letivo.P1DataInicioHasValue = False
            Else
                Ano_Letivo.P1DataInicio = UtilService.CDateMinha(Inicio1)
            End If
            If Fim1 = "" Then
                Ano_Letivo.P1DataFimHasValue = False
            Else
                Ano_Letivo.P1DataFim = UtilService.CDateMinha(Fim1)
            End If
            If Inicio2 = "" Then
                Ano_Letivo.P2DataInicioHasValue = False
            Else
                Ano_Letivo.P2DataInicio = UtilService.CDateMinha(Inicio2)
            End If
            If Fim2 = "" Then
                Ano_Letivo.P2DataFimHasValue = False
            Else
                Ano_Letivo.P2DataFim = UtilService.CDateMinha(Fim2)
            End If
            If Inicio3 = "" Then
                Ano_Letivo.P3DataInicioHasValue = False
            Else
                Ano_Letivo.P3DataInicio = UtilService.CDateMinha(Inicio3)
            End If
            If Fim3 = "" Then
                Ano_Letivo.P3DataFimHasValue = False
            Else
                Ano_Letivo.P3DataFim = UtilService.CDateMinha(Fim3)
            End If
            ' Save must come before the periods are written, because a new year only has its key
            ' after being stored.
            Ano_Letivo.Save()
            'Grava os horários
            If Not DSTempos Is Nothing Then
                ' Reads the columns by the names that DaListaTemposLectivosDataSet creates, so a
                ' table from that method can be passed straight back in.
                Dim Lista As New List(Of DTOTemposLectivos)
                For Each linha As DataRow In DSTempos.Tables(0).Rows
                    Lista.Add(New DTOTemposLectivos(CInt(linha.Item("PK_AnoLectivoTempoLectivo")), _
                                               CInt(linha.Item("FK_AnoLectivo")), _
                                               CInt(linha.Item("Tempo")), _
                                               CStr(linha.Item("HoraInicio")), _
                                               CStr(linha.Item("HoraTermo"))))
                Next
                ' Links every period to this year's key, whatever FK_AnoLectivo the incoming rows
                ' carried.
                GravaTemposLectivos(Ano_Letivo.Pk_AnoLectivo, Lista)
            End If
            Return Ano_Letivo.Pk_AnoLectivo
        End Function

        ''' <summary>
        ''' Loads each period by its key and saves it with the given year key, number and times. A
        ''' key of 0, as on the default rows, matches no stored record, so that period is saved as a
        ''' new one.
        ''' </summary>
        Public Sub GravaTemposLectivos(ByVal PKAnoLectivo As Integer, ByVal Lista As List(Of DTOTemposLectivos))
            For Each PL As DTOTemposLectivos In Lista
                Dim AnoLectivoTempo As New DAL.AnoLectivoTempoLectivo(PL.PK_AnoLectivoTempoLectivo)
                AnoLectivoTempo.Fk_AnoLectivo = PKAnoLectivo
                AnoLectivoTempo.Tempo = PL.Tempo
                ' Turns the blank time "  :" into an empty string, which
                ' DaListaTemposLectivosComHoras then leaves out.
                AnoLectivoTempo.HoraInicio = If(PL.HoraInicio = "  :", "", PL.HoraInicio)
                AnoLectivoTempo.HoraTermo = If(PL.HoraTermo = "  :", "", PL.HoraTermo)
                AnoLectivoTempo.Save()
            Next
        End Sub

        ''' <summary>
        ''' Makes the given year the only active one among this school's years. The call does
        ''' nothing when the school has no such year.
        ''' </summary>
        Public Sub ActivarAnoLectivo(ByVal IDEscola As Integer, ByVal Ano As Integer)
            If DaPKAnoLectivoAno(IDEscola, Ano) = 0 Then Exit Sub
            Dim PK As Integer = 0
            Dim Dt As DataTable = DAL.DB.Select().From(DAL.AnoLectivo.Schema) _
                .Where(DAL.AnoLectivo.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .OrderAsc(DAL.AnoLectivo.Columns.Ano).ExecuteDataSet.Tables(0)
            ' Clears the flag on every year of the school and saves each one, noting the key of
            ' the requested year along the way.
            For Each linha As DataRow In Dt.Rows
                Dim Anos_Letivos As New DAL.AnoLectivo(linha(DAL.AnoLectivo.Columns.Pk_AnoLectivo))
                If Anos_Letivos.Ano = Ano Then
                    PK = Anos_Letivos.Pk_AnoLectivo
                End If
                Anos_Letivos.Activo = False
                Anos_Letivos.Save()
            Next
            ' Reloads the chosen year and sets its flag last, so the clearing loop cannot
            ' overwrite it.
            Dim Anos_Letivos2 As New DAL.AnoLectivo(PK)
            Anos_Letivos2.Activo = True
            Anos_Letivos2.Save()
        End Sub

        ''' <summary>
        ''' Returns the highest year number stored for the school. With no rows, it returns the
        ''' previous calendar year, so a call made in 2025 on an empty school returns 2024.
        ''' </summary>
        Public Function DaUltimoAnoLectivo(ByVal IDEscola As Integer) As Integer
            Dim Dt As DataTable = DAL.DB.Select(New Aggregate(DAL.AnoLectivo.AnoColumn, "Ano", AggregateFunction.Max), _
                                                        New Aggregate(DAL.AnoLectivo.Fk_EscolaColumn, AggregateFunction.GroupBy)) _
                .From(DAL.AnoLectivo.Schema) _
                .Where(DAL.AnoLectivo.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .ExecuteDataSet.Tables(0)
            If Dt.Rows.Count <> 0 Then
                Return Dt.Rows.Item(0).Item(0)
            Else
                Return Year(Date.Now) - 1
            End If
        End Function

#End Region

#Region "Tempos Lectivos"
        ''' <summary>
        ''' Returns the stored periods of a year as DTOs. If the year has none, it returns a default
        ''' set of 15 periods that has not been saved yet.
        ''' </summary>
        Public Function DaListaTemposLectivos(ByVal IDAnoLectivo As Integer) As List(Of DTOTemposLectivos)
            Dim Dt As DataTable = DAL.DB.Select().From(DAL.AnoLectivoTempoLectivo.Schema) _
                .Where(DAL.AnoLectivoTempoLectivo.Columns.Fk_AnoLectivo).IsEqualTo(IDAnoLectivo) _
                .ExecuteDataSet.Tables(0)
            ' The default rows are added by position and depend on the query's column order being
            ' key, year key, number, start and end. Each default row has key 0 and periods 13 to
            ' 15 have empty times.
            If Dt.Rows.Count = 0 Then
                Dt.Rows.Add(0, IDAnoLectivo, 1, "08:20", "09:05")
                Dt.Rows.Add(0, IDAnoLectivo, 2, "09:05", "09:50")
                Dt.Rows.Add(0, IDAnoLectivo, 3, "10:10", "10:55")
                Dt.Rows.Add(0, IDAnoLectivo, 4, "10:55", "11:40")
                Dt.Rows.Add(0, IDAnoLectivo, 5, "11:50", "12:35")
                Dt.Rows.Add(0, IDAnoLectivo, 6, "12:35", "13:20")
                Dt.Rows.Add(0, IDAnoLectivo, 7, "13:25", "14:10")
                Dt.Rows.Add(0, IDAnoLectivo, 8, "14:10", "14:55")
                Dt.Rows.Add(0, IDAnoLectivo, 9, "15:05", "15:50")
                Dt.Rows.Add(0, IDAnoLectivo, 10, "15:50", "16:35")
                Dt.Rows.Add(0, IDAnoLectivo, 11, "16:50", "17:35")
                Dt.Rows.Add(0, IDAnoLectivo, 12, "17:35", "18:20")
                Dt.Rows.Add(0, IDAnoLectivo, 13, "", "")
                Dt.Rows.Add(0, IDAnoLectivo, 14, "", "")
                Dt.Rows.Add(0, IDAnoLectivo, 15, "", "")
                ' Marks the added rows as unchanged, so the table does not hold them as pending
                ' inserts.
                Dt.AcceptChanges()
            End If
            Dim ListaTempos As New List(Of DTOTemposLectivos)
            For Each linha As DataRow In Dt.Rows
                ListaTempos.Add(New DTOTemposLectivos(CInt(linha.Item("PK_AnoLectivoTempoLectivo")), _
                                           CInt(linha.Item("FK_AnoLectivo")), _
                                           CInt(linha.Item("Tempo")), _
                                           CStr(linha.Item("HoraInicio")), _
                                           CStr(linha.Item("HoraTermo"))))
            Next
            Return ListaTempos
        End Function

        ''' <summary>
        ''' Builds a standalone table with the period columns, fills it from DaListaTemposLectivos,
        ''' including the default rows when nothing is stored, and wraps it in a DataSet.
        ''' </summary>
        Public Function DaListaTemposLectivosDataSet(ByVal IDAnoLectivo As Integer) As DataSet
            Dim DT As New DataTable
            DT.Columns.Add("PK_AnoLectivoTempoLectivo", GetType(Integer))
            DT.Columns.Add("FK_AnoLectivo", GetType(Integer))
            DT.Columns.Add("Tempo", GetType(Integer))
            DT.Columns.Add("HoraInicio", GetType(String))
            DT.Columns.Add("HoraTermo", GetType(String))
            DT.AcceptChanges()
            Dim ListaTempos As List(Of DTOTemposLectivos) = DaListaTemposLectivos(IDAnoLectivo)
            For Each i As DTOTemposLectivos In ListaTempos
                DT.Rows.Add( _
                    i.PK_AnoLectivoTempoLectivo, _
                    i.FK_AnoLectivo, _
                    i.Tempo, _
                    i.HoraInicio, _
                    i.HoraTermo _
                    )
            Next
            Dim ds As New DataSet
            ds.Tables.Add(DT)
            Return ds
        End Function

        ''' <summary>
        ''' Returns only the keys and numbers of the periods that have both a start and an end time,
        ''' for the given school and year number.
        ''' </summary>
        Public Function DaListaTemposLectivosComHoras(ByVal IDEscola As Integer, ByVal Anolectivo As Integer) As DataSet
            Return DAL.DB.Select(DAL.AnoLectivoTempoLectivo.Columns.Pk_AnoLectivoTempoLectivo, DAL.AnoLectivoTempoLectivo.Columns.Tempo) _
                .From(DAL.AnoLectivoTempoLectivo.Schema) _
                .InnerJoin(DAL.AnoLectivo.Pk_AnoLectivoColumn, DAL.AnoLectivoTempoLectivo.Fk_AnoLectivoColumn) _
                .Where(DAL.AnoLectivo.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .And(DAL.AnoLectivo.Columns.Ano).IsEqualTo(Anolectivo) _
                .And(DAL.AnoLectivoTempoLectivo.Columns.HoraInicio).NotLike("") _
                .And(DAL.AnoLectivoTempoLectivo.Columns.HoraTermo).NotLike("") _
                .ExecuteDataSet
        End Function

        ''' <summary>
        ''' Looks up the active year's key and returns that year's number.
        ''' </summary>
        Public Function AnoLetivoInteiro(ByVal idescola As Integer) As Integer
            Dim PK_AnoLectivo As Integer = Me.DaPKAnoLectivoActivo(idescola)
            Dim DAL_AnoLectivo As New DAL.AnoLectivo(PK_AnoLectivo)
            Return DAL_AnoLectivo.Ano
        End Function

        ''' <summary>
        ''' Returns the key of the school's active year, or 0 when none is active. If more than one
        ''' row is marked active, the first one returned wins.
        ''' </summary>
        Public Function DaPKAnoLectivoActivo(ByVal IDEscola As Integer) As Integer
            Dim ds As DataSet = DAL.DB.Select(DAL.AnoLectivo.Columns.Pk_AnoLectivo) _
                .From(DAL.AnoLectivo.Schema) _
                .Where(DAL.AnoLectivo.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .And(DAL.AnoLectivo.Columns.Activo).IsEqualTo(True) _
                .ExecuteDataSet
            If ds.Tables(0).Rows.Count <> 0 Then
                Return ds.Tables(0).Rows(0).Item(0)
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Returns 0 when the school has no year with this number. ActivarAnoLectivo uses that 0 as
        ''' its existence check.
        ''' </summary>
        Public Function DaPKAnoLectivoAno(ByVal IDEscola As Integer, ByVal Ano As Integer) As Integer
            Dim ds As DataSet = DAL.DB.Select(DAL.AnoLectivo.Columns.Pk_AnoLectivo) _
                .From(DAL.AnoLectivo.Schema) _
                .Where(DAL.AnoLectivo.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .And(DAL.AnoLectivo.Columns.Ano).IsEqualTo(Ano) _
                .ExecuteDataSet
            If ds.Tables(0).Rows.Count <> 0 Then
                Return ds.Tables(0).Rows(0).Item(0)
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Joins periods to their year to find the key of period number Tempo in the school's year
        ''' AnoLectivo. It returns 0 when no such period exists.
        ''' </summary>
        Public Function DaPKTempoLectivo(ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal Tempo As Integer) As Integer
            Dim ds As DataSet = DAL.DB.Select(DAL.AnoLectivoTempoLectivo.Columns.Pk_AnoLectivoTempoLectivo) _
                .From(DAL.AnoLectivoTempoLectivo.Schema) _
                .InnerJoin(DAL.AnoLectivo.Pk_AnoLectivoColumn, DAL.AnoLectivoTempoLectivo.Fk_AnoLectivoColumn) _
                .Where(DAL.AnoLectivo.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .And(DAL.AnoLectivo.Columns.Ano).IsEqualTo(AnoLectivo) _
                .And(DAL.AnoLectivoTempoLectivo.Columns.Tempo).IsEqualTo(Tempo) _
                .ExecuteDataSet
            If ds.Tables(0).Rows.Count <> 0 Then
                Return ds.Tables(0).Rows(0).Item(0)
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Returns the start and end times of a period as a two-item list. Each item falls back to
        ''' "00:00" when there is no row or the stored value is null.
        ''' </summary>
        Public Function DaHoraInicioFimTempoLectivo(ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal Tempo As Integer) As List(Of String)
            Dim Lista As New List(Of String)
            Lista.Add("00:00") : Lista.Add("00:00")
            Dim ds As DataSet = DAL.DB.Select(DAL.AnoLectivoTempoLectivo.Columns.HoraInicio, DAL.AnoLectivoTempoLectivo.Columns.HoraTermo) _
                .From(DAL.AnoLectivoTempoLectivo.Schema) _
                .InnerJoin(DAL.AnoLectivo.Pk_AnoLectivoColumn, DAL.AnoLectivoTempoLectivo.Fk_AnoLectivoColumn) _
                .Where(DAL.AnoLectivo.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .And(DAL.AnoLectivo.Columns.Ano).IsEqualTo(AnoLectivo) _
                .And(DAL.AnoLectivoTempoLectivo.Columns.Tempo).IsEqualTo(Tempo) _
                .ExecuteDataSet
            If ds.Tables(0).Rows.Count <> 0 Then
                If ds.Tables(0).Rows.Item(0).Item(0) IsNot DBNull.Value Then
                    Lista(0) = ds.Tables(0).Rows.Item(0).Item(0)
                End If
                If ds.Tables(0).Rows.Item(0).Item(1) IsNot DBNull.Value Then
                    Lista(1) = ds.Tables(0).Rows.Item(0).Item(1)
                End If
            End If
            Return Lista
        End Function

        ''' <summary>
        ''' Same two-item result, but the period is looked up by its own key. Both defaults stay
        ''' "00:00" when no record has that key.
        ''' </summary>
        Public Function DaHoraInicioFimTempoLectivo(ByVal IDTempoLectivo As Integer) As List(Of String)
            Dim Lista As New List(Of String)
            Lista.Add("00:00")
            Lista.Add("00:00")
            Dim TL As New DAL.AnoLectivoTempoLectivo(IDTempoLectivo)
            If Not TL.IsNew Then
                Lista(0) = TL.HoraInicio
                Lista(1) = TL.HoraTermo
            End If
            Return Lista
        End Function

#End Region

    End Class

End Namespace
