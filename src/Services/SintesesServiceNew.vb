' Serves per-period summary texts for enrolled students, keyed by their LinhaMatricula rows.
' DaAlunosMatriculadosParaSinceses lists the students of one OfertaTurno, and each DTO carries the
' LinhaMatricula id that DaListaSintesesAluno and GuardaSintese then read and write.
' DaNotaDisciplinaDoAluno walks from the offering to its curricular matrix to find a student's
' grade for the module that matches a period position. DaDisciplinasMatriculadas packs several
' keys of a Matricula's disciplines into one delimited string. The class keeps no state of its
' own, so each call runs its own queries.
Imports System.Data
Imports System.Web
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DALIDENT
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs
Imports SubSonic

Namespace Services
    Public Class SintesesServiceNew

        ''' <summary>
        ''' Builds one DTO per LinhaMatricula of the offering, with the student's age on today's
        ''' date. Students and situations are loaded in two batch queries and then matched in
        ''' memory, so the loop issues no query per row.
        ''' </summary>
        Public Function DaAlunosMatriculadosParaSinceses(ByVal idOfertaTurno As Integer) As List(Of DTOAlunoParaSintesesNew)
            Dim alunos As New System.Collections.Generic.List(Of DTOAlunoParaSintesesNew)
            ' The offering is loaded only to reach its OfertaCurricular id, which is copied
            ' unchanged into every DTO.
            Dim oferta As New OfertaTurno(idOfertaTurno)
            Dim oferta_curricular As New OfertaCurricular(oferta.Fk_OfertaCurricular)
            Dim dt As DataTable

            dt = DAL.DB.Select(DAL.Matricula.Columns.Pk_Matricula, DAL.Matricula.Columns.Fk_Aluno, DAL.Matricula.Columns.NumeroOrdemTurma, DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula, DAL.LinhaMatricula.Columns.Pk_LinhaMatricula) _
                                    .From(DAL.LinhaMatricula.Schema) _
                                    .InnerJoin(DAL.Matricula.Pk_MatriculaColumn, DAL.LinhaMatricula.Fk_MatriculaColumn) _
                                    .Where(DAL.LinhaMatricula.Columns.Fk_OfertaTurno).IsEqualTo(idOfertaTurno) _
                                    .ExecuteDataSet.Tables(0)


            ' The student ids are made distinct before the IN clause. A student with two lines in
            ' the offering is fetched once but still yields two DTOs in the loop.
            Dim lista = DataTables.Distinct(dt, DAL.Matricula.Columns.Fk_Aluno)
            Dim listaAlunos = (From row As IdentAluno In
                                   (New SubSonic.Select _
                                    ).From(Of IdentAluno) _
                                    .Where(IdentAluno.Columns.Pk_IdentAluno) _
                                    .In(lista) _
                                    .ExecuteAsCollection(Of IdentAlunoCollection)()
                              ).ToList()

            ' Every SituacaoMatricula row is loaded so that each row's abbreviation can be found
            ' without another query.
            Dim lstSituacao = (From row As SituacaoMatricula In (New SituacaoMatriculaCollection _
                               ).Load()).ToList()

            ' The output follows the row order of the first query, and it is empty when the
            ' offering has no LinhaMatricula rows.
            For Each dr As DataRow In dt.Rows

                Dim idMatricula As Integer = dr(DAL.Matricula.Columns.Pk_Matricula)
                Dim idAluno As Integer = dr(DAL.Matricula.Columns.Fk_Aluno)
                Dim idSituacao As Integer = dr(DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula)
                Dim idLM As Integer = dr(DAL.LinhaMatricula.Columns.Pk_LinhaMatricula)
                Dim numeroOrdem As Integer = dr(DAL.Matricula.Columns.NumeroOrdemTurma)

                Dim aluno As IdentAluno = listaAlunos.Find(Function(x) x.Pk_IdentAluno = idAluno)
                Dim situacao As SituacaoMatricula = lstSituacao.Find(Function(x) x.Pk_SituacaoMatricula = idSituacao)

                Dim us = New UtilService()
                Dim idade = us.CalculaIdade(aluno.Nascimento, Now.Date)

                alunos.Add(New DTOAlunoParaSintesesNew(idMatricula, aluno.Pk_IdentAluno, aluno.Nome, idade, numeroOrdem, aluno.NumeroProcesso, idSituacao, _
                                            situacao.Abreviatura, idLM, oferta_curricular.Pk_OfertaCurricular))


            Next

            Return alunos

        End Function


        ''' <summary>
        ''' Returns 0 for every missing piece: no matrix row for the offering, no modules for the
        ''' year, no grade row, or a Nota that DataRows.Try cannot read. A real zero grade therefore
        ''' looks the same as no data.
        ''' </summary>
        Public Function DaNotaDisciplinaDoAluno(ByVal idOfertaTurno As Integer, ByVal idAluno As Integer, ByVal idTurma As Integer, ByVal periodo As Integer) As Integer

            Dim turma As New Turma(idTurma)
            Dim idCurso As Integer
            Dim idDisciplina As Integer
            Dim idGrupo As Integer

            Dim dtDados As DataTable
            dtDados = DAL.DB.Select(DAL.MatrizCurricular.Columns.Fk_Disciplina, DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, DAL.MatrizCurricular.Columns.Fk_Curso) _
                                    .From(DAL.MatrizCurricular.Schema) _
                                    .InnerJoin(DAL.OfertaCurricular.Fk_MatrizCurricularColumn, DAL.MatrizCurricular.Pk_MatrizCurricularColumn) _
                                    .InnerJoin(DAL.OfertaTurno.Fk_OfertaCurricularColumn, DAL.OfertaCurricular.Pk_OfertaCurricularColumn) _
                                    .Where(DAL.OfertaTurno.Columns.Pk_OfertaTurno).IsEqualTo(idOfertaTurno) _
                                    .ExecuteDataSet.Tables(0)

            If dtDados.Rows.Count = 0 Then
                Return 0
            End If


            ' Only the first row is read. The three keys identify the discipline, its option group
            ' and the course, and all later lookups depend on them.
            idCurso = dtDados.Rows(0)(DAL.MatrizCurricular.Columns.Fk_Curso)
            idDisciplina = dtDados.Rows(0)(DAL.MatrizCurricular.Columns.Fk_Disciplina)
            idGrupo = dtDados.Rows(0)(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)

            Dim ts As New TurmaService
            ' Modules are chosen for the turma's year, so the same discipline can give a different
            ' list in another year.
            Dim lstModulos = ts.DaListaModulosParaAnoMatricula(idDisciplina, idGrupo, idCurso, turma.Fk_Ano)

            If lstModulos.Count = 0 Then
                Return 0
            End If

            ' periodo is a position in the module list, not a module id. With three modules,
            ' periodo 2 picks the third, and a position past the end of the list is not checked
            ' here.
            Dim idModulo = lstModulos(periodo)

            Dim dtPauta As DataTable
            dtPauta = DAL.DB.Select(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota) _
                             .From(DAL.HabilitacoesRecorrente.Schema) _
                             .InnerJoin(DAL.HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, DAL.HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn) _
                             .InnerJoin(DAL.HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, DAL.HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn) _
                             .Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAluno) _
                             .And(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina).IsEqualTo(idDisciplina) _
                             .And(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina).IsEqualTo(idGrupo) _
                             .And(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo).IsEqualTo(idModulo) _
                             .ExecuteDataSet.Tables(0)

            If dtPauta.Rows.Count = 0 Then
                Return 0
            Else
                ' Only the first matching grade row is used, with 0 passed as the fallback value.
                Return DataRows.[Try](dtPauta.Rows(0), DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0)
            End If


        End Function
        Public Function DaDisciplinasMatriculadas(ByVal idMatricula As Integer) As DataTable

            ' New String(1) makes a two-element array: the concatenated key expression and the
            ' discipline's full name aliased as Value.
            Dim dt = DAL.DB.Select(New String(1) {"CAST(" & DAL.LinhaMatricula.Columns.Pk_LinhaMatricula & " AS Varchar) + '#' + CAST(" & _
                                                           DAL.Disciplina.Columns.Pk_Disciplina & " AS Varchar) + '#' + CAST(" & _
                                                           DAL.OfertaCurricular.Columns.Pk_OfertaCurricular & " AS Varchar) + '#' + CAST(" & _
                                                           DAL.OfertaTurno.Columns.Pk_OfertaTurno & " AS Varchar) AS ID", DAL.Disciplina.Columns.NomeExtenso & " AS Value "}) _
                                    .From(DAL.Disciplina.Schema) _
                                    .InnerJoin(DAL.MatrizCurricular.Fk_DisciplinaColumn, DAL.Disciplina.Pk_DisciplinaColumn) _
                                    .InnerJoin(DAL.OfertaCurricular.Fk_MatrizCurricularColumn, DAL.MatrizCurricular.Pk_MatrizCurricularColumn) _
                                    .InnerJoin(DAL.OfertaTurno.Fk_OfertaCurricularColumn, DAL.OfertaCurricular.Pk_OfertaCurricularColumn) _
                                    .InnerJoin(DAL.LinhaMatricula.Fk_OfertaTurnoColumn, DAL.OfertaTurno.Pk_OfertaTurnoColumn) _
                                    .Where(DAL.LinhaMatricula.Columns.Fk_Matricula).IsEqualTo(idMatricula) _
                                    .ExecuteDataSet.Tables(0)


            Return dt

        End Function
        ''' <summary>
        ''' Keys 1 to 3 match the periodo values that GuardaSintese accepts, so a caller can write
        ''' back under the same key.
        ''' </summary>
        Public Function DaListaSintesesAluno(ByVal idLM As Integer) As Dictionary(Of Integer, String)

            Dim lm As New LinhaMatricula(idLM)
            Dim lista As New Dictionary(Of Integer, String)

            lista.Add(1, lm.Sintese1Periodo)
            lista.Add(2, lm.Sintese2Periodo)
            lista.Add(3, lm.Sintese3Periodo)

            Return lista

        End Function

        ''' <summary>
        ''' The line is loaded first so that Save keeps its other stored fields. A periodo outside 1
        ''' to 3 sets no field, but Save still runs.
        ''' </summary>
        Public Sub GuardaSintese(ByVal idLM As Integer, ByVal txtSintese As String, ByVal periodo As Integer)
            Dim lm As New LinhaMatricula(idLM)

            Select Case periodo
                Case 1 : lm.Sintese1Periodo = txtSintese
                Case 2 : lm.Sintese2Periodo = txtSintese
                Case 3 : lm.Sintese3Periodo = txtSintese
            End Select

            lm.Save()

        End Sub

    End Class
End Namespace
