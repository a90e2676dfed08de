' Builds two print tables for year-coordinator and director reports: lesson summaries for a class,
' and a student's or class's behaviour records. Each method reads raw rows from the database
' first, then loads every professor named in those rows in a single query. It then walks the rows
' in their query order and adds one output row per record whose professor was found. The summaries
' report also rewrites year labels, collects the process numbers of absent students from
' FaltasService, and appends a turno suffix to the discipline name when CursoService reports that
' the turno applies.
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Services.UtilService
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports SubSonic
Imports InovarMais.Core.Extensions.Conversion

Namespace Services
Partial Public Class ImpressoesServicesNew

#Region "Impressões Coordenador de Ano"

    ''' <summary>
    ''' Returns one row per summary of the class within the inclusive date range, with the columns
    ''' defined below.
    ''' </summary>
    Public Function ImprimirSumariosDisciplina(ByVal IDTurma As Integer, ByVal DataInicio As Date, ByVal DataFim As Date, ByVal IDDisciplina As Integer, ByVal OrdemNaturalModulos As Boolean) As DataTable

        Dim UTIL As New UtilService
        Dim faltasSrv As New FaltasService
        Dim cursoSrv As New CursoService

        ' Rows.Add further down fills these columns by position, so their order must stay in step
        ' with that call.
        Dim dt As New DataTable
        dt.Columns.Add("Docente", GetType(String))
        dt.Columns.Add("Disciplina", GetType(String))
        dt.Columns.Add("Turma", GetType(String))
        dt.Columns.Add("Data", GetType(Date))
        dt.Columns.Add("NumSumario", GetType(Integer))
        dt.Columns.Add("NumTempo", GetType(Integer))
        dt.Columns.Add("NumModulo", GetType(String))
        dt.Columns.Add("TextoSumario", GetType(String))
        dt.Columns.Add("FaltasAlunos", GetType(String))
        dt.AcceptChanges()

        Dim sqlQuery As String

        Dim ds As New DataSet

        ' Inner joins leave out any summary that lacks a matching class, discipline, school year
        ' or time slot. The WHERE and ORDER BY text is appended to the generated statement
        ' afterwards.
        sqlQuery = DB _
        .Select( _
            ProfessorSumario.Columns.Pk_ProfessorSumario, _
            ProfessorSumario.Columns.DataSumario, _
            AnoLectivoTempoLectivo.Columns.Pk_AnoLectivoTempoLectivo, _
            AnoLectivoTempoLectivo.Columns.Tempo, _
            AnoLectivoTempoLectivo.Columns.HoraInicio, _
            AnoLectivoTempoLectivo.Columns.HoraTermo, _
            ProfessorSumario.Columns.NumeroSumario, _
            ProfessorSumario.Columns.DescricaoSumario, _
            ProfessorSumario.Columns.DataGravacao, _
            ProfessorSumario.Columns.Fk_DistribuicaoModulo, _
            ProfessorSumario.Columns.Fk_Professor, _
            Tables.Disciplina & "." & Disciplina.Columns.NomeExtenso & " AS NomeDisciplina", _
            Tables.ProfessorSumario & "." & ProfessorSumario.Columns.Fk_Disciplina & " AS IDDisciplina", _
            Tables.NomeAnoEscolar & "." & NomeAnoEscolar.Columns.Designacao & " AS Ano", _
            Tables.Turma & "." & Turma.Columns.Designacao & " AS Turma", _
            ProfessorSumario.Columns.Fk_OfertaTurno _
        ) _
        .From(ProfessorSumario.Schema) _
        .InnerJoin(Turma.Pk_TurmaColumn, ProfessorSumario.Fk_TurmaColumn) _
        .InnerJoin(Disciplina.Pk_DisciplinaColumn, ProfessorSumario.Fk_DisciplinaColumn) _
        .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
        .InnerJoin(AnoLectivoTempoLectivo.Pk_AnoLectivoTempoLectivoColumn, ProfessorSumario.Fk_TempoLectivoColumn) _
        .BuildSqlStatement()

        ' An IDDisciplina of 0 means every discipline of the class.
        If IDDisciplina <> 0 Then
            ' Both dates are formatted dd-MM-yyyy, which matches CONVERT style 105. For example, 5
            ' March 2024 becomes '05-03-2024'. BETWEEN includes both ends.
            sqlQuery &= "WHERE (" & ProfessorSumario.Columns.Fk_Disciplina & " = " & IDDisciplina & ") AND (" & _
                ProfessorSumario.Columns.DataSumario & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND " & _
                "CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) AND (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "
        Else
            sqlQuery &= "WHERE (" & ProfessorSumario.Columns.DataSumario & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND " & _
                "CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) AND (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "
        End If

        ' Newest date first, then the highest time slot first. The output keeps this order because
        ' the loop below walks ds.Tables(0).Rows, not the sorted view.
        sqlQuery &= "ORDER BY " & ProfessorSumario.Columns.DataSumario & " DESC, " & AnoLectivoTempoLectivo.Columns.Tempo & " DESC"

        ds = UTIL.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sqlQuery)

        'VAMOS BUSCAR OS DOCENTES QUE TIVERAM SUMÁRIOS NO PERÍODO A IMPRIMIR
        Dim listProfessoresComSumarios As List(Of Integer) = DataTables.Distinct(ds.Tables(0), ProfessorSumario.Columns.Fk_Professor)

        ' Loads all needed professors in one query. The Find call in the main loop looks them up
        ' from this list.
        Dim listProfessores As List(Of DALIDENT.Professor) = New DALIDENT.ProfessorCollection() _
             .Where(DALIDENT.Professor.Columns.Pk_Professor, Comparison.In, listProfessoresComSumarios) _
             .Load().GetList

        ' Sorting the view groups equal professor ids, so comparing each row with the previous id
        ' collects each professor once. Because val starts at 0, an id of 0 is never collected.
        ' Sorting DefaultView does not reorder the table's Rows.
        Dim dvData As DataView = ds.Tables(0).DefaultView
        dvData.Sort = "FK_Professor"
        Dim aux As New List(Of Integer)
        Dim val As Integer = 0
        For Each row As DataRowView In dvData
            If val <> CInt(row.Item("FK_Professor")) Then
                aux.Add(CInt(row.Item("FK_Professor")))
            End If
            val = CInt(row.Item("FK_Professor"))
        Next

        ' Relabels the year of every row for each collected professor. For example, "11" becomes
        ' "2(11)". Any other value is left as it is.
        For i As Integer = 0 To aux.Count - 1
            Dim count As Integer = ds.Tables(0).Select("FK_Professor = " & aux.Item(i) & "").Length

            For Each rowx As DataRow In ds.Tables(0).Select("FK_Professor = " & aux.Item(i) & "")
                Select Case CStr(rowx.Item("Ano"))
                    Case "10"
                        rowx.Item("Ano") = "1(10)"
                    Case "11"
                        rowx.Item("Ano") = "2(11)"
                    Case "12"
                        rowx.Item("Ano") = "3(12)"
                End Select
                count -= 1
                ' Commits the relabel so the row no longer counts as modified.
                rowx.AcceptChanges()
            Next

        Next


        For Each SumarioRow As DataRow In ds.Tables(0).Rows

            ' The absence lookup takes a list of turnos. Here it gets only this summary's turno.
            Dim listIDOfertaTurnoESCOLHIDO As New List(Of Integer)
            listIDOfertaTurnoESCOLHIDO.Add(CInt(SumarioRow.Item("FK_OfertaTurno")))

            Dim listAlunos As New List(Of Integer)
            ' Returns the ids of students absent on the summary's date and time slot for that
            ' turno.
            listAlunos = faltasSrv.DaListaPKAlunosFaltaramDiaTempoLectivoDisciplina(CDateMinha(CStr(SumarioRow.Item("DataSumario"))), CInt(SumarioRow.Item("Pk_AnoLectivoTempoLectivo")), listIDOfertaTurnoESCOLHIDO)

            Dim alunosFaltaram As String = ""

            ' Joins process numbers with ", ", for example "123, 456". The result stays empty when
            ' nobody was absent.
            For j As Integer = 0 To listAlunos.Count - 1
                Dim NA As New DALIDENT.IdentAluno(listAlunos.Item(j))
                If Trim(alunosFaltaram) = "" Then
                    alunosFaltaram = NA.NumeroProcesso
                Else
                    alunosFaltaram &= ", " & NA.NumeroProcesso
                End If
            Next

            Dim NomeDisciplinaComTurno As String = SumarioRow.Item("NomeDisciplina")

            ' The suffix is added only when the service reports a turno. A turno id of 0 gives "
            ' (T0)" without loading OfertaTurno. Otherwise a turno whose Numero is 2 gives, for
            ' example, "Matemática (T2)".
            If cursoSrv.VerificaDisciplinaTemTurno(CInt(SumarioRow.Item("FK_OfertaTurno"))) Then
                If CInt(SumarioRow.Item("FK_OfertaTurno")) = 0 Then
                    NomeDisciplinaComTurno &= " (T0)"
                Else
                    Dim oTurno As New OfertaTurno(CInt(SumarioRow.Item("FK_OfertaTurno")))
                    NomeDisciplinaComTurno &= " (T" & oTurno.Numero & ")"
                End If
            End If

            ' A summary whose professor was not loaded above is left out of the output.
            Dim IDP As Integer = SumarioRow.Try(ProfessorSumario.Columns.Fk_Professor)
            Dim P As DALIDENT.Professor = listProfessores.Find(Function(a) a.Pk_Professor = IDP)
            If P Is Nothing Then Continue For

            ' The Turma column joins the relabelled year and the class, for example "1(10) A".
            ' NumModulo is always an empty string.
            dt.Rows.Add( _
            P.Nome, _
            NomeDisciplinaComTurno, _
            CStr(SumarioRow.Item("Ano")) & " " & CStr(SumarioRow.Item("Turma")), _
            SumarioRow.Item("DataSumario"), _
            SumarioRow.Item("NumeroSumario"), _
            SumarioRow.Item("Tempo"), _
            "", _
            SumarioRow.Item("DescricaoSumario"), _
            alunosFaltaram _
            )
        Next

        dt.AcceptChanges()

        Return dt
    End Function

