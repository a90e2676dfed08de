Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs

Namespace Services
    ''' <summary>
    ''' A class's timetable, read from the dated timetable entries (HorarioData).
    ''' </summary>
    Public Class HorariosService

        ''' <summary>
        ''' Builds the weekly timetable of the class: one entry per lesson slot, in slot order, with
        ''' the subjects of each weekday from Monday to Saturday. When datasDaSemana holds dates, only
        ''' the entries on those dates are used (one week); when it is empty or Nothing, every entry
        ''' of the school year is used and a slot shows each subject once per weekday. Only entries
        ''' between inicioAnoLect and fimAnoLect count. The slots listed are those of the school year
        ''' anoLectivo (any school) plus any slot that has an entry, so empty slots are listed too.
        ''' The timetable keeps no room, so AbreviaturaSala is empty.
        ''' </summary>
        Public Function DaListaHorario(ByVal anoLectivo As Integer, ByVal idTurma As Integer, ByVal datasDaSemana As List(Of Date), ByVal inicioAnoLect As Date, ByVal fimAnoLect As Date) As List(Of DTOHorarioSemanal)
            Dim porTempo As New SortedDictionary(Of Integer, DTOHorarioSemanal)

            ' Every slot of the school year, so the printout shows the empty ones as well.
            Dim dtTempos As DataTable = DB.Select(AnoLectivoTempoLectivo.Columns.Tempo) _
                .From(AnoLectivoTempoLectivo.Schema) _
                .InnerJoin(DAL.AnoLectivo.Pk_AnoLectivoColumn, AnoLectivoTempoLectivo.Fk_AnoLectivoColumn) _
                .Where(DAL.AnoLectivo.Columns.Ano).IsEqualTo(anoLectivo) _
                .ExecuteDataSet().Tables(0)
            For Each row As DataRow In dtTempos.Rows
                If row(0) Is DBNull.Value Then Continue For
                Dim tempo As Integer = CInt(row(0))
                If Not porTempo.ContainsKey(tempo) Then porTempo.Add(tempo, New DTOHorarioSemanal(tempo))
            Next

            Dim datas As New List(Of Date)
            If datasDaSemana IsNot Nothing Then
                For Each d As Date In datasDaSemana
                    If Not datas.Contains(d.Date) Then datas.Add(d.Date)
                Next
            End If

            Dim consulta As SubSonic.SqlQuery = DB.Select(HorarioData.Columns.Data, HorarioData.Columns.TempoLectivo, Disciplina.Columns.Sigla, Disciplina.Columns.NomeExtenso) _
                .From(HorarioData.Schema) _
                .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, HorarioData.Schema.GetColumn(HorarioData.Columns.Fk_OfertaCurricular)) _
                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                .Where(HorarioData.Columns.Fk_Turma).IsEqualTo(idTurma) _
                .And(HorarioData.Columns.Data).IsBetweenAnd(inicioAnoLect.Date, fimAnoLect.Date)
            If datas.Count > 0 Then consulta = consulta.And(HorarioData.Columns.Data).In(datas)
            Dim dtHorario As DataTable = consulta.OrderAsc(HorarioData.Columns.Data).ExecuteDataSet().Tables(0)

            ' Columns by position: 0 Data, 1 TempoLectivo, 2 Sigla, 3 NomeExtenso.
            For Each row As DataRow In dtHorario.Rows
                If row(0) Is DBNull.Value OrElse row(1) Is DBNull.Value Then Continue For
                Dim tempo As Integer = CInt(row(1))
                Dim data As Date = CDate(row(0))

                If Not porTempo.ContainsKey(tempo) Then porTempo.Add(tempo, New DTOHorarioSemanal(tempo))
                ' Sunday is not part of the timetable.
                Dim dia As DTOHorarioSemanal.DiaHorario = porTempo(tempo).Dia(data.DayOfWeek)
                If dia Is Nothing Then Continue For

                ' The abbreviation is shown; a subject without one shows its full name.
                Dim sigla As String = If(row(2) Is DBNull.Value, "", CStr(row(2)))
                If Trim(sigla) = "" AndAlso row(3) IsNot DBNull.Value Then sigla = CStr(row(3))

                ' The same subject on the same weekday and slot (another week, or another shift) is
                ' listed once.
                If dia.DetalhesHorario.Exists(Function(h) h.SiglaDisciplina = sigla) Then Continue For
                dia.DetalhesHorario.Add(New DTOHorarioSemanal.DetalheHorario(sigla, ""))
            Next

            Return porTempo.Values.ToList()
        End Function

    End Class
End Namespace
