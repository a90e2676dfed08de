' Reads and writes the per-module status ids of a student's HabilitacoesRecorrente record, using
' SubSonic queries and active-record objects. GetDisciplinasMatricula starts from one enrolment,
' joins it to its subjects, then loads the student's HabilitacoesRecorrenteDisciplina rows and
' their module rows, and reduces each subject to one SituacaoModulo holding three module keys and
' statuses. SaveSituacoes takes such objects back and writes each status to the module row named
' by its stored key, so it depends on keys produced by GetDisciplinasMatricula. GetSitacao is a
' shared single-value lookup that repeats the same module-count and year rule to pick which module
' to read.
Imports System.ServiceModel
Imports INOVAR.Servicos.Core.Classes
Imports INOVAR.Servicos.Core.Enumeradores
Imports INOVAR.Servicos.Core
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core
Imports InovarRecorrenteDAL
Imports InovarMais.Core.Extensions.Data
Imports SubSonic
Imports System.Drawing

Public Class SituacaoModuloService

#Region "Classes"

    ''' <summary>
    ''' One entry per subject. The suffixes 1, 2 and 3 mean the first, second and final module
    ''' chosen for the year, not the Fk_Modulo numbers themselves. The idHabModulo fields hold
    ''' module-row primary keys, the idSituacao1 to 3 fields hold those rows' Fk_Situacao, and
    ''' idSituacao holds the enrolment line's Fk_SituacaoMatricula.
    ''' </summary>
    Public Class SituacaoModulo

        Public Property disciplina As String

        Public Property idHabModulo1 As Integer

        Public Property idHabModulo2 As Integer

        Public Property idHabModulo3 As Integer

        Public Property idSituacao1 As Integer

        Public Property idSituacao2 As Integer

        Public Property idSituacao3 As Integer

        Public Property idSituacao As Integer
    End Class

