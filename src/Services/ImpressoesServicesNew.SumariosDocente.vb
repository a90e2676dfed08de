' Builds a DataTable of lesson summaries for one class between two dates, optionally limited to
' one teacher, with each row listing the process numbers of students absent in that lesson. Two
' SQL queries are built with SubSonic plus appended WHERE text: one for the summaries and one for
' absences across the class's offer shifts. The summary rows are relabelled in place, then matched
' against absences by offer shift, time slot and date. Dictionaries cache per-key lookups (time
' slot, student, shift flag, shift number) so each key hits the database at most once per call.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.SubSonicHelper
Imports ServiceStack.Text
Imports System.Web
Imports InovarMais.Core.Extensions.Data
Imports SubSonic
Imports System.Web.Hosting
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports InovarMais.Core.Extensions.Int
Imports InovarMais.Core.Internals
Imports System.Drawing.Imaging
Imports System.Web.Configuration
Imports System.Text.RegularExpressions

Namespace Services
    Partial Public Class ImpressoesServicesNew
        Public Function ImprimirSumariosDocente(ByVal IDTurma As Integer, ByVal DataInicio As Date, ByVal DataFim As Date, ByVal IDProfessor As Integer, ByVal OrdemNaturalModulos As Boolean) As DataTable
            Dim oTurmaService As New TurmaService
            Dim oCursoService As New CursoService
            Dim oUtilService As New UtilService
            Dim sqlSumarios As String
            Dim sqlFaltas As String

            ' Output shape: one row per summary whose teacher is found; NumModulo is always
            ' written as an empty string and Turma combines the year label with the class name.
            Dim oDataTable As New DataTable
            oDataTable.Columns.Add("Data", GetType(Date))
            oDataTable.Columns.Add("Disciplina", GetType(String))
            oDataTable.Columns.Add("Docente", GetType(String))
            oDataTable.Columns.Add("NumSumario", GetType(Double))
            oDataTable.Columns.Add("Tempo", GetType(Double))
            oDataTable.Columns.Add("NumModulo", GetType(String))
            oDataTable.Columns.Add("TextoSumario", GetType(String))
            oDataTable.Columns.Add("FaltasAlunos", GetType(String))
            oDataTable.Columns.Add("Turma", GetType(String))
            oDataTable.AcceptChanges()

            ' The offer shifts of the class become the IN list that limits the absences query; the
            ' summaries query filters by class id directly instead.
            Dim INTurmas As String = UtilService.BuildIN(oTurmaService.DaListaOfertasTurnoTurma(IDTurma), "")

            sqlSumarios = DB.Select(ProfessorSumario.Columns.Pk_ProfessorSumario, ProfessorSumario.Columns.DataSumario,
                                    AnoLectivoTempoLectivo.Columns.Pk_AnoLectivoTempoLectivo,
                                    AnoLectivoTempoLectivo.Columns.Tempo,
                                    AnoLectivoTempoLectivo.Columns.HoraInicio,
                                    AnoLectivoTempoLectivo.Columns.HoraTermo,
                                    ProfessorSumario.Columns.NumeroSumario, ProfessorSumario.Columns.DescricaoSumario,
                                    ProfessorSumario.Columns.DataGravacao, ProfessorSumario.Columns.Fk_DistribuicaoModulo,
                                    ProfessorSumario.Columns.Fk_Professor,
                                    Tables.Disciplina & "." & Disciplina.Columns.NomeExtenso & " AS NomeDisciplina",
                                    Tables.NomeAnoEscolar & "." & NomeAnoEscolar.Columns.Designacao & " AS Ano",
                                    Tables.Turma & "." & Turma.Columns.Designacao & " AS Turma",
                                    ProfessorSumario.Columns.Fk_OfertaTurno) _
                                            .From(ProfessorSumario.Schema) _
                                            .InnerJoin(Turma.Pk_TurmaColumn, ProfessorSumario.Fk_TurmaColumn) _
                                            .InnerJoin(Disciplina.Pk_DisciplinaColumn, ProfessorSumario.Fk_DisciplinaColumn) _
                                            .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
                                            .InnerJoin(AnoLectivoTempoLectivo.Pk_AnoLectivoTempoLectivoColumn, ProfessorSumario.Fk_TempoLectivoColumn).BuildSqlStatement()
            ' IDProfessor = 0 means all teachers of the class; both branches share the date range
            ' and class filter. Dates go out as dd-MM-yyyy to match SQL Server CONVERT style 105,
            ' and BETWEEN includes both end dates.
            If IDProfessor <> 0 Then
                sqlSumarios &= "WHERE (" & ProfessorSumario.Columns.Fk_Professor & " = " & IDProfessor & ") AND (" & ProfessorSumario.Columns.DataSumario & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) AND (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "
            Else
                sqlSumarios &= "WHERE (" & ProfessorSumario.Columns.DataSumario & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) AND (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "
            End If
            ' Newest date first, then latest time slot first; the output keeps this order because
            ' the final loop walks Rows, not the sorted view below.
            sqlSumarios &= "ORDER BY " & ProfessorSumario.Columns.DataSumario & " DESC, " & AnoLectivoTempoLectivo.Columns.Tempo & " DESC"
            Dim objDSProfessorSumario As DataSet = oUtilService.GetDataSet(ConnString.SubsonicProviderHelpers.Recorrente, sqlSumarios)
            Dim distProfessoresSumario As List(Of Integer) = objDSProfessorSumario.Tables(0).Distinct(ProfessorSumario.Columns.Fk_Professor)
            ' Loads every teacher that appears in the summaries in one query; the final loop looks
            ' names up in this list instead of querying per row.
            Dim listaProfessores As List(Of DALIDENT.Professor) = New DALIDENT.ProfessorCollection().Where(DALIDENT.Professor.Columns.Pk_Professor, Comparison.In, distProfessoresSumario).Load().GetList()
            Dim dataviewProfessorSumario As DataView = objDSProfessorSumario.Tables(0).DefaultView
            ' Sorting by teacher groups equal ids together, so comparing with the previous id
            ' yields each teacher once, e.g. 7,7,9,9,9 gives 7 and 9; pAnterior starts at 0, so an
            ' id of 0 would never be added.
            dataviewProfessorSumario.Sort = "FK_Professor"
            Dim listaIDProfessores As New List(Of Integer)
            Dim pAnterior As Integer = 0
            For Each drv As DataRowView In dataviewProfessorSumario
                If pAnterior <> CInt(drv("FK_Professor")) Then
                    listaIDProfessores.Add(CInt(drv("FK_Professor")))
                End If
                pAnterior = CInt(drv("FK_Professor"))
            Next

            ' Absences are reduced to one row per student, offer shift, date and time slot by the
            ' GROUP BY, so several absence types in the same slot list the student once.
            sqlFaltas = DB.Select(Matricula.Columns.Fk_Aluno, LinhaMatricula.Columns.Fk_OfertaTurno, LinhaMatriculaFaltum.Columns.DataFalta, TempoTipoFaltum.Columns.Tempo) _
                    .From(LinhaMatriculaFaltum.Schema) _
                    .InnerJoin(LinhaMatricula.Pk_LinhaMatriculaColumn, LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn) _
                    .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                    .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                    .InnerJoin(TipoFaltum.Pk_TipoFaltaColumn, TempoTipoFaltum.Fk_TipoFaltaColumn).BuildSqlStatement()

            sqlFaltas &= "WHERE (" & LinhaMatricula.Columns.Fk_OfertaTurno & " IN " & INTurmas & ") AND (" & LinhaMatriculaFaltum.Columns.DataFalta & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) "
            sqlFaltas &= "GROUP BY " & Matricula.Columns.Fk_Aluno & ", " & LinhaMatricula.Columns.Fk_OfertaTurno & ", " & LinhaMatriculaFaltum.Columns.DataFalta & ", " & TempoTipoFaltum.Columns.Tempo & " "
            sqlFaltas &= "ORDER BY " & LinhaMatriculaFaltum.Columns.DataFalta & " "


            Dim objDSLinhaMatriculaFalta As DataSet = oUtilService.GetDataSet(ConnString.SubsonicProviderHelpers.Recorrente, sqlFaltas)
            For Each pIDProf As Integer In listaIDProfessores
                ' Rewrites the year label of this teacher's summary rows in place: "10", "11" and
                ' "12" become "1(10)", "2(11)" and "3(12)", other values stay as they are.
                Dim drSumarios As DataRow() = objDSProfessorSumario.Tables(0).Select("FK_Professor = " & pIDProf & "")
                Dim nmrSumarios As Integer = drSumarios.Length()

                For Each drSum As DataRow In drSumarios
                    Select Case CStr(drSum("Ano"))
                        Case "10"
                            drSum("Ano") = "1(10)"
                        Case "11"
                            drSum("Ano") = "2(11)"
                        Case "12"
                            drSum("Ano") = "3(12)"
                        Case Else
                            'Do Nothing
                    End Select

                    nmrSumarios -= 1
                    ' Commits the edit so the changed Ano value is the current value of the row
                    ' when read in the final loop.
                    drSum.AcceptChanges()
                Next
            Next pIDProf

            ' Caches shared across all summaries: time-slot id to slot number, student id to
            ' process number, offer shift to whether the subject has shifts, and offer shift to
            ' shift number.
            Dim dictAnoTempoLectivo As New Dictionary(Of Integer, Integer)
            Dim dictAlunos As New Dictionary(Of Integer, Integer)
            Dim dictDisciplinas As New Dictionary(Of Integer, Boolean)
            Dim ofertasComTurno As New Dictionary(Of Integer, Integer)
            Dim dictOfertas As New Dictionary(Of Integer, Integer)
            For Each drSum As DataRow In objDSProfessorSumario.Tables(0).Rows
                Dim textoFaltas As String = ""
                Dim IDATempoL As Integer = CInt(drSum("Pk_AnoLectivoTempoLectivo"))
                Dim tempoL As Integer
                Dim ATempoLec As AnoLectivoTempoLectivo
                ' A slot without a Tempo value is never cached, so it is reloaded for every
                ' summary that uses it and TryGetValue below fails.
                If Not dictAnoTempoLectivo.ContainsKey(IDATempoL) Then
                    ATempoLec = New AnoLectivoTempoLectivo(CInt(drSum("Pk_AnoLectivoTempoLectivo")))
                    If ATempoLec.TempoHasValue Then
                        dictAnoTempoLectivo.Add(CInt(drSum("Pk_AnoLectivoTempoLectivo")), ATempoLec.Tempo)
                    End If
                End If
                Dim temTempo As Boolean = dictAnoTempoLectivo.TryGetValue(CInt(drSum("Pk_AnoLectivoTempoLectivo")), tempoL)
                ' Absences are picked by offer shift and slot number; with no slot number the loop
                ' gets an empty array and the lesson shows no absences.
                For Each drFalta As DataRow In If(temTempo, objDSLinhaMatriculaFalta.Tables(0).Select("FK_OfertaTurno = " & CInt(drSum("FK_OfertaTurno")) & " AND Tempo = " & tempoL & ""), New DataRow() {})
                    ' Dates are compared through CDateMinha on both sides so the absence and
                    ' summary dates match by the same conversion rather than as raw values.
                    If UtilService.CDateMinha(CStr(drFalta("DataFalta"))) = UtilService.CDateMinha(CStr(drSum("DataSumario"))) Then
                        If Not dictAlunos.ContainsKey(CInt(drFalta("FK_Aluno"))) Then
                            Dim oAluno As New DALIDENT.IdentAluno(CInt(drFalta("FK_Aluno")))
                            dictAlunos.Add(CInt(drFalta("FK_Aluno")), oAluno.NumeroProcesso)
                        End If
                        Dim nProc As Integer = dictAlunos(CInt(drFalta("FK_Aluno")))
                        ' Builds a comma-separated list in absence-date order, e.g. students with
                        ' process numbers 1203 and 1450 give "1203, 1450".
                        If Trim(textoFaltas) = "" Then
                            textoFaltas = CStr(nProc)
                        Else
                            textoFaltas &= ", " & nProc
                        End If
                    End If
                Next

                Dim nomeDisciplina As String = CStr(drSum("NomeDisciplina"))
                ' The has-shift check is done once per offer shift id; only subjects flagged true
                ' get a shift suffix on their name.
                If Not dictDisciplinas.ContainsKey(CInt(drSum("FK_OfertaTurno"))) Then
                    dictDisciplinas.Add(CInt(drSum("FK_OfertaTurno")), oCursoService.VerificaDisciplinaTemTurno(CInt(drSum("FK_OfertaTurno"))))
                End If
                If dictDisciplinas(CInt(drSum("FK_OfertaTurno"))) Then
                    ' Offer shift 0 gets " (T0)" without loading an OfertaTurno; any other id uses
                    ' its Numero, e.g. shift number 2 turns "Physics" into "Physics (T2)".
                    If CInt(drSum("FK_OfertaTurno")) = 0 Then
                        nomeDisciplina = nomeDisciplina & " (T0)"
                    Else
                        If Not ofertasComTurno.ContainsKey(CInt(drSum("FK_OfertaTurno"))) Then
                            Dim ot As New OfertaTurno(CInt(drSum("FK_OfertaTurno")))
                            ofertasComTurno.Add(CInt(drSum("FK_OfertaTurno")), ot.Numero)
                        End If
                        nomeDisciplina = nomeDisciplina & " (T" & ofertasComTurno(CInt(drSum("FK_OfertaTurno"))) & ")"
                    End If
                End If

                ' A missing or empty teacher value falls back to 0 through Try, which matches no
                ' loaded teacher, so that row is skipped.
                Dim pID As Integer = drSum.Try(ProfessorSumario.Columns.Fk_Professor, 0)
                Dim oProf As DALIDENT.Professor = listaProfessores.Find(Function(f) f.Pk_Professor = pID)
                ' Summaries whose teacher was not loaded are dropped from the output, after their
                ' absences and subject name were already worked out.
                If oProf Is Nothing Then
                    Continue For
                End If
                ' Values are added positionally, so their order must match the column order set up
                ' at the start.
                oDataTable.Rows.Add(drSum("DataSumario"), nomeDisciplina, oProf.Nome, drSum("NumeroSumario"), drSum("Tempo"), "", drSum("DescricaoSumario"), textoFaltas, CStr(drSum("Ano")) & " " & CStr(drSum("Turma")))
            Next
            ' Marks all added rows as unchanged before the table is returned to the caller.
            oDataTable.AcceptChanges()
            Return oDataTable
        End Function

    End Class
End Namespace
