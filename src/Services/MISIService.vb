' Converts a student's school records into the codes and '#'-separated strings used by the MISI
' export, reading the database through SubSonic entity constructors and its fluent DB.Select query
' builder. The lookups are independent of each other with a few exceptions.
' DaValoresSituacaoMatriculaAluno calls VerificaAlunoExcluidoFaltasTodasDisciplinas and uses the
' shared UtilService field to compare dates. DaCodMISISituacaoMatriculaConcluiuCurso asks
' TurmaService for the enrollment's class. The subject-equivalence readers produce the DTO lists
' that GravaEquivalenciaDisciplinasMISI writes back into Disciplina.
Imports System.Runtime.CompilerServices
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports System.ServiceModel
Imports SubSonic
Imports InovarRecorrenteDAL.Web
Imports RecorrenteService.DALDTOs

Namespace Services

    Public Class MISIService

        ''' <summary>
        ''' Shared by all calls on this instance; only DaValoresSituacaoMatriculaAluno uses it, for
        ''' CDateMinha when comparing a situation date with the cut-off date.
        ''' </summary>
        Private ServicoUtil As New UtilService()

        ''' <summary>
        ''' Loads the NacionalidadeMISI record by its key through the entity constructor and returns
        ''' its Sigla; the next three methods follow the same load-by-key, return-one-column
        ''' pattern.
        ''' </summary>
        Public Function DaAbreviaturaPaisNaturalidadeNacionalidade(ByVal ID As Integer) As String
            Dim Nacionalidade As New NacionalidadeMISI(ID)

            Return Nacionalidade.Sigla
        End Function

        Public Function DaCodigoFormacaoAcademica(ByVal IDFormacao As Integer) As Integer
            Dim Formacao As New FormacaoAcademicaMISI(IDFormacao)

            Return Formacao.CodFormacao
        End Function

        Public Function DaCodigoProfissao(ByVal IDProfissao As Integer) As String
            Dim Profissao As New ProfissaoMISI(IDProfissao)

            Return Profissao.CodProf
        End Function

        Public Function DaCodigoSituacaoEmprego(ByVal IDSituacao As Integer) As Integer
            Dim SitEmprego As New SituacaoEmpregoMISI(IDSituacao)

            Return SitEmprego.CodSitEmp
        End Function

        ''' <summary>
        ''' Counts the distinct classes with the same Fk_Ano as the given class in which the student
        ''' has at least one enrollment line.
        ''' </summary>
        Public Function DaNumeroMatriculasAlunos(ByVal IDAluno As Integer, ByVal IDTurma As Integer) As Integer
            Dim Turma As New Turma(IDTurma)

            Dim ano As Integer = Turma.Fk_Ano

            Dim Result As DataSet

            ' The joins walk Turma to OfertaCurricular to OfertaTurno to LinhaMatricula to
            ' Matricula. Grouping by class, student and Fk_Ano collapses the many enrollment lines
            ' of one class into a single row, so the row count equals the class count. For
            ' example, lines in classes 5 and 9, both with Fk_Ano 15, give 2.
            Result = DB.Select(New Aggregate(Turma.Pk_TurmaColumn, "IDTurma", AggregateFunction.GroupBy), New Aggregate(Matricula.Fk_AlunoColumn, AggregateFunction.GroupBy), New Aggregate(Turma.Fk_AnoColumn, AggregateFunction.GroupBy)).From(Turma.Schema).InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn).InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn).Where(Matricula.Columns.Fk_Aluno).IsEqualTo(IDAluno).And(Turma.Columns.Fk_Ano).IsEqualTo(ano).ExecuteDataSet()

            Return Result.Tables(0).Rows.Count
        End Function

        ''' <summary>
        ''' Builds "situation#date#school#schoolType" for an enrollment. If no row matches cases 1
        ''' to 4, the default "0###" is returned, so the string always has four fields.
        ''' </summary>
        Public Function DaValoresSituacaoMatriculaAluno(ByVal IDMatricula As Integer, ByVal DataMaxima As String) As String
            Dim d As String = "0###"
            Dim Result As DataSet

            ' Rows come sorted by situation id ascending, so the first of situations 1, 2 or 3
            ' found ends the loop and the lowest one wins.
            Result = DB.Select(New Aggregate(LinhaMatricula.Fk_SituacaoMatriculaColumn, "IDSituacao", AggregateFunction.GroupBy), New Aggregate(LinhaMatricula.DataSituacaoColumn, "DataSituacao", AggregateFunction.GroupBy), New Aggregate(Matricula.CreatedOnColumn, "DataCriacao", AggregateFunction.GroupBy), New Aggregate(Matricula.Pk_MatriculaColumn, AggregateFunction.GroupBy)).From(LinhaMatricula.Schema).InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn).Where(Matricula.Columns.Pk_Matricula).IsEqualTo(IDMatricula).OrderAsc(LinhaMatricula.Columns.Fk_SituacaoMatricula).ExecuteDataSet()

            Dim Dr As DataRow

            For Each Dr In Result.Tables(0).Rows
                Dim Data As String = ""
                Select Case CInt(Dr("IDSituacao"))
                    ' Situation 2 maps to code 7. If its date is later than DataMaxima, it is
                    ' reported as code 1 with the enrollment's creation date instead.
                    Case 2 'Transferido
                        'Não devia ter data, mas como é transferido e e preciso dar obrigatóriamente data assume-se a data de lançamento da linhaMatricula
                        If (Dr("DataSituacao") IsNot DBNull.Value) Then
                            Data = Dr("DataSituacao")
                        End If

                        Dim IDSituacao As Integer = 7

                        If Data <> "" Then
                            If ServicoUtil.CDateMinha(Data) > ServicoUtil.CDateMinha(DataMaxima) Then
                                IDSituacao = 1
                                Data = Dr("DataCriacao")
                            End If
                        End If

                        ' With no situation date this yields "7###"; with a date not after
                        ' DataMaxima it yields "7#<date>##".
                        d = "" & IDSituacao & "#" & Data & "##"
                        Exit For
                    ' Situation 3 maps to code 8 and, unlike situation 2, also fills the school
                    ' name and school-type fields.
                    Case 3 'Transferido

                        If (Dr("DataSituacao") IsNot DBNull.Value) Then
                            Data = Dr("DataSituacao")
                        End If

                        Dim TipologiaEscola As TipologiaEscolaMISI
                        Dim IDSituacao As Integer = 8

                        If Data <> "" Then
                            If ServicoUtil.CDateMinha(Data) > ServicoUtil.CDateMinha(DataMaxima) Then
                                IDSituacao = 1
                                Data = Dr("DataCriacao")
                            End If
                        End If

                        ' Loads the transfer record by its Fk_Matricula column rather than by key,
                        ' then loads the school typology it points to, for the third and fourth
                        ' fields.
                        Dim MatriculaTransf As New MatriculaTransferida(MatriculaTransferida.Columns.Fk_Matricula, IDMatricula)
                        TipologiaEscola = New TipologiaEscolaMISI(MatriculaTransf.Fk_TipologiaEscolaMISI)

                        d = "" & IDSituacao & "#" & Data & "#" & MatriculaTransf.NomeEscola & "#" & TipologiaEscola.CodigoMISI
                        Exit For

                    ' Situation 1 reports the enrollment's creation date, or an empty date when
                    ' that is null, giving "1#<date>##".
                    Case 1 'Inscrito
                        If (Dr("DataCriacao") IsNot DBNull.Value) Then
                            Data = Dr("DataCriacao")
                        End If
                        d = "1#" & Data & "##"
                        Exit For
                    ' Situation 4 maps to code 9, with the same cut-off date rule as situations 2
                    ' and 3.
                    Case 4
                        If (Dr("DataSituacao") IsNot DBNull.Value) Then
                            Data = Dr("DataSituacao")
                        End If

                        Dim IDSituacao As Integer = 9

                        If Data <> "" Then
                            If ServicoUtil.CDateMinha(Data) > ServicoUtil.CDateMinha(DataMaxima) Then
                                IDSituacao = 1
                                Data = Dr("DataCriacao")
                            End If
                        End If

                        ' Unlike the other cases, d is set here without leaving the loop. A later
                        ' row with situation 4 recomputes d, and rows with higher ids match no
                        ' case and leave it as set.
                        d = "" & IDSituacao & "#" & Data & "##"

                        'Excepção para os casos em que todas as disciplinas estão com faltas

                        If VerificaAlunoExcluidoFaltasTodasDisciplinas(IDMatricula) Then

                            ' The loop ends here only when every line of the enrollment is in
                            ' situation 4.
                            Exit For

                        End If

                End Select
            Next

            Return d
        End Function

        ''' <summary>
        ''' Returns True when every line of the enrollment has situation 4, and also when the
        ''' enrollment has no lines, since d starts True. The first line with another situation
        ''' returns False.
        ''' </summary>
        Public Function VerificaAlunoExcluidoFaltasTodasDisciplinas(ByVal IDMatricula As Integer) As Boolean
            Dim d As Boolean = True

            Dim Result As DataSet

            Result = DB.Select(New Aggregate(LinhaMatricula.Fk_SituacaoMatriculaColumn, "IDSituacao", AggregateFunction.GroupBy), New Aggregate(LinhaMatricula.DataSituacaoColumn, "DataSituacao", AggregateFunction.GroupBy), New Aggregate(Matricula.CreatedOnColumn, "DataCriacao", AggregateFunction.GroupBy), New Aggregate(Matricula.Pk_MatriculaColumn, AggregateFunction.GroupBy)).From(LinhaMatricula.Schema).InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn).Where(Matricula.Columns.Pk_Matricula).IsEqualTo(IDMatricula).ExecuteDataSet()

            Dim Dr As DataRow

            For Each Dr In Result.Tables(0).Rows
                If CInt(Dr("IDSituacao")) <> 4 Then
                    d = False
                    Exit For
                End If

            Next

            Return d
        End Function

        ''' <summary>
        ''' Returns False as soon as a situation-4 line has no DataSituacao. It returns True
        ''' otherwise, including when there are no lines or no situation-4 lines.
        ''' </summary>
        Public Function VerificaAlunoExcluidoFaltasTodasDisciplinas(ByVal IDMatricula As Integer, ByVal VerDatas As Boolean) As Boolean
            Dim d As Boolean = True

            Dim Result As DataSet

            Result = DB.Select(New Aggregate(LinhaMatricula.Fk_SituacaoMatriculaColumn, "IDSituacao", AggregateFunction.GroupBy), New Aggregate(LinhaMatricula.DataSituacaoColumn, "DataSituacao", AggregateFunction.GroupBy), New Aggregate(Matricula.CreatedOnColumn, "DataCriacao", AggregateFunction.GroupBy), New Aggregate(Matricula.Pk_MatriculaColumn, AggregateFunction.GroupBy)).From(LinhaMatricula.Schema).InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn).Where(Matricula.Columns.Pk_Matricula).IsEqualTo(IDMatricula).ExecuteDataSet()

            Dim Dr As DataRow

            For Each Dr In Result.Tables(0).Rows
                If CInt(Dr("IDSituacao")) = 4 And Dr("DataSituacao") Is DBNull.Value Then
                    d = False
                    Exit For
                End If

            Next

            Return d
        End Function

        ''' <summary>
        ''' Returns one DTO per class the student is enrolled in for the given AnoLectivo, each
        ''' carrying that class's subjects with their Cod_Misi.
        ''' </summary>
        Public Function DaTurmasDisciplinasAluno(ByVal IDAluno As Integer, ByVal AnoLectivo As Integer) As List(Of DTODisciplinasTurmasAlunoMISI)
            Dim ListaTurmas As New List(Of DTODisciplinasTurmasAlunoMISI)
            Dim Result As DataSet

            ' Sorting by Pk_Turma keeps each class's rows together, which the change check on
            ' IDTurma in the loop depends on.
            Result = DB.Select(New Aggregate(Turma.Pk_TurmaColumn, "IDTurma", AggregateFunction.GroupBy), New Aggregate(Turma.DesignacaoColumn, "NomeTurma", AggregateFunction.GroupBy), New Aggregate(MatrizCurricular.Fk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), New Aggregate(Matricula.Fk_ContratoMEColumn, "IDContratoME", AggregateFunction.GroupBy), New Aggregate(Turma.Fk_AnoColumn, "IDAno", AggregateFunction.GroupBy),
                               New Aggregate(Turma.AnoLectivoColumn, AggregateFunction.GroupBy), New Aggregate(Matricula.Fk_AlunoColumn, AggregateFunction.GroupBy)).From(Turma.Schema).InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn).InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).
                               InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).Where(Matricula.Columns.Fk_Aluno).IsEqualTo(IDAluno).And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).OrderAsc(Turma.Columns.Pk_Turma).ExecuteDataSet()

            ' Starts at 0, so the first row always opens a new class, assuming no class key is 0.
            Dim IDTurma As Integer = 0
            Dim Dr As DataRow
            Dim DrDisciplinas() As DataRow
            Dim Conta As Integer

            For Each Dr In Result.Tables(0).Rows
                ' Acts only on the first row of each class; the remaining rows of that class are
                ' picked up by the Select below.
                If IDTurma <> CInt(Dr("IDTurma")) Then
                    Dim ListaDisciplinas As New List(Of DTODisciplinasTurma)

                    ' A DataTable filter expression over the rows already fetched, gathering every
                    ' subject row of this class without another query.
                    DrDisciplinas = Result.Tables(0).Select("IDTurma = " & CInt(Dr("IDTurma")) & "")

                    For Conta = 0 To DrDisciplinas.Length - 1
                        Dim DrDisciplina As DataRow = DrDisciplinas(Conta)

                        Dim CodMISI As String = ""

                        Dim Disc As New Disciplina(CInt(DrDisciplina("IDDisciplina")))
                        CodMISI = Disc.Cod_Misi
                        ' Only the subject id and its Cod_Misi are filled; the other DTO fields
                        ' are set to zero or empty.
                        ListaDisciplinas.Add(New DTODisciplinasTurma(CInt(DrDisciplina("IDDisciplina")), CodMISI, 0, 0, 0, "", "", 0, 0, "", 0))
                    Next

                    ' Defaults to 6 when the enrollment has no contract, or when no
                    ' TipoContratoMEMISI record exists for it (IsNew).
                    Dim IDContrato As Integer = 6
                    If Dr("IDContratoME") IsNot DBNull.Value Then
                        Dim Contrato As New TipoContratoMEMISI(CInt(Dr("IDContratoME")))
                        If Not Contrato.IsNew Then
                            IDContrato = Contrato.CodME
                        End If

                    End If

                    'Dá o ano em formato MISI (10_1)
                    Dim n As String = ""
                    ' Only Fk_Ano 14, 15 and 16 have a mapping; any other value leaves n empty,
                    ' which produces a double underscore in the label.
                    Select Case CInt(Dr("IDAno"))
                        Case Is = 14
                            n = "10_1"
                        Case Is = 15
                            n = "11_2"
                        Case Is = 16
                            n = "12_3"
                    End Select

                    ' The label joins class id, year code and class name. For example, class 12
                    ' with Fk_Ano 15 and name "B" becomes "12_11_2_B".
                    ListaTurmas.Add(New DTODisciplinasTurmasAlunoMISI(CInt(Dr("IDTurma")), CStr(Dr("IDTurma")) & "_" & n & "_" & CStr(Dr("NomeTurma")), IDContrato, ListaDisciplinas))
                End If
                IDTurma = CInt(Dr("IDTurma"))
            Next

            Return ListaTurmas
        End Function

        Public Function DaIDCursoPelaTurma(ByVal IDTurma As Integer) As Integer
            'Dá o ID do Curso que lecciona a disciplina
            Dim Result As DataSet

            ' Groups course with class, so several curricular offers of one class under the same
            ' course collapse into one row.
            Result = DB.Select(New Aggregate(MatrizCurricular.Fk_CursoColumn, "IDCurso", AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, "IDTurma", AggregateFunction.GroupBy)).From(OfertaCurricular.Schema).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).ExecuteDataSet()

            If Result.Tables(0).Rows.Count <> 0 Then
                ' Takes the course column of the first row, with implicit conversion to Integer.
                ' If the class's offers span several courses, which one comes first is not fixed
                ' by the query.
                Return Result.Tables(0).Rows(0)(0)
            Else
                ' A class with no curricular offer gives 0.
                Return 0
            End If

        End Function

        ''' <summary>
        ''' Code 10 is the fallback. Codes 4 or 5 are returned only for a class with Fk_Ano 16 whose
        ''' enrollment has a Habilitacao with a non-zero MediaCurso.
        ''' </summary>
        Public Function DaCodMISISituacaoMatriculaConcluiuCurso(ByVal IDMatricula As Integer) As Integer
            Dim d As Integer
            Dim ServTurma As New TurmaService
            ' Resolves the enrollment's class through TurmaService and loads it to read Fk_Ano.
            Dim ID As Integer = ServTurma.DaIDTurmaPelaMatricula(IDMatricula)
            Dim Turma As New Turma(ID)


            If Turma.Fk_Ano = 16 Then 'só o 12º ano é que concluiu
                ' Loaded by its Fk_Matricula column; IsNew means no qualification record exists
                ' for this enrollment.
                Dim Hab As New Habilitacao(Habilitacao.Columns.Fk_Matricula, IDMatricula)
                If Hab.IsNew Then
                    d = 10 'continua a frequentar o curso
                Else
                    If Hab.MediaCursoHasValue Then
                        ' A stored average of 0 is treated like a missing one. Otherwise 10 is the
                        ' pass mark, so 9.5 gives 5 and 10 gives 4.
                        If Hab.MediaCurso <> 0 Then
                            If Hab.MediaCurso >= 10 Then
                                d = 4 'Aprovado
                            Else
                                d = 5 'Reprovado
                            End If

                        Else
                            d = 10 'continua a frequentar o curso
                        End If

                    Else
                        d = 10  'continua a frequentar o curso
                    End If

                End If
            Else
                d = 10 'continua a frequentar o curso
            End If

            Return d

        End Function

        ''' <summary>
        ''' Lists subjects whose PodeMexerCodMISI is 1 and that have a curricular offer with
        ''' CargaHoraria above 0, sorted by full name.
        ''' </summary>
        Function DaTabelaEquivalenciaDisciplinasMISI() As List(Of DTOEquivalenciaDisciplinasMISI)
            Dim Resultados As New List(Of DTOEquivalenciaDisciplinasMISI)

            Dim Result As DataSet

            ' The joins through MatrizCurricular, DistribuicaoCurricular and OfertaCurricular can
            ' repeat a subject; grouping on all selected columns reduces that to one row per
            ' subject.
            Result = DB.Select(New Aggregate(Disciplina.Pk_DisciplinaColumn, "PK_Disciplina", AggregateFunction.GroupBy), New Aggregate(Disciplina.NomeExtensoColumn, "NomeExtenso", AggregateFunction.GroupBy), New Aggregate(Disciplina.Cod_MisiColumn, "Cod_Misi", AggregateFunction.GroupBy), New Aggregate(Disciplina.ParametroDisciplinaMISIColumn, "Parametro", AggregateFunction.GroupBy), New Aggregate(Disciplina.PodeMexerCodMISIColumn, AggregateFunction.GroupBy)).From(Disciplina.Schema).InnerJoin(MatrizCurricular.Fk_DisciplinaColumn, Disciplina.Pk_DisciplinaColumn).InnerJoin(DistribuicaoCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn).InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn).Where(Disciplina.Columns.PodeMexerCodMISI).IsEqualTo(1).And(OfertaCurricular.Columns.CargaHoraria).IsGreaterThan(0).OrderAsc(Disciplina.Columns.NomeExtenso).ExecuteDataSet()

            Dim Parametro As String
            Dim Dr As DataRow

            For Each Dr In Result.Tables(0).Rows
                Parametro = ""
                If Dr("Parametro") IsNot DBNull.Value Then
                    ' A null parameter becomes an empty string so the DTO always receives text.
                    Parametro = Dr("Parametro")
                End If

                Resultados.Add(New DTOEquivalenciaDisciplinasMISI(CInt(Dr("PK_Disciplina")), CStr(Dr("NomeExtenso")), CStr(Dr("Cod_Misi")), Parametro))
            Next

            Return Resultados
        End Function

        ''' <summary>
        ''' Lists subjects taught in classes of the given AnoLectivo whose Cod_Misi equals 0,
        ''' grouped so each subject appears once, sorted by full name.
        ''' </summary>
        Function DaTabelaEquivalenciaDisciplinasMISI_SoExportacao(ByVal AnoLectivo As Integer) As List(Of DTOEquivalenciaDisciplinasMISI)
            Dim Resultados As New List(Of DTOEquivalenciaDisciplinasMISI)

            Dim Result As DataSet

            Result = DB.Select(New Aggregate(MatrizCurricular.Fk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), New Aggregate(Disciplina.NomeExtensoColumn, "Disciplina", AggregateFunction.GroupBy), New Aggregate(Disciplina.Cod_MisiColumn, "CodME", AggregateFunction.GroupBy), New Aggregate(Disciplina.ParametroDisciplinaMISIColumn, "Parametro", AggregateFunction.GroupBy), New Aggregate(Turma.AnoLectivoColumn, AggregateFunction.GroupBy)).From(Turma.Schema).InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).Where(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).And(Disciplina.Columns.Cod_Misi).IsEqualTo(0).OrderAsc(Disciplina.Columns.NomeExtenso).ExecuteDataSet()

            Dim Parametro As String
            Dim Dr As DataRow

            For Each Dr In Result.Tables(0).Rows
                Parametro = ""
                If Dr("Parametro") IsNot DBNull.Value Then
                    Parametro = Dr("Parametro")
                End If

                Resultados.Add(New DTOEquivalenciaDisciplinasMISI(CInt(Dr("IDDisciplina")), CStr(Dr("Disciplina")), CStr(Dr("CodME")), Parametro))
            Next

            Return Resultados
        End Function

        Public Function DaListaDisciplinasProfissionaisMISI() As List(Of DTOEquivalenciaDisciplinasMISI)
            Dim Resultados As New List(Of DTOEquivalenciaDisciplinasMISI)
            Dim Result As DataSet

            ' Reads the DisciplinasMISI table directly, keeping only rows whose Sec_Profissional
            ' column holds "x".
            Result = DB.Select(DisciplinasMISI.Columns.CodDisc, DisciplinasMISI.Columns.Disciplina).From(DisciplinasMISI.Schema).Where(DisciplinasMISI.Columns.Sec_Profissional).IsEqualTo("x").OrderAsc(DisciplinasMISI.Columns.Disciplina).ExecuteDataSet()

            Dim Dr As DataRow

            For Each Dr In Result.Tables(0).Rows

                ' The key is 0 because these rows are not tied to a local Disciplina record; the
                ' parameter is empty.
                Resultados.Add(New DTOEquivalenciaDisciplinasMISI(0, CStr(Dr("Disciplina")), CStr(Dr("CodDisc")), ""))
            Next

            Return Resultados
        End Function

        ''' <summary>
        ''' Writes back each DTO from the equivalence lists. It loads the Disciplina by
        ''' PK_Disciplina, overwrites Cod_Misi and ParametroDisciplinaMISI, then saves it.
        ''' </summary>
        Public Sub GravaEquivalenciaDisciplinasMISI(ByVal Lista As List(Of DTOEquivalenciaDisciplinasMISI))
            Dim Disc As Disciplina
            For Each DTO As DTOEquivalenciaDisciplinasMISI In Lista
                Disc = New Disciplina(DTO.PK_Disciplina)
                Disc.Cod_Misi = DTO.Cod_ME
                Disc.ParametroDisciplinaMISI = DTO.Parametro_DisciplinaMISI
                Disc.Save()
            Next

        End Sub

    End Class

End Namespace
