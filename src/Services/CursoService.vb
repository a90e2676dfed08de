' Answers lookup questions about the curriculum by joining OfertaCurricular, MatrizCurricular,
' Curso, OfertaTurno and ProfessorTurno through SubSonic query builders, and each ID lookup
' returns 0 when nothing matches. Most ID lookups group their selected columns and read only the
' first row, so they return one value even when several rows qualify. DaRegistoCargaHorariaDocente
' builds one DTO per teaching assignment of a professor in a school year. It calls
' VerificaDisciplinaTemTurno to decide whether to show the shift number, and reads any stored
' teaching load. GravaRegistoCargaHorariaDocente takes such a list back and saves each entry, so
' the key carried in each DTO links the read and the write.
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL.DAL
Imports SubSonic

Namespace Services
''' <summary>
''' Has no fields, so every method works only from its arguments and the database.
''' </summary>
Public Class CursoService

    ''' <summary>
    ''' Walks from turma to OfertaCurricular, then MatrizCurricular, then Curso. Grouping by course
    ''' and turma collapses the many offers of one turma into one row per course, and only the first
    ''' row's course is returned.
    ''' </summary>
    Public Function DaIDCursoPelaTurma(ByVal IDTurma As Integer) As Integer

        Dim dt As DataTable = DB.Select(New Aggregate(Curso.Pk_CursoColumn, "IDCurso", AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy)).From(OfertaCurricular.Schema) _
        .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
        .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
        .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
        .ExecuteDataSet().Tables(0)

        ' Returns 0 both for a turma with no offers and for a null first column, so callers cannot
        ' tell these cases apart.
        If dt.Rows.Count = 0 OrElse dt.Rows(0)(0) Is DBNull.Value Then
            Return 0
        End If

        Return dt.Rows(0)(0)


    End Function

    ''' <summary>
    ''' Filtering on the offer's primary key and joining its single matrix reference leaves at most
    ''' one row, whose discipline is returned.
    ''' </summary>
    Public Function DaIDDisciplinaPelaOfertaCurricular(ByVal IDOferta As Integer) As Integer
        Dim dt As DataTable = DB.Select(New Aggregate(MatrizCurricular.Fk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Pk_OfertaCurricularColumn, AggregateFunction.GroupBy)).From(OfertaCurricular.Schema) _
          .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
         .Where(OfertaCurricular.Columns.Pk_OfertaCurricular).IsEqualTo(IDOferta) _
         .ExecuteDataSet().Tables(0)

        ' An unknown offer gives 0 instead of an exception from reading a missing row.
        If dt.Rows.Count = 0 Then
            Return 0
        End If

        Return dt.Rows(0)("IDDisciplina")

    End Function

    ''' <summary>
    ''' Uses the same join and filter as DaIDDisciplinaPelaOfertaCurricular but returns the matrix
    ''' key itself, or 0 when the offer does not exist.
    ''' </summary>
    Public Function DaIDMatrizCurricularPelaOfertaCurricular(ByVal IDOferta As Integer) As Integer
        Dim dt As DataTable = DB.Select(New Aggregate(MatrizCurricular.Pk_MatrizCurricularColumn, "IDMatriz", AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Pk_OfertaCurricularColumn, AggregateFunction.GroupBy)).From(OfertaCurricular.Schema) _
          .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
         .Where(OfertaCurricular.Columns.Pk_OfertaCurricular).IsEqualTo(IDOferta) _
         .ExecuteDataSet().Tables(0)

        If dt.Rows.Count = 0 Then
            Return 0
        End If

        Return dt.Rows(0)("IDMatriz")

    End Function

    ''' <summary>
    ''' Does the reverse of the previous lookup: given a matrix row and a turma, it finds the offer
    ''' linking them, and the first returned row wins if several match.
    ''' </summary>
    Public Function DaIDOfertaCurricularPelaMatrizCurricular(ByVal IDMatriz As Integer, ByVal IDTurma As Integer) As Integer
        Dim dt As DataTable = DB.Select(New Aggregate(OfertaCurricular.Pk_OfertaCurricularColumn, "IDOfertaCurricular", AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy)).From(OfertaCurricular.Schema) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
           .Where(MatrizCurricular.Columns.Pk_MatrizCurricular).IsEqualTo(IDMatriz).And(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
           .ExecuteDataSet().Tables(0)

        If dt.Rows.Count = 0 Then
            Return 0
        End If

        Return dt.Rows(0)("IDOfertaCurricular")

    End Function

    ''' <summary>
    ''' Finds the matrix row a turma uses for a discipline. Grouping yields one row per matrix, and
    ''' the first is returned, or 0 if the turma has no offer for that discipline.
    ''' </summary>
    Public Function DaIDMatrizCurricularPelaTurmaDisciplina(ByVal IDTurma As Integer, ByVal IDDisciplina As Integer) As Integer
        Dim dt As DataTable = DB.Select(New Aggregate(MatrizCurricular.Pk_MatrizCurricularColumn, "IDMatriz", AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), New Aggregate(MatrizCurricular.Fk_DisciplinaColumn, AggregateFunction.GroupBy)).From(OfertaCurricular.Schema) _
              .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
             .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina) _
             .ExecuteDataSet().Tables(0)

        If dt.Rows.Count = 0 Then
            Return 0
        End If

        Return dt.Rows(0)("IDMatriz")
    End Function

    ''' <summary>
    ''' Returns True when the OfertaCurricular owning this shift has more than one OfertaTurno. For
    ''' example, shifts 1 and 2 under the same offer give Count 2 and True, while a lone shift gives
    ''' False.
    ''' </summary>
    Public Function VerificaDisciplinaTemTurno(ByVal IDOfertaTurno As Integer) As Boolean

        ' Loads the shift only to learn its parent offer, so each call costs two queries.
        Dim Oferta As OfertaTurno = New OfertaTurno(IDOfertaTurno)

        Dim listaTurnos As OfertaTurnoCollection = New OfertaTurnoCollection().Where(OfertaTurno.Columns.Fk_OfertaCurricular, Oferta.Fk_OfertaCurricular).Load()

        If listaTurnos.Count > 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Starts from ProfessorTurno so that only shifts with this professor assigned, for this
    ''' discipline and turma, are listed.
    ''' </summary>
    Public Function DaListaIDOfertaTurnoDisciplinaComTurnos(ByVal IDDisciplina As Integer, ByVal IDTurma As Integer, ByVal IDProfessor As Integer) As List(Of Integer)

        Dim dt As DataTable = DB.Select(New Aggregate(OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), New Aggregate(MatrizCurricular.Fk_DisciplinaColumn, AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy)).From(ProfessorTurno.Schema) _
             .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn) _
             .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
             .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina).And(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor) _
            .ExecuteDataSet().Tables(0)

        ' The grouped rows also carry the turma, discipline and professor columns, so Distinct
        ' reduces them to the shift keys alone.
        Return InovarMais.Core.Extensions.Data.DataTables.Distinct(dt, "IDOfertaTurno").ToList()

    End Function

    ''' <summary>
    ''' Collects every professor assigned to any shift of the turma whose matrix belongs to the
    ''' course, keyed by professor ID with the name as value.
    ''' </summary>
    Public Function DaListaProfessoresDoCurso(ByVal IDCurso As Integer, ByVal IDTurma As Integer, ByVal IDEscola As Integer) As Dictionary(Of Integer, String)

        Dim TurmaServ As New TurmaService()

        Dim Lista As New Dictionary(Of Integer, String)

        Dim dtProfessores As DataTable = DB.Select(New Aggregate(ProfessorTurno.Fk_ProfessorColumn, "IDProfessor", AggregateFunction.GroupBy)).From(ProfessorTurno.Schema) _
              .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn) _
              .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
              .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
             .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
             .And(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(IDCurso) _
             .ExecuteDataSet().Tables(0)

        ' The distinct IDs feed the In filter below, so each professor is loaded once.
        Dim ListaIDProf As List(Of Integer) = InovarMais.Core.Extensions.Data.DataTables.Distinct(dtProfessores, "IDProfessor")

        Dim ListaProf As List(Of InovarRecorrenteDAL.DALIDENT.Professor) = New InovarRecorrenteDAL.DALIDENT.ProfessorCollection().Where(InovarRecorrenteDAL.DALIDENT.Professor.Columns.Pk_Professor, SubSonic.Comparison.In, ListaIDProf).Load().GetList()

        For Each Prof As InovarRecorrenteDAL.DALIDENT.Professor In ListaProf

            ' Indexer assignment overwrites rather than throwing if a key repeats.
            Lista(Prof.Pk_Professor) = Prof.Nome

        Next

        Return Lista

    End Function

    ''' <summary>
    ''' Produces one DTO per grouped combination of turma, shift, discipline and course that the
    ''' professor teaches in the given year. The rows come sorted by year, turma designation and
    ''' course name, and each DTO is filled with the stored load when one exists.
    ''' </summary>
    Public Function DaRegistoCargaHorariaDocente(ByVal IDProfessor As Integer, ByVal AnoLectivo As Integer) As List(Of DTOCargaHorariaDocentes)

        Dim Lista As New List(Of DTOCargaHorariaDocentes)

        Dim dp As DataTable = DB.Select(New Aggregate(Turma.Pk_TurmaColumn, "IDTurma", AggregateFunction.GroupBy), New Aggregate(Turma.DesignacaoColumn, "Turma", AggregateFunction.GroupBy), New Aggregate(Turma.Fk_AnoColumn, "IDAno", AggregateFunction.GroupBy), New Aggregate(OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), _
                                         New Aggregate(OfertaTurno.NumeroColumn, "NumeroOfertaTurno", AggregateFunction.GroupBy), New Aggregate(Disciplina.Pk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), New Aggregate(Disciplina.NomeExtensoColumn, "Disciplina", AggregateFunction.GroupBy), _
                                         New Aggregate(Curso.NomeColumn, "Curso", AggregateFunction.GroupBy), New Aggregate(MatrizCurricular.Fk_ComponenteFormacaoColumn, "IDComponenteFormacao", AggregateFunction.GroupBy), New Aggregate(MatrizCurricular.Fk_GrupoOpcaoDisciplinarColumn, "IDGrupoOpcaoDisciplinar", AggregateFunction.GroupBy), _
                                         New Aggregate(ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy), New Aggregate(Turma.AnoLectivoColumn, AggregateFunction.GroupBy)) _
                                         .From(ProfessorTurno.Schema).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn) _
                                         .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                         .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                                         .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                         .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                                         .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                                         .Where(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor).And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo) _
                                         .OrderAsc(Turma.Columns.Fk_Ano, Turma.Columns.Designacao, Curso.Columns.Nome) _
                                         .ExecuteDataSet().Tables(0)

        For Each dr As DataRow In dp.Rows


            Dim Ano As String = ""
            Dim Turma As String = ""
            Dim Curso As String = ""
            Dim Disc As String = ""

            Dim IDTurma As Integer = 0
            Dim IDDisciplina As Integer = 0
            Dim IDTurno As Integer = 0
            Dim IDCargaHoraria As Integer = 0

            Dim Carga As Double = 0

            ' Only the values 14, 15 and 16 get a label, and any other value leaves Ano empty.
            Select Case CType(dr("IDAno"), Integer)
                Case 14
                    Ano = "1(10) "

                Case 15
                    Ano = "2(11) "

                Case 16
                    Ano = "3(12) "

            End Select

            Turma = CType(dr("Turma"), String)
            IDTurma = CType(dr("IDTurma"), Integer)

            Dim vIDComp As Integer = 0
            Dim vTexto As String = ""

            ' The suffix requires a non-null component. It is added only for component 14 with a
            ' group option set.
            If Not dr("IDComponenteFormacao") Is DBNull.Value Then

                Dim Check As Boolean = CType(dr("IDComponenteFormacao"), Integer) = 14 And Not dr("IDGrupoOpcaoDisciplinar") Is DBNull.Value

                If Check Then
                    vTexto = " - F. Científica"
                End If

            End If


            ' The shift number is shown only when the offer has several shifts. For example,
            ' discipline "Matemática" with NumeroOfertaTurno 2 and the suffix becomes "Matemática
            ' (T2) - F. Científica".
            Dim VerificaTurno As Boolean = VerificaDisciplinaTemTurno(dr("IDOfertaTurno"))

            If VerificaTurno Then
                Disc = CStr(dr("Disciplina")) & " (T" & CStr(dr("NumeroOfertaTurno")) & ")" & vTexto
            Else
                Disc = CStr(dr("Disciplina")) & vTexto
            End If

            IDDisciplina = CType(dr("IDDisciplina"), Integer)
            IDTurno = CType(dr("IDOfertaTurno"), Integer)

            Curso = CType(dr("Curso"), String)

            ' Looks up a stored load matching professor, discipline, turma and shift. This query
            ' runs once for every assignment row.
            Dim dtCarga As DataTable = DB.Select().From(ProfessorCargaHorarium.Schema).Where(ProfessorCargaHorarium.Columns.Fk_Professor).IsEqualTo(IDProfessor) _
                .And(ProfessorCargaHorarium.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina).And(ProfessorCargaHorarium.Columns.Fk_Turma).IsEqualTo(IDTurma) _
                .And(ProfessorCargaHorarium.Columns.Fk_OfertaTurno).IsEqualTo(IDTurno) _
                .ExecuteDataSet().Tables(0)

            InovarMais.Core.Extensions.Data.DataTables.UnNullify(dtCarga)

            ' With no stored row, IDCargaHoraria and Carga stay 0; with several, the last row read
            ' wins.
            For Each dr2 As DataRow In dtCarga.Rows
                IDCargaHoraria = CType(dr2("PK_ProfessorCargaHoraria"), Integer)
                Carga = CType(dr2("CargaHoraria"), Double)
            Next

            ' A key of 0 marks an assignment with no stored load row, and that key travels back to
            ' GravaRegistoCargaHorariaDocente.
            Lista.Add(New DTOCargaHorariaDocentes(IDCargaHoraria, IDTurma, IDDisciplina, IDTurno, IDProfessor, Ano, Turma, Curso, Disc, Carga))

        Next


        Return Lista


    End Function

    ''' <summary>
    ''' Writes back a list in the shape produced by DaRegistoCargaHorariaDocente, saving each entry
    ''' in turn.
    ''' </summary>
    Public Sub GravaRegistoCargaHorariaDocente(ByVal Lista As List(Of DTOCargaHorariaDocentes))

        Dim CargaH As ProfessorCargaHorarium

        For Each L As DTOCargaHorariaDocentes In Lista
            ' The DTO's key chooses the record to load, and all five fields below are then
            ' replaced with the DTO's values before saving.
            CargaH = New ProfessorCargaHorarium(L.PK_CargaHorariaProfessor)
            CargaH.Fk_Professor = L.FK_Professor
            CargaH.Fk_Turma = L.FK_Turma
            CargaH.Fk_Disciplina = L.FK_Disciplina
            CargaH.Fk_OfertaTurno = L.FK_OfertaTurno
            CargaH.CargaHoraria = L.Carga_Horaria
            CargaH.Save()
        Next

    End Sub


    ''' <summary>
    ''' Returns each discipline used by at least one matrix of a course whose CursoOficial is 0.
    ''' </summary>
    Public Function DaListaDisciplinas() As List(Of InovarRecorrenteDAL.DAL.Disciplina)

        Dim dt As DataTable = DB.Select().From(MatrizCurricular.Schema) _
                .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn).Where(Curso.Columns.CursoOficial).IsEqualTo(0) _
                .ExecuteDataSet().Tables(0)

        ' Several matrices can share a discipline, so the keys are made distinct before the In
        ' filter.
        Dim Codigos As List(Of Integer) = InovarMais.Core.Extensions.Data.DataTables.Distinct(Of Integer)(dt, MatrizCurricular.Columns.Fk_Disciplina)

        Return DB.Select().From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(Codigos).ExecuteAsCollection(Of DisciplinaCollection)().GetList()

    End Function

End Class
End Namespace
