' Reads and maintains a school's class groups (Turma), the curricular offers (OfertaCurricular)
' attached to each class, and the numbered shifts (OfertaTurno) under each offer, building DTOs
' for the UI and saving its edits back through the SubSonic data layer. Classes own offers and
' offers own shifts, so every create path saves a class, then its offers, then a shift numbered 1
' per offer, and every delete path removes shifts first, then offers, then the class. Enrolment
' lines (LinhaMatricula) and teacher assignments (ProfessorTurno) hang off shifts, and the
' Verifica… methods check for them before the matching delete or shift reduction. Load hours are
' turned into lesson counts by dividing by the UtilService formula value and rounding up, and
' AlteraCargaHoraria multiplies back.
Imports System.Web
Imports System.Linq
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.ExceptionsInov.InovarExceptions
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL
Imports System.Data.DataTableExtensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data

Namespace Services
Public Class TurmaService

    ''' <summary>
    ''' Builds one DTOTurmaNew per class of the given school year. It runs a few set-based queries
    ''' up front (disciplines, highest shift numbers, teacher assignments, teachers), all filtered
    ''' by the same class or offer key lists. Matching to each class and offer is then done in
    ''' memory with DataTable.Select and List.Find, not with one query per class.
    ''' </summary>
    Public Function DaListaTurmasDoAnoLectivo(anoLectivo As Integer) As List(Of DTOTurmaNew)

        Dim lResults As New List(Of DTOTurmaNew)

        ' Divisor used further down to turn each offer's load hours into a lesson count.
        Dim t = New UtilService().DaValorFormulaParaMinutosTempoLectivo(1)

        Dim lTurmasAno As List(Of Turma) = (New TurmaCollection).Where(Turma.Columns.AnoLectivo, anoLectivo).Load().GetList()
        ' Classes are sorted by Fk_Ano before the key list is taken from them.
        Dim lTurma = (From c In lTurmasAno Order By c.Fk_Ano).ToList

        ' Keys of the loaded classes. The same list feeds the IN filter of the discipline query
        ' and drives the outer loop.
        Dim distinctTurmas = lTurma.Distinct(Turma.Columns.Pk_Turma)

        'Disciplinas destas Turmas
        Dim tDisciplinas As DataTable = DB.Select("DISTINCT " & Curso.Columns.Nome _
            ,
                                         Curso.Columns.Pk_Curso _
            ,
                                         Curso.Columns.CodigoInterno _
            ,
                                         Disciplina.Columns.Pk_Disciplina _
            ,
                                         Disciplina.Columns.NomeExtenso _
            ,
                                         MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar _
            ,
                                         MatrizCurricular.Columns.Fk_ComponenteFormacao _
            ,
                                         OfertaCurricular.Columns.Pk_OfertaCurricular _
            ,
                                         OfertaCurricular.Columns.Fk_Turma _
            ,
                                         OfertaCurricular.Columns.CargaHoraria _
            ,
                                         MatrizCurricular.Columns.Pk_MatrizCurricular _
            ,
                                         MatrizCurricular.OrdemColumn.QualifiedName) _
            .From(OfertaCurricular.Schema) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
            .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma) _
                    .In(distinctTurmas) _
            .OrderAsc(MatrizCurricular.OrdemColumn.QualifiedName) _
            .ExecuteDataSet().Tables(0)
        ' Nulls are replaced in place, so the later casts of columns such as
        ' Fk_GrupoOpcaoDisciplinar to Integer read a value and not DBNull.
        tDisciplinas.UnNullify()

        'VERIFICA SE A DISCIPLINA JÁ TEM TURNOS
        Dim lDisciplinas = tDisciplinas.Distinct(OfertaCurricular.Columns.Pk_OfertaCurricular)

        ' One row per offer, holding the highest shift Numero under that offer. An offer with no
        ' shift rows gets no row here, and the loop then reports 0 shifts for it.
        Dim tOfertaSala As DataTable = DB.Select(New SubSonic.Aggregate(OfertaTurno.Fk_OfertaCurricularColumn, "Fk_OfertaCurricular", SubSonic.AggregateFunction.GroupBy), _
                                                 New SubSonic.Aggregate(OfertaTurno.NumeroColumn, "Numero", SubSonic.AggregateFunction.Max)) _
            .From(OfertaTurno.Schema) _
            .Where(OfertaTurno.Columns.Fk_OfertaCurricular) _
                    .In(lDisciplinas) _
            .ExecuteDataSet().Tables(0)
        tOfertaSala.UnNullify()

        Dim lModulos As List(Of ModuloCurricular) = (New ModuloCurricularCollection).Load().GetList()

        Dim lProfessoresDisciplinas As List(Of Integer)
        ' One row per teacher-to-shift assignment for these offers, with its Activo flag. Only
        ' active rows are used when picking a teacher name.
        Dim tPROFS As DataTable = DB.Select(OfertaTurno.Columns.Fk_OfertaCurricular _
                                            , ProfessorTurno.Columns.Fk_Professor _
                                            , ProfessorTurno.Columns.Activo) _
                .From(OfertaTurno.Schema) _
                .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                .Where(OfertaTurno.Columns.Fk_OfertaCurricular) _
                        .In(lDisciplinas) _
                .ExecuteDataSet.Tables(0)
        tPROFS.UnNullify(False)
        ' Teacher keys taken from the assignments, so a single query can load every teacher that
        ' may be needed.
        lProfessoresDisciplinas = tPROFS.Distinct(ProfessorTurno.Columns.Fk_Professor)

        'Seleccionar os professores
        Dim lProfessores As List(Of DALIDENT.Professor) = DALIDENT.DB.Select().From(DALIDENT.Professor.Schema) _
                                                        .Where(DALIDENT.Professor.Columns.Pk_Professor).In(lProfessoresDisciplinas) _
                                                        .ExecuteAsCollection(Of DALIDENT.ProfessorCollection)().GetList()

        ' Each class key yields exactly one result DTO, even when the class has no offers.
        For Each idTurma In distinctTurmas

            ' The class entity is recovered from the unsorted list loaded at the start.
            Dim cTurma As Turma = lTurmasAno.Find(Function(c) c.Pk_Turma = idTurma)
            ' DataTable.Select filter string, e.g. "Fk_Turma = 7", picking this class's offer rows
            ' out of the shared discipline table.
            Dim pDisciplinas As DataRow() = tDisciplinas.Select(OfertaCurricular.Columns.Fk_Turma & " = " & idTurma)
            ' Course name, key and internal code keep their default "" or 0 when the class has no
            ' offers. Otherwise each row overwrites them, so the last row's course is the one
            ' reported.
            Dim tNomeCurso, sigla As String
            tNomeCurso = ""
            Dim idcurso As Integer = 0
            sigla = ""


            'Lista de disciplinas
            Dim lDisc As New List(Of DTODisciplinasDaTurma)

            For Each ddd In pDisciplinas
                tNomeCurso = ddd(Curso.Columns.Nome)
                idcurso = ddd(Curso.Columns.Pk_Curso)
                sigla = ddd(Curso.Columns.CodigoInterno)
                Dim idDisciplina As Integer = ddd(Disciplina.Columns.Pk_Disciplina)
                Dim CursoNome As String = ddd(Disciplina.Columns.NomeExtenso)
                Dim IDGrupoDisciplina As Integer = ddd(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)
                Dim IDOfertaCurricular As Integer = ddd(OfertaCurricular.Columns.Pk_OfertaCurricular)
                Dim cargahorariaDisciplina As Integer = ddd(OfertaCurricular.Columns.CargaHoraria)
                Dim pdisciplina As Integer = ddd(MatrizCurricular.Columns.Pk_MatrizCurricular)
                Dim pordem As Integer = ddd(MatrizCurricular.Columns.Ordem)
                Dim pcomponente As Integer = ddd(MatrizCurricular.Columns.Fk_ComponenteFormacao)


                ' Lesson count is rounded up: with a divisor of 45, a load of 135 gives 3, and 140
                ' gives 3.11, which becomes 4.
                Dim nTempos As Double = Math.Ceiling(cargahorariaDisciplina / t)


                ' Looks up this offer's highest shift number in the grouped table. tTurnos stays 0
                ' when there is no row.
                Dim findOfertasTurnos As DataRow() = tOfertaSala.Select(OfertaTurno.Columns.Fk_OfertaCurricular & " = " & IDOfertaCurricular)
                Dim tTurnos As Integer = 0

                If findOfertasTurnos.Length > 0 Then
                    tTurnos = findOfertasTurnos(0).Try(OfertaTurno.Columns.Numero, 0)
                End If

                ' Only active assignments count. If several match, the first row returned decides
                ' the teacher.
                Dim pProfessores As DataRow() = tPROFS.Select(OfertaTurno.Columns.Fk_OfertaCurricular & " = " & _
                                IDOfertaCurricular & " AND " & ProfessorTurno.Columns.Activo & " = True")
                Dim ProfessorNome As String = ""

                If pProfessores.Length > 0 Then
                    ' The teacher name stays empty when the key is not in the loaded teacher list.
                    Dim cProfessor As DALIDENT.Professor = lProfessores.Find(Function(c) c.Pk_Professor = CInt(pProfessores(0)(ProfessorTurno.Columns.Fk_Professor)))
                    If cProfessor IsNot Nothing Then ProfessorNome = cProfessor.Nome
                End If

                ' Argument order matters: offer, discipline, option group, name, load, shifts,
                ' lesson count, matrix key, order, teacher name, component.
                lDisc.Add(New DTODisciplinasDaTurma(IDOfertaCurricular, idDisciplina, IDGrupoDisciplina, CursoNome, cargahorariaDisciplina, tTurnos, nTempos, pdisciplina, pordem, ProfessorNome, pcomponente))
            Next

            lResults.Add(New DTOTurmaNew(idTurma, cTurma.Fk_Ano, cTurma.Designacao, cTurma.Fk_ProfessorDirectorTurma, cTurma.DTDiaSemanaAtende, cTurma.Fk_ProfessorDirectorCurso, idcurso, lDisc, tNomeCurso, sigla, cTurma.Fk_TempoLectivoDTTempoAtende, cTurma.GlobalX, cTurma.ExportarMISI, cTurma.AnoLectivo))
        Next

        Return lResults
    End Function
    ''' <summary>
    ''' Loads the class by key, overwrites its course director, class director, attendance weekday
    ''' and attendance lesson-time fields, and saves it. Every other class field is left as loaded.
    ''' </summary>
    Public Sub GuardaDTeDCeAtendimento(idTurma As Integer, idDT As Integer, idDC As Integer, idAtendimento As Integer, _
                                        idTempoAtendimento As Integer)
        Dim cTurma As New Turma(idTurma)
        cTurma.Fk_ProfessorDirectorCurso = idDC
        cTurma.Fk_ProfessorDirectorTurma = idDT
        cTurma.DTDiaSemanaAtende = idAtendimento
        cTurma.Fk_TempoLectivoDTTempoAtende = idTempoAtendimento
        cTurma.Save()
    End Sub
    ''' <summary>
    ''' Lists the matrix disciplines of the class's course that the class does not have yet, as
    ''' candidates for GuardaDisciplinasNaTurma. Each candidate carries offer key 0, which makes
    ''' that method create a new offer and a default shift.
    ''' </summary>
    Public Function DaListaDisciplinasParaAddTurma(ByVal turma As DTOTurmaNew) As List(Of DTODisciplinasDaTurma)
        ' Distribution year used in the filter: FK_Ano 15 gives 2, 16 gives 3, and any other value
        ' gives 1. GuardaTurma applies the same mapping.
        Dim ano As Integer = 1

        Select Case turma.FK_Ano
            Case Is = 15
                ano = 2
            Case Is = 16
                ano = 3
        End Select

        ' Matrix lines of the course that have a distribution row for the mapped year, together
        ' with that row's maximum load.
        Dim tDisciplinas As DataTable = DB.Select(MatrizCurricular.Columns.Fk_Disciplina, _
                                                  MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, _
                                                   MatrizCurricular.OrdemColumn.QualifiedName, _
                                                  DistribuicaoCurricular.Columns.CargaHorariaMaxima, _
                                                  MatrizCurricular.Columns.Pk_MatrizCurricular) _
        .From(MatrizCurricular.Schema) _
        .InnerJoin(DistribuicaoCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn) _
        .Where(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(turma.FK_Curso) _
        .And(DistribuicaoCurricular.Columns.Ano).IsEqualTo(ano) _
        .ExecuteDataSet.Tables(0)



        Dim t = New UtilService().DaValorFormulaParaMinutosTempoLectivo(1)
        Dim lModulos As List(Of ModuloCurricular) = (New ModuloCurricularCollection).Load().GetList()
        Dim res As New List(Of DTODisciplinasDaTurma)

        For Each linha As DataRow In tDisciplinas.Rows

            Dim idDisciplina As Integer = linha(MatrizCurricular.Columns.Fk_Disciplina)
            Dim idgrupo As Integer = linha(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)

            Dim cargaHorariaTotal As Integer = linha(DistribuicaoCurricular.Columns.CargaHorariaMaxima)
            Dim idMatrizAdd As Integer = linha(MatrizCurricular.Columns.Pk_MatrizCurricular)
            Dim pordemm As Integer = linha(MatrizCurricular.Columns.Ordem)

            'existe já nesta turma?
            Dim findEx As DTODisciplinasDaTurma = turma.ListaDisciplina.Find(Function(x) x.FK_Disciplina = idDisciplina And x.FK_GrupoOpcaoDisciplinar = idgrupo)
            If findEx IsNot Nothing Then
                Continue For
            End If

            ' Loads the discipline only to read its full name for the DTO.
            Dim cDisciplina As New Disciplina(idDisciplina)

            ' Same rounding up as the class listing, applied here to the maximum load.
            Dim cell As Double = Math.Ceiling(cargaHorariaTotal / t)

            ' Fixed defaults for a new candidate: offer key 0, one shift, no teacher name and
            ' component 0.
            res.Add(New DTODisciplinasDaTurma(0, idDisciplina, idgrupo, cDisciplina.NomeExtenso, cargaHorariaTotal, 1, cell, idMatrizAdd, pordemm, "", 0))
        Next

        Return res
    End Function
    ''' <summary>
    ''' Saves each DTO as an offer of the class: key 0 creates a new offer, any other key loads and
    ''' updates that offer. After saving, the offer key is written back into the DTO. The same list
    ''' instance that was passed in is returned, so callers see the new keys in their own objects.
    ''' </summary>
    Public Function GuardaDisciplinasNaTurma(ByVal turma As DTOTurmaNew, lista As List(Of DTODisciplinasDaTurma)) As List(Of DTODisciplinasDaTurma)

        For Each disciplina In lista
            ' Constructing with the DTO's key either loads an existing offer or, for key 0, starts
            ' an unsaved one. Save then fills Pk_OfertaCurricular.
            Dim cOferta As New OfertaCurricular(disciplina.PK_OfertaCurricular)
            cOferta.CargaHoraria = disciplina.CargaHoraria
            cOferta.Fk_MatrizCurricular = disciplina.FK_MatrizCurricular
            ' The school key is always written as 1, whatever the class.
            cOferta.Fk_Escola = 1
            cOferta.Fk_Turma = turma.PK_Turma
            cOferta.Save()

            ' A shift numbered 1 is saved only for items whose offer was new.
            If disciplina.PK_OfertaCurricular = 0 Then
                Dim cOfertaTurnoDefault As New OfertaTurno
                cOfertaTurnoDefault.Fk_OfertaCurricular = cOferta.Pk_OfertaCurricular
                cOfertaTurnoDefault.Numero = 1
                cOfertaTurnoDefault.Save()
            End If

            ' Only after Save is the offer key known. Writing it back is what lets later calls,
            ' such as GeraTurnosParaDisciplinas, use this DTO.
            disciplina.PK_OfertaCurricular = cOferta.Pk_OfertaCurricular
        Next

        Return lista

    End Function
    ''' <summary>
    ''' Attaches matrix lines picked from any course as new offers of the class, ignoring any key
    ''' the input might carry. Every item gets a new offer and a shift numbered 1. The result list
    ''' is built fresh, not taken from the input.
    ''' </summary>
    Public Function GuardaDisciplinasNaTurmaForaDoCurso(ByVal turma As DTOTurmaNew, lista As List(Of DTOMatrizDoCursoNew)) As List(Of DTODisciplinasDaTurma)
        Dim res As New List(Of DTODisciplinasDaTurma)

        For Each disciplina In lista

            Dim cOferta As New OfertaCurricular(0)
            cOferta.CargaHoraria = disciplina.CargaHoraria
            cOferta.Fk_MatrizCurricular = disciplina.PK_MatrizCurricular
            cOferta.Fk_Escola = 1
            cOferta.Fk_Turma = turma.PK_Turma
            cOferta.Save()

            Dim cOfertaTurnoDefault As New OfertaTurno
            cOfertaTurnoDefault.Fk_OfertaCurricular = cOferta.Pk_OfertaCurricular
            cOfertaTurnoDefault.Numero = 1
            cOfertaTurnoDefault.Save()

            ' In the slots that other calls use for lesson count and matrix key, this DTO has 0.
            ' Only the new offer key comes from the save.
            res.Add(New DTODisciplinasDaTurma(cOferta.Pk_OfertaCurricular, disciplina.FK_Disciplina, disciplina.FK_GrupoOpcaoDisciplinar _
                                              , disciplina.NomeDisciplina, disciplina.CargaHoraria, 1, 0, 0, disciplina.Ordem, "", disciplina.FK_Componente))

        Next

        Return res

    End Function
    ''' <summary>
    ''' True only when no shift of the offer has an enrolment line and none has a teacher
    ''' assignment. The teacher query runs only when the enrolment query came back empty, because
    ''' either kind of row alone is enough to refuse.
    ''' </summary>
    Public Function VerificaSePodeApagarDisciplina(ByVal idOferta As Integer) As Boolean
        Dim tAssocMat As DataTable = DB.Select _
                .From(OfertaTurno.Schema) _
                .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                .Where(OfertaTurno.Columns.Fk_OfertaCurricular) _
                            .IsEqualTo(idOferta).ExecuteDataSet.Tables(0)

        If tAssocMat.Rows.Count = 0 Then
            tAssocMat = DB.Select _
                .From(OfertaTurno.Schema) _
                .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                .Where(OfertaTurno.Columns.Fk_OfertaCurricular) _
                            .IsEqualTo(idOferta).ExecuteDataSet.Tables(0)

        End If

        If tAssocMat.Rows.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Deletes every shift of the offer, then the offer. The shifts are removed first so none is
    ''' left pointing at a missing offer. It does not itself call VerificaSePodeApagarDisciplina.
    ''' </summary>
    Public Sub ApagaDisciplinaDaTurma(ByVal idOferta As Integer)
        OfertaTurno.Delete(OfertaTurno.Columns.Fk_OfertaCurricular, idOferta)
        OfertaCurricular.Delete(idOferta)
    End Sub
    ''' <summary>
    ''' Loads only the courses whose CursoOficial flag is false.
    ''' </summary>
    Public Function DaListaCursosDisponiveis() As CursoCollection
        Return (New CursoCollection).Where(Curso.Columns.CursoOficial, False).Load
    End Function

    ''' <summary>
    ''' Key 0 creates a class and seeds its offers. Any other key only updates the name, global flag
    ''' and export flag of the existing class, so year, school year and course are ignored on edits.
    ''' </summary>
    Public Sub GuardaTurma(idTurma As Integer, idAno As Integer, idCurso As Integer, nome As String, anolectivo As Integer, tglobal As Boolean, exportarMISI As Boolean)

        Dim uService As New UtilService
        If (idTurma <> 0) Then

            Dim cTurma As New Turma(idTurma)
            cTurma.Designacao = nome
            cTurma.GlobalX = tglobal
            cTurma.ExportarMISI = exportarMISI
            cTurma.Save()

        Else

            ' A new class starts with both directors, the attendance day and the attendance lesson
            ' time set to 0.
            Dim cTurma As New Turma
            cTurma.ExportarMISI = exportarMISI
            cTurma.Fk_Ano = idAno
            cTurma.AnoLectivo = anolectivo
            cTurma.Designacao = nome
            cTurma.Fk_ProfessorDirectorTurma = 0
            cTurma.Fk_ProfessorDirectorCurso = 0
            cTurma.DTDiaSemanaAtende = 0
            cTurma.Fk_TempoLectivoDTTempoAtende = 0
            cTurma.GlobalX = tglobal
            cTurma.Save()

            ' Same year-to-distribution mapping as DaListaDisciplinasParaAddTurma: 15 gives 2, 16
            ' gives 3, anything else 1.
            Dim ano As Integer = 1

            Select Case idAno
                Case Is = 15
                    ano = 2
                Case Is = 16
                    ano = 3
            End Select

            Dim tDisciplinas As New DataTable

            Dim qSql As String

            ' For a global class, every active matrix line of the course is taken, official or
            ' not. The load comes from a correlated subquery, which gives NULL when the line has
            ' no distribution row for the mapped year. The SQL text is built by concatenating
            ' integer values.
            If tglobal = True Then
                qSql = "SELECT " & MatrizCurricular.Columns.Pk_MatrizCurricular & ", " & _
                        "(SELECT " & DistribuicaoCurricular.Columns.CargaHorariaMaxima & _
                        " FROM " + Tables.DistribuicaoCurricular + " WHERE " & DistribuicaoCurricular.Columns.Fk_MatrizCurricular & " = " & MatrizCurricular.Columns.Pk_MatrizCurricular & " AND " & DistribuicaoCurricular.Columns.Ano & " = " & _
                        ano & ") " & DistribuicaoCurricular.Columns.CargaHorariaMaxima & ", " & MatrizCurricular.Columns.Fk_Disciplina & ", " & MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & _
                        " FROM " & Tables.MatrizCurricular & " WHERE " & _
                        MatrizCurricular.Columns.Fk_Curso & " = " & idCurso & " AND " & MatrizCurricular.Columns.Ativo & " <> 0"

                tDisciplinas = New UtilService().GetDataSet(InovarRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, qSql).Tables(0)
            Else

                ' For a normal class the inner join keeps only lines that have a distribution row
                ' for the year, and only active, official matrix lines.
                tDisciplinas = DB.Select(MatrizCurricular.Columns.Pk_MatrizCurricular, DistribuicaoCurricular.Columns.CargaHorariaMaxima, MatrizCurricular.Columns.Fk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar) _
                .From(MatrizCurricular.Schema) _
                .InnerJoin(DistribuicaoCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn) _
                .Where(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(idCurso) _
                .And(DistribuicaoCurricular.Columns.Ano).IsEqualTo(ano) _
                .And(MatrizCurricular.Columns.Ativo).IsNotEqualTo(0) _
                .And(MatrizCurricular.Columns.MatrizOficial).IsNotEqualTo(0) _
                .ExecuteDataSet.Tables(0)
            End If

            ' Runs on either branch's table before the Integer casts below, including the load
            ' column that the subquery may have left NULL.
            tDisciplinas.UnNullify

            For Each linha As DataRow In tDisciplinas.Rows

                Dim idMatrizAdd As Integer = linha(MatrizCurricular.Columns.Pk_MatrizCurricular)
                Dim cargaHorariaTotal As Integer = linha(DistribuicaoCurricular.Columns.CargaHorariaMaxima)
                Dim idDisciplina As Integer = linha(MatrizCurricular.Columns.Fk_Disciplina)

                ' The option group is read through TryGetValue with 0 as the fallback.
                Dim idgrupo As Integer = uService.TryGetValue(Of Integer)(linha(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar), 0)

                ' One offer per matrix line, always with school 1 and the line's load. Its key
                ' exists only after Save, and the default shift below needs it.
                Dim cOferta As New OfertaCurricular()
                cOferta.Fk_Turma = cTurma.Pk_Turma
                cOferta.Fk_Escola = 1
                cOferta.Fk_MatrizCurricular = idMatrizAdd
                cOferta.CargaHoraria = cargaHorariaTotal
                cOferta.Save()

                Dim cOfertaTurnoDefault As New OfertaTurno
                cOfertaTurnoDefault.Fk_OfertaCurricular = cOferta.Pk_OfertaCurricular
                cOfertaTurnoDefault.Numero = 1
                cOfertaTurnoDefault.Save()
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the module numbers for an enrolment year. It counts the matrix rows, joined with
    ''' their distribution rows, that match the discipline and course and have either no option
    ''' group or the given one. That count, together with idAno, picks a block of three numbers.
    ''' </summary>
    Public Function DaListaModulosParaAnoMatricula(ByVal idDisciplina As Integer, ByVal idGrupo As Integer, idCurso As Integer, idAno As Integer) As List(Of Integer)
        Dim q As String = DB.Select.From(MatrizCurricular.Schema) _
            .InnerJoin(DistribuicaoCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn) _
            .BuildSqlStatement

        ' The WHERE clause is appended as text to the statement SubSonic generated for the select
        ' and join. The IS NULL branch lets group-less matrix lines match any idGrupo.
        q &= " WHERE " & MatrizCurricular.Columns.Fk_Disciplina & " = " & idDisciplina & " AND " & MatrizCurricular.Columns.Fk_Curso & " = " & idCurso & " AND (" & _
            MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " IS NULL OR " & MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " = " & idGrupo & ")"

        Dim lCurso As DataTable = New UtilService().GetDataSet(InovarRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, q).Tables(0)
        ' Select Case True takes the first true condition. For example, count 1 with idAno 16
        ' gives {1,2,3}; count 2 with idAno 15 gives {4,5,6}; count 3 with idAno 16 gives {7,8,9}.
        Select Case True
            Case lCurso.Rows.Count = 1 And idAno = 16
                Return {1, 2, 3}.ToList
            ' With count 2 and an idAno other than 14 or 15, or count 3 with a year outside 14–16,
            ' execution leaves the Select and reaches the final empty list.
            Case lCurso.Rows.Count = 2
                If idAno = 14 Then
                    Return {1, 2, 3}.ToList
                ElseIf idAno = 15 Then
                    Return {4, 5, 6}.ToList
                End If
            Case lCurso.Rows.Count = 3
                If idAno = 14 Then
                    Return {1, 2, 3}.ToList
                ElseIf idAno = 15 Then
                    Return {4, 5, 6}.ToList
                ElseIf idAno = 16 Then
                    Return {7, 8, 9}.ToList
                End If
            Case Else
                Return New List(Of Integer)
        End Select
        Return New List(Of Integer)
    End Function
    ''' <summary>
    ''' True only when no enrolment line and no teacher assignment exists on any shift of any offer
    ''' of the class. The teacher check runs only after the enrolment check found nothing.
    ''' </summary>
    Public Function VerificaPodeApagarTurma(ByVal idTurma As Integer) As Boolean
        Dim tAlunos As DataTable = DB.Select _
            .From(Matricula.Schema) _
            .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
            .ExecuteDataSet.Tables(0)


        If tAlunos.Rows.Count > 0 Then
            Return False
        Else

            Dim tProfs As DataTable = DB.Select _
                .From(ProfessorTurno.Schema) _
                .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn) _
                .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
                .ExecuteDataSet.Tables(0)

            If tProfs.Rows.Count > 0 Then
                Return False
            Else
                Return True
            End If
        End If

    End Function
    ''' <summary>
    ''' Removes the class and everything under it in dependency order: first the shifts of all its
    ''' offers, then the offers, then the class row. It does not run VerificaPodeApagarTurma first.
    ''' </summary>
    Public Sub ApagaTurma(ByVal idTurma As Integer)
        Dim lListaOfertas = (New OfertaCurricularCollection).Where(OfertaCurricular.Columns.Fk_Turma, idTurma).Load()
        ' Keys of the class's offers, used as the IN list for the shift delete.
        Dim distinctOfertas = lListaOfertas.Distinct(Of Integer)(OfertaCurricular.Columns.Pk_OfertaCurricular)

        DB.Delete.From(OfertaTurno.Schema) _
        .Where(OfertaTurno.Columns.Fk_OfertaCurricular) _
                    .In(distinctOfertas) _
        .Execute()

        OfertaCurricular.Delete(OfertaCurricular.Columns.Fk_Turma, idTurma)

        Turma.Delete(idTurma)
    End Sub
    ''' <summary>
    ''' Raw table of the offer's shifts with key and Numero, in the order the database returns them.
    ''' </summary>
    Public Function DaTurnosDaDisciplina(ByVal idOferta As Integer) As DataTable
        Return DB.Select(OfertaTurno.Columns.Pk_OfertaTurno, OfertaTurno.Columns.Numero) _
        .From(OfertaTurno.Schema) _
        .Where(OfertaTurno.Columns.Fk_OfertaCurricular).IsEqualTo(idOferta) _
        .ExecuteDataSet.Tables(0)
    End Function
    ''' <summary>
    ''' Decides whether an offer may be set to nTurnos shifts. Growing is always allowed. When
    ''' shrinking, every shift numbered above nTurnos must have no enrolment lines and no teacher
    ''' assignments. Example: three shifts and nTurnos 1 means shifts 2 and 3 are checked.
    ''' </summary>
    Public Function VerificaAlteracaoTurnos(ByVal disciplina As DTODisciplinasDaTurma, ByVal nTurnos As Integer) As Boolean
        Dim nnturnos As Integer = nTurnos

        Dim turnos As List(Of OfertaTurno) = (New OfertaTurnoCollection).Where(OfertaTurno.Columns.Fk_OfertaCurricular, disciplina.PK_OfertaCurricular).Load().GetList()

        ' The comparison is against the number of existing shift rows, not the highest Numero.
        If nnturnos > turnos.Count Then
            Return True
        End If

        ' These are the shifts that would go away. An equal or smaller number keeps the shift.
        Dim allturnos As List(Of OfertaTurno) = turnos.FindAll(Function(x) x.Numero > nnturnos)

        For Each t In allturnos
            Dim lAlunosDaturma As LinhaMatriculaCollection = (New LinhaMatriculaCollection).Where(LinhaMatricula.Columns.Fk_OfertaTurno, t.Pk_OfertaTurno).Load()

            If lAlunosDaturma.Count > 0 Then
                Return False
            End If

            Dim lPRofessores As ProfessorTurnoCollection = (New ProfessorTurnoCollection).Where(ProfessorTurno.Columns.Fk_OfertaTurno, t.Pk_OfertaTurno).Load()
            If lPRofessores.Count > 0 Then
                Return False
            End If
        Next

        Return True

    End Function
    ''' <summary>
    ''' Adds the missing shifts numbered 1 to nTurnos for the offer and never deletes any. A shift
    ''' numbered 1 must already exist whenever a shift has to be created, because the new rows copy
    ''' their offer key from it; if it is missing, turnoMASTER is Nothing and the first insert
    ''' throws.
    ''' </summary>
    Public Sub GeraTurnosParaDisciplinas(ByVal disciplina As DTODisciplinasDaTurma, ByVal nTurnos As Integer)
        Dim turnos As List(Of OfertaTurno) = (New OfertaTurnoCollection).Where(OfertaTurno.Columns.Fk_OfertaCurricular, disciplina.PK_OfertaCurricular).Load().GetList()

        Dim turnoMASTER As OfertaTurno = turnos.Find(Function(x) x.Numero = 1)

        For i = 1 To nTurnos
            ' The lambda reads a per-iteration copy of the loop counter.
            Dim t As Integer = i
            Dim ttu As OfertaTurno = turnos.Find(Function(x) x.Numero = t)
            If ttu IsNot Nothing Then
                Continue For
            Else
                Dim newTurno As New OfertaTurno

                newTurno.Fk_OfertaCurricular = turnoMASTER.Fk_OfertaCurricular
                newTurno.Numero = t
                newTurno.Save()
            End If
        Next


    End Sub
    ''' <summary>
    ''' Counts the offer's shift rows. This equals the highest Numero only when the numbers run 1 to
    ''' N without gaps.
    ''' </summary>
    Public Function DaNumerosTurnosDisciplina(ByVal idOferta As Integer) As Integer
        Dim lResults As OfertaTurnoCollection = (New OfertaTurnoCollection).Where(OfertaTurno.Columns.Fk_OfertaCurricular, idOferta).Load()
        Return lResults.Count
    End Function
    Public Function DaFKAnoDaTurma(idTurma As Integer) As Integer
        Return New Turma(idTurma).Fk_Ano
    End Function
    ''' <summary>
    ''' Inverse of the lesson-count calculation: load = tempos × divisor, rounded half away from
    ''' zero. With a divisor of 45, 3 lessons store 135, which divides back to exactly 3.
    ''' </summary>
    Public Sub AlteraCargaHoraria(idOfertaCurricular As Integer, tempos As Integer)
        Dim cO = New OfertaCurricular(idOfertaCurricular)
        Dim t = New UtilService().DaValorFormulaParaMinutosTempoLectivo(1)
        cO.CargaHoraria = Math.Round(tempos * t, 0, MidpointRounding.AwayFromZero)
        cO.Save()
    End Sub


    ''' <summary>
    ''' One DTO per offer of the class that has a positive load and at least one shift, the shift
    ''' join being an inner join. The result is ordered by the offer's Ordem. The caller supplies
    ''' the divisor used for the lesson count.
    ''' </summary>
    Public Function DaListaDisciplinasTurma(ByVal IDTurma As Integer, ByVal ValorFormulaParaMinutosTempoLectivo As Double) As List(Of DTODisciplinasTurma)
        Dim res As New List(Of DTODisciplinasTurma)
        ' Every column except Numero is in GROUP BY, so each offer collapses to one row whose
        ' Numero is its highest shift number.
        Dim qSelect As SubSonic.SqlQuery = DB.Select(New SubSonic.Aggregate(Disciplina.Pk_DisciplinaColumn, "IDDisciplina", SubSonic.AggregateFunction.GroupBy), _
                                        New SubSonic.Aggregate(Disciplina.NomeExtensoColumn, "Nome", SubSonic.AggregateFunction.GroupBy), _
                                        New SubSonic.Aggregate(OfertaCurricular.OrdemColumn, "Ordem", SubSonic.AggregateFunction.GroupBy), _
                                        New SubSonic.Aggregate(OfertaCurricular.Pk_OfertaCurricularColumn, "IDOfertaCurricular", SubSonic.AggregateFunction.GroupBy), _
                                        New SubSonic.Aggregate(OfertaCurricular.CargaHorariaColumn, "CargaHoraria", SubSonic.AggregateFunction.GroupBy), _
                                        New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, SubSonic.AggregateFunction.GroupBy), _
                                        New SubSonic.Aggregate(OfertaTurno.NumeroColumn, "Numero", SubSonic.AggregateFunction.Max), _
                                        New SubSonic.Aggregate(Disciplina.SiglaColumn, "NomeAbreviado", SubSonic.AggregateFunction.GroupBy), _
                                        New SubSonic.Aggregate(MatrizCurricular.Fk_GrupoOpcaoDisciplinarColumn, "IDGrupoOpcaoDisciplinar", SubSonic.AggregateFunction.GroupBy)) _
            .From(OfertaCurricular.Schema) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
            .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
            .And(OfertaCurricular.Columns.CargaHoraria).IsGreaterThan(0)

        Dim ds As DataSet = qSelect.OrderAsc(OfertaCurricular.Columns.Ordem).ExecuteDataSet()
        For Each drDisciplina As DataRow In ds.Tables(0).Rows
            Dim nomeDisciplina As String = drDisciplina("Nome")
            ' Lesson count rounded up, as elsewhere: a load of 100 with a divisor of 45 gives 3.
            Dim tempos As Double = Math.Ceiling(CInt(drDisciplina("CargaHoraria")) / ValorFormulaParaMinutosTempoLectivo)
            ' Numero is passed twice, once as text and once as an integer, defaulting to "" and 0
            ' when missing.
            res.Add(New DTODisciplinasTurma(drDisciplina.Try("IDDisciplina", 0), nomeDisciplina, drDisciplina.Try("CargaHoraria", 0.0), _
                                            tempos, drDisciplina.Try("Ordem", 0), drDisciplina.Try(Of String)("Numero", ""), _
                                            "+", drDisciplina.Try("IDOfertaCurricular", 0), drDisciplina.Try("Numero", 0), drDisciplina.Try(Of String)("NomeAbreviado", ""), 0))
        Next


        Return res
    End Function

    ''' <summary>
    ''' Students with an enrolment line on any shift of any offer of the class. Grouping by order
    ''' number, student, enrolment and presence collapses the many lines of one enrolment into one
    ''' row. Name, age and case number come from a separate Entidade load per row.
    ''' </summary>
    Public Function DaListaAlunosTurma(ByVal IDTurma As Integer) As List(Of DTOListaAlunosDirectorTurma)
        Dim res As New List(Of DTOListaAlunosDirectorTurma)

        Dim qSelect As SubSonic.SqlQuery = DB.Select(New SubSonic.Aggregate(Matricula.NumeroOrdemTurmaColumn, "NumeroOrdem", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(Matricula.Fk_AlunoColumn, "IDAluno", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(Matricula.Pk_MatriculaColumn, "IDMatricula", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(Matricula.PresencialColumn, "Presencial", SubSonic.AggregateFunction.GroupBy)) _
                                        .From(OfertaTurno.Schema) _
                                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                        .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                        .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                        .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma)
        Dim ds As DataSet = qSelect.ExecuteDataSet()

        For Each drAluno As DataRow In ds.Tables(0).Rows
            Dim entidade As New Entidade
            entidade.LoadAluno(CInt(drAluno("IDAluno")))
            res.Add(New DTOListaAlunosDirectorTurma(drAluno("NumeroOrdem"), drAluno("IDAluno"), entidade.Nome, entidade.Idade, entidade.Processo, drAluno("IDMatricula"), drAluno(Matricula.Columns.Presencial)))
        Next


        Return res
    End Function

    ''' <summary>
    ''' Builds a display name from the class's school-year designation and the class designation.
    ''' Only years 10, 11 and 12 get a prefix, e.g. year 11 with class "B" gives "2(11) B". Any
    ''' other year, or an unknown class, returns "". CInt on the year requires a numeric
    ''' designation.
    ''' </summary>
    Public Function DaNomeDaTurma(ByVal IDTurma As Integer) As String
        Dim nome As String = ""

        Dim dsTurma As New DataSet

        Dim strlista(1) As String

        strlista(0) = Tables.NomeAnoEscolar & "." & NomeAnoEscolar.Columns.Designacao & " AS Ano"
        strlista(1) = Tables.Turma & "." & Turma.Columns.Designacao & " AS Turma"

        dsTurma = DB.Select(strlista) _
            .From(Turma.Schema).InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
            .Where(Turma.Columns.Pk_Turma).IsEqualTo(IDTurma) _
            .ExecuteDataSet

        For Each linha As DataRow In dsTurma.Tables(0).Rows
            Select Case CInt(linha("Ano"))
                Case Is = 10
                    nome = "1(10) " & linha("Turma")
                    Exit Select
                Case Is = 11
                    nome = "2(11) " & linha("Turma")
                    Exit Select
                Case Is = 12
                    nome = "3(12) " & linha("Turma")
                    Exit Select
            End Select
        Next

        Return nome
    End Function

    ''' <summary>
    ''' True only when the class has a course director set and it equals IDProfessor. An unset field
    ''' returns False.
    ''' </summary>
    Public Function VerificaDirectorCursoDaTurma(ByVal IDTurma As Integer, ByVal IDProfessor As Integer) As Boolean
        Dim cTurma As New Turma(IDTurma)

        If cTurma.Fk_ProfessorDirectorCursoHasValue Then
            If cTurma.Fk_ProfessorDirectorCurso = IDProfessor Then
                Return True
            End If

            Return False
        End If

        Return False
    End Function

    ''' <summary>
    ''' Same check as the course-director version, applied to the class director field.
    ''' </summary>
    Public Function VerificaDirectorTumaDaTurma(ByVal IDTurma As Integer, ByVal IDProfessor As Integer) As Boolean
        Dim cTurma As New Turma(IDTurma)

        If cTurma.Fk_ProfessorDirectorTurmaHasValue Then
            If cTurma.Fk_ProfessorDirectorTurma = IDProfessor Then
                Return True
            End If

            Return False
        End If

        Return False
    End Function

    ''' <summary>
    ''' Finds the class of an enrolment through its lines, their shifts and their offers. Returns 0
    ''' when there are no lines or the class value is null. The query has no ordering, so when the
    ''' lines span several classes the one returned is whichever row comes first.
    ''' </summary>
    Public Function DaIDTurmaPelaMatricula(ByVal IDMatricula As Integer) As Integer
        Dim ds As DataSet

        Dim agreg(1) As SubSonic.Aggregate

        agreg(0) = New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, "IDTurma", SubSonic.AggregateFunction.GroupBy)
        agreg(1) = New SubSonic.Aggregate(LinhaMatricula.Fk_MatriculaColumn, SubSonic.AggregateFunction.GroupBy)

        ds = DB.Select(agreg) _
            .From(LinhaMatricula.Schema) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .Where(LinhaMatricula.Columns.Fk_Matricula).IsEqualTo(IDMatricula) _
            .ExecuteDataSet

        If ds.Tables(0).Rows.Count = 0 Then ' se nao tiver disciplinas associadas
            Return 0
        ElseIf ds.Tables(0).Rows(0).Item(0) Is DBNull.Value Then ' tem disciplinas associadas mas nao está em nenhum turno
            Return 0
        Else
            Return CInt(ds.Tables(0).Rows(0).Item(0))
        End If
    End Function

    ''' <summary>
    ''' Students of the class who have either their own email or a guardian email. Students with
    ''' neither are left out. The guardian join is a left outer join, so students without a guardian
    ''' still appear with empty guardian fields. The list is sorted by ComparadorDTOAlunosTurmaEmail
    ''' before returning.
    ''' </summary>
    Public Function DaListaAlunosTurmaParaEmail(ByVal IDTurma As Integer) As List(Of DTOAlunoTurmaParaEmail)
        Dim lRes As New List(Of DTOAlunoTurmaParaEmail)
        Dim ds As New DataSet

        Dim qSelect As SubSonic.SqlQuery = DB.Select(New SubSonic.Aggregate(Matricula.NumeroOrdemTurmaColumn, "NumeroOrdem", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(Matricula.Fk_AlunoColumn, "IDAluno", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(Matricula.Pk_MatriculaColumn, "IDMatricula", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(EncarregadoEducacao.NomeColumn, "NomeEE", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(EncarregadoEducacao.EmailColumn, "EmailEE", SubSonic.AggregateFunction.GroupBy)) _
                                        .From(OfertaTurno.Schema) _
                                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                        .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                        .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                        .LeftOuterJoin(EncarregadoEducacao.Pk_EncarregadoEducacaoColumn, Matricula.EncarregadoEducacaoColumn) _
                                        .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma)

        ds = qSelect.ExecuteDataSet()


        Dim uService = New UtilService
        For Each drAluno As DataRow In ds.Tables(0).Rows
            Dim cAluno As New DALIDENT.IdentAluno(CInt(drAluno("IDAluno")))
            Dim emailAluno, emailEE, NomeEE As String
            emailAluno = ""
            emailEE = ""
            NomeEE = ""

            'email do aluno.
            emailAluno = cAluno.Email

            If drAluno("NomeEE") IsNot DBNull.Value Then
                NomeEE = drAluno("NomeEE")
            End If

            If drAluno("EmailEE") IsNot DBNull.Value Then
                emailEE = drAluno("EmailEE")
            End If

            ' Trim makes whitespace-only addresses count as empty.
            If Trim(emailAluno) <> "" Or Trim(emailEE) <> "" Then

                Dim idade As Integer = 0

                If cAluno.NascimentoHasValue Then
                    ' Age is computed against the current time. It stays 0 when no birth date is
                    ' stored.
                    idade = uService.CalculaIdade(cAluno.Nascimento, DateTime.Now)
                End If

                lRes.Add(New DTOAlunoTurmaParaEmail(drAluno("NumeroOrdem"), _
                                                    drAluno("IDAluno"), _
                                                    cAluno.Nome, _
                                                    cAluno.NumeroProcesso, idade, _
                                                    drAluno("IDMatricula"), _
                                                    emailAluno, NomeEE, emailEE))
            End If
        Next
        lRes.Sort(New ComparadorDTOAlunosTurmaEmail)
        Return lRes

    End Function

    ''' <summary>
    ''' Keys of every shift under every offer of the class. GROUP BY on the key returns each key
    ''' once.
    ''' </summary>
    Public Function DaListaOfertasTurnoTurma(ByVal IDTurma As Integer) As List(Of Integer)
        Dim res As New List(Of Integer)
        Dim ds As DataSet
        Dim agreg(0) As SubSonic.Aggregate

        agreg(0) = New SubSonic.Aggregate(OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", SubSonic.AggregateFunction.GroupBy)

        ds = DB.Select(agreg) _
            .From(OfertaCurricular.Schema) _
            .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
            .ExecuteDataSet

        For Each drOfertaTurno As DataRow In ds.Tables(0).Rows
            res.Add(drOfertaTurno("IDOfertaTurno"))
        Next

        Return res
    End Function

    ''' <summary>
    ''' Reads the class's director and attendance fields. Since the filter is on the class key, the
    ''' list has at most one item and is empty for an unknown class.
    ''' </summary>
    Public Function DaDadosDirectorTurma(ByVal IDTurma As Integer) As List(Of DTODirectorTurma)
        Dim res As New List(Of DTODirectorTurma)

        Dim ds As DataSet = DB.Select(Turma.Columns.DTDiaSemanaAtende, Turma.Columns.Fk_TempoLectivoDTTempoAtende, Turma.Columns.Fk_ProfessorDirectorTurma) _
            .From(Turma.Schema) _
            .Where(Turma.Columns.Pk_Turma).IsEqualTo(IDTurma) _
            .ExecuteDataSet

        Dim lProfessores As List(Of Integer) = DataTables.Distinct(ds.Tables(0), Turma.Columns.Fk_ProfessorDirectorTurma)
        Dim lista As List(Of DALIDENT.Professor) = (New DALIDENT.ProfessorCollection).Where(DALIDENT.Professor.Columns.Pk_Professor, SubSonic.Comparison.In, lProfessores).Load().GetList()

        For Each dr As DataRow In ds.Tables(0).Rows


            Dim DTDiaSemanaAtende As String = ""
            Dim horario As String = ""

            If dr("DTDiaSemanaAtende") IsNot DBNull.Value Then
                ' Weekday numbers 2 to 7 map to Monday to Saturday names. Any other value leaves
                ' the text empty while the raw number is still passed on.
                Select Case CInt(dr("DTDiaSemanaAtende"))
                    Case 2 : DTDiaSemanaAtende = "segunda-feira"
                    Case 3 : DTDiaSemanaAtende = "terça-feira"
                    Case 4 : DTDiaSemanaAtende = "quarta-feira"
                    Case 5 : DTDiaSemanaAtende = "quinta-feira"
                    Case 6 : DTDiaSemanaAtende = "sexta-feira"
                    Case 7 : DTDiaSemanaAtende = "sábado"
                End Select
            End If

            If dr("Fk_TempoLectivoDTTempoAtende") IsNot DBNull.Value Then
                ' 0 means no attendance lesson time was set, so no AnoLectivoTempoLectivo is
                ' loaded and horario stays empty.
                If CInt(dr("Fk_TempoLectivoDTTempoAtende")) <> 0 Then
                    Dim tempoLectivo As New AnoLectivoTempoLectivo(CInt(dr("Fk_TempoLectivoDTTempoAtende")))
                    horario = tempoLectivo.HoraInicio & " às " & tempoLectivo.HoraTermo & " horas"
                End If
            End If

            ' A null director falls back to 0. That matches no loaded teacher, so the name stays
            ' "".
            Dim directorTurmaID As Integer = dr.Try(Turma.Columns.Fk_ProfessorDirectorTurma, 0)
            Dim cDirectorTurma As DALIDENT.Professor = lista.Find(Function(x) x.Pk_Professor = directorTurmaID)
            Dim nomeDAT As String = ""
            If cDirectorTurma IsNot Nothing Then nomeDAT = cDirectorTurma.Nome
            res.Add(New DTODirectorTurma(directorTurmaID, nomeDAT, dr.Try("DTDiaSemanaAtende", 0), DTDiaSemanaAtende, dr.Try("Fk_TempoLectivoDTTempoAtende", 0), horario))
        Next

        Return res
    End Function

End Class
End Namespace