#End Region


#Region "Impressoes Diretor"

    'Imprime uma tabela de Comportamento do Aluno: Data - Docente - Disciplina - Comportamento
    Public Function ImprimirComportamentoAluno(ByVal IDMatricula As Integer, ByVal IDTurma As Integer) As DataTable

        Dim dt As New DataTable
        dt.Columns.Add("Aluno", GetType(String))
        dt.Columns.Add("Data", GetType(Date))
        dt.Columns.Add("Docente", GetType(String))
        dt.Columns.Add("Disciplina", GetType(String))
        dt.Columns.Add("TextoComportamento", GetType(String))
        dt.Columns.Add("NumProcesso", GetType(Integer))
        dt.AcceptChanges()

        Dim ds As New DataSet

        ' A non-zero IDMatricula takes precedence, and IDTurma is then ignored.
        If IDMatricula <> 0 Then
            ' Inner joins drop behaviour records without a matching enrolment or discipline. The
            ' only difference between the two branches is the Where column.
            ds = DB.Select( _
                Matricula.Columns.Fk_Aluno, _
                MatriculaComportamentoAluno.Columns.Data, _
                Disciplina.Columns.NomeExtenso, _
                MatriculaComportamentoAluno.Columns.Comportamento, _
                MatriculaComportamentoAluno.Columns.Fk_Professor _
            ).From(Matricula.Schema) _
                .InnerJoin(MatriculaComportamentoAluno.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatriculaComportamentoAluno.Fk_DisciplinaColumn) _
                .Where(MatriculaComportamentoAluno.Columns.Fk_Matricula).IsEqualTo(IDMatricula) _
                .ExecuteDataSet
        Else
            ds = DB.Select( _
                Matricula.Columns.Fk_Aluno, _
                MatriculaComportamentoAluno.Columns.Data, _
                Disciplina.Columns.NomeExtenso, _
                MatriculaComportamentoAluno.Columns.Comportamento, _
                MatriculaComportamentoAluno.Columns.Fk_Professor _
            ).From(Matricula.Schema) _
                .InnerJoin(MatriculaComportamentoAluno.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatriculaComportamentoAluno.Fk_DisciplinaColumn) _
                .Where(MatriculaComportamentoAluno.Columns.Fk_Turma).IsEqualTo(IDTurma) _
                .ExecuteDataSet
        End If

        ' As in the summaries report, every professor named in the records is loaded in one query.
        Dim listProfessoresComComportamento As List(Of Integer) = DataTables.Distinct(ds.Tables(0), MatriculaComportamentoAluno.Columns.Fk_Professor)

        Dim listProfessores As List(Of DALIDENT.Professor) = New DALIDENT.ProfessorCollection() _
             .Where(DALIDENT.Professor.Columns.Pk_Professor, Comparison.In, listProfessoresComComportamento) _
             .Load().GetList

        Dim Util As New UtilService

        ' Produces one output row per behaviour record. IdentAluno is built for each row, so a
        ' student with several records is loaded several times.
        For Each row As DataRow In ds.Tables(0).Rows

            Dim IDALuno As Integer = row.Item("FK_Aluno")
            Dim NA As New DALIDENT.IdentAluno(IDALuno)

            Dim IDP As Integer = row.Try(MatriculaComportamentoAluno.Columns.Fk_Professor)
            Dim P As DALIDENT.Professor = listProfessores.Find(Function(a) a.Pk_Professor = IDP)
            ' Records whose professor was not loaded are skipped.
            If P Is Nothing Then Continue For

            ' This report uses the professor's NomeReduzido, while the summaries report uses Nome.
            ' Values are passed in the column order defined at the top.
            dt.Rows.Add( _
            NA.Nome, _
            row.Item("Data"), _
            P.NomeReduzido, _
            row.Item("NomeExtenso"), _
            row.Item("Comportamento"), _
            NA.NumeroProcesso _
            )
        Next

        dt.AcceptChanges()

        Return dt
    End Function

#End Region

End Class
End Namespace
