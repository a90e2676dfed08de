' Manages teacher-to-shift assignments for curricular offers and feeds the web summaries menu. One
' group of methods lists, checks, deletes and saves ProfessorTurno rows, each linking a teacher to
' an OfertaTurno with start, end and active values. DaListaDisciplinasProfessorMenuSumariosWeb
' builds the discipline entries for the menu, either from the teacher's own list or from
' DaListaDisciplinasTurmaMenuSumarios, and adds a combined entry with offer shift 0 for any
' discipline that has several rows. VerificaProfessorPodeFazerSumarioDisciplina accepts that 0 as
' meaning any shift. The two VerificaPodeGravarSumario overloads check for an existing summary
' with the same keys before one is stored.
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.MEFModels
Imports InovarMais.Core.SQL
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports SubSonic
Imports InovarMais.Core
Imports RecorrenteService.DALUtils
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL.DALIDENT
Imports InovarServices.Core.Extensions
Imports InovarRecorrenteDAL.DTO
Imports InovarMais.Core.Linq
Imports System.Web.Script.Serialization
Imports InovarMais.Core.Extensions
Namespace Services
Partial Public Class ProfessorService


    ''' <summary>
    ''' Runs one joined query over the offer's shifts and their teacher assignments, loads every
    ''' needed teacher name in one batch, then builds one DTO per assignment row. A teacher with
    ''' several shifts or periods therefore appears several times.
    ''' </summary>
    Public Function DaListaProfessoresNaDisciplina(idOferta As Integer) As List(Of DTOProfessorNaDisciplinaNew)
        Dim lDisciplinasProfessor As New List(Of DTOProfessorNaDisciplinaNew)
        'os professores
        Dim dtProfs As DataTable = DAL.DB.Select(DAL.OfertaTurno.Columns.Pk_OfertaTurno, DAL.OfertaTurno.Columns.Numero, DAL.ProfessorTurno.Columns.Pk_ProfessorTurno, DAL.ProfessorTurno.Columns.Inicio, DAL.ProfessorTurno.Columns.Fim _
                                                           , DAL.ProfessorTurno.Columns.Activo, DAL.ProfessorTurno.Columns.Fk_Professor).From(OfertaTurno.Schema) _
                                                           .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                                           .Where(OfertaTurno.Columns.Fk_OfertaCurricular).IsEqualTo(idOferta) _
                                                           .ExecuteDataSet.Tables(0)

        ' The distinct teacher ids feed a single IN query, so names are not fetched once per row.
        Dim idsProfsNaDic As List(Of Integer) = dtProfs.Distinct(ProfessorTurno.Columns.Fk_Professor)
        '-buscar os nomes?
        Dim listaNomesProfessores As List(Of DALIDENT.Professor) = New DALIDENT.ProfessorCollection().Where(DALIDENT.Professor.Columns.Pk_Professor, Comparison.In, idsProfsNaDic).Load.GetList

        For Each dr As DataRow In dtProfs.Rows
            'os turnos
            Dim idOfertaTurno As Integer = dr(DAL.OfertaTurno.Columns.Pk_OfertaTurno)
            Dim numeroTurno As Integer = dr(DAL.OfertaTurno.Columns.Numero)
            Dim IdProfessorTurno As Integer = dr(DAL.ProfessorTurno.Columns.Pk_ProfessorTurno)
            ' These implicit conversions have no DBNull handling, so every row must carry non-null
            ' start, end and active values.
            Dim dataInicio As Date = dr(DAL.ProfessorTurno.Columns.Inicio)
            Dim dataFim As Date = dr(DAL.ProfessorTurno.Columns.Fim)
            Dim prActivo As Boolean = dr(DAL.ProfessorTurno.Columns.Activo)
            Dim idProfessor As Integer = dr(DAL.ProfessorTurno.Columns.Fk_Professor)
            'buscar o nome
            Dim professorEncontrado As DALIDENT.Professor = listaNomesProfessores.Find(Function(x) x.Pk_Professor = idProfessor)
            ' If the teacher id has no Professor row, the DTO is still produced with an empty
            ' name.
            Dim nomeProf As String = ""
            If professorEncontrado IsNot Nothing Then
                nomeProf = professorEncontrado.Nome
            End If
            lDisciplinasProfessor.Add(New DTOProfessorNaDisciplinaNew(idOfertaTurno, idProfessor, nomeProf, numeroTurno, IdProfessorTurno, dataInicio, dataFim, prActivo))
        Next

        Return lDisciplinasProfessor

    End Function

    ''' <summary>
    ''' Walks from the assignment up to its Turma through OfertaTurno and OfertaCurricular. Deletion
    ''' is refused if the teacher has any summary in that class or is the class director. Otherwise
    ''' it is allowed.
    ''' </summary>
    Public Function VerificaSePodeApagarProfessor(ByVal idProfessorTurno As Integer) As Boolean
        Dim pt As New ProfessorTurno(idProfessorTurno)
        Dim oTurma As Turma = DB.Select().From(Turma.Schema) _
                                    .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                    .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                    .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                    .Where(ProfessorTurno.Columns.Pk_ProfessorTurno).IsEqualTo(idProfessorTurno) _
                                    .ExecuteSingle(Of Turma)

        ' The filter is teacher plus class only, so a summary in any other discipline or shift of
        ' the same class also blocks deletion.
        Dim listaSumarios As SumarioDTurmaDCursoCollection = DB.Select().From(SumarioDTurmaDCurso.Schema) _
                                            .Where(SumarioDTurmaDCurso.Columns.Fk_Professor).IsEqualTo(pt.Fk_Professor) _
                                            .And(SumarioDTurmaDCurso.Columns.Fk_Turma).IsEqualTo(oTurma.Pk_Turma) _
                                            .ExecuteAsCollection(Of SumarioDTurmaDCursoCollection)

        ' Any existing summary wins over the director check, and both lead to False.
        If listaSumarios.Count > 0 Then
            Return False
        Else
            'se esta na direção da turma
            If pt.Fk_Professor = oTurma.Fk_ProfessorDirectorTurma Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    Public Sub ApagaProfessorTurma(ByVal idProfTurno As Integer)
        ' Deletes by primary key and does no checks of its own. In this file,
        ' VerificaSePodeApagarProfessor is the method that holds the checks.
        ProfessorTurno.Delete(idProfTurno)
    End Sub

    ''' <summary>
    ''' Loads the assignment by the DTO's key. When that key matches no row, the record stays new
    ''' and Save inserts it. Otherwise the existing row is updated with the DTO's values.
    ''' </summary>
    Public Function GuardaProfessorNaTurma(ByVal prof As RecorrenteService.DALDTOs.DTOProfessorNaDisciplinaNew) As RecorrenteService.DALDTOs.DTOProfessorNaDisciplinaNew
        Dim profTurno As New ProfessorTurno(prof.PK_ProfessorTurno)
        With profTurno
            .Fk_OfertaTurno = prof.FK_OfertaTurno
            .Fk_Professor = prof.FK_Professor
            .Inicio = prof.DataInicio
            .Fim = prof.DataFim
            .Activo = prof.ProfActivo
            .Save()
        End With

        ' Copies the key back so the caller's DTO points at the stored row, which matters after an
        ' insert.
        prof.PK_ProfessorTurno = profTurno.Pk_ProfessorTurno

        Return prof
    End Function

    ''' <summary>
    ''' Picks the teacher's list or the whole-class list and adds an "all shifts" row for each
    ''' discipline that has several rows. It then converts every row to a DTO and sorts only in
    ''' whole-class mode. The combined row carries offer shift 0 and the key "IDDisciplina#0".
    ''' </summary>
    Public Function DaListaDisciplinasProfessorMenuSumariosWeb(ByVal IDTurma As Integer, ByVal IDProfessor As Integer, ByVal SoDisciplinasProfessor As Boolean) As List(Of DTODisciplinasProfessorMenuSumariosWeb)
        Dim dsDisciplinas As New DataSet
        Dim lDisciplinas As New List(Of DTODisciplinasProfessorMenuSumariosWeb)
        If SoDisciplinasProfessor Then
            dsDisciplinas = DaListaDisciplinasProfessorActivo(IDProfessor, IDTurma)
        Else
            dsDisciplinas = DaListaDisciplinasTurmaMenuSumarios(IDTurma)
        End If


        ' A table with a single row cannot repeat a discipline, so the combined-row pass is
        ' skipped.
        If dsDisciplinas.Tables(0).Rows.Count > 1 Then
            Dim IDDisciplina As Integer = 0
            Dim listaParaUniao As New List(Of String)
            ' IDDisciplina holds the previous row's discipline, so the count below runs once for
            ' each run of consecutive rows with the same discipline. The Select then counts that
            ' discipline across the whole table.
            For Each r As DataRow In dsDisciplinas.Tables(0).Rows
                'se a disciplina mudou
                If IDDisciplina <> CInt(r("IDDisciplina")) Then
                    'varrer o dataset para contar quantas vezes aparece a disciplina
                    If dsDisciplinas.Tables(0).Select("IDDisciplina = " & CInt(r("IDDisciplina")) & "").Length > 1 Then
                        ' The 100 written here never reaches the table, because the Ordem cell is
                        ' set to 0 in teacher mode.
                        If SoDisciplinasProfessor Then
                            'não usaar o (T)
                            listaParaUniao.Add(CInt(r("IDDisciplina")) & "#<Todos os Turnos (" & CStr(r("Abreviatura")) & ")>#100")
                        Else
                            ' Example: if the discipline's first row has Ordem 3, the combined
                            ' entry is stored with order 5.
                            listaParaUniao.Add(CInt(r("IDDisciplina")) & "#<Todos os Turnos (" & CStr(r("Abreviatura")) & ")>#" & CInt(r("Ordem")) + 2)
                        End If
                    End If
                End If
                IDDisciplina = CInt(r("IDDisciplina"))
            Next

            For i As Integer = 0 To listaParaUniao.Count - 1
                ' The entry has the form "id#label#order". An abbreviation containing "#" would
                ' shift the parts.
                Dim arDados As String() = Split(listaParaUniao(i), "#")
                ' Values are placed by position and must match the column order of the returned
                ' table. For the whole-class query that order is id, composite key, label, offer
                ' shift 0, shift number 0, order and class 0, with Abreviatura left empty.
                dsDisciplinas.Tables(0).Rows.Add(arDados(0), arDados(0) & "#" & "0", arDados(1), 0, 0, IIf(SoDisciplinasProfessor, 0, CInt(arDados(2))), 0)
                dsDisciplinas.AcceptChanges()

            Next

        End If

        ' Combined rows were appended last, so in teacher mode, where no sort follows, they come
        ' after the real rows.
        For Each r As DataRow In dsDisciplinas.Tables(0).Rows
            Dim ordem As Integer = 0
            If Not SoDisciplinasProfessor Then
                ordem = CInt(r("Ordem"))
            End If
            ' The composite key comes from the table. For whole-class rows it is
            ' "IDDisciplina#IDOfertaTurno", for example "12#7", and for combined rows it is
            ' "12#0".
            lDisciplinas.Add(New DTODisciplinasProfessorMenuSumariosWeb(r("IDDisciplina"), CStr(r("Disciplina")), r("IDOfertaTurno"), CStr(r("IDDisciplinaIDOfertaTurno")), IDTurma, ordem))
        Next

        If Not SoDisciplinasProfessor Then
            lDisciplinas.Sort(New ComparadorDTODisciplinasTurmaMenuSumario())
        End If

        Return lDisciplinas
    End Function

    ''' <summary>
    ''' Starts from ProfessorTurno with inner joins, so only shifts with at least one teacher
    ''' assignment appear. Grouping on every selected column collapses several assignments of one
    ''' shift into one row. Rows come ordered by the offer's Ordem, then labels, order and keys are
    ''' rewritten in place.
    ''' </summary>
    Private Function DaListaDisciplinasTurmaMenuSumarios(ByVal IDTurma As Integer) As DataSet
        Dim dsDisciplinas As DataSet
        Dim cUtilServ As New CursoService

        ' Sigla is selected twice to create the IDDisciplinaIDOfertaTurno and Abreviatura columns.
        ' The first is overwritten in the loop below.
        dsDisciplinas = DB.Select(New Aggregate(Disciplina.Pk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), New Aggregate(Disciplina.SiglaColumn, "IDDisciplinaIDOfertaTurno", AggregateFunction.GroupBy), New Aggregate(Disciplina.NomeExtensoColumn, "Disciplina", AggregateFunction.GroupBy), _
                                             New Aggregate(OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), New Aggregate(OfertaTurno.NumeroColumn, "NumeroTurno", AggregateFunction.GroupBy), _
                                             New Aggregate(OfertaCurricular.OrdemColumn, "Ordem", AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), New Aggregate(Disciplina.SiglaColumn, "Abreviatura", AggregateFunction.GroupBy)).From(ProfessorTurno.Schema) _
                                            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn) _
                                            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                            .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                                            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
                                             .OrderAsc(Tables.OfertaCurricular & "." & OfertaCurricular.Columns.Ordem) _
                                            .ExecuteDataSet
        ' Replaces the stored Ordem with a running counter that adds 2 for a row with shifts and 1
        ' otherwise. Example: rows A (no shift), B T1 and B T2 get 1, 3 and 5, and the combined B
        ' entry later gets 3 + 2 = 5.
        Dim tempOrdem As Integer = 0
        For Each r As DataRow In dsDisciplinas.Tables(0).Rows
            ' Calls the course service once per row to decide whether the "(Tn)" suffix applies.
            Dim TemTurno As Boolean = cUtilServ.VerificaDisciplinaTemTurno(r("IDOfertaTurno"))
            If TemTurno Then
                r("Disciplina") = CStr(r("Disciplina")) & " (T" & CStr(r("NumeroTurno")) & ")"
                tempOrdem = tempOrdem + 2
            Else
                r("Disciplina") = CStr(r("Disciplina"))
                tempOrdem = tempOrdem + 1
            End If
            r("Ordem") = tempOrdem
            r("IDDisciplinaIDOfertaTurno") = CStr(r("IDDisciplina")) & "#" & CStr(r("IDOfertaTurno"))
            ' Accepts each edit so the rewritten rows carry no pending changes.
            r.AcceptChanges()
        Next

        Return dsDisciplinas

    End Function

    ''' <summary>
    ''' Requires an active assignment of the teacher to the discipline in the class. Offer shift 0,
    ''' the combined menu entry, accepts any shift, and a non-zero value must match that shift. An
    ''' existing summary can then be edited only by the teacher who owns it, while IDSumario 0, a
    ''' new summary, passes.
    ''' </summary>
    Public Function VerificaProfessorPodeFazerSumarioDisciplina(ByVal IDProfessor As Integer, ByVal IDTurma As Integer, ByVal IDDisciplina As Integer, ByVal IDOfertaTurno As Integer, ByVal IDSumario As Integer) As Boolean
        Dim dsProfessor As New DataSet
        If IDOfertaTurno = 0 Then
            dsProfessor = DB.Select(New Aggregate(MatrizCurricular.Fk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), New Aggregate(OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), New Aggregate(OfertaTurno.NumeroColumn, "NumeroTurno", AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.ActivoColumn, AggregateFunction.GroupBy)).From(ProfessorTurno.Schema) _
                    .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn) _
                    .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                    .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                    .Where(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor) _
                    .And(ProfessorTurno.Columns.Activo).IsEqualTo(1) _
                    .And(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
                    .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina).ExecuteDataSet
        Else
            ' Same query as above, with one added filter for the specific offer shift.
            dsProfessor = DB.Select(New Aggregate(MatrizCurricular.Fk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), New Aggregate(OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), New Aggregate(OfertaTurno.NumeroColumn, "NumeroTurno", AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.ActivoColumn, AggregateFunction.GroupBy)).From(ProfessorTurno.Schema) _
                    .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn) _
                    .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                    .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                    .Where(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor) _
                    .And(ProfessorTurno.Columns.Activo).IsEqualTo(1) _
                    .And(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
                    .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina) _
                    .And(OfertaTurno.Columns.Pk_OfertaTurno).IsEqualTo(IDOfertaTurno).ExecuteDataSet
        End If
        ' Without an active assignment the result is False, even for the summary's own author.
        If dsProfessor.Tables(0).Rows.Count = 0 Then
            Return False
        End If
        ' Any non-zero IDSumario loads that summary and compares its teacher with IDProfessor.
        If IDSumario <> 0 Then
            Dim sumario As New ProfessorSumario(IDSumario)
            If sumario.Fk_Professor = IDProfessor Then
                Return True
            End If
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Returns True only when no summary exists with the same class, discipline, offer shift,
    ''' lesson time, module distribution and date. The date is sent as dd-MM-yyyy and converted with
    ''' SQL Server style 105, giving midnight of that day, so a stored DataSumario with a time part
    ''' does not match.
    ''' </summary>
    Public Function VerificaPodeGravarSumario(ByVal Dia As DateTime, ByVal IDTurma As Integer, ByVal IDDisciplina As Integer, ByVal IDOfertaTurno As Integer, ByVal IDTempoLectivo As Integer, ByVal IDDistribuicaoModulo As Integer) As Boolean
        Dim strSql As String = DB.Select(ProfessorSumario.Columns.Pk_ProfessorSumario).From(ProfessorSumario.Schema).BuildSqlStatement()
        ' The WHERE clause is appended as text to the generated SELECT. Only integers and the
        ' formatted date are concatenated here.
        strSql += "WHERE (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") AND (" & ProfessorSumario.Columns.Fk_Disciplina & " = " & IDDisciplina & ") AND (" & ProfessorSumario.Columns.Fk_OfertaTurno & " = " & IDOfertaTurno & ") AND (" & ProfessorSumario.Columns.Fk_TempoLectivo & " = " & IDTempoLectivo & ") AND (" & ProfessorSumario.Columns.Fk_DistribuicaoModulo & " = " & IDDistribuicaoModulo & ") AND (" & ProfessorSumario.Columns.DataSumario & " = CONVERT(DATETIME,'" & Dia.ToString("dd-MM-yyyy") & "',105)) "

        ' Runs the raw statement on the RECORRENTE connection through UtilService rather than the
        ' query builder.
        Dim ds As DataSet = New UtilService().GetDataSet(SQL.GetConnectionString(InovarMais.Core.Shared.BdItem.RECORRENTE), strSql)
        If ds.Tables(0).Rows.Count = 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same check as the overload above, with start and end times added as exact string matches. A
    ''' summary at the same time slot with different hours therefore does not block saving.
    ''' </summary>
    Public Function VerificaPodeGravarSumario(ByVal Dia As DateTime, ByVal IDTurma As Integer, ByVal IDDisciplina As Integer, ByVal IDOfertaTurno As Integer, ByVal IDTempoLectivo As Integer, ByVal IDDistribuicaoModulo As Integer, ByVal HoraInicio As String, ByVal HoraFim As String) As Boolean
        Dim strSql As String = DB.Select(ProfessorSumario.Columns.Pk_ProfessorSumario).From(ProfessorSumario.Schema).BuildSqlStatement()
        ' Single quotes in the hour strings are doubled so each value stays inside its SQL string
        ' literal.
        strSql += "WHERE (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") AND (" & ProfessorSumario.Columns.Fk_Disciplina & " = " & IDDisciplina & ") AND (" & ProfessorSumario.Columns.Fk_OfertaTurno & " = " & IDOfertaTurno & ") AND (" & ProfessorSumario.Columns.Fk_TempoLectivo & " = " & IDTempoLectivo & ") AND (" & ProfessorSumario.Columns.Fk_DistribuicaoModulo & " = " & IDDistribuicaoModulo & ") AND (" & ProfessorSumario.Columns.DataSumario & " = CONVERT(DATETIME,'" & Dia.ToString("dd-MM-yyyy") & "',105)) AND (" & ProfessorSumario.Columns.HoraInicio & " = '" & Replace(HoraInicio, "'", "''") & "')AND (" & ProfessorSumario.Columns.HoraFim & " = '" & Replace(HoraFim, "'", "''") & "') "

        Dim ds As DataSet = New UtilService().GetDataSet(SQL.GetConnectionString(InovarMais.Core.Shared.BdItem.RECORRENTE), strSql)
        If ds.Tables(0).Rows.Count = 0 Then
            Return True
        End If
        Return False
    End Function

End Class
End Namespace
