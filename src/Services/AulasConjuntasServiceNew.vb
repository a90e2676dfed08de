' Groups a professor's shift assignments (ProfessorTurno rows) under a shared Grupo number, and
' creates, lists and deletes lesson summaries that span every assignment in such a group.
' Summaries that belong together carry the same string in ProfessorSumario.SumarioAulasConjuntas.
' Most methods read that string from one summary and then query every row holding it, so that
' string is the only link between the linked summaries. GavaSumarioProfessorAulasConjuntas writes
' the linked set through ProfessorService, and the list, delete and absence methods fan out over
' the same set. Display labels map the year ids 14, 15 and 16 to fixed prefixes; other ids get no
' prefix.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.SubSonicHelper.ConnString
Imports SubSonic

Namespace Services
    ''' <summary>
    ''' Holds no state; each method builds the services and queries it needs, so calls can come in
    ''' any order.
    ''' </summary>
    Public Class AulasConjuntasServiceNew

        ''' <summary>
        ''' Builds one GrupoAulasConjunta per DTO from its PK_GrupoAulasConjuntas, copies the
        ''' offering-professor key and group number onto it, and writes the whole collection in a
        ''' single BatchSave.
        ''' </summary>
        Public Sub GravaGrupoAulasConjuntas(ByVal AulasConjuntas As List(Of DALDTOs.DTOGrupoAulasConjuntas))
            Dim collAP As New GrupoAulasConjuntaCollection
            For Each AC As DALDTOs.DTOGrupoAulasConjuntas In AulasConjuntas
                Dim sinc As New GrupoAulasConjunta(AC.PK_GrupoAulasConjuntas)
                sinc.Fk_OfertaTurnoProfessor = AC.FK_OfertaProfessor
                sinc.Grupo = AC.Grupo
                collAP.Add(sinc)
            Next
            collAP.BatchSave()
        End Sub

        Public Function DaAulasConjuntasIDProfessor(ByVal IDProfessor As Integer, ByVal AnoLectivo As Integer) As List(Of DALDTOs.DTOGrupoAulasConjuntas)
            Dim result As New List(Of DALDTOs.DTOGrupoAulasConjuntas)
            Dim PrServ As New ProfessorService
            Dim CurrServ As New CursoService
            ' The classes this professor teaches in the given year; their distinct IDTurma values
            ' restrict the main query through an IN filter.
            Dim DTProftTurmas As DataTable = PrServ.DaListaTurmasProfessor(IDProfessor, AnoLectivo).Tables(0)
            Dim IDTurmas As List(Of Integer) = InovarMais.Core.Extensions.Data.DataTables.Distinct(DTProftTurmas, "IDTurma")
            ' Every column is GroupBy, so the query returns distinct rows of the professor's
            ' active assignments (Activo <> 0) in those classes, sorted by discipline name and
            ' then shift number.
            Dim DsAp As DataSet = DB.Select(New SubSonic.Aggregate(Disciplina.Pk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), New SubSonic.Aggregate(Disciplina.SiglaColumn, "IDDisciplinaIDOfertaTurno", AggregateFunction.GroupBy), New SubSonic.Aggregate(OfertaTurno.NumeroColumn, "NumeroTurno", AggregateFunction.GroupBy), New SubSonic.Aggregate(Disciplina.NomeExtensoColumn, "Disciplina", AggregateFunction.GroupBy), New SubSonic.Aggregate(OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), New SubSonic.Aggregate(ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy), New SubSonic.Aggregate(ProfessorTurno.Pk_ProfessorTurnoColumn, "IDOfertaProfessor", AggregateFunction.GroupBy), New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, "Fk_Turma", AggregateFunction.GroupBy), New SubSonic.Aggregate(Disciplina.SiglaColumn, "Abreviatura", AggregateFunction.GroupBy), New SubSonic.Aggregate(Curso.NomeColumn.QualifiedName, "NomeCurso", AggregateFunction.GroupBy), New SubSonic.Aggregate(Turma.DesignacaoColumn.QualifiedName, "NomeTurma", AggregateFunction.GroupBy), New SubSonic.Aggregate(Turma.Fk_AnoColumn, "IDAno", AggregateFunction.GroupBy), New SubSonic.Aggregate(ProfessorTurno.ActivoColumn, AggregateFunction.GroupBy), New SubSonic.Aggregate(MatrizCurricular.Fk_ComponenteFormacaoColumn, "IDComponente", AggregateFunction.GroupBy)).From(ProfessorTurno.Schema).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).WHERE(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor).And(OfertaCurricular.Columns.Fk_Turma).In(IDTurmas).And(ProfessorTurno.Columns.Activo).IsNotEqualTo(0).OrderAsc(Disciplina.Columns.NomeExtenso).OrderAsc(OfertaTurno.Columns.Numero).ExecuteDataSet()
            ' Loads all training components once so that each row below is matched in memory
            ' rather than by a query per row.
            Dim CFs = New ComponenteFormacaoCollection().Load.GetList()

            For Each DR As DataRow In DsAp.Tables(0).Rows

                Dim vDisc As String

                vDisc = DR.Item("Disciplina")
                ' Adds the shift number only when the discipline has shifts, e.g. "Matemática"
                ' with shift 2 becomes "Matemática (T2)".
                If CurrServ.VerificaDisciplinaTemTurno(DR.Item("IDOfertaTurno")) Then vDisc = DR.Item("Disciplina") & " (T" & DR.Item("NumeroTurno") & ")"

                Dim IDComponente As Integer = CInt(DR.Item("IDComponente"))
                ' When the row's component is found, its designation is appended too, e.g.
                ' "Matemática (T2) (Geral)"; an unknown component id leaves the label unchanged.
                Dim cf = CFs.Find(Function(x) x.Pk_ComponenteFormacao = IDComponente)
                If cf IsNot Nothing Then
                    vDisc = vDisc & " (" & cf.Designacao & ")"
                End If

                ' Loads the group record whose Fk_OfertaTurnoProfessor equals this assignment's
                ' key; its Pk and Grupo go into the DTO.
                Dim AulasConjutas = New GrupoAulasConjunta(GrupoAulasConjunta.Columns.Fk_OfertaTurnoProfessor, CInt(DR.Item("IDOfertaProfessor")))

                Dim NomeCurso As String = ""
                ' Cuts the course name before its first "(": "Ciências (X)" has "(" at position
                ' 10, so Mid keeps 9 characters, "Ciências " with its trailing space.
                If InStr(DR.Item("NomeCurso"), "(", CompareMethod.Text) <> 0 Then
                    NomeCurso = Mid(DR.Item("NomeCurso"), 1, InStr(DR.Item("NomeCurso"), "(", CompareMethod.Text) - 1)
                Else
                    NomeCurso = DR.Item("NomeCurso")
                End If

                Dim NomeTurno As String = ""
                ' Only year ids 14, 15 and 16 get a label; any other id leaves NomeTurno empty.
                Select Case CInt(DR.Item("IDAno"))
                    Case 14
                        NomeTurno = "1(10) " & DR.Item("NomeTurma") & " (" & NomeCurso & ")"
                    Case 15
                        NomeTurno = "2(11) " & DR.Item("NomeTurma") & " (" & NomeCurso & ")"
                    Case 16
                        NomeTurno = "3(12) " & DR.Item("NomeTurma") & " (" & NomeCurso & ")"
                End Select

                ' The arguments run: group key, assignment key, group number, class, class label,
                ' discipline, discipline label, year id.
                result.Add(New DALDTOs.DTOGrupoAulasConjuntas(AulasConjutas.Pk_GrupoAulasConjuntas, DR.Item("IDOfertaProfessor"), AulasConjutas.Grupo, DR.Item("Fk_Turma"), NomeTurno, DR.Item("IDDisciplina"), vDisc, DR.Item("IDAno")))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Deletes every group record whose key is in the list, in one statement.
        ''' </summary>
        Public Sub ApagaAulasConjuntas(ByVal PKsGrupoAulasConjuntas As List(Of Integer))
            DB.Delete().From(GrupoAulasConjunta.Schema).WHERE(GrupoAulasConjunta.Columns.Pk_GrupoAulasConjuntas).In(PKsGrupoAulasConjuntas).Execute()
        End Sub

        ''' <summary>
        ''' Returns one DTO per distinct Grupo the professor has in the given school year, labelled
        ''' with all classes in that group.
        ''' </summary>
        Public Function VerificaProfessorTemAulasConjuntas(ByVal IDProfessor As Integer, ByVal AnoLectivo As Integer) As List(Of DALDTOs.DTOGrupoAulasConjuntas)
            Dim result As New List(Of DALDTOs.DTOGrupoAulasConjuntas)

            ' The inner join on GrupoAulasConjunta keeps only assignments that belong to some
            ' group.
            Dim DsAp As DataSet = DB.Select(New SubSonic.Aggregate(OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), New SubSonic.Aggregate(GrupoAulasConjunta.Pk_GrupoAulasConjuntasColumn, "IDAulasConjuntas", AggregateFunction.GroupBy), New SubSonic.Aggregate(GrupoAulasConjunta.GrupoColumn, "Grupo", AggregateFunction.GroupBy), New SubSonic.Aggregate(ProfessorTurno.Pk_ProfessorTurnoColumn, "IDOfertaProfessor", AggregateFunction.GroupBy), New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, "Fk_Turma", AggregateFunction.GroupBy), New SubSonic.Aggregate(Turma.DesignacaoColumn.QualifiedName, "NomeTurma", AggregateFunction.GroupBy), New SubSonic.Aggregate(Turma.Fk_AnoColumn, "IDAno", AggregateFunction.GroupBy)).From(ProfessorTurno.Schema).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(GrupoAulasConjunta.Fk_OfertaTurnoProfessorColumn, ProfessorTurno.Pk_ProfessorTurnoColumn).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).WHERE(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor).And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).OrderAsc(Turma.Columns.Fk_Ano).ExecuteDataSet()
            Dim todosjaUsados As New List(Of Integer)

            For Each DR As DataRow In DsAp.Tables(0).Rows
                If Not todosjaUsados.Contains(DR.Item("Grupo")) Then
                    'ord by idano 10,11,12
                    Dim novaSTR As String = ""
                    Dim rowGrupo As DataRow()
                    ' Takes the group's rows from the table already loaded instead of querying
                    ' again.
                    rowGrupo = DsAp.Tables(0).Select("Grupo = " & CInt(DR.Item("Grupo")) & "")
                    For I As Integer = 0 To rowGrupo.Length - 1
                        Dim row = rowGrupo(I)
                        Dim vDisc As String = ""
                        Select Case CInt(row.Item("IDAno"))
                            Case 14
                                vDisc = "1(10) " & row.Item("NomeTurma")
                            Case 15
                                vDisc = "2(11) " & row.Item("NomeTurma")
                            Case 16
                                vDisc = "3(12) " & row.Item("NomeTurma")
                        End Select
                        ' Labels are joined with " + ", e.g. "1(10) A + 2(11) B"; the first
                        ' non-blank label starts the string without a separator.
                        If Trim(novaSTR) = "" Then
                            novaSTR = vDisc
                        Else
                            novaSTR = novaSTR & " + " & vDisc
                        End If
                    Next
                    ' Only Grupo and the label are filled in. The fourth slot, which is the class
                    ' in the call above, holds the negated group-record key: key 37 becomes -37.
                    result.Add(New DALDTOs.DTOGrupoAulasConjuntas(0, 0, DR.Item("Grupo"), -CInt(DR.Item("IDAulasConjuntas")), novaSTR, 0, "", 0))
                    todosjaUsados.Add(DR.Item("Grupo"))
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Writes one summary per offering in the group and returns the value from the last
        ''' ProfessorService save. It returns 0 when the existing summary has no link or when no
        ''' rows are found.
        ''' </summary>
        Public Function GavaSumarioProfessorAulasConjuntas(ByVal IDSumario As Integer, ByVal AnoLectivo As Integer, ByVal DataMinima As Date, ByVal DataMaxima As Date, ByVal IDGrupoAulasConjuntas As Integer, ByVal FK_Professor As Integer, ByVal DataSumario As Date, ByVal FK_TempoLectivo As Integer, ByVal FK_Disciplina As Integer, ByVal FK_DistribuicaoModulo As Integer, ByVal NumeroSumario As Integer, ByVal DescricaoSumario As String, ByVal HoraInicio As String, ByVal HoraFim As String, ByVal IDUtilizador As Integer, ByVal TipoUtilizador As String, ByVal EnderecoIP As String) As Integer
            Dim PrServ As New ProfessorService
            Dim IDSumariosAulasFormacao As String = ""

            Dim GrupoActivid As New GrupoAulasConjunta(IDGrupoAulasConjuntas)
            Dim ress As Integer = 0
            ' A new summary (IDSumario = 0) gets a fresh GUID as its link; an existing one reuses
            ' the link stored on it.
            If IDSumario = 0 Then
                IDSumariosAulasFormacao = Guid.NewGuid.ToString
            Else
                Dim Pr As New ProfessorSumario(IDSumario)
                IDSumariosAulasFormacao = Pr.SumarioAulasConjuntas
            End If

            ' Only the edit path can reach this point with a blank link, since a new GUID string
            ' is never blank. In that case nothing is written.
            If Trim(IDSumariosAulasFormacao) = "" Then
                Return 0
            End If

            Dim DsTurmas As New DataSet
            If IDSumario = 0 Then
                ' Create path: every offering of this professor in the school year whose group
                ' record has the same Grupo as the given group record.
                DsTurmas = DB.Select(New SubSonic.Aggregate(OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), New SubSonic.Aggregate(GrupoAulasConjunta.Pk_GrupoAulasConjuntasColumn, "IDAulasConjuntas", AggregateFunction.GroupBy), New SubSonic.Aggregate(OfertaCurricular.Pk_OfertaCurricularColumn, "IDOfertaCurricular", AggregateFunction.GroupBy), New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, "Fk_Turma", AggregateFunction.GroupBy)).From(ProfessorTurno.Schema).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(GrupoAulasConjunta.Fk_OfertaTurnoProfessorColumn, ProfessorTurno.Pk_ProfessorTurnoColumn).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).WHERE(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(FK_Professor).And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).And(GrupoAulasConjunta.Columns.Grupo).IsEqualTo(GrupoActivid.Grupo).ExecuteDataSet()
            Else
                ' Edit path: every summary already sharing the link, so each one is rewritten
                ' under its own key.
                DsTurmas = DB.Select().From(ProfessorSumario.Schema).WHERE(ProfessorSumario.Columns.SumarioAulasConjuntas).IsEqualTo(IDSumariosAulasFormacao).ExecuteDataSet()
            End If


            For Each DR As DataRow In DsTurmas.Tables(0).Rows
                Dim IDSumA As Integer = 0
                Dim Curr As Integer = 0
                Dim idOferTurno As Integer = 0
                ' The two result sets name the offering column differently. IDSumA stays 0 on the
                ' create path and carries each row's own key on the edit path.
                If IDSumario = 0 Then
                    Curr = DR.Item("FK_Turma")
                    idOferTurno = DR.Item("IDOfertaTurno")
                Else
                    IDSumA = DR.Item("PK_ProfessorSumario")
                    Curr = DR.Item("FK_Turma")
                    idOferTurno = DR.Item("FK_OfertaTurno")
                End If
                ' ress is overwritten on each pass, so only the last offering's result reaches the
                ' caller.
                ress = PrServ.GavaSumarioProfessor(IDSumA, FK_Professor, DataSumario, FK_TempoLectivo, Curr, idOferTurno, FK_Disciplina, NumeroSumario, DescricaoSumario, HoraInicio, HoraFim, IDSumariosAulasFormacao, IDUtilizador, TipoUtilizador, EnderecoIP)
                Dim lstTurmas As New List(Of Integer)
                lstTurmas.Add(idOferTurno)
                ' Renumbers summaries for this one offering between DataMinima and DataMaxima
                ' right after each save.
                PrServ.GravaNumeracaoSumarios(DataMinima, DataMaxima, FK_Professor, lstTurmas, FK_Disciplina, Curr)
            Next

            Return ress
        End Function


        ''' <summary>
        ''' Returns the offerings linked by the given string. A blank string or no matching rows
        ''' yields the single element -1, so the list is never empty.
        ''' </summary>
        Public Function DaListaIDOfertaTurnoSumarioAulasConjuntas(ByVal GuidAC As String) As List(Of Integer)
            Dim result As New List(Of Integer)
            If Trim(GuidAC) = "" Then
                result.Add(-1)
                Return result
            Else
                Dim DsTurmas = DB.Select(New SubSonic.Aggregate(ProfessorSumario.Fk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy)).From(ProfessorSumario.Schema).WHERE(ProfessorSumario.Columns.SumarioAulasConjuntas).IsEqualTo(GuidAC).ExecuteDataSet()
                For Each DR As DataRow In DsTurmas.Tables(0).Rows
                    ' Rows with a null offering are skipped.
                    If Not DR.Item("IDOfertaTurno") Is DBNull.Value Then result.Add(DR.Item("IDOfertaTurno"))
                Next
                If result.Count = 0 Then result.Add(-1)
                Return result
            End If
        End Function

        ''' <summary>
        ''' Returns the keys of every summary sharing the given summary's link, the given one
        ''' included. If the summary has no link, the list is empty.
        ''' </summary>
        Public Function DaListaIDsSumarioAulasConjuntas(ByVal IDSumario As Integer) As List(Of Integer)
            Dim result As New List(Of Integer)
            Dim Pr As New ProfessorSumario(IDSumario)
            If Trim(Pr.SumarioAulasConjuntas) = "" Then
                Return result
            Else
                Dim DsTurmas As DataSet = DB.Select(New SubSonic.Aggregate(ProfessorSumario.Pk_ProfessorSumarioColumn, "IDSumario", AggregateFunction.GroupBy)).From(ProfessorSumario.Schema).WHERE(ProfessorSumario.Columns.SumarioAulasConjuntas).IsEqualTo(Pr.SumarioAulasConjuntas).ExecuteDataSet()
                For Each DR As DataRow In DsTurmas.Tables(0).Rows
                    If Not DR.Item("IDSumario") Is DBNull.Value Then result.Add(DR.Item("IDSumario"))
                Next
                Return result
            End If
        End Function

        ''' <summary>
        ''' Deletes every summary sharing the given summary's link, the given one included, through
        ''' ApagaSumarioWeb. If the summary has no link, nothing is deleted.
        ''' </summary>
        Public Sub ApagaSumarioAulasConjuntasWeb(ByVal IDSumario As Integer, ByVal DataInicio As Date, ByVal DataFim As Date, ByVal IDUtilizador As Integer, ByVal TipoUtilizador As String, ByVal EnderecoIP As String)
            Dim PR As New ProfessorSumario(IDSumario)
            Dim senProfServ As New ProfessorService
            If Trim(PR.SumarioAulasConjuntas) = "" Then
                Exit Sub
            Else
                Dim DsTurmas As DataSet = DB.Select().From(ProfessorSumario.Schema).WHERE(ProfessorSumario.Columns.SumarioAulasConjuntas).IsEqualTo(PR.SumarioAulasConjuntas).ExecuteDataSet()

                For Each DR As DataRow In DsTurmas.Tables(0).Rows
                    senProfServ.ApagaSumarioWeb(DR.Item("PK_ProfessorSumario"), DataInicio, DataFim, IDUtilizador, TipoUtilizador, EnderecoIP)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Lists earlier linked summaries for the group's offerings, discipline and date range,
        ''' with one entry per link string.
        ''' </summary>
        Public Function DaListaSumariosWebAulasConjuntas(ByVal DataInicio As Date, ByVal DataFim As Date, ByVal IDDisciplina As Integer, ByVal IDGrupoAulasConjuntas As Integer, ByVal IDProfessor As Integer, ByVal OrdemNaturalModulos As Boolean) As List(Of DALDTOs.DTOsumariosAnteriores)
            Dim Res As New List(Of DALDTOs.DTOsumariosAnteriores)
            Dim GuidJaUsados As New List(Of String)
            Dim GrupoActivid As New GrupoAulasConjunta(IDGrupoAulasConjuntas)
            ' Collects the offerings of all assignments whose group record has the same Grupo
            ' number. An IDProfessor of 0 applies no professor filter.
            Dim qOfertas As SqlQuery = DB.Select(ProfessorTurno.Columns.Fk_OfertaTurno).From(GrupoAulasConjunta.Schema).InnerJoin(ProfessorTurno.Pk_ProfessorTurnoColumn, GrupoAulasConjunta.Fk_OfertaTurnoProfessorColumn).WHERE(GrupoAulasConjunta.Columns.Grupo).IsEqualTo(GrupoActivid.Grupo)
            If IDProfessor <> 0 Then qOfertas = qOfertas.And(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor)
            Dim DTOFertas = qOfertas.ExecuteDataSet.Tables(0)

            ' The distinct offering ids become the text of the IN clause appended below.
            Dim listadeFertasWHERE As String = UtilService.BuildIN(InovarMais.Core.Extensions.Data.DataTables.Distinct(DTOFertas, ProfessorTurno.Columns.Fk_OfertaTurno), "")
            ' Only the SELECT and join come from the builder; the WHERE and ORDER BY are appended
            ' as text to the generated statement.
            Dim Sql As String = DB.Select(ProfessorSumario.Columns.Pk_ProfessorSumario, ProfessorSumario.Columns.DataSumario, AnoLectivoTempoLectivo.Columns.Tempo, AnoLectivoTempoLectivo.Columns.HoraInicio, AnoLectivoTempoLectivo.Columns.HoraTermo, ProfessorSumario.Columns.NumeroSumario, ProfessorSumario.Columns.DescricaoSumario, ProfessorSumario.Columns.DataGravacao, ProfessorSumario.Columns.Fk_DistribuicaoModulo, ProfessorSumario.Columns.Fk_Professor, Tables.ProfessorSumario & "." & ProfessorSumario.Columns.HoraInicio & " AS InicioSumario ", Tables.ProfessorSumario & "." & ProfessorSumario.Columns.HoraFim & " AS FimSumario ", Tables.ProfessorSumario & "." & ProfessorSumario.Columns.SumarioAulasConjuntas & " AS SumarioAulasConjuntas ").From(ProfessorSumario.Schema).InnerJoin(AnoLectivoTempoLectivo.Pk_AnoLectivoTempoLectivoColumn, ProfessorSumario.Fk_TempoLectivoColumn).BuildSqlStatement
            ' Dates are written as dd-MM-yyyy and read with CONVERT style 105, which matches that
            ' day-month-year order. The "<> ''" test keeps only linked summaries.
            Sql = Sql & "WHERE (" & ProfessorSumario.Columns.Fk_Disciplina & " = " & IDDisciplina & ") AND (" & ProfessorSumario.Columns.DataSumario & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) AND (" & ProfessorSumario.Columns.Fk_OfertaTurno & " IN " & listadeFertasWHERE & ") AND (" & ProfessorSumario.Columns.SumarioAulasConjuntas & " <> '') "
            If IDProfessor <> 0 Then
                Sql = Sql & "AND (" & ProfessorSumario.Columns.Fk_Professor & " = " & IDProfessor & ") "
            End If
            ' Newest date and then latest period come first, so the row kept for each link below
            ' is its most recent one.
            Sql = Sql & "ORDER BY " & ProfessorSumario.Columns.DataSumario & " DESC, " & AnoLectivoTempoLectivo.Columns.Tempo & " DESC"
            DTOFertas = New UtilService().GetDataSet(SubsonicProviderHelpers.Recorrente, Sql).Tables(0)
            InovarMais.Core.Extensions.Data.DataTables.UnNullify(DTOFertas)
            For Each DR As DataRow In DTOFertas.Rows
                Dim guidActual As String = DR.Item("SumarioAulasConjuntas")
                ' A link already seen is skipped, leaving one entry per set of linked summaries.
                If GuidJaUsados.Contains(guidActual) Then
                Else
                    GuidJaUsados.Add(guidActual)
                    Dim hi As String = DR.Item("InicioSumario")
                    Dim hf As String = DR.Item("FimSumario")
                    ' Label example: the date, then "08:00 - 09:30", then "Sumário Nº : 12", a
                    ' blank line, and the recording date, each on its own line.
                    Dim designahi As String = DR.Item("DataSumario") & vbNewLine & hi & " - " & hf
                    designahi = designahi & vbNewLine & "Sumário Nº : " & DR.Item("NumeroSumario")
                    designahi = designahi & vbNewLine & vbNewLine & DR.Item("DataGravacao")

                    Dim dtoo As New DALDTOs.DTOsumariosAnteriores(DR.Item("Pk_ProfessorSumario"), DR.Item("FK_Professor"), designahi, DR.Item("DescricaoSumario"), guidActual)
                    Res.Add(dtoo)
                End If
            Next
            Return Res
        End Function


        ''' <summary>
        ''' Filters by one group record's key, not by the Grupo number. It returns the class of the
        ''' first row the database yields, or 0 when there is none.
        ''' </summary>
        Public Function DaIDPrimeiraTurmaAulasConjuntas(ByVal IDGrupoAulasConjuntas As Integer) As Integer
            Dim ds As DataSet = DB.Select(New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, "IDTurma", AggregateFunction.GroupBy)).From(OfertaCurricular.Schema).InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).InnerJoin(GrupoAulasConjunta.Fk_OfertaTurnoProfessorColumn, ProfessorTurno.Pk_ProfessorTurnoColumn).WHERE(GrupoAulasConjunta.Columns.Pk_GrupoAulasConjuntas).IsEqualTo(IDGrupoAulasConjuntas).ExecuteDataSet
            For Each DR As DataRow In ds.Tables(0).Rows
                Return DR.Item("IDTurma")
            Next
            Return 0
        End Function
        ''' <summary>
        ''' Same lookup as above, but returns the offering id of that group record's assignment, or
        ''' 0 when there is none.
        ''' </summary>
        Public Function DaIDPrimeiraOfertaTurnoAulasConjuntas(ByVal IDGrupoAulasConjuntas As Integer) As Integer
            Dim ds As DataSet = DB.Select(New SubSonic.Aggregate(ProfessorTurno.Fk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy)).From(ProfessorTurno.Schema).InnerJoin(GrupoAulasConjunta.Fk_OfertaTurnoProfessorColumn, ProfessorTurno.Pk_ProfessorTurnoColumn).WHERE(GrupoAulasConjunta.Columns.Pk_GrupoAulasConjuntas).IsEqualTo(IDGrupoAulasConjuntas).ExecuteDataSet
            For Each DR As DataRow In ds.Tables(0).Rows
                Return DR.Item("IDOfertaTurno")
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Gathers, for the given period, the absence lists of every summary sharing the link. An
        ''' unlinked summary returns an empty list, without even its own absences.
        ''' </summary>
        Public Function DaListaAlunosParaFaltasSumarioAulasConjuntas(ByVal IDSumario As Integer, ByVal periodo As Integer) As List(Of DALDTOs.DTOFaltasAlunoParaSumario)
            Dim resultsFA As New List(Of DALDTOs.DTOFaltasAlunoParaSumario)
            Dim Pr As New ProfessorSumario(IDSumario)
            If Trim(Pr.SumarioAulasConjuntas) = "" Then
                Return resultsFA
            Else
                Dim DsTurmas As DataSet = DB.Select(New SubSonic.Aggregate(ProfessorSumario.Pk_ProfessorSumarioColumn, "IDSumario", AggregateFunction.GroupBy)).From(ProfessorSumario.Schema).WHERE(ProfessorSumario.Columns.SumarioAulasConjuntas).IsEqualTo(Pr.SumarioAulasConjuntas).ExecuteDataSet()
                For Each DR As DataRow In DsTurmas.Tables(0).Rows
                    ' The column is aliased "IDSumario" and read as "IdSumario"; DataRow lookup by
                    ' name ignores case when the match is unambiguous.
                    resultsFA.AddRange(New ProfessorService().DaListaAlunosParaFaltasSumario(DR.Item("IdSumario"), periodo))
                Next
                Return resultsFA
            End If
        End Function

        ''' <summary>
        ''' Lists the distinct disciplines reached through one group record.
        ''' </summary>
        Public Function DaDisciplinaParaSumarioAulasConjuntas(ByVal FKGrupoAulasConjuntas As Integer) As List(Of DALDTOs.DTODisciplinasProfessorMenuSumariosWeb)
            Dim res As New List(Of DALDTOs.DTODisciplinasProfessorMenuSumariosWeb)
            Dim dsd As New DataSet
            dsd = DB.Select(New SubSonic.Aggregate(Disciplina.Pk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), New SubSonic.Aggregate(Disciplina.NomeExtensoColumn, "Disciplina", AggregateFunction.GroupBy), New SubSonic.Aggregate(Disciplina.SiglaColumn, "Abreviatura", AggregateFunction.GroupBy)).From(ProfessorTurno.Schema).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(GrupoAulasConjunta.Fk_OfertaTurnoProfessorColumn, ProfessorTurno.Pk_ProfessorTurnoColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).WHERE(GrupoAulasConjunta.Columns.Pk_GrupoAulasConjuntas).IsEqualTo(FKGrupoAulasConjuntas).ExecuteDataSet()
            For Each DR As DataRow In dsd.Tables(0).Rows
                ' The group key is passed as text in the fourth slot; the other numeric slots are
                ' 0.
                Dim dtor As New DALDTOs.DTODisciplinasProfessorMenuSumariosWeb(DR.Item("IDDisciplina"), DR.Item("Disciplina"), 0, CStr(FKGrupoAulasConjuntas), 0, 0)
                res.Add(dtor)
            Next
            Return res
        End Function

    End Class
End Namespace
