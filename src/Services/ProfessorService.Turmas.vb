' Reads which teachers teach which classes: the teachers with classes in a school year, each
' teacher's classes, and their subjects in one class. Every class query walks the same join chain
' from ProfessorTurno through OfertaTurno and OfertaCurricular to Turma and NomeAnoEscolar. The
' queries differ only in their filters and columns, and each then rewrites its rows in memory to
' add a prefix built from the year-level designation. The DataSet methods edit rows in place and
' accept the changes, so callers receive the prefixed text with no pending row edits. The subject
' query also calls CursoService for each row to decide whether to show the turno number.
Imports System.Data
Imports InovarMais.Core.Extensions
Imports SubSonic
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.SubSonicHelper
Imports InovarMais.Core
Imports RecorrenteService.Services.DALUtilsRecorrente
Imports RecorrenteService.DALDTOs
Imports InovarMais.Core.Extensions.Data

Namespace Services
    Partial Public Class ProfessorService

        Public Function DaListaProfessoresAnoLectivo(AnoLectivo As Integer, IDEscola As Integer) As DataTable
            ' The SQL is built as raw text. The professor table sits in another database, reached
            ' by prefixing its name with DataBaseName.Ident and ".dbo.", and the year and school
            ' ids are spliced in as integer literals. DISTINCT collapses a teacher who holds
            ' several turnos that year into one row. AnoLectivo is fixed by the filter, so it
            ' never splits rows. Results are ordered by teacher name.
            Dim str As String = "SELECT DISTINCT " & DALIDENT.Professor.Columns.Pk_Professor & " IDProfessor, " & DALIDENT.Professor.Columns.Nome & " Professor, " & DALIDENT.Professor.Columns.NomeReduzido & " ProfessorReduzido, " & DAL.Turma.Columns.AnoLectivo & " FROM " & DAL.Tables.ProfessorTurno & " INNER JOIN " & DAL.Tables.OfertaTurno & " ON " & DAL.ProfessorTurno.Columns.Fk_OfertaTurno & " = " & DAL.OfertaTurno.Columns.Pk_OfertaTurno & " INNER JOIN " & DAL.Tables.OfertaCurricular & " ON " & DAL.OfertaTurno.Columns.Fk_OfertaCurricular & " = " & DAL.OfertaCurricular.Columns.Pk_OfertaCurricular & " INNER JOIN " & DAL.Tables.Turma & " ON " & DAL.OfertaCurricular.Columns.Fk_Turma & " = " & DAL.Turma.Columns.Pk_Turma & " INNER JOIN " & SubSonicHelper.DataBaseName.Ident & ".dbo." & DALIDENT.Tables.Professor & " ON " & DAL.ProfessorTurno.Columns.Fk_Professor & " = " & DALIDENT.Professor.Columns.Pk_Professor & " Where " & DAL.Turma.Columns.AnoLectivo & " = " & AnoLectivo & " AND " & SubSonicHelper.DataBaseName.Ident & "." & DALIDENT.Professor.Fk_EscolaColumn.QualifiedName & " = " & IDEscola & " ORDER BY " & DALIDENT.Professor.Columns.Nome & " ASC"
            ' Runs the text against the Recorrente connection and returns the table as is, with
            ' columns IDProfessor, Professor, ProfessorReduzido and AnoLectivo.
            Return SQL.Q(ConnString.Recorrente, str)
        End Function

        ''' <summary>
        ''' Obtém as turmas em que um professor dá aula
        ''' </summary>
        Public Function DaListaTurmasProfessor(IDProfessor As Integer) As List(Of DTOTurmas)
            Dim list As New List(Of DTOTurmas)
            Dim ds As New DataSet
            Dim Ano As String = ""
            ' There is no DISTINCT and no year filter, so each ProfessorTurno row of the teacher
            ' yields one row. A class where the teacher has two turnos appears twice, and classes
            ' from all years come back in ascending AnoLectivo order.
            ds = DAL.DB.Select(DAL.Turma.Pk_TurmaColumn _
                   .As("IDTurma"), DAL.Turma.DesignacaoColumn _
                   .As("Turma"), DAL.NomeAnoEscolar.DesignacaoColumn _
                   .As("Ano"), DAL.ProfessorTurno.Fk_ProfessorColumn, DAL.Turma.AnoLectivoColumn _
                   .As("AnoLectivo")) _
                   .From(DAL.ProfessorTurno.Schema) _
                   .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.ProfessorTurno.Fk_OfertaTurnoColumn) _
                   .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                   .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn) _
                   .InnerJoin(DAL.NomeAnoEscolar.Pk_NomeAnoEscolarColumn, DAL.Turma.Fk_AnoColumn) _
                   .Where(DAL.ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor).OrderAsc(DAL.Turma.Columns.AnoLectivo).ExecuteDataSet

            For Each dr As DataRow In ds.Tables(0).Rows
                ' Reset on each pass so that a level with no matching case does not inherit the
                ' previous row's prefix.
                Ano = ""
                ' CInt needs the NomeAnoEscolar designation to be numeric text, otherwise the cast
                ' throws and the whole call fails. Only 10, 11 and 12 get a prefix: for example,
                ' 11 gives "2(11) " and 9 gives "".
                Select Case CInt(dr("Ano"))
                    Case 10
                        Ano = "1(10) "
                    Case 11
                        Ano = "2(11) "
                    Case 12
                        Ano = "3(12) "
                End Select
                ' Unlike the DataSet methods, this passes the prefix to the DTO as its own
                ' argument instead of joining it to the class name. The remaining constructor
                ' arguments are an empty string and zeros.
                list.Add(New DTOTurmas(CInt(dr("IDTurma")), Ano, CStr(dr("Turma")), "", 0, 0, 0, 0, CInt(dr("AnoLectivo"))))
            Next
            Return list
        End Function

        Public Function DaListaTurmasProfessor(IDProfessor As Integer, AnoLectivo As Integer) As DataSet
            Dim ds As New DataSet
            Dim Ano As String = ""
            ' Same joins as the list version but restricted to one AnoLectivo. The year column
            ' keeps its own name instead of an alias.
            ds = DAL.DB.Select(DAL.Turma.Pk_TurmaColumn _
                   .As("IDTurma"), DAL.Turma.DesignacaoColumn _
                   .As("Turma"), DAL.NomeAnoEscolar.DesignacaoColumn _
                   .As("Ano"), DAL.ProfessorTurno.Fk_ProfessorColumn, DAL.Turma.AnoLectivoColumn) _
                   .From(DAL.ProfessorTurno.Schema) _
                   .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.ProfessorTurno.Fk_OfertaTurnoColumn) _
                   .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                   .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn) _
                   .InnerJoin(DAL.NomeAnoEscolar.Pk_NomeAnoEscolarColumn, DAL.Turma.Fk_AnoColumn) _
                   .Where(DAL.ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor) _
                   .And(DAL.Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).ExecuteDataSet
            ' The level-to-prefix mapping is repeated in five loops in this class, so a change to
            ' the labels has to be made in every one of them.
            For Each dr As DataRow In ds.Tables(0).Rows
                Ano = ""
                Select Case CInt(dr("Ano"))
                    Case 10
                        Ano = "1(10) "
                    Case 11
                        Ano = "2(11) "
                    Case 12
                        Ano = "3(12) "
                End Select
                ' Prepends the prefix to the Turma text, so a class named "A" at level 10 becomes
                ' "1(10) A". Rows at other levels keep their name unchanged.
                dr("Turma") = Ano & dr("Turma")
                ' AcceptChanges marks the edited row Unchanged, so GetChanges or a data adapter
                ' update on the returned DataSet will not treat the prefix as a pending
                ' modification.
                dr.AcceptChanges()
            Next
            Return ds
        End Function

        ''' <summary>
        ''' Obtém a listagem de turmas de um determinado professor num ano lectivo em que está activo
        ''' </summary>
        Public Function DaListaTurmasProfessorActivo(IDProfessor As Integer, AnoLectivo As Integer) As DataSet
            Dim ds As New DataSet
            Dim Ano As String = ""
            ' Adds the condition Activo = 1 on ProfessorTurno, so only turnos where the teacher is
            ' flagged active count. The Activo column is also returned.
            ds = DAL.DB.Select(DAL.Turma.Pk_TurmaColumn _
                   .As("IDTurma"), DAL.Turma.DesignacaoColumn _
                   .As("Turma"), DAL.NomeAnoEscolar.DesignacaoColumn _
                   .As("Ano"), DAL.ProfessorTurno.Fk_ProfessorColumn, DAL.Turma.AnoLectivoColumn, DAL.ProfessorTurno.ActivoColumn) _
                   .From(DAL.ProfessorTurno.Schema) _
                   .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.ProfessorTurno.Fk_OfertaTurnoColumn) _
                   .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                   .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn) _
                   .InnerJoin(DAL.NomeAnoEscolar.Pk_NomeAnoEscolarColumn, DAL.Turma.Fk_AnoColumn) _
                   .Where(DAL.ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor) _
                   .And(DAL.ProfessorTurno.Columns.Activo).IsEqualTo(1) _
                   .And(DAL.Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).ExecuteDataSet
            For Each dr As DataRow In ds.Tables(0).Rows
                Ano = ""
                Select Case CInt(dr("Ano"))
                    Case 10
                        Ano = "1(10) "
                    Case 11
                        Ano = "2(11) "
                    Case 12
                        Ano = "3(12) "
                End Select
                dr("Turma") = Ano & dr("Turma")
                dr.AcceptChanges()
            Next
            Return ds
        End Function

        ''' <summary>
        ''' Obtém a listagem de turmas de um determinado Professor na qual é Director de Turma num ano Lectivo
        ''' </summary>
        Public Function DaListaTurmasDirectorTurma(IDProfessor As Integer, AnoLectivo As Integer) As DataSet
            Dim ds As New DataSet
            Dim Ano As String = ""
            ' The filter is on Turma.Fk_ProfessorDirectorTurma, not on who teaches. Because the
            ' join still starts from ProfessorTurno, a class is returned only if it has at least
            ' one ProfessorTurno row, and it is returned once for each such row.
            ds = DAL.DB.Select(DAL.Turma.Pk_TurmaColumn _
                   .As("IDTurma"), DAL.Turma.DesignacaoColumn _
                   .As("Turma"), DAL.NomeAnoEscolar.DesignacaoColumn _
                   .As("Ano"), DAL.Turma.Fk_ProfessorDirectorTurmaColumn, DAL.Turma.AnoLectivoColumn) _
                   .From(DAL.ProfessorTurno.Schema) _
                   .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.ProfessorTurno.Fk_OfertaTurnoColumn) _
                   .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                   .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn) _
                   .InnerJoin(DAL.NomeAnoEscolar.Pk_NomeAnoEscolarColumn, DAL.Turma.Fk_AnoColumn) _
                   .Where(DAL.Turma.Columns.Fk_ProfessorDirectorTurma).IsEqualTo(IDProfessor) _
                   .And(DAL.Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).ExecuteDataSet
            For Each dr As DataRow In ds.Tables(0).Rows
                Ano = ""
                Select Case CInt(dr("Ano"))
                    Case 10
                        Ano = "1(10) "
                    Case 11
                        Ano = "2(11) "
                    Case 12
                        Ano = "3(12) "
                End Select
                dr("Turma") = Ano & dr("Turma")
                dr.AcceptChanges()
            Next
            Return ds
        End Function

        ''' <summary>
        ''' Obtém a listagem de turmas de um determinado Director de Curso
        ''' </summary>
        Public Function DaListaTurmasDirectorCurso(IDProfessor As Integer, AnoLectivo As Integer) As DataSet
            Dim ds As New DataSet
            Dim Ano As String = ""
            ' Same shape as the class-director query but matches Turma.Fk_ProfessorDirectorCurso,
            ' with the same dependence on ProfessorTurno rows.
            ds = DAL.DB.Select(DAL.Turma.Pk_TurmaColumn _
                   .As("IDTurma"), DAL.Turma.DesignacaoColumn _
                   .As("Turma"), DAL.NomeAnoEscolar.DesignacaoColumn _
                   .As("Ano"), DAL.Turma.Fk_ProfessorDirectorCursoColumn, DAL.Turma.AnoLectivoColumn) _
                   .From(DAL.ProfessorTurno.Schema) _
                   .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.ProfessorTurno.Fk_OfertaTurnoColumn) _
                   .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                   .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn) _
                   .InnerJoin(DAL.NomeAnoEscolar.Pk_NomeAnoEscolarColumn, DAL.Turma.Fk_AnoColumn) _
                   .Where(DAL.Turma.Columns.Fk_ProfessorDirectorCurso).IsEqualTo(IDProfessor) _
                   .And(DAL.Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).ExecuteDataSet
            For Each dr As DataRow In ds.Tables(0).Rows
                Ano = ""
                Select Case CInt(dr("Ano"))
                    Case 10
                        Ano = "1(10) "
                    Case 11
                        Ano = "2(11) "
                    Case 12
                        Ano = "3(12) "
                End Select
                dr("Turma") = Ano & dr("Turma")
                dr.AcceptChanges()
            Next
            Return ds
        End Function


        Public Function DaListaDisciplinasProfessor(IDProfessor As Integer, IDTurma As Integer) As DataSet
            Dim ds As DataSet
            Dim serv As New CursoService
            Dim Complemento As String
            ' Sigla is selected twice: once as Abreviatura for the caller, and once as
            ' IDDisciplinaIDOfertaTurno, a placeholder column that the loop overwrites with a
            ' composite key. The MatrizCurricular join supplies the option group and the training
            ' component for each of the teacher's turnos in the class.
            ds = DAL.DB.Select(DAL.Disciplina.Pk_DisciplinaColumn _
                   .As("IDDisciplina"), DAL.Disciplina.SiglaColumn _
                   .As("IDDisciplinaIDOfertaTurno"), DAL.Disciplina.NomeExtensoColumn _
                   .As("Disciplina"), DAL.OfertaTurno.Pk_OfertaTurnoColumn.As("IDOfertaTurno"), DAL.OfertaTurno.NumeroColumn.As("NumeroTurno"), DAL.ProfessorTurno.Fk_ProfessorColumn, DAL.OfertaCurricular.Fk_TurmaColumn, DAL.Disciplina.SiglaColumn.As("Abreviatura"), DAL.MatrizCurricular.Fk_GrupoOpcaoDisciplinarColumn.As("IDGrupoOpcaoDisciplinar"), DAL.MatrizCurricular.Fk_ComponenteFormacaoColumn.As("IDComponente")) _
                   .From(DAL.ProfessorTurno.Schema) _
                   .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.ProfessorTurno.Fk_OfertaTurnoColumn) _
                   .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                   .InnerJoin(DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn) _
                   .InnerJoin(DAL.Disciplina.Pk_DisciplinaColumn, DAL.MatrizCurricular.Fk_DisciplinaColumn) _
                   .Where(DAL.ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor) _
                   .And(DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).ExecuteDataSet
            For Each dr As DataRow In ds.Tables(0).Rows
                Complemento = ""
                ' Component 1 appends " (G)" and component 2 appends " (E)". Any other value
                ' leaves Complemento empty.
                Select Case dr.Try("IDComponente", 0)
                    Case 1
                        Complemento = " (G)"
                    Case 2
                        Complemento = " (E)"
                End Select

                ' Makes one CursoService call per row. When the call returns true for the row's
                ' OfertaTurno, the turno number is shown: for example, "Física" with turno 2 and
                ' component 1 gives "Física (T2) (G)", and otherwise "Física (G)".
                Dim TemTurno As Boolean = serv.VerificaDisciplinaTemTurno(CInt(dr("IDOfertaTurno")))
                If TemTurno Then
                    dr("Disciplina") = dr("Disciplina") & " (T" & dr("NumeroTurno") & ")" & Complemento
                Else
                    dr("Disciplina") = dr("Disciplina") & Complemento
                End If
                ' Joins the two ids with "#" into one value that identifies both the subject and
                ' the specific turno: for example, subject 7 in OfertaTurno 42 gives "7#42".
                dr("IDDisciplinaIDOfertaTurno") = dr("IDDisciplina") & "#" & dr("IDOfertaTurno")
                ' Accepted like the class rows, so the rewritten Disciplina and key texts are not
                ' reported as pending changes.
                dr.AcceptChanges()
            Next
            Return ds
        End Function

    End Class


End Namespace
