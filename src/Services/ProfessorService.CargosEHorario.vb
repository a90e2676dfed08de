' Reads teacher-related data through SubSonic queries and turns the resulting DataSet rows into
' DTO lists: the agenda and other elements of a course-direction minute, a teacher's
' course-director and class-director roles, and the students of a class with an active/inactive
' marker. Two timetable methods check HorarioData for a given date; they first resolve
' IDOfertaCurricular from the given IDOfertaTurno, or from the first turno returned by
' CursoService when it is 0, and then run raw SQL. The remaining members count the teachers of a
' turno and copy a lesson summary into a deleted-summary record. Each method builds, executes and
' maps its own query, and they share no state.
Imports System.Collections.Generic
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs
Imports SubSonic
Imports InovarMais.Core
Imports InovarMais.Core.Shared
Imports ServiceStack.Text

Namespace Services
Partial Public Class ProfessorService

#Region "Professor"

    ''' <summary>
    ''' Returns one DTO per agenda row of minute IDActa, pairing the primary key with its text;
    ''' there is no ORDER BY, so the order is the database's, and an unknown IDActa gives an empty
    ''' list.
    ''' </summary>
    Public Function DaListaActasDireccaoCursoOrdemTrabalhos(ByVal IDActa As Int32) As List(Of DTOActasOrdemTrabalho)

        Dim lista As New List(Of DTOActasOrdemTrabalho)
        Dim ds As DataSet = DB.Select().From(ActasDireccaoCursoOrdemTrabalho.Schema).Where(ActasDireccaoCursoOrdemTrabalho.Columns.Fk_ActaDireccaoCurso).IsEqualTo(IDActa).ExecuteDataSet()

        For Each row As DataRow In ds.Tables(0).Rows
            lista.Add(New DTOActasOrdemTrabalho(row("PK_ActaDireccaoCursoOrdemTrabalhos"), row("OrdemTrabalhos")))
        Next

        Return lista
    End Function

    Public Function DaListaActasDireccaoCursoOutrosElementos(ByVal IDActa As Int32) As List(Of DTOActasOutrosElementos)

        Dim lista As New List(Of DTOActasOutrosElementos)
        ' Same pattern as the agenda list, but sorted ascending by Disciplina, and each DTO
        ' carries key, subject and teacher.
        Dim ds As DataSet = DB.Select().From(ActasDireccaoCursoOutrosElemento.Schema).Where(ActasDireccaoCursoOutrosElemento.Columns.Fk_ActaDireccaoCurso).IsEqualTo(IDActa).OrderAsc(ActasDireccaoCursoOutrosElemento.Columns.Disciplina).ExecuteDataSet()

        For Each row As DataRow In ds.Tables(0).Rows
            lista.Add(New DTOActasOutrosElementos(row("PK_ActaDireccaoCursoOutrosElementos"), row("Disciplina"), row("Professor")))
        Next

        Return lista
    End Function

    ''' <summary>
    ''' Builds the list in two passes: course-director entries first (type code 2), then
    ''' class-director entries (type code 1). Each entry is keyed by a class id, and an empty list
    ''' means the teacher holds neither role in that school year and school.
    ''' </summary>
    Public Function DaListaCargosDoProfessor(ByVal AnoLectivo As Int32, ByVal IDProfessor As Int32, ByVal IDEscola As Integer) As List(Of DTOCargoProfessor)
        Dim lista As New List(Of DTOCargoProfessor)
        Dim ds As New DataSet()

        Dim listaTurmas As New List(Of Int32)
        Dim listaCurso As List(Of Int32)
        Dim listaCursoAux As New List(Of Int32)

        ' Cargo Professor Director Curso - o cargo do professor desta forma fica como IDTurma, que o professor leciona
        ds = DB.Select(Turma.Columns.Pk_Turma, Turma.Columns.NumeroOfertaCurso, Turma.Columns.Fk_Ano, Turma.Columns.AnoLectivo).From(Turma.Schema).InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
             .Where(Turma.Columns.Fk_ProfessorDirectorCurso).IsEqualTo(IDProfessor) _
             .And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo) _
             .And(OfertaCurricular.Columns.Fk_Escola).IsEqualTo(IDEscola) _
             .OrderAsc(Turma.Columns.Pk_Turma).ExecuteDataSet()

        ds.Tables(0).UnNullify()

        ' Keeps only the first class per NumeroOfertaCurso; because rows are ordered by Pk_Turma,
        ' that is the lowest id. For example, classes 10 and 11 with offer 5 and class 12 with
        ' offer 6 give listaTurmas {10, 12}. This also absorbs duplicate class rows produced by
        ' the join with OfertaCurricular.
        For Each dr As DataRow In ds.Tables(0).Rows
            If Not listaCursoAux.Contains(dr("NumeroOfertaCurso")) Then
                listaCursoAux.Add(dr("NumeroOfertaCurso"))
                listaTurmas.Add(dr("Pk_Turma"))
            End If
        Next

        ds = New DataSet()
        ' Grouping by all three selected columns works as a distinct list of (course name, course
        ' id, class id) for the chosen classes.
        ds = DB.Select(New Aggregate(Curso.NomeColumn, "NomeCurso", AggregateFunction.GroupBy), New Aggregate(Curso.Pk_CursoColumn, "IDCurso", AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, "IDTurma", AggregateFunction.GroupBy)) _
                                                          .From(OfertaCurricular.Schema) _
                                                          .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                                          .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                                                          .Where(OfertaCurricular.Columns.Fk_Turma).In(listaTurmas) _
                                                          .ExecuteDataSet()

        ''' se for mais que um é só a primeira

        listaCurso = New List(Of Int32)

        For Each dr As DataRow In ds.Tables(0).Rows

            ' The course id is checked before the row is used, so each course yields a single
            ' entry, taken from whichever row comes first; no ORDER BY fixes which one that is.
            If Not listaCurso.Contains(CInt(dr("IDCurso"))) Then
                Dim aux As String = ""
                Dim auxAno As String = ""

                ' Cuts the name just before the first "(", so "Abc (X)" becomes "Abc " with its
                ' trailing space kept; names without "(" are used whole.
                If InStr(CType(dr("NomeCurso"), String), "(", CompareMethod.Text) <> 0 Then
                    aux = Mid(CType(dr("NomeCurso"), String), 1, InStr(CType(dr("NomeCurso"), String), "(", CompareMethod.Text) - 1)
                Else
                    aux = CType(dr("NomeCurso"), String)
                End If

                ' Loads the class once per row only to read Fk_Ano, which costs one extra query
                ' per course.
                Dim turmaAno As Turma = New Turma(CInt(dr("IDTurma")))

                ' Fk_Ano 14, 15 and 16 match the 1, 2 and 3 labels used for class directors below,
                ' and each gives a three-year span. With AnoLectivo 2020: 14 gives "2020/2023", 15
                ' gives "2019/2022", 16 gives "2018/2021". The addition is evaluated before the &
                ' concatenation. Any other Fk_Ano leaves auxAno empty, so the label ends in " -
                ' )".
                Select Case turmaAno.Fk_Ano
                    Case 14
                        auxAno = AnoLectivo & "/" & AnoLectivo + 3
                    Case 15
                        auxAno = (AnoLectivo - 1) & "/" & AnoLectivo + 2
                    Case 16
                        auxAno = (AnoLectivo - 2) & "/" & AnoLectivo + 1
                End Select

                lista.Add(New DTOCargoProfessor(CInt(dr("IDTurma")), 2, "Dir. Curso (" & aux & " - " & auxAno & ")"))
            End If

            ' Added outside the If, so repeated ids can accumulate; this is harmless because the
            ' list is only used for Contains.
            listaCurso.Add(CInt(dr("IDCurso")))

        Next

        '' Cargo Professor Director Turma

        ds = New DataSet()
        ' Grouping on every selected column collapses the repeated class rows from the
        ' OfertaCurricular join into one row per class.
        ds = DB.Select(New Aggregate(Turma.Pk_TurmaColumn, "IDTurma", AggregateFunction.GroupBy), New Aggregate(Turma.Fk_AnoColumn, "IDAno", AggregateFunction.GroupBy), New Aggregate(Turma.DesignacaoColumn, "NomeTurma", AggregateFunction.GroupBy), New Aggregate(Turma.Fk_ProfessorDirectorTurmaColumn, AggregateFunction.GroupBy), New Aggregate(Turma.AnoLectivoColumn, AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_EscolaColumn, AggregateFunction.GroupBy)) _
                                            .From(Turma.Schema) _
                                            .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                            .Where(Turma.Columns.Fk_ProfessorDirectorTurma).IsEqualTo(IDProfessor) _
                                            .And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo) _
                                            .And(OfertaCurricular.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                                            .OrderAsc(Turma.Columns.Pk_Turma).ExecuteDataSet()

        For Each dr As DataRow In ds.Tables(0).Rows
            Dim aux As String = ""
            ' Other IDAno values leave aux empty, but the entry is still added with an empty
            ' label.
            Select Case CInt(dr("IDAno"))
                Case 14
                    aux = "Dir. Turma (1(10) " & dr("NomeTurma") & ")"
                Case 15
                    aux = "Dir. Turma (2(11) " & dr("NomeTurma") & ")"
                Case 16
                    aux = "Dir. Turma (3(12) " & dr("NomeTurma") & ")"
            End Select

            lista.Add(New DTOCargoProfessor(dr("IDTurma"), 1, aux))
        Next

        Return lista
    End Function

#End Region

#Region "Professor Sumário"

    ''' <summary>
    ''' True when at least one active (Activo = 1) ProfessorTurno links the teacher to any turno of
    ''' the given curricular offer; otherwise false.
    ''' </summary>
    Public Function VerificaDisciplinaDoProfessor(ByVal IDProfessor As Int32, ByVal IDOfertaCurricular As Int32) As Boolean
        Dim ds As New DataSet

        ds = DB.Select(New Aggregate(ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy), New Aggregate(OfertaTurno.Fk_OfertaCurricularColumn, AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.ActivoColumn, AggregateFunction.GroupBy)) _
                .From(ProfessorTurno.Schema).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn) _
                .Where(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor) _
                .And(ProfessorTurno.Columns.Activo).IsEqualTo(1) _
                .And(OfertaTurno.Columns.Fk_OfertaCurricular).IsEqualTo(IDOfertaCurricular) _
                .ExecuteDataSet()

        If ds.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Return True

    End Function

#Region "Professor Director Turma"

    Public Function DaListaAlunosProfessorParaDirectorTurma(ByVal IDTurma As Int32, ByVal IDDisciplina As Int32, ByVal IDComponenteFormacao As Integer) As List(Of DTOAlunosDaDisciplinaDoProfessor)
        Dim queryMatricula As New SubSonic.SqlQuery()
        Dim ds As DataSet
        Dim lista As New List(Of DTOAlunosDaDisciplinaDoProfessor)

        ' Grouping yields one row per distinct (order number, student, enrolment) across every
        ' turno of every offer of the class; the Where is added on the next statement, before
        ' execution.
        queryMatricula = DB.Select(New Aggregate(Matricula.NumeroOrdemTurmaColumn, "NumeroOrdem", AggregateFunction.GroupBy), New Aggregate(Matricula.Fk_AlunoColumn, "IDAluno", AggregateFunction.GroupBy), New Aggregate(Matricula.Pk_MatriculaColumn, "IDMatricula", AggregateFunction.GroupBy)).From(OfertaTurno.Schema) _
                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                        .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                        .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn)

        queryMatricula.Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma)

        ds = queryMatricula.ExecuteDataSet()

        For Each dr As DataRow In ds.Tables(0).Rows

            ''Verifica o estado da linhamatricula mais recente, contida na turma
            ''COLOCA P se estiver por prescrição se não colo NP

            Dim dtLinhas = New LinhaMatriculaCollection().Where(LinhaMatricula.Columns.Fk_Matricula, CInt(dr("IDMatricula"))).Load()
            ' Loads every line of the enrolment, not only those of this class, so the marker
            ' reflects all of them.
            Dim linhas As List(Of LinhaMatricula) = dtLinhas.GetList()

            Dim linhaPorPrescricao As String = ""

            ' The condition reads as (Activo = True) = True, that is, Activo is true. The result
            ' is "P" when any line is active, "NP" when lines exist but none is active, and an
            ' empty string when the enrolment has no lines.
            If linhas.FindAll(Function(x) x.Activo = True = True).Count > 0 Then
                linhaPorPrescricao = "P"
            ElseIf linhas.FindAll(Function(x) x.Activo = False).Count > 0 Then
                linhaPorPrescricao = "NP"
            End If

            Dim aluno As New Entidade()
            ' One entity load per student row supplies name, age and process number.
            aluno.LoadAluno(CInt(dr("IDAluno")))

            ' The last two arguments are always passed as 0 here.
            lista.Add(New DTOAlunosDaDisciplinaDoProfessor(dr("NumeroOrdem"), dr("IDAluno"), aluno.Nome, aluno.Idade, linhaPorPrescricao, aluno.Processo, CInt(dr("IDMatricula")), 0, 0))

        Next

        Return lista
    End Function

#End Region

    ''' <summary>
    ''' True only when HorarioData has a row matching the date, the period number, the turno, the
    ''' class and the resolved curricular offer; a match on the date alone is not enough.
    ''' </summary>
    Public Function VerificaProfessorPodeFazerSumarioPeloHorario(ByVal Dia As String, ByVal IDTempo As Int32, ByVal IDProfessor As Int32, ByVal IDOfertaTurno As Int32, ByVal IDTurma As Int32, ByVal IDDisciplina As Int32) As Boolean
        Dim dsHorario As DataSet
        Dim queryString As String
        Dim IDOfertaCurricular As Int32 = 0

        ' For an Int32, comparing with Nothing tests for 0, so a missing period returns False
        ' before any loading.
        If IDTempo = Nothing Then
            Return False
        End If

        Dim tempoLectivo As New AnoLectivoTempoLectivo(IDTempo)

        ' When IDOfertaTurno is 0, the offer comes from the first turno CursoService finds for the
        ' subject, class and teacher. If none is found, IDOfertaCurricular stays 0. The SQL below
        ' still filters Fk_OfertaTurno by the original value, 0 in that case.
        If IDOfertaTurno = Nothing Then

            Dim listaIDOfertaTurno As List(Of Int32) = (New CursoService).DaListaIDOfertaTurnoDisciplinaComTurnos(IDDisciplina, IDTurma, IDProfessor)

            If listaIDOfertaTurno.Count > 0 Then
                Dim aux As New OfertaTurno(listaIDOfertaTurno(0))
                IDOfertaCurricular = aux.Fk_OfertaCurricular
            End If
        Else
            Dim aux As New OfertaTurno(IDOfertaTurno)
            IDOfertaCurricular = aux.Fk_OfertaCurricular
        End If

        queryString = ""
        queryString += "SELECT " + HorarioData.Columns.Pk_HorarioDatas + " "
        queryString += "FROM " + Tables.HorarioData + " "
        ' Dia must be a dd-mm-yyyy string to suit CONVERT style 105, for example "05-03-2021";
        ' single quotes are doubled. The TempoLectivo column is compared with the loaded period's
        ' Tempo, not with IDTempo.
        queryString &= "WHERE (" & HorarioData.Columns.Data & " = CONVERT(DATETIME, '" & Replace(Dia, "'", "''") & "', 105)) AND (" & HorarioData.Columns.TempoLectivo & " = " & tempoLectivo.Tempo & ") AND (" & HorarioData.Columns.Fk_OfertaTurno & " = " & IDOfertaTurno & ") AND (" & HorarioData.Columns.Fk_Turma & " = " & IDTurma & ") AND (" & HorarioData.Columns.Fk_OfertaCurricular & " = " & IDOfertaCurricular & ") "
        queryString += "GROUP BY " + HorarioData.Columns.Pk_HorarioDatas + ""
        ' The connection string comes from SQL.GetConnectionString for the Recorrente database.
        dsHorario = (New UtilService).GetDataSet(SQL.GetConnectionString(BdItem.Recorrente), queryString)

        ' Não quer que aqui se agarre no horario só por causa da data, tem que estar perfeito
        If dsHorario.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        ' A first-column value of DBNull is also treated as no match.
        If dsHorario.Tables(0).Rows(0).Item(0) Is System.DBNull.Value Then ' se não encontrar nada é porque não há PK então é NULL
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the distinct period numbers scheduled for the date, turno, offer and class, or an
    ''' empty list. IDProfessor and IDDisciplina only matter when IDOfertaTurno is 0, for resolving
    ''' the offer.
    ''' </summary>
    Public Function DaListaTemposLivresSumarioPeloHorario(ByVal Dia As String, ByVal IDProfessor As Int32, ByVal IDOfertaTurno As Int32, ByVal IDTurma As Int32, ByVal IDDisciplina As Int32) As List(Of Int32)
        Dim dsHorario As DataSet
        Dim queryString As String
        Dim IDOfertaCurricular As Int32 = 0
        Dim listaTempos As New List(Of Int32)
        If IDOfertaTurno = Nothing Then

            Dim listaIDOfertaTurno As List(Of Int32) = (New CursoService).DaListaIDOfertaTurnoDisciplinaComTurnos(IDDisciplina, IDTurma, IDProfessor)

            If listaIDOfertaTurno.Count > 0 Then
                Dim aux As New OfertaTurno(listaIDOfertaTurno(0))
                IDOfertaCurricular = aux.Fk_OfertaCurricular
            End If
        Else
            Dim aux As New OfertaTurno(IDOfertaTurno)
            IDOfertaCurricular = aux.Fk_OfertaCurricular
        End If

        queryString = ""
        queryString += "SELECT " + HorarioData.Columns.TempoLectivo + " "
        queryString += "FROM " + Tables.HorarioData + " "
        queryString &= "WHERE (" & HorarioData.Columns.Data & " = CONVERT(DATETIME, '" & Replace(Dia, "'", "''") & "', 105)) AND (" & HorarioData.Columns.Fk_OfertaTurno & " = " & IDOfertaTurno & ") AND (" & HorarioData.Columns.Fk_OfertaCurricular & " = " & IDOfertaCurricular & ") AND (" & HorarioData.Columns.Fk_Turma & " = " & IDTurma & ") "
        queryString += "GROUP BY " + HorarioData.Columns.TempoLectivo + ""

        ' Uses the Recorrente connection string from SubSonicHelper rather than
        ' SQL.GetConnectionString as in the previous method.
        dsHorario = (New UtilService).GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, queryString)

        ' Não quer que aqui se agarre no horario só por causa da data, tem que estar perfeito
        For Each row As DataRow In dsHorario.Tables(0).Rows
            ' The GROUP BY ensures each period number appears once.
            listaTempos.Add(row("TempoLectivo"))
        Next

        Return listaTempos

    End Function

