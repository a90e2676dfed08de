Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL

Namespace Services
    ''' <summary>
    ''' Student absences: who was absent in a lesson slot, and the log of removed absences.
    ''' </summary>
    Public Class FaltasService

        ''' <summary>
        ''' Returns the keys of the students (IdentAluno) with an absence of any type on the date, in
        ''' the lesson slot whose number is that of the school-year slot idTempoLectivo, on an
        ''' enrolment line of one of the shifts in idsOfertaTurno. Each student appears once, in the
        ''' order first found. An empty shift list, or an unknown slot, gives an empty list.
        ''' </summary>
        Public Function DaListaPKAlunosFaltaramDiaTempoLectivoDisciplina(ByVal data As Date, ByVal idTempoLectivo As Integer, ByVal idsOfertaTurno As List(Of Integer)) As List(Of Integer)
            Dim lista As New List(Of Integer)
            If idsOfertaTurno Is Nothing OrElse idsOfertaTurno.Count = 0 Then Return lista

            ' Absences store the slot number (Tempo), not the key of the school-year slot, the same
            ' way the lesson-summary code matches them.
            Dim tempoLectivo As New AnoLectivoTempoLectivo(idTempoLectivo)
            If tempoLectivo.IsNew Then Return lista

            ' Absences are stored with the date only (no time), so the date part is compared.
            Dim dt As DataTable = DB.Select(Matricula.Columns.Fk_Aluno) _
                .From(LinhaMatriculaFaltum.Schema) _
                .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                .InnerJoin(LinhaMatricula.Pk_LinhaMatriculaColumn, LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn) _
                .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                .Where(LinhaMatriculaFaltum.Columns.DataFalta).IsEqualTo(data.Date) _
                .And(TempoTipoFaltum.Columns.Tempo).IsEqualTo(tempoLectivo.Tempo) _
                .And(LinhaMatricula.Columns.Fk_OfertaTurno).In(idsOfertaTurno) _
                .ExecuteDataSet().Tables(0)

            For Each row As DataRow In dt.Rows
                If row(0) Is DBNull.Value Then Continue For
                Dim idAluno As Integer = CInt(row(0))
                If Not lista.Contains(idAluno) Then lista.Add(idAluno)
            Next
            Return lista
        End Function

        ''' <summary>
        ''' Writes a log row saying that the absence of the day line pkLinhaMatriculaFalta in the
        ''' slot row pkTempoTipoFalta was removed, by whom and from which program. It must run
        ''' before the slot row is deleted, because the slot and type are read from it. Keys that
        ''' no longer exist are logged with 0 and no date.
        ''' </summary>
        Public Sub GravaRegistoApagouFaltaAluno(ByVal pkLinhaMatriculaFalta As Integer, ByVal pkTempoTipoFalta As Integer, ByVal utilizador As String, ByVal programa As String)
            Dim falta As New LinhaMatriculaFaltum(pkLinhaMatriculaFalta)
            Dim tempoFalta As New TempoTipoFaltum(pkTempoTipoFalta)

            Dim dataFalta As String = ""
            If Not falta.IsNew Then dataFalta = falta.DataFalta.ToString("dd-MM-yyyy")

            Dim l As New Log
            l.Assuntos = "Falta Apagada"
            l.Descricao = "Falta apagada por " & utilizador & " (" & programa & "): LinhaMatriculaFalta " & pkLinhaMatriculaFalta &
                          ", LinhaMatricula " & falta.Fk_LinhaMatricula & ", Data " & dataFalta &
                          ", TempoTipoFalta " & pkTempoTipoFalta & ", Tempo " & tempoFalta.Tempo & ", TipoFalta " & tempoFalta.Fk_TipoFalta
            l.Data = DateTime.Now
            l.ProgressKey = "0"
            l.CreatedBy = utilizador
            l.Save(utilizador)
        End Sub

    End Class
End Namespace
