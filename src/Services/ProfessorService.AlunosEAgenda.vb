' Serves a teacher's view of a class: the disciplines the teacher actively teaches there, the
' students enrolled in one of those disciplines, behaviour notes per enrolment, agenda entries for
' a day, and saving lesson summaries. Each row from DaListaDisciplinasProfessorActivo carries the
' IDDisciplina and IDOfertaTurno values that DaListaAlunosProfessor filters on. Each student item
' carries the IDMatricula that GravaMatriculaComportamentoAluno and DaListaComportamentosAluno
' take. No state is shared between methods: each builds its own SubSonic query or ActiveRecord
' object, reads or saves it, and maps the rows into DataSets or DTO lists.
Imports System.Collections.Generic
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DALIDENT
Imports InovarRecorrenteDAL.DAL
Imports InovarServices.CursoService
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports ServiceStack.Text
Imports SubSonic

Namespace Services
    Partial Public Class ProfessorService

        ''' <summary>
        ''' Reads from ProfessorTurno through OfertaTurno, OfertaCurricular and MatrizCurricular to
        ''' Disciplina. Keeps only rows for this teacher and class with Activo = 1, then rewrites
        ''' two columns of each row before returning the DataSet.
        ''' </summary>
        Public Function DaListaDisciplinasProfessorActivo(ByVal IDProfessor As Integer, ByVal IDTurma As Integer) As DataSet
            'Listagem de Disciplinas dadas pelo professor nessa turma e ano lectivo

            Dim Disciplinas As DataSet

            ' Grouping on every selected column turns the query into a distinct list, one row per
            ' discipline and shift. The IDDisciplinaIDOfertaTurno alias is filled with Sigla only
            ' so the column exists; the loop below overwrites it.
            Disciplinas = DB.Select( _
                New Aggregate(DAL.Disciplina.Pk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), _
                New Aggregate(DAL.Disciplina.SiglaColumn, "IDDisciplinaIDOfertaTurno", AggregateFunction.GroupBy), _
                New Aggregate(DAL.Disciplina.NomeExtensoColumn, "Disciplina", AggregateFunction.GroupBy), _
                New Aggregate(DAL.OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), _
                New Aggregate(DAL.OfertaTurno.NumeroColumn, "NumeroTurno", AggregateFunction.GroupBy), _
                New Aggregate(DAL.ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy), _
                New Aggregate(DAL.OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), _
                New Aggregate(DAL.Disciplina.SiglaColumn, "Abreviatura", AggregateFunction.GroupBy), _
                New Aggregate(DAL.MatrizCurricular.Fk_GrupoOpcaoDisciplinarColumn, "IDGrupoOpcaoDisciplinar", AggregateFunction.GroupBy), _
                New Aggregate(DAL.ProfessorTurno.ActivoColumn, AggregateFunction.GroupBy), _
                New Aggregate(DAL.MatrizCurricular.Fk_ComponenteFormacaoColumn, "IDComponente", AggregateFunction.GroupBy)).From( _
                        DAL.ProfessorTurno.Schema).InnerJoin( _
                        DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.ProfessorTurno.Fk_OfertaTurnoColumn).InnerJoin( _
                        DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin( _
                        DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin( _
                        DAL.Disciplina.Pk_DisciplinaColumn, DAL.MatrizCurricular.Fk_DisciplinaColumn).Where( _
                        DAL.ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor).And( _
                      DAL.ProfessorTurno.Columns.Activo).IsEqualTo(1).And(DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).ExecuteDataSet()

            ' Rows are edited in place; when the teacher has no active shift in the class, the
            ' table comes back with zero rows.
            For Each Disciplina As DataRow In Disciplinas.Tables(0).Rows

                ' A new CursoService and one check run for each row, so the cost grows with the
                ' number of disciplines and shifts.
                Dim Verificavalor As Boolean = New CursoService().VerificaDisciplinaTemTurno(CInt(Disciplina("IDOfertaTurno")))

                If Verificavalor = True Then
                    ' Only disciplines whose offer has shifts get the suffix; for example
                    ' "Matemática" with NumeroTurno 2 becomes "Matemática (T2)".
                    Disciplina("Disciplina") = CStr(Disciplina("Disciplina")) & " (T" & CStr(Disciplina("NumeroTurno")) & ")"
                Else
                    ' Leaves the name as loaded when the offer has no shifts.
                    Disciplina("Disciplina") = CStr(Disciplina("Disciplina"))
                End If

                ' Packs both keys into one value; IDDisciplina 12 and IDOfertaTurno 40 give
                ' "12#40", which can be split on "#" to recover both.
                Disciplina("IDDisciplinaIDOfertaTurno") = CStr(Disciplina("IDDisciplina")) & "#" & CStr(Disciplina("IDOfertaTurno"))
                ' Marks the edited row as unchanged, so the rewritten values read as original data
                ' rather than pending modifications.
                Disciplina.AcceptChanges()
            Next

            Return Disciplinas

        End Function

        ''' <summary>
        ''' Uses the same join chain as the discipline list, extended through LinhaMatricula and
        ''' Matricula to SituacaoMatricula. It then loads each student's personal data and replaces
        ''' the enrolment situation with the module situation when one is found.
        ''' </summary>
        Public Function DaListaAlunosProfessor(ByVal IDProfessor As Integer, ByVal IDTurma As Integer, ByVal IDDisciplina As Integer, ByVal IDOfertaTurno As Integer, ByVal periodo As Integer) As List(Of DTOAlunosDaDisciplinaDoProfessor)
            'Listagem de Alunos na turma de uma determinada disciplina do professor

            Dim q As New SqlQuery
            Dim objTurma As DAL.Turma
            Dim aluno As Entidade
            Dim IDGrupoOpcaoDisciplinar As Integer
            Dim IDSituacao As Integer
            Dim Resultados As DataSet
            Dim SituacaoAbreviatura As String

            Dim AlunosComActividadeProfessor As New List(Of DTOAlunosDaDisciplinaDoProfessor)

            q = DB.Select( _
           New Aggregate(DAL.Matricula.NumeroOrdemTurmaColumn, "NumeroOrdem", AggregateFunction.GroupBy), _
           New Aggregate(DAL.Matricula.Fk_AlunoColumn, "IDAluno", AggregateFunction.GroupBy), _
           New Aggregate(DAL.SituacaoMatricula.AbreviaturaColumn, "Situacao", AggregateFunction.GroupBy), _
           New Aggregate(DAL.Matricula.Pk_MatriculaColumn, "IDMatricula", AggregateFunction.GroupBy), _
           New Aggregate(DAL.LinhaMatricula.Pk_LinhaMatriculaColumn, "IDLinhaMatricula", AggregateFunction.GroupBy), _
           New Aggregate(DAL.OfertaTurno.NumeroColumn, "NumeroTurno", AggregateFunction.GroupBy), _
           New Aggregate(DAL.ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy), _
           New Aggregate(DAL.OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), _
           New Aggregate(DAL.Disciplina.Pk_DisciplinaColumn, AggregateFunction.GroupBy), _
           New Aggregate(DAL.MatrizCurricular.Fk_GrupoOpcaoDisciplinarColumn, "Fk_GrupoOpcaoDisciplinar", AggregateFunction.GroupBy), _
           New Aggregate(DAL.OfertaTurno.Pk_OfertaTurnoColumn, AggregateFunction.GroupBy)).From( _
            DAL.ProfessorTurno.Schema).InnerJoin( _
            DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.ProfessorTurno.Fk_OfertaTurnoColumn).InnerJoin( _
            DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin( _
            DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin( _
            DAL.Disciplina.Pk_DisciplinaColumn, DAL.MatrizCurricular.Fk_DisciplinaColumn).InnerJoin( _
            DAL.LinhaMatricula.Fk_OfertaTurnoColumn, DAL.OfertaTurno.Pk_OfertaTurnoColumn).InnerJoin( _
            DAL.Matricula.Pk_MatriculaColumn, DAL.LinhaMatricula.Fk_MatriculaColumn).InnerJoin( _
            DAL.SituacaoMatricula.Pk_SituacaoMatriculaColumn, DAL.LinhaMatricula.Fk_SituacaoMatriculaColumn)

            ' IDOfertaTurno = 0 returns students from every shift of the discipline; any other
            ' value limits the list to that shift. Both branches drop situation "NF" and
            ' enrolments with Presencial = 0.
            If IDOfertaTurno = 0 Then
                q.Where( _
                DAL.ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor).And( _
                    DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).And( _
                    DAL.Disciplina.Columns.Pk_Disciplina).IsEqualTo(IDDisciplina).And( _
                    DAL.SituacaoMatricula.Columns.Abreviatura).NotLike("NF").And(DAL.Matricula.Columns.Presencial).IsNotEqualTo(0)
            Else
                q.Where( _
                DAL.ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor).And( _
                DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).And( _
                DAL.Disciplina.Columns.Pk_Disciplina).IsEqualTo(IDDisciplina).And( _
                DAL.OfertaTurno.Columns.Pk_OfertaTurno).IsEqualTo(IDOfertaTurno).And( _
                DAL.SituacaoMatricula.Columns.Abreviatura).NotLike("NF").And(DAL.Matricula.Columns.Presencial).IsNotEqualTo(0)
            End If

            ' The class is loaded once, before the loop, because its Fk_Ano is passed to the
            ' situation lookup for every student.
            objTurma = New DAL.Turma(IDTurma)

            Resultados = q.ExecuteDataSet()

            For Each row As DataRow In Resultados.Tables(0).Rows
                ' A fresh Entidade and a separate load for each row, so one query per student.
                aluno = New Entidade

                aluno.LoadAluno(CInt(row("IDAluno")))

                ' Falls back to 0 when the row has no option-group value, and that value is passed
                ' on as the group.
                IDGrupoOpcaoDisciplinar = row.Try(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)

                ' Asks for the student's situation in this discipline, group, school year of the
                ' class and period; 0 means none was found.
                IDSituacao = SituacaoModuloService.GetSitacao(CInt(row("IDAluno")), IDDisciplina, IDGrupoOpcaoDisciplinar, objTurma.Fk_Ano, periodo)

                SituacaoAbreviatura = CStr(row("Situacao"))

                ' A non-zero result wins over the enrolment-line abbreviation. For example, if the
                ' row says "M" and the lookup returns a situation whose Abreviatura is "A", the
                ' student is listed with "A".
                If IDSituacao <> 0 Then
                    SituacaoAbreviatura = New DAL.SituacaoMatricula(IDSituacao).Abreviatura
                End If

                ' Name, age and process number come from the loaded Entidade; the order and
                ' enrolment keys come straight from the query row.
                AlunosComActividadeProfessor.Add(New DTOAlunosDaDisciplinaDoProfessor(CInt(row("NumeroOrdem")), CInt(row("IDAluno")), _
                                                                         aluno.Nome, aluno.Idade, SituacaoAbreviatura, aluno.Processo, CInt(row("IDMatricula")), CInt(row("IDLinhaMatricula")), CInt(row("NumeroTurno"))))
            Next

            Return AlunosComActividadeProfessor

        End Function

        ''' <summary>
        ''' Sets every field on the record loaded by IDMatriculaComportamento and saves it, so the
        ''' same method both edits an existing note and stores one whose key has no row yet.
        ''' </summary>
        Public Sub GravaMatriculaComportamentoAluno(ByVal IDMatriculaComportamento As Integer, ByVal IDMatricula As Integer, ByVal IDProfessor As Integer, ByVal IDDisciplina As Integer, _
                                                 ByVal IDTurma As Integer, ByVal Data As String, ByVal Grau As Integer, ByVal Comportamento As String)
            'Grava comportamento do aluno

            Dim OMatriculaComportamentoAluno As New DAL.MatriculaComportamentoAluno(IDMatriculaComportamento)

            OMatriculaComportamentoAluno.Fk_Matricula = IDMatricula
            OMatriculaComportamentoAluno.Comportamento = Comportamento
            OMatriculaComportamentoAluno.Grau = Grau
            ' Data is parsed with CDate, which follows the current culture; text that cannot be
            ' parsed throws before Save, so nothing is written.
            OMatriculaComportamentoAluno.Data = CDate(Data)
            OMatriculaComportamentoAluno.Fk_Professor = IDProfessor
            OMatriculaComportamentoAluno.Fk_Disciplina = IDDisciplina
            OMatriculaComportamentoAluno.Fk_Turma = IDTurma

            OMatriculaComportamentoAluno.Save()

        End Sub

        ''' <summary>
        ''' Returns the behaviour notes of one enrolment, oldest first. Teacher names are loaded in
        ''' a single query for all distinct teacher ids, while each discipline name is loaded per
        ''' row.
        ''' </summary>
        Public Function DaListaComportamentosAluno(ByVal IDMatricula As Integer) As List(Of DTOComportamentoAlunoMatricula)
            'Listagem dos Comportamentos do Aluno


            Dim Comportamentos_DB As DataSet
            Dim OProfessorDALIDENAtual As DALIDENT.Professor
            Dim oDisciplina As DAL.Disciplina
            Dim ComportamentosdoAluno As New List(Of DTOComportamentoAlunoMatricula)
            Dim Professores_Distintos As List(Of Integer)
            Dim tmpdata As String
            Dim datahora() As String
            Comportamentos_DB = New DataSet

            Comportamentos_DB = DB.Select(DAL.MatriculaComportamentoAluno.Columns.Pk_MatriculaComportamentoAluno, DAL.MatriculaComportamentoAluno.Columns.Fk_Matricula, _
                                          DAL.MatriculaComportamentoAluno.Columns.Comportamento, DAL.MatriculaComportamentoAluno.Columns.Grau, DAL.MatriculaComportamentoAluno.Columns.Data, _
                                          DAL.MatriculaComportamentoAluno.Columns.Fk_Professor, DAL.MatriculaComportamentoAluno.Columns.Fk_Disciplina).From(DAL.MatriculaComportamentoAluno.Schema).Where( _
                                          DAL.MatriculaComportamentoAluno.Columns.Fk_Matricula).IsEqualTo(IDMatricula).OrderAsc(DAL.MatriculaComportamentoAluno.Columns.Data).ExecuteDataSet()

            ' Collects each teacher id once, so the IN query below fetches every author in one
            ' round trip.
            Professores_Distintos = DataTables.Distinct(Comportamentos_DB.Tables(0), DAL.MatriculaComportamentoAluno.Columns.Fk_Professor)

            ' Materialised into a list so the per-row lookup below searches memory instead of the
            ' database.
            Dim ProfessoresDistintas As List(Of DALIDENT.Professor) = (From prof In New DALIDENT.ProfessorCollection().Where(DALIDENT.Professor.Columns.Pk_Professor, Comparison.In, Professores_Distintos).Load() Select prof).ToList()

            For Each row As DataRow In Comportamentos_DB.Tables(0).Rows

                oDisciplina = New DAL.Disciplina(CInt(row("FK_Disciplina")))

                tmpdata = ""

                ' The stored date is turned into text and split on spaces. Exactly two parts, date
                ' and time, keeps the second as the time text. Any other shape, such as three
                ' parts when the time carries an AM/PM marker, leaves the time empty.
                datahora = Split(CStr(row("Data")), " ")

                If datahora.Length = 2 Then
                    tmpdata = datahora(1)
                End If


                ' Uses 0 as the fallback when the note has no teacher id, and matches it against
                ' IDProfessorDALIDEN of the loaded teachers.
                Dim IDProfessor As Integer = row.Try(DAL.MatriculaComportamentoAluno.Columns.Fk_Professor, 0)

                ' Find returns Nothing when no loaded teacher has that id.
                OProfessorDALIDENAtual = ProfessoresDistintas.Find(Function(p) p.IDProfessorDALIDEN = IDProfessor)

                ' The date goes through UtilService.CDateMinha with True, and the separate time
                ' text is the piece split out above.
                ComportamentosdoAluno.Add(New DTOComportamentoAlunoMatricula(CInt(row("Pk_MatriculaComportamentoAluno")), _
                                                                             CInt(row("Fk_Matricula")), CStr(row("Comportamento")), _
                                                                             CInt(row("Grau")), UtilService.CDateMinha(CStr(row("Data")), True), _
                                                                             tmpdata, CInt(row("Fk_Professor")), OProfessorDALIDENAtual.NomeReduzido, CInt(row("FK_Disciplina")), oDisciplina.NomeExtenso))


            Next

            Return ComportamentosdoAluno

        End Function

        ''' <summary>
        ''' Builds the select and join with SubSonic, then appends the WHERE and ORDER BY as raw
        ''' text and runs it. Every column is read with a fallback when it is mapped to the DTO.
        ''' </summary>
        Public Function DaDadosAgendaProfessorDia(ByVal Dia As Date, ByVal IDTurma As Integer, ByVal IDEscola As Integer, ByVal AnoLectivo As Integer) As List(Of DTOAgendaProfessor)

            'Marcações da agenda do professor para o dia

            Dim ts As New AnoLectivoService
            Dim Marcacoes_DB As DataTable
            Dim Marcacoes As New List(Of DTOAgendaProfessor)
            Dim cmdtext As String

            cmdtext = DB.Select(DAL.ProfessorAgenda.Columns.Descricao, DAL.ProfessorAgenda.Columns.Pk_ProfessorAgenda, DAL.Disciplina.Columns.NomeExtenso, _
                                DAL.ProfessorAgenda.Columns.Data, DAL.ProfessorAgenda.Columns.Fk_Turma, DAL.ProfessorAgenda.Columns.Fk_Professor, _
                                DAL.ProfessorAgenda.Columns.Fk_Disciplina, DAL.ProfessorAgenda.Columns.HoraInicio, DAL.ProfessorAgenda.Columns.HoraTermo, _
                                DAL.ProfessorAgenda.Columns.Descricao, DAL.ProfessorAgenda.Columns.CreatedOn).From(DAL.ProfessorAgenda.Schema).InnerJoin( _
                                DAL.Disciplina.Pk_DisciplinaColumn, DAL.ProfessorAgenda.Fk_DisciplinaColumn).BuildSqlStatement()

            ' Style 105 in CONVERT reads text as dd-mm-yyyy, which matches the format string used
            ' here. Formatting drops the time of Dia, and the test is equality, so only entries
            ' whose Data sits at midnight of that day are returned.
            cmdtext &= "WHERE(" & DAL.ProfessorAgenda.Columns.Fk_Turma & " = " & IDTurma & ") AND " & _
                "(" & DAL.ProfessorAgenda.Columns.Data & " = CONVERT(DATETIME,'" & Dia.ToString("dd-MM-yyyy") & "',105)) "

            ' Orders the day's entries by discipline name.
            cmdtext &= "ORDER BY " & DAL.Disciplina.Columns.NomeExtenso & ""

            ' Runs the assembled text directly against the Recorrente connection and gets a
            ' DataTable back.
            Marcacoes_DB = SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, cmdtext)

            For Each row As DataRow In Marcacoes_DB.Rows
                ' Each value is read with row.Try, so missing or null columns become 0, an empty
                ' string, or Now for the two date fields.
                Marcacoes.Add(New DTOAgendaProfessor(row.Try(DAL.ProfessorAgenda.Columns.Pk_ProfessorAgenda, 0), _
                                                     row.Try(DAL.Disciplina.Columns.NomeExtenso, ""), _
                                                     row.Try(DAL.ProfessorAgenda.Columns.Fk_Disciplina, 0), _
                                                     row.Try(DAL.ProfessorAgenda.Columns.Fk_Professor, 0), _
                                                     row.Try(DAL.ProfessorAgenda.Columns.Descricao, ""), _
                                                     row.Try(DAL.ProfessorAgenda.Columns.Fk_Turma, 0), _
                                                     row.Try(DAL.ProfessorAgenda.Columns.Data, Now), _
                                                     row.Try(DAL.ProfessorAgenda.Columns.HoraInicio, ""), _
                                                     row.Try(DAL.ProfessorAgenda.Columns.HoraTermo, ""), _
                                                     row.Try(DAL.ProfessorAgenda.Columns.CreatedOn, Now)))
            Next

            Return Marcacoes

        End Function

        ''' <summary>
        ''' Key 0 makes this always a new record. Only class, teacher, discipline, time slot and day
        ''' are set; description and start and end times are left unset.
        ''' </summary>
        Public Sub GravaMarcacaoAgendaProfessor(ByVal Dia As Date, ByVal IDTurma As Integer, ByVal IDDisciplina As Integer, _
                                               ByVal IDProfessor As Integer, ByVal IDTempo As Integer)
            ' Grava uma nova Marcação de agenda de Professor

            Dim ProfessorAgenda As New DAL.ProfessorAgenda(0)

            ProfessorAgenda.Fk_Turma = IDTurma
            ProfessorAgenda.Fk_Professor = IDProfessor
            ProfessorAgenda.Fk_Disciplina = IDDisciplina
            ProfessorAgenda.Fk_AnoLectivoTempoLectivo = IDTempo
            ProfessorAgenda.Data = Dia

            ProfessorAgenda.Save()

        End Sub

        ''' <summary>
        ''' Deletes by primary key only; nothing checks who owns the entry.
        ''' </summary>
        Public Sub ApagaMarcacaoAgendaProfessor(ByVal IDProfessorAgenda As Integer)
            'Apaga uma marcação de agenda de Professor

            DAL.ProfessorAgenda.Delete(IDProfessorAgenda)


        End Sub

        ''' <summary>
        ''' Writes a start log entry, saves the summary, saves it again to stamp DataGravacao, then
        ''' closes the log with the summary's key. The key is returned, so a new summary's id
        ''' reaches the caller.
        ''' </summary>
        Public Function GavaSumarioProfessor(ByVal IDSumario As Integer, ByVal FK_Professor As Integer, ByVal DataSumario As Date, ByVal FK_TempoLectivo As Integer, ByVal FK_Turma As Integer, ByVal FK_OfertaTurno As Integer, ByVal FK_Disciplina As Integer, _
        ByVal NumeroSumario As Integer, ByVal DescricaoSumario As String, ByVal HoraInicio As String, ByVal HoraFim As String, ByVal AulasConjuntas As String, ByVal IDUtilizador As Integer, ByVal TipoUtilizador As String, ByVal EnderecoIP As String) As Integer
            ' Logged before anything is saved, with the incoming IDSumario, so the attempt is
            ' recorded even if the save then fails.
            Dim LogSumario As Integer = RegistaLogSumarioInicial(IDSumario, IDUtilizador, TipoUtilizador, EnderecoIP)
            Dim OProfessorSumario As New DAL.ProfessorSumario(IDSumario)

            OProfessorSumario.Fk_Professor = FK_Professor
            OProfessorSumario.DataSumario = DataSumario
            OProfessorSumario.Fk_TempoLectivo = FK_TempoLectivo
            OProfessorSumario.Fk_Turma = FK_Turma
            OProfessorSumario.Fk_OfertaTurno = FK_OfertaTurno
            OProfessorSumario.Fk_Disciplina = FK_Disciplina
            OProfessorSumario.NumeroSumario = NumeroSumario
            OProfessorSumario.DescricaoSumario = DescricaoSumario
            ' Only a provisional value; it is replaced by the stored modification time a few lines
            ' below.
            OProfessorSumario.DataGravacao = DataSumario

            OProfessorSumario.HoraInicio = HoraInicio
            OProfessorSumario.HoraFim = HoraFim
            OProfessorSumario.SumarioAulasConjuntas = AulasConjuntas
            OProfessorSumario.Save()

            ' Reloads by the key the first Save produced, so ModifiedOn holds the stored value.
            ' The second Save then copies it into DataGravacao.
            Dim ProSum As New DAL.ProfessorSumario(OProfessorSumario.Pk_ProfessorSumario)
            ProSum.DataGravacao = ProSum.ModifiedOn
            ProSum.Save()

            ' Runs last because a new summary has no key until after the first Save, and this
            ' entry links the log to that key.
            RegistaLogSumarioFinal(LogSumario, OProfessorSumario.Pk_ProfessorSumario)

            Return OProfessorSumario.Pk_ProfessorSumario

        End Function

    End Class

End Namespace