#End Region

    ''' <summary>
    ''' Counts distinct teachers on the turno whatever their Activo flag, and is True only for two
    ''' or more.
    ''' </summary>
    Public Function VerificaTurnoTemMaisQueUmProfessor(IDOfertaTurno As Integer) As Boolean
        Dim ds As DataSet

        ds = DB.Select(New Aggregate(ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy)) _
            .From(ProfessorTurno.Schema) _
            .Where(ProfessorTurno.Columns.Fk_OfertaTurno).IsEqualTo(IDOfertaTurno) _
            .ExecuteDataSet()

        Return (ds.Tables(0).Rows.Count > 1)
    End Function

    ''' <summary>
    ''' Reads the summary from the database and saves a copy with the deleting user's id, type and
    ''' IP address. It must therefore run while the summary row still exists, and it does not remove
    ''' the summary itself.
    ''' </summary>
    Public Sub GuardaRegistoSumarioApagado(IDSumario As Int32, IDUtilizador As Int32, TipoUtilizador As String, EnderecoIP As String)

        Dim sumario As New ProfessorSumario(IDSumario)
        Dim sumarioApagado As New ProfessorSumarioApagado

        sumarioApagado.Fk_Sumario = IDSumario
        sumarioApagado.Fk_Professor = sumario.Fk_Professor
        sumarioApagado.DataSumario = sumario.DataSumario
        sumarioApagado.Fk_TempoLectivo = sumario.Fk_TempoLectivo
        sumarioApagado.Fk_Turma = sumario.Fk_Turma
        sumarioApagado.Fk_OfertaTurno = sumario.Fk_OfertaTurno
        sumarioApagado.Fk_Disciplina = sumario.Fk_Disciplina
        sumarioApagado.NumeroSumario = sumario.NumeroSumario
        ' The source field DescricaoSumario is stored in Descricao.
        sumarioApagado.Descricao = sumario.DescricaoSumario
        sumarioApagado.Fk_DistribuicaoModulo = sumario.Fk_DistribuicaoModulo
        sumarioApagado.HoraInicio = sumario.HoraInicio
        sumarioApagado.HoraFim = sumario.HoraFim

        sumarioApagado.Fk_Utilizador = IDUtilizador
        sumarioApagado.TipoUtilizador = TipoUtilizador
        sumarioApagado.EnderecoIP = EnderecoIP

        sumarioApagado.Save()
    End Sub

End Class
End Namespace
