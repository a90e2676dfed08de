' Reads a student's habilitation records for a course, with each discipline's module grades and
' situations, and turns them into menu DTOs that have nine module slots per discipline; it also
' writes edited module situations back. The constructor caches one course's curricular rows in a
' DataTable, and only VerificaDisciplinaOferecidaNoAno reads that table. The two
' DaRegistosDaMatriculaHabilitacao methods find the course from the enrolment's class, load the
' habilitation's disciplines, then load all their modules in one In query, and build the DTOs. The
' second version hands the building to GeraListaDisciplinas and also merges in disciplines from
' the student's other habilitations. GuardaSituacaoHabilitacoes takes one such DTO back and saves
' three of its slots.
Imports InovarRecorrenteDAL
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports RecorrenteService.DALDTOs

Namespace Services
Public Class CursoRecorrenteService
    ''' <summary>
    ''' Cached rows for the course given to the constructor, one row per
    ''' Curso–MatrizCurricular–DistribuicaoCurricular join result, so a discipline appears once for
    ''' each year it is distributed in.
    ''' </summary>
    Private curso As DataTable

    Public Sub New(idCurso As Integer)
        ' The inner joins drop courses with no matrix and matrix rows with no distribution, so an
        ' unknown idCurso or a course without a curriculum gives an empty table, and every later
        ' check then returns False.
        curso = DAL.DB.Select(DAL.Curso.Columns.Pk_Curso, DAL.Curso.Columns.Nome, DAL.Curso.Columns.CodigoInterno, DAL.MatrizCurricular.Columns.Pk_MatrizCurricular, DAL.MatrizCurricular.Columns.Fk_Disciplina,
                              DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, DAL.DistribuicaoCurricular.Columns.Pk_DistribuicaoCurricular, DAL.DistribuicaoCurricular.Columns.Ano).From(DAL.Curso.Schema) _
                            .InnerJoin(DAL.MatrizCurricular.Fk_CursoColumn, DAL.Curso.Pk_CursoColumn).InnerJoin(DAL.DistribuicaoCurricular.Fk_MatrizCurricularColumn, DAL.MatrizCurricular.Pk_MatrizCurricularColumn) _
                            .Where(DAL.Curso.Columns.Pk_Curso).IsEqualTo(idCurso).ExecuteDataSet().Tables(0)
        ' UnNullify runs once here, before any filtering, so the Select in
        ' VerificaDisciplinaOferecidaNoAno works on the processed table rather than the raw query
        ' result.
        curso.UnNullify()
    End Sub

    ''' <summary>
    ''' Returns True when at least one cached row matches the discipline, the option group and the
    ''' year together, with all three in the same row.
    ''' </summary>
    Public Function VerificaDisciplinaOferecidaNoAno(idDisciplina As Integer, idGrupo As Integer, idComp As Integer, ano As Integer) As Boolean
        ' The filter is DataTable.Select syntax built by joining the DAL column names with the
        ' integer arguments, so every comparison is a plain numeric equality.
        Dim arr As DataRow() = curso.Select(DAL.MatrizCurricular.Columns.Fk_Disciplina & " = " & idDisciplina & " AND " & DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " = " & idGrupo _
                                                & " AND " & DAL.DistribuicaoCurricular.Columns.Ano & " = " & ano)
        Return arr.Length > 0
    End Function

    ''' <summary>
    ''' Builds one menu entry per discipline of the student's habilitation in the official course
    ''' tied to the enrolment's class. It returns the empty list as soon as a lookup fails: no offer
    ''' for the class, no official course or no habilitation.
    ''' </summary>
    Public Function DaRegistosDaMatriculaHabilitacao(matricula As DALDTOs.DTOMatriculaNew) As List(Of DALDTOs.DTOMenuMatriculaNew)
        Dim menuList As New List(Of DALDTOs.DTOMenuMatriculaNew)
        'por cada disciplina
        'ir buscar nota
        Dim turma As Integer = matricula.FK_Turma
        ' Goes from the class through its curricular offers and matrix to the course's internal
        ' code; DISTINCT collapses repeated offers so that each code appears once.
        Dim oti As DataTable = DAL.DB.Select("DISTINCT " & DAL.Curso.Columns.CodigoInterno).From(DAL.OfertaCurricular.Schema).InnerJoin(DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn) _
            .InnerJoin(DAL.Curso.Pk_CursoColumn, DAL.MatrizCurricular.Fk_CursoColumn) _
            .Where(DAL.OfertaCurricular.Fk_TurmaColumn).IsEqualTo(turma).ExecuteDataSet.Tables(0)
        If oti.Rows.Count = 0 Then Return menuList
        ' When the class's offers span several codes, only the first returned row is used, and the
        ' database decides that order.
        Dim idCursoCodigoInterno As Integer = CInt(oti.Rows(0)(0))
        ' This local curso hides the class field inside this method. It picks the course with that
        ' internal code whose CursoOficial is non-zero, so a class linked to a non-official course
        ' still resolves to the official one that shares its code.
        Dim curso = DAL.DB.Select().From(DAL.Curso.Schema).Where(DAL.Curso.Columns.CodigoInterno).IsEqualTo(idCursoCodigoInterno) _
        .And(DAL.Curso.Columns.CursoOficial).IsNotEqualTo(0).ExecuteSingle(Of DAL.Curso)()
        If curso Is Nothing Then Return menuList
        Dim habilitacao = DAL.DB.Select().From(DAL.HabilitacoesRecorrente.Schema).Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(matricula.FK_Aluno) _
            .And(DAL.HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(curso.Pk_Curso).ExecuteSingle(Of DAL.HabilitacoesRecorrente)()
        If habilitacao Is Nothing Then Return menuList
        Dim Ldisc = New DAL.HabilitacoesRecorrenteDisciplinaCollection().Where(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, habilitacao.Pk_HabilitacoesRecorrente).Load().GetList()
        ' Collects the distinct habilitation-discipline keys so that all modules can be fetched in
        ' one In query instead of one query per discipline.
        Dim lis1 As IEnumerable(Of Integer) = Ldisc.Distinct(Of Integer)(DAL.HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
        'todos os módulos
        Dim Lmodulos As List(Of DAL.HabilitacoesRecorrenteDisciplinasModulo) = DAL.DB.Select().From(DAL.HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(lis1).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinasModuloCollection)().GetList()
        ' Situations are loaded once and searched in memory inside the loop, to turn a situation
        ' id into its abbreviation.
        Dim lSit As List(Of DAL.SituacaoMatricula) = (New DAL.SituacaoMatriculaCollection).Load.GetList()
        For Each dt In Ldisc
            Dim Fk_Disciplina As Integer = dt.Fk_Disciplina
            Dim Fk_Grupo As Integer = dt.Fk_GrupoOpcaoDisciplina
            Dim Fk_Hab = dt.Pk_HabilitacoesRecorrenteDisciplinas
            Dim Fk_Comp As Integer = dt.Fk_Componente
            'verificar se existe matrícula nesta disciplina
            Dim disc = matricula.ListaDisciplinasMatricula.Find(Function(x) x.PK_Disciplina = Fk_Disciplina And x.FK_GrupoOpcaoDisciplinar = Fk_Grupo)
            'se não houver não mostrar notas
            Dim exiteMatricula As Boolean = True
            Dim numeroTurno As Integer = 0
            Dim idLinhaMatricula As Integer = 0
            ' A discipline with no enrolment line for the same discipline and option group still
            ' gets an entry, with line id 0, shift number 0 and exiteMatricula False.
            If (disc Is Nothing) Then
                exiteMatricula = False
            Else
                idLinhaMatricula = disc.FK_LinhaMatricula
                ' The shift number comes from the OfertaTurno built from the enrolment line's
                ' shift-offer id.
                Dim ofer As New DAL.OfertaTurno(disc.FK_OfertaTurno)
                numeroTurno = ofer.Numero
            End If
            ' These are the modules of this discipline in the order the module query returned
            ' them, and that order decides which slot each module fills below.
            Dim Rmodulos As List(Of DAL.HabilitacoesRecorrenteDisciplinasModulo) = Lmodulos.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = Fk_Hab)

            ' The template has zero ids, empty text and a fixed placeholder date. Each slot gets
            ' its own Clone, so the nine slots are separate objects.
            Dim Mmodulo1 = New DTOMenuMatriculaModuloNew(0, 0, 0, New Date(1900, 1, 1), 0, "", False)
            Dim M1modulo1 = Mmodulo1.Clone()
            Dim M1modulo2 = Mmodulo1.Clone()
            Dim M1modulo3 = Mmodulo1.Clone()
            Dim M2modulo1 = Mmodulo1.Clone()
            Dim M2modulo2 = Mmodulo1.Clone()
            Dim M2modulo3 = Mmodulo1.Clone()
            Dim M3modulo1 = Mmodulo1.Clone()
            Dim M3modulo2 = Mmodulo1.Clone()
            Dim M3modulo3 = Mmodulo1.Clone()

            'loop pelos módulos
            Dim ultimo As Integer = Rmodulos.Count - 1
            For i = 0 To ultimo
                Dim N1 As Double = Rmodulos(i).Nota
                ' CInt rounds to the nearest integer with ties going to even, so a grade of 14.5
                ' is shown and stored as 14 and a grade of 15.5 as 16.
                Dim nota As String = New UtilService().IfZeroReturnVal(CInt(N1), "")
                ' A zero grade is replaced by the abbreviation of the module's own situation when
                ' that situation is non-zero; otherwise the text stays as IfZeroReturnVal returned
                ' it.
                If Rmodulos(i).Nota = 0 Then
                    Dim idLinha = i
                    Dim Fk_Situacao As Integer = Rmodulos(idLinha).Fk_Situacao
                    If Fk_Situacao <> 0 Then
                        nota = lSit.Find(Function(x) x.Pk_SituacaoMatricula = Rmodulos(idLinha).Fk_Situacao).Abreviatura
                    End If
                End If
                Dim Mmodulo As DTOMenuMatriculaModuloNew = New DTOMenuMatriculaModuloNew(Rmodulos(i).Pk_HabilitacoesRecorrenteDisciplinasModulos, Rmodulos(i).Fk_Modulo, CInt(Rmodulos(i).Nota), Rmodulos(i).DataNota, Rmodulos(i).Fk_Situacao, nota, Rmodulos(i).NotaEquivalencia)

                ' Select Case True takes the first case whose condition holds. Three modules
                ' (ultimo 2) fill the M3 slots, six (ultimo 5) fill M1 then M2, and nine (ultimo
                ' 8) fill M1, M2 and M3 in order. For example, the fifth of six modules (i 4) goes
                ' to M2modulo2. Any other count matches no case, so every slot keeps the
                ' placeholder.
                Select Case True
                    Case ultimo = 2 And i = 0
                        M3modulo1 = Mmodulo
                    Case ultimo = 2 And i = 1
                        M3modulo2 = Mmodulo
                    Case ultimo = 2 And i = 2
                        M3modulo3 = Mmodulo
                    Case ultimo = 5 And i = 0
                        M1modulo1 = Mmodulo
                    Case ultimo = 5 And i = 1
                        M1modulo2 = Mmodulo
                    Case ultimo = 5 And i = 2
                        M1modulo3 = Mmodulo
                    Case ultimo = 5 And i = 3
                        M2modulo1 = Mmodulo
                    Case ultimo = 5 And i = 4
                        M2modulo2 = Mmodulo
                    Case ultimo = 5 And i = 5
                        M2modulo3 = Mmodulo
                    Case ultimo = 8 And i = 0
                        M1modulo1 = Mmodulo
                    Case ultimo = 8 And i = 1
                        M1modulo2 = Mmodulo
                    Case ultimo = 8 And i = 2
                        M1modulo3 = Mmodulo
                    Case ultimo = 8 And i = 3
                        M2modulo1 = Mmodulo
                    Case ultimo = 8 And i = 4
                        M2modulo2 = Mmodulo
                    Case ultimo = 8 And i = 5
                        M2modulo3 = Mmodulo
                    Case ultimo = 8 And i = 6
                        M3modulo1 = Mmodulo
                    Case ultimo = 8 And i = 7
                        M3modulo2 = Mmodulo
                    Case ultimo = 8 And i = 8
                        M3modulo3 = Mmodulo
                End Select
            Next

            ' Each entry carries the habilitation's discipline, group, component, name and final
            ' classification, plus the nine slots, which hold placeholders where no module was
            ' placed.
            menuList.Add(New DTOMenuMatriculaNew(idLinhaMatricula, matricula.PK_Matricula, dt.Fk_Disciplina, dt.Fk_GrupoOpcaoDisciplina, dt.Fk_Componente, dt.NomeDisciplina, numeroTurno, exiteMatricula, dt.ClassificacaoFinal, M1modulo1,
                                                 M1modulo2, M1modulo3, M2modulo1, M2modulo2, M2modulo3, M3modulo1, M3modulo2, M3modulo3))
        Next
        Return menuList
    End Function

    ''' <summary>
    ''' Writes back the Fk_Situacao of three module slots chosen by idAno: 14 uses Modulo10_*, 15
    ''' uses Modulo11_* and 16 uses Modulo12_*. Any other idAno leaves every id at 0, so nothing is
    ''' added and the batch is empty.
    ''' </summary>
    Public Sub GuardaSituacaoHabilitacoes(hab As DALDTOs.DTOMenuMatriculaNew, idAno As Integer)
        Dim c As New DAL.HabilitacoesRecorrenteDisciplinasModuloCollection
        Dim id1 As Integer = 0
        Dim id2 As Integer = 0
        Dim id3 As Integer = 0
        Dim sit1 As Integer = 0
        Dim sit2 As Integer = 0
        Dim sit3 As Integer = 0
        Select Case idAno
            Case 14
                id1 = hab.Modulo10_1.Pk_HabModulo
                id2 = hab.Modulo10_2.Pk_HabModulo
                id3 = hab.Modulo10_3.Pk_HabModulo
                sit1 = hab.Modulo10_1.Fk_Situacao
                sit2 = hab.Modulo10_2.Fk_Situacao
                sit3 = hab.Modulo10_3.Fk_Situacao
            Case 15
                id1 = hab.Modulo11_1.Pk_HabModulo
                id2 = hab.Modulo11_2.Pk_HabModulo
                id3 = hab.Modulo11_3.Pk_HabModulo
                sit1 = hab.Modulo11_1.Fk_Situacao
                sit2 = hab.Modulo11_2.Fk_Situacao
                sit3 = hab.Modulo11_3.Fk_Situacao
            Case 16
                id1 = hab.Modulo12_1.Pk_HabModulo
                id2 = hab.Modulo12_2.Pk_HabModulo
                id3 = hab.Modulo12_3.Pk_HabModulo
                sit1 = hab.Modulo12_1.Fk_Situacao
                sit2 = hab.Modulo12_2.Fk_Situacao
                sit3 = hab.Modulo12_3.Fk_Situacao
        End Select
        ' Each module object is created from its key, and only Fk_Situacao is set on it before
        ' saving.
        Dim modulo1 As New DAL.HabilitacoesRecorrenteDisciplinasModulo(id1)
        modulo1.Fk_Situacao = sit1
        Dim modulo2 As New DAL.HabilitacoesRecorrenteDisciplinasModulo(id2)
        modulo2.Fk_Situacao = sit2
        Dim modulo3 As New DAL.HabilitacoesRecorrenteDisciplinasModulo(id3)
        modulo3.Fk_Situacao = sit3
        ' Slots whose key is 0, the placeholder value the DTO builders use, are skipped so that no
        ' row is written for an empty slot.
        If id1 <> 0 Then c.Add(modulo1)
        If id2 <> 0 Then c.Add(modulo2)
        If id3 <> 0 Then c.Add(modulo3)
        ' All added modules are saved together in one BatchSave call.
        c.BatchSave()

    End Sub

    ''' <summary>
    ''' Unlike DaRegistosDaMatriculaHabilitacao, this resolves the course through CursoServiceNew,
    ''' builds entries with GeraListaDisciplinas and then appends disciplines from the student's
    ''' habilitations in other courses.
    ''' </summary>
    Public Function DaRegistosDaMatriculaHabilitacao2(matricula As DALDTOs.DTOMatriculaNew) As List(Of DALDTOs.DTOMenuMatriculaNew)
        Dim turma As Integer = matricula.FK_Turma
        Dim cursoF As DAL.Curso = (New CursoServiceNew().DaCursoDaTurma(matricula.FK_Turma))
        Dim cursoOf As DAL.Curso = (New CursoServiceNew).DaCursoOficial(cursoF.CodigoInterno)
        ' If no official course is found, idCursoH stays 0. The main query then looks for Fk_Curso
        ' 0, and the second query takes every habilitation whose course is non-zero.
        Dim idCursoH As Integer = 0
        If (Not cursoOf Is Nothing) Then
            idCursoH = cursoOf.Pk_Curso
        End If
        ' FirstOrDefault keeps only the first habilitation returned for this course. The second
        ' query's IsNotEqualTo leaves out any others for the same course.
        Dim habilitacao = DAL.DB.Select().From(DAL.HabilitacoesRecorrente.Schema).Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(matricula.FK_Aluno) _
            .And(DAL.HabilitacoesRecorrente.Columns.Fk_Curso).IsEqualTo(idCursoH).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteCollection)().FirstOrDefault
        Dim menuList As List(Of DALDTOs.DTOMenuMatriculaNew)
        Dim menuList2 As New List(Of DALDTOs.DTOMenuMatriculaNew)
        If Not habilitacao Is Nothing Then
            Dim Ldisc As List(Of DAL.HabilitacoesRecorrenteDisciplina) = DAL.DB.Select().From(DAL.HabilitacoesRecorrenteDisciplina.Schema).Where(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente) _
                                                             .IsEqualTo(habilitacao.Pk_HabilitacoesRecorrente).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinaCollection)().GetList()
            Dim lis1 As IEnumerable(Of Integer) = Ldisc.Distinct(DAL.HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
            Dim Lmodulos As List(Of DAL.HabilitacoesRecorrenteDisciplinasModulo) = DAL.DB.Select().From(DAL.HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas) _
                                                             .In(lis1).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinasModuloCollection)().GetList()
            ' Entries from the main habilitation go in first, so they take precedence over any
            ' later entry for the same discipline and group.
            menuList2.AddRange(GeraListaDisciplinas(matricula.PK_Matricula, Ldisc, Lmodulos, matricula.ListaDisciplinasMatricula))

        End If
        'tem outras habilitações
        Dim habilitacao2 As DAL.HabilitacoesRecorrenteCollection = DAL.DB.Select().From(DAL.HabilitacoesRecorrente.Schema).Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(
                                                                 matricula.FK_Aluno).And(DAL.HabilitacoesRecorrente.Columns.Fk_Curso).IsNotEqualTo(idCursoH).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteCollection)()
        ' With no other habilitations, the result is just the main habilitation's list, which may
        ' be empty.
        If habilitacao2.Count = 0 Then Return menuList2
        ' One In query loads the disciplines of all the other habilitations at once, and a second
        ' In query loads all of their modules.
        Dim lis12 As IEnumerable(Of Integer) = habilitacao2.Distinct(DAL.HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente)
        Dim Ldisc2 As List(Of DAL.HabilitacoesRecorrenteDisciplina) = DAL.DB.Select().From(DAL.HabilitacoesRecorrenteDisciplina.Schema).Where(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente) _
                                                      .In(lis12).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinaCollection)().GetList()
        Dim lis13 As IEnumerable(Of Integer) = Ldisc2.Distinct(DAL.HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
        Dim Lmodulos2 As List(Of DAL.HabilitacoesRecorrenteDisciplinasModulo) = DAL.DB.Select().From(DAL.HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas) _
                                                                .In(lis13).ExecuteAsCollection(Of DAL.HabilitacoesRecorrenteDisciplinasModuloCollection)().GetList()
        menuList = GeraListaDisciplinas(matricula.PK_Matricula, Ldisc2, Lmodulos2, matricula.ListaDisciplinasMatricula)
        ' An entry from another habilitation is added only if menuList2 has no entry with the same
        ' discipline and option group yet. Because menuList2 grows during this loop, the first
        ' such entry also blocks later duplicates. For example, discipline 7 with group 0 found
        ' once in the main list and twice in other habilitations yields one entry, the main one.
        For Each m In menuList
            Dim Fk_Disciplina As Integer = m.FK_Disciplina
            Dim Fk_Grupo As Integer = m.FK_GrupoOpcaoDisciplinar
            Dim Fk_Comp As Integer = m.FK_Componente
            Dim existe = menuList2.Find(Function(x) x.FK_Disciplina = Fk_Disciplina _
                                             And x.FK_GrupoOpcaoDisciplinar = Fk_Grupo)
            If existe Is Nothing Then menuList2.Add(m)
        Next
        Return menuList2
    End Function

    ''' <summary>
    ''' Shared builder that makes one DTOMenuMatriculaNew per habilitation discipline. It matches
    ''' enrolment lines by discipline and option group, and matches modules by
    ''' habilitation-discipline key, so the module list may cover several habilitations at once.
    ''' </summary>
    Private Function GeraListaDisciplinas(pkMatricula As Integer, habDisciplina As List(Of DAL.HabilitacoesRecorrenteDisciplina), _
                                          habDModulos As List(Of DAL.HabilitacoesRecorrenteDisciplinasModulo), lDisciplinasMatric As List(Of DALDTOs.DTODisciplinasMatriculaNew)) As List(Of DALDTOs.DTOMenuMatriculaNew)
        Dim menuList As New List(Of DALDTOs.DTOMenuMatriculaNew)

        ' Situations are loaded once per call for the abbreviation lookups below.
        Dim lSit As List(Of DAL.SituacaoMatricula) = (New DAL.SituacaoMatriculaCollection).Load.GetList()
        For Each dt In habDisciplina

            Dim Fk_Disciplina As Integer = dt.Fk_Disciplina
            Dim Fk_Grupo As Integer = dt.Fk_GrupoOpcaoDisciplina
            Dim Fk_Hab = dt.Pk_HabilitacoesRecorrenteDisciplinas
            'verificar se existe matrícula nesta disciplina
            Dim disc = lDisciplinasMatric.Find(Function(x) x.PK_Disciplina = Fk_Disciplina And x.FK_GrupoOpcaoDisciplinar = Fk_Grupo)
            'se não houver não mostrar notas
            Dim exiteMatricula As Boolean = True
            Dim numeroTurno As Integer = 0
            Dim idLinhaMatricula As Integer = 0
            If (disc Is Nothing) Then
                exiteMatricula = False
            Else
                idLinhaMatricula = disc.FK_LinhaMatricula
                Dim ofer As New DAL.OfertaTurno(disc.FK_OfertaTurno)
                numeroTurno = ofer.Numero
            End If
            ' habDModulos can hold modules of many disciplines; this filter keeps those of the
            ' current discipline in list order.
            Dim Rmodulos As List(Of DAL.HabilitacoesRecorrenteDisciplinasModulo) = habDModulos.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = Fk_Hab)

            Dim Mmodulo1 = New DTOMenuMatriculaModuloNew(0, 0, 0, New Date(1900, 1, 1), 0, "", False)
            Dim M1modulo1 = Mmodulo1.Clone()
            Dim M1modulo2 = Mmodulo1.Clone()
            Dim M1modulo3 = Mmodulo1.Clone()
            Dim M2modulo1 = Mmodulo1.Clone()
            Dim M2modulo2 = Mmodulo1.Clone()
            Dim M2modulo3 = Mmodulo1.Clone()
            Dim M3modulo1 = Mmodulo1.Clone()
            Dim M3modulo2 = Mmodulo1.Clone()
            Dim M3modulo3 = Mmodulo1.Clone()

            'loop pelos módulos
            Dim ultimo As Integer = Rmodulos.Count - 1
            For i = 0 To ultimo
                Dim N1 As Double = Rmodulos(i).Nota
                Dim nota As String = New UtilService().IfZeroReturnVal(CInt(N1), "")
                ' Unlike the first builder, a zero grade gets a situation abbreviation only when
                ' an enrolment line exists and that line's situation is 2, 3 or 4; otherwise the
                ' text stays as IfZeroReturnVal returned it.
                If Rmodulos(i).Nota = 0 Then
                    Dim idLinha = i
                    If (Not (disc Is Nothing)) AndAlso disc.FK_Situacao.IsIn({2, 3, 4}) Then
                        Dim Fk_Situacao As Integer = Rmodulos(idLinha).Fk_Situacao
                        ' The module's own situation comes first, and the enrolment line's
                        ' situation is used only when the module's is 0. For example, a module
                        ' situation of 0 with a line situation of 3 shows the abbreviation of
                        ' situation 3.
                        If Fk_Situacao = 0 Then Fk_Situacao = disc.FK_Situacao
                        nota = lSit.Find(Function(x) x.Pk_SituacaoMatricula = Fk_Situacao).Abreviatura
                    End If
                End If
                Dim Mmodulo As DTOMenuMatriculaModuloNew = New DTOMenuMatriculaModuloNew(Rmodulos(i).Pk_HabilitacoesRecorrenteDisciplinasModulos, Rmodulos(i).Fk_Modulo, CInt(Rmodulos(i).Nota), Rmodulos(i).DataNota, Rmodulos(i).Fk_Situacao, nota, Rmodulos(i).NotaEquivalencia)

                ' Discipline 810 ignores the module count: its first three modules fill the M1
                ' slots by position, and any further modules are not placed.
                If Fk_Disciplina = 810 Then
                    Select Case i
                        Case 0
                            M1modulo1 = Mmodulo
                        Case 1
                            M1modulo2 = Mmodulo
                        Case 2
                            M1modulo3 = Mmodulo
                    End Select
                Else
                    ' Placement here matches the first builder: three modules fill M3, six fill M1
                    ' and M2, nine fill all three groups in order, and any other count leaves the
                    ' placeholders.
                    Select Case True
                        Case ultimo = 2 And i = 0
                            M3modulo1 = Mmodulo
                        Case ultimo = 2 And i = 1
                            M3modulo2 = Mmodulo
                        Case ultimo = 2 And i = 2
                            M3modulo3 = Mmodulo
                        Case ultimo = 5 And i = 0
                            M1modulo1 = Mmodulo
                        Case ultimo = 5 And i = 1
                            M1modulo2 = Mmodulo
                        Case ultimo = 5 And i = 2
                            M1modulo3 = Mmodulo
                        Case ultimo = 5 And i = 3
                            M2modulo1 = Mmodulo
                        Case ultimo = 5 And i = 4
                            M2modulo2 = Mmodulo
                        Case ultimo = 5 And i = 5
                            M2modulo3 = Mmodulo
                        Case ultimo = 8 And i = 0
                            M1modulo1 = Mmodulo
                        Case ultimo = 8 And i = 1
                            M1modulo2 = Mmodulo
                        Case ultimo = 8 And i = 2
                            M1modulo3 = Mmodulo
                        Case ultimo = 8 And i = 3
                            M2modulo1 = Mmodulo
                        Case ultimo = 8 And i = 4
                            M2modulo2 = Mmodulo
                        Case ultimo = 8 And i = 5
                            M2modulo3 = Mmodulo
                        Case ultimo = 8 And i = 6
                            M3modulo1 = Mmodulo
                        Case ultimo = 8 And i = 7
                            M3modulo2 = Mmodulo
                        Case ultimo = 8 And i = 8
                            M3modulo3 = Mmodulo
                    End Select
                End If
            Next

            ' pkMatricula comes from the caller, so entries built from other habilitations still
            ' carry the current enrolment's key.
            menuList.Add(New DTOMenuMatriculaNew(idLinhaMatricula, pkMatricula, dt.Fk_Disciplina, dt.Fk_GrupoOpcaoDisciplina, dt.Fk_Componente, dt.NomeDisciplina, numeroTurno, exiteMatricula, dt.ClassificacaoFinal, M1modulo1,
                                                 M1modulo2, M1modulo3, M2modulo1, M2modulo2, M2modulo3, M3modulo1, M3modulo2, M3modulo3))
        Next
        Return menuList
    End Function
End Class
End Namespace