#End Region

    ''' <summary>
    ''' Subjects with no matching HabilitacoesRecorrenteDisciplina row, or whose module count is not
    ''' 3, 6 or 9, are left out of the result, so the list can be shorter than the enrolment's
    ''' subject list.
    ''' </summary>
    Public Function GetDisciplinasMatricula(idMatricula As Integer) As List(Of SituacaoModulo)
        ' DISTINCT over these six columns gives one row per subject, group and enrolment-line
        ' status combination. Fk_Aluno is listed first so its value sits in the first cell read
        ' below.
        Dim dt As DataTable = DB.Select("DISTINCT " & Matricula.Columns.Fk_Aluno, _
                                          Turma.Columns.Fk_Ano, _
                                          Disciplina.Columns.NomeExtenso, _
                                          Disciplina.Columns.Pk_Disciplina, _
                                          MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, LinhaMatricula.Columns.Fk_SituacaoMatricula). _
                                        From(Matricula.Schema). _
                                        InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn). _
                                        InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn). _
                                        InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn). _
                                        InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn). _
                                        InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn). _
                                        InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn). _
                                        Where(Matricula.Columns.Pk_Matricula).IsEqualTo(idMatricula). _
                                        ExecuteDataSet().Tables(0)

        ' All rows come from the same enrolment, so the first row's student applies to every row.
        Dim idAluno As Integer = dt.FirstCell(Of Integer)(0)
        ' Loads the student's single HabilitacoesRecorrente record by its Fk_Aluno column; its key
        ' scopes both collections below.
        Dim habilitacaoAluno As HabilitacoesRecorrente = New HabilitacoesRecorrente(HabilitacoesRecorrente.Columns.Fk_Aluno, idAluno)
        Dim disciplinasAluno As List(Of HabilitacoesRecorrenteDisciplina) = _
            New HabilitacoesRecorrenteDisciplinaCollection(). _
            Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, habilitacaoAluno.Pk_HabilitacoesRecorrente). _
            Load().GetList()

        ' Fetches every module row for all of the student's subject rows in one IN query, so the
        ' loop below filters in memory instead of querying once per subject.
        Dim modulosAluno As List(Of HabilitacoesRecorrenteDisciplinasModulo) =
            New HabilitacoesRecorrenteDisciplinasModuloCollection().
            Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, Comparison.In, disciplinasAluno.Select(Function(x) x.Pk_HabilitacoesRecorrenteDisciplinas).Distinct()). _
            Load().GetList()

        Dim situacoes As List(Of SituacaoModulo) = New List(Of SituacaoModulo)
        For Each row As DataRow In dt.Rows
            ' Holds the Disciplina primary key, which is matched against Fk_Disciplina below.
            Dim idMatrizCurricular As Integer = row.Try(Disciplina.Columns.Pk_Disciplina, 0)
            Dim idGrupo As Integer = row.Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
            Dim nomeDisciplina As String = row.Try(Disciplina.Columns.NomeExtenso)
            Dim idAno As Integer = row.Try(Turma.Columns.Fk_Ano, 0)
            Dim idSituacao As Integer = row.Try(LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)

            ' A subject row must match both the subject and the option group; Find returns the
            ' first match only.
            Dim habDisciplina As HabilitacoesRecorrenteDisciplina = _
                disciplinasAluno.Find(Function(x) x.Fk_Disciplina = idMatrizCurricular And x.Fk_GrupoOpcaoDisciplina = idGrupo)

            If habDisciplina Is Nothing Then Continue For

            Dim modulos As List(Of HabilitacoesRecorrenteDisciplinasModulo) = _
                modulosAluno.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = habDisciplina.Pk_HabilitacoesRecorrenteDisciplinas)

            Dim moduloA, moduloB, moduloFinal As HabilitacoesRecorrenteDisciplinasModulo

            ' The module count tells how many years the subject spans, three modules per year.
            ' With 3 modules, 1 to 3 are used. With 6, year id 14 takes 1 to 3 and any other year
            ' takes 4 to 6. With 9, year 14 takes 1 to 3, year 15 takes 4 to 6 and any other year
            ' takes 7 to 9. Example: 9 modules with Fk_Ano 15 gives modules 4, 5 and 6.
            Select Case modulos.Count
                Case 3
                    moduloA = modulos.Find(Function(x) x.Fk_Modulo = 1)
                    moduloB = modulos.Find(Function(x) x.Fk_Modulo = 2)
                    moduloFinal = modulos.Find(Function(x) x.Fk_Modulo = 3)
                Case 6
                    If idAno = 14 Then
                        moduloA = modulos.Find(Function(x) x.Fk_Modulo = 1)
                        moduloB = modulos.Find(Function(x) x.Fk_Modulo = 2)
                        moduloFinal = modulos.Find(Function(x) x.Fk_Modulo = 3)
                    Else
                        'ano:15
                        moduloA = modulos.Find(Function(x) x.Fk_Modulo = 4)
                        moduloB = modulos.Find(Function(x) x.Fk_Modulo = 5)
                        moduloFinal = modulos.Find(Function(x) x.Fk_Modulo = 6)
                    End If
                Case 9
                    If idAno = 14 Then
                        moduloA = modulos.Find(Function(x) x.Fk_Modulo = 1)
                        moduloB = modulos.Find(Function(x) x.Fk_Modulo = 2)
                        moduloFinal = modulos.Find(Function(x) x.Fk_Modulo = 3)
                    ElseIf idAno = 15 Then
                        moduloA = modulos.Find(Function(x) x.Fk_Modulo = 4)
                        moduloB = modulos.Find(Function(x) x.Fk_Modulo = 5)
                        moduloFinal = modulos.Find(Function(x) x.Fk_Modulo = 6)
                    Else
                        moduloA = modulos.Find(Function(x) x.Fk_Modulo = 7)
                        moduloB = modulos.Find(Function(x) x.Fk_Modulo = 8)
                        moduloFinal = modulos.Find(Function(x) x.Fk_Modulo = 9)
                    End If
                ' Any other count, including zero, drops the subject from the result.
                Case Else
                    Continue For
            End Select

            ' Relies on all three chosen module numbers being present among the subject's rows,
            ' since their fields are read directly.
            situacoes.Add(New SituacaoModulo() With {
                                      .disciplina = nomeDisciplina,
                                      .idHabModulo1 = moduloA.Pk_HabilitacoesRecorrenteDisciplinasModulos,
                                      .idHabModulo2 = moduloB.Pk_HabilitacoesRecorrenteDisciplinasModulos,
                                      .idHabModulo3 = moduloFinal.Pk_HabilitacoesRecorrenteDisciplinasModulos,
                                      .idSituacao1 = moduloA.Fk_Situacao,
                                      .idSituacao2 = moduloB.Fk_Situacao,
                                      .idSituacao3 = moduloFinal.Fk_Situacao,
                                      .idSituacao = idSituacao
                                      })

        Next

        Return situacoes
    End Function

    ''' <summary>
    ''' For each entry, three module rows are loaded by primary key, get a new Fk_Situacao, and are
    ''' saved in the order first, second, final. The disciplina name and the enrolment status in
    ''' idSituacao are not written.
    ''' </summary>
    Public Sub SaveSituacoes(situacoes As List(Of SituacaoModulo))
        For Each situacao As SituacaoModulo In situacoes

            ' Passing a key to the constructor loads the existing row, so Save updates that row.
            Dim moduloA As HabilitacoesRecorrenteDisciplinasModulo = _
                New HabilitacoesRecorrenteDisciplinasModulo(situacao.idHabModulo1)
            moduloA.Fk_Situacao = situacao.idSituacao1
            moduloA.Save()

            Dim moduloB As HabilitacoesRecorrenteDisciplinasModulo = _
                New HabilitacoesRecorrenteDisciplinasModulo(situacao.idHabModulo2)
            moduloB.Fk_Situacao = situacao.idSituacao2
            moduloB.Save()

            Dim moduloF As HabilitacoesRecorrenteDisciplinasModulo = _
                New HabilitacoesRecorrenteDisciplinasModulo(situacao.idHabModulo3)
            moduloF.Fk_Situacao = situacao.idSituacao3
            moduloF.Save()

        Next
    End Sub

    ''' <summary>
    ''' Returns the Fk_Situacao of the module that matches the period within the year's triple, or 0
    ''' when no student record, no subject row or no modules exist, or when the module count is not
    ''' 3, 6 or 9. Example: 6 modules, idAno 15, periodo 2 gives module 5.
    ''' </summary>
    Public Shared Function GetSitacao(idAluno As Integer, idDisciplina As Integer, idGrupo As Integer, idAno As Integer, periodo As Integer) As Integer
        'Pegando as informações do aluno
        Dim habAluno As HabilitacoesRecorrente = New HabilitacoesRecorrente(HabilitacoesRecorrente.Columns.Fk_Aluno, idAluno)
        ' IsNew is true when the lookup by Fk_Aluno found no stored row, so the key below would
        ' not be valid.
        If habAluno Is Nothing OrElse habAluno.IsNew Then
            Return 0
        End If

        'Pegando as informações do módulo
        Dim habDisciplina As HabilitacoesRecorrenteDisciplina = _
            DB.Select(). _
            From(HabilitacoesRecorrenteDisciplina.Schema). _
            Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).IsEqualTo(habAluno.Pk_HabilitacoesRecorrente). _
            And(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina).IsEqualTo(idDisciplina). _
            And(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina).IsEqualTo(idGrupo). _
            ExecuteSingle(Of HabilitacoesRecorrenteDisciplina)()
        ' No row matched this student, subject and group combination.
        If habDisciplina Is Nothing Then
            Return 0
        End If

        Dim modulos As List(Of HabilitacoesRecorrenteDisciplinasModulo) = _
            New HabilitacoesRecorrenteDisciplinasModuloCollection(). _
            Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, habDisciplina.Pk_HabilitacoesRecorrenteDisciplinas). _
            Load().GetList()
        ' An empty collection would fall into Case Else anyway; this returns early with the same
        ' 0.
        If modulos.Count = 0 Then Return 0

        Dim situacoes As List(Of SituacaoModulo) = New List(Of SituacaoModulo)
        ' The same count and year rule as GetDisciplinasMatricula; periods 1, 2 and 3 choose the
        ' first, second and final module of the year. Keep the two mappings in step when changing
        ' either.
        Select Case modulos.Count
            Case 3
                If periodo = 1 Then
                    Return modulos.Find(Function(x) x.Fk_Modulo = 1).Fk_Situacao
                ElseIf periodo = 2 Then
                    Return modulos.Find(Function(x) x.Fk_Modulo = 2).Fk_Situacao
                ElseIf periodo = 3 Then
                    Return modulos.Find(Function(x) x.Fk_Modulo = 3).Fk_Situacao
                End If
            ' Any year other than 14 reads modules 4 to 6 here, not only year 15.
            Case 6
                If idAno = 14 Then
                    If periodo = 1 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 1).Fk_Situacao
                    ElseIf periodo = 2 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 2).Fk_Situacao
                    ElseIf periodo = 3 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 3).Fk_Situacao
                    End If
                Else
                    'ano:15
                    If periodo = 1 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 4).Fk_Situacao
                    ElseIf periodo = 2 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 5).Fk_Situacao
                    ElseIf periodo = 3 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 6).Fk_Situacao
                    End If
                End If
            ' Years other than 14 and 15 fall through to modules 7 to 9.
            Case 9
                If idAno = 14 Then
                    If periodo = 1 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 1).Fk_Situacao
                    ElseIf periodo = 2 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 2).Fk_Situacao
                    ElseIf periodo = 3 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 3).Fk_Situacao
                    End If
                ElseIf idAno = 15 Then
                    If periodo = 1 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 4).Fk_Situacao
                    ElseIf periodo = 2 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 5).Fk_Situacao
                    ElseIf periodo = 3 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 6).Fk_Situacao
                    End If
                Else
                    If periodo = 1 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 7).Fk_Situacao
                    ElseIf periodo = 2 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 8).Fk_Situacao
                    ElseIf periodo = 3 Then
                        Return modulos.Find(Function(x) x.Fk_Modulo = 9).Fk_Situacao
                    End If
                End If
            Case Else
                Return 0
        End Select

        ' Reached when periodo is not 1, 2 or 3, since the inner conditions then leave the Select
        ' without returning.
        Return 0

    End Function

End Class
