' Builds, for one class, the list of its students with their recurrent-qualification grades,
' shaped as one row per subject with up to nine module columns. LoadTurmaData first runs four
' loads: the class's enrolment lines, the HabilitacoesRecorrente subject and module rows of those
' students, the curricular matrices of the courses found, and the students' identity records. The
' per-student loop then works only on these in memory, filtering rows by student, subject and
' option group. Each student becomes an Aluno holding one Avaliacao per distinct subject and
' group. The list is finally ordered by the settings read from Configuracao(1).
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL

Namespace Services
''' <summary>
''' Has no fields, so calls share no state and each call reads everything anew from the database.
''' </summary>
Public Class AvaliacaoDTService


    ''' <summary>
    ''' Returns an empty list when the class has no enrolment lines; otherwise one Aluno per
    ''' enrolled student that has an IdentAluno record.
    ''' </summary>
    Public Function LoadTurmaData(ByVal idTurma As Int32) As List(Of AvaliacaoDTService.Aluno)

        ''OBTER ALUNOS
        Dim listaAlunos As New List(Of AvaliacaoDTService.Aluno)
        ' Gives one row per enrolment line in the class's curricular offers, so a student appears
        ' once for each subject or group enrolled, each row carrying that line's situation.
        Dim alunosData As DataTable = DB.Select(DAL.Matricula.Columns.Fk_Aluno, _
                                                     DAL.Matricula.Columns.NumeroOrdemTurma, _
                                                     DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula, _
                                                     DAL.MatrizCurricular.Columns.Fk_Disciplina, DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar) _
                                                .From(DAL.OfertaCurricular.Schema) _
                                                .InnerJoin(DAL.OfertaTurno.Fk_OfertaCurricularColumn, DAL.OfertaCurricular.Pk_OfertaCurricularColumn).InnerJoin(DAL.LinhaMatricula.Fk_OfertaTurnoColumn, DAL.OfertaTurno.Pk_OfertaTurnoColumn) _
                                                .InnerJoin(DAL.Matricula.Pk_MatriculaColumn, DAL.LinhaMatricula.Fk_MatriculaColumn) _
                                                .InnerJoin(DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn) _
                                                .Where(DAL.OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
                                                .ExecuteDataSet().Tables(0)

        ' Returning here means the later queries always get at least one student id in their IN
        ' lists.
        If alunosData.Rows.Count = 0 Then
            Return listaAlunos
        End If

        ' Each student id appears once, however many enrolment lines the student has.
        Dim alunosIds As List(Of Int32) = alunosData.Distinct(DAL.Matricula.Columns.Fk_Aluno)

        ''OBTER AVALIACOES
        Dim dadosHEVA As DataTable = DB.Select("DISTINCT " & DAL.HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente, _
                                                    DAL.HabilitacoesRecorrente.Columns.Fk_Aluno, _
                                                    DAL.HabilitacoesRecorrente.Columns.Fk_Curso, _
                                                    DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, _
                                                    DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, _
                                                  DAL.HabilitacoesRecorrenteDisciplina.Columns.NomeDisciplina, _
                                                  DAL.HabilitacoesRecorrenteDisciplina.Columns.ClassificacaoFinal, _
                                                  DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo, _
                                                  DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, _
                                                  DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota, _
                                                  DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.NotaEquivalencia) _
                                                 .From(DAL.HabilitacoesRecorrente.Schema) _
                                                 .InnerJoin(DAL.HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, DAL.HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn) _
                                                 .InnerJoin(DAL.HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, DAL.HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn) _
                                                 .Where(DAL.HabilitacoesRecorrente.Columns.Fk_Aluno).In(alunosIds) _
                                                 .ExecuteDataSet().Tables(0)


        ' dadosHEVA has one row per module of each subject of each HabilitacoesRecorrente of these
        ' students. The DISTINCT prefix covers the whole select list, so identical rows collapse.
        Dim listCursos As List(Of Int32) = dadosHEVA.Distinct(DAL.HabilitacoesRecorrente.Columns.Fk_Curso)
        ' Matrices of every course seen are loaded once here, so the subject loop can look up
        ' display order with Find instead of one query per subject.
        Dim listaMatriz As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(DAL.MatrizCurricular.Columns.Fk_Curso, SubSonic.Comparison.In, listCursos).Load.GetList

        ' Students without an IdentAluno record are not loaded here, so they are left out of the
        ' result even though they are enrolled.
        Dim alunos As DALIDENT.IdentAlunoCollection = New DALIDENT.IdentAlunoCollection() _
                                             .Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno, SubSonic.Comparison.In, alunosIds) _
                                             .Load()

        ' Only identity records loaded for alunosIds are visited, so each one has at least one row
        ' in alunosData and First below has something to read.
        For Each item As DALIDENT.IdentAluno In alunos
            Dim novoAluno As New Aluno
            novoAluno.Aluno = item.Nome
            novoAluno.Processo = item.NumeroProcesso

            ' Both row sets are narrowed to this student with a DataTable filter expression built
            ' from the numeric id.
            Dim dadosLinhaMatricula() As DataRow = alunosData.Select("FK_Aluno = " & item.Pk_IdentAluno)
            Dim linhasHeva() As DataRow = dadosHEVA.Select("FK_Aluno = " & item.Pk_IdentAluno)

            ' Any of the student's enrolment lines serves here; 0 is the fallback when the column
            ' has no value.
            novoAluno.Ordem = dadosLinhaMatricula.First.Try(DAL.Matricula.Columns.NumeroOrdemTurma, 0)

            '-----------------------------------------------------------
            'Quando existem 2 ou mais HabilitacoesRecorrente para um mesmo aluno, pode ocorrer que o aluno reponha
            'as mesmas disciplinas mais do que uma vez. Caso isso ocorra, vamos considerar apenas as notas mais recentes,
            'ou seja, a partir da avaliação mais recente que não tenha sido anulada do HabilitacoesRecorrente mais recente.
            Dim listaHabilitacoesRecorrente As List(Of Int32) = linhasHeva.Distinct(DAL.HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente)
            ' A student with ids 40 and 57 keeps only the rows of 57. With a single id, the rows
            ' selected earlier are used unchanged.
            If listaHabilitacoesRecorrente.Count > 1 Then
                ' Only rows of the highest id in listaHabilitacoesRecorrente are kept. Rows of the
                ' other ids are dropped whole, not merged subject by subject.
                linhasHeva = dadosHEVA.Select("FK_Aluno = " & item.Pk_IdentAluno & " AND Pk_HabilitacoesRecorrente = " & listaHabilitacoesRecorrente.Max)
            End If
            '-----------------------------------------------------------

            Dim disciplinas As IEnumerable(Of String) = linhasHeva.Select(Function(x) x.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, 0) & "##" & x.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, 0)).Distinct

            ' After the filter above, every row belongs to one HabilitacoesRecorrente, so the
            ' first row's course holds for all of them. When the student has no rows in dadosHEVA
            ' the course is 0 and no subjects follow.
            Dim curso As Int32 = If(linhasHeva.Length > 0, linhasHeva.First.Try(DAL.HabilitacoesRecorrente.Columns.Fk_Curso, 0), 0)

            ' Each key joins subject and group as text, e.g. subject 12 in group 0 gives "12##0".
            ' The two parts are split back and converted to integers, so one Avaliacao is made per
            ' distinct pair.
            For Each disc As String In disciplinas
                Dim disciplina As Int32 = Split(disc, "##")(0)
                Dim grupo As Int32 = Split(disc, "##")(1)

                ' Enrolment lines of the same subject and group, used only to read the situation.
                Dim dadosAvaliacao As IEnumerable(Of DataRow) = dadosLinhaMatricula.Where(Function(x) x.Try(DAL.MatrizCurricular.Columns.Fk_Disciplina, 0) = disciplina And x.Try(DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0) = grupo)
                ' Qualification rows of this subject, one per module row returned by the query.
                Dim dadosDisciplinabilitacoes As IEnumerable(Of DataRow) = linhasHeva.Where(Function(x) x.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, 0) = disciplina And x.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, 0) = grupo)

                Dim avaliacaoDisciplina As New Avaliacao
                ' Name and final classification come from the subject's first row; the module rows
                ' of one subject all carry the same subject columns.
                avaliacaoDisciplina.Disciplina = dadosDisciplinabilitacoes.First.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.NomeDisciplina)
                avaliacaoDisciplina.Final = dadosDisciplinabilitacoes.First.Try(DAL.HabilitacoesRecorrenteDisciplina.Columns.ClassificacaoFinal)

                ' With no matching matrix the order is 1000, which puts the subject after
                ' matrix-ordered ones when Avaliacoes is sorted.
                Dim matriz As MatrizCurricular = listaMatriz.Find(Function(x) x.Fk_Curso = curso And x.Fk_Disciplina = disciplina And x.Fk_GrupoOpcaoDisciplinar = grupo)
                avaliacaoDisciplina.Ordem = If(matriz Is Nothing, 1000, matriz.Ordem)

                ' When the subject has no enrolment line in this class, Situacao stays Nothing.
                If dadosAvaliacao.Count > 0 Then
                    avaliacaoDisciplina.Situacao = New SituacaoMatricula(dadosAvaliacao.First.Try(DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)).Abreviatura
                End If

                ' Modules 1 to 9 are read. A module number with no row for the subject is
                ' skipped.
                For k As Int32 = 1 To 9
                    ' Only the first row for module k is used if there are several.
                    Dim dadosModulos As IEnumerable(Of DataRow) = dadosDisciplinabilitacoes.Where(Function(x) x.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo, 0) = k)
                    If Not dadosModulos.Any Then Continue For
                    ' 1900-01-01 is the fallback handed to Try, and each branch below treats that
                    ' value as "no date", leaving the date property unset.
                    Dim dtNota As DateTime = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota, New Date(1900, 1, 1))
                    Dim notaEquiv As Boolean = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.NotaEquivalencia, False)

                    ' Each grade becomes text, followed by " *" when NotaEquivalencia is set. For
                    ' example, grade 14 with equivalence gives "14 *".
                    Select Case k

                        Case 1
                            ' A subject with exactly three rows has its modules 1, 2 and 3 shown
                            ' in M7, M8 and M9. The count is of rows, not of distinct modules.
                            If dadosDisciplinabilitacoes.Count = 3 Then
                                avaliacaoDisciplina.M7 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                                If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M7Data = dtNota.To_ddmmyyyy_ZeroPadded
                            Else
                                avaliacaoDisciplina.M1 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                                If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M1Data = dtNota.To_ddmmyyyy_ZeroPadded
                            End If

                        Case 2
                            If dadosDisciplinabilitacoes.Count = 3 Then
                                avaliacaoDisciplina.M8 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                                If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M8Data = dtNota.To_ddmmyyyy_ZeroPadded
                            Else
                                avaliacaoDisciplina.M2 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                                If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M2Data = dtNota.To_ddmmyyyy_ZeroPadded
                            End If

                        Case 3
                            If dadosDisciplinabilitacoes.Count = 3 Then
                                avaliacaoDisciplina.M9 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                                If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M9Data = dtNota.To_ddmmyyyy_ZeroPadded
                            Else
                                avaliacaoDisciplina.M3 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                                If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M3Data = dtNota.To_ddmmyyyy_ZeroPadded
                            End If

                        ' Modules 4 to 9 always go to the column of the same number.
                        Case 4
                            avaliacaoDisciplina.M4 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                            If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M4Data = dtNota.To_ddmmyyyy_ZeroPadded

                        Case 5
                            avaliacaoDisciplina.M5 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                            If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M5Data = dtNota.To_ddmmyyyy_ZeroPadded

                        Case 6
                            avaliacaoDisciplina.M6 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                            If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M6Data = dtNota.To_ddmmyyyy_ZeroPadded

                        ' If a three-row subject also has a module 7 row, this assignment replaces
                        ' what module 1 wrote to M7 (the same holds for 8 and 9 with modules 2 and
                        ' 3).
                        Case 7
                            avaliacaoDisciplina.M7 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                            If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M7Data = dtNota.To_ddmmyyyy_ZeroPadded

                        Case 8
                            avaliacaoDisciplina.M8 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                            If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M8Data = dtNota.To_ddmmyyyy_ZeroPadded

                        Case 9
                            avaliacaoDisciplina.M9 = dadosModulos.First.Try(DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0).ToString & If(notaEquiv, " *", "")
                            If dtNota <> New Date(1900, 1, 1) Then avaliacaoDisciplina.M9Data = dtNota.To_ddmmyyyy_ZeroPadded
                    End Select

                Next

                ' A plain zero grade, including the 0 fallback for an empty Nota, is shown blank.
                ' "0 *" stays because it is not exactly "0".
                If avaliacaoDisciplina.M1 = "0" Then avaliacaoDisciplina.M1 = ""
                If avaliacaoDisciplina.M2 = "0" Then avaliacaoDisciplina.M2 = ""
                If avaliacaoDisciplina.M3 = "0" Then avaliacaoDisciplina.M3 = ""
                If avaliacaoDisciplina.M4 = "0" Then avaliacaoDisciplina.M4 = ""
                If avaliacaoDisciplina.M5 = "0" Then avaliacaoDisciplina.M5 = ""
                If avaliacaoDisciplina.M6 = "0" Then avaliacaoDisciplina.M6 = ""
                If avaliacaoDisciplina.M7 = "0" Then avaliacaoDisciplina.M7 = ""
                If avaliacaoDisciplina.M8 = "0" Then avaliacaoDisciplina.M8 = ""
                If avaliacaoDisciplina.M9 = "0" Then avaliacaoDisciplina.M9 = ""

                ' Added in the order of distinct keys; display order is set after all subjects are
                ' built.
                novoAluno.Avaliacoes.Add(avaliacaoDisciplina)

            Next

            ' OrderBy is stable, so subjects sharing an Ordem, such as several at 1000, keep their
            ' key order.
            novoAluno.Avaliacoes = novoAluno.Avaliacoes.OrderBy(Function(x) x.Ordem).ToList
            listaAlunos.Add(novoAluno)

        Next

        ' Settings are read from the Configuracao record with key 1 on every call.
        Dim configuracao As New InovarRecorrenteDAL.DAL.Configuracao(1)

        ' The choice is between class order number and process number. Students sharing a key keep
        ' the order in which their identity records were loaded.
        If configuracao.OrdemTurmaPeloNumeroMatricula Then
            listaAlunos = listaAlunos.OrderBy(Function(x) x.Ordem).ToList
        Else
            listaAlunos = listaAlunos.OrderBy(Function(x) x.Processo).ToList
        End If

        ' Being a stable sort, this alphabetical pass keeps the previous ordering among students
        ' with the same name.
        If configuracao.OrdemPautasAlfabetica Then
            listaAlunos = listaAlunos.OrderBy(Function(x) x.Aluno).ToList
        End If

        Return listaAlunos

    End Function


    ''' <summary>
    ''' One row of the result per student.
    ''' </summary>
    Public Class Aluno
        Public Property Processo As Int32
        Public Property Aluno As String
        Public Property Ordem As Int32
        ''' <summary>
        ''' Starts as an empty list so subjects can be added without creating it first; it is
        ''' replaced by a sorted copy at the end of the loop.
        ''' </summary>
        Public Property Avaliacoes As New List(Of Avaliacao)
    End Class

    ''' <summary>
    ''' One subject of a student, with one text column and one date column per module from 1 to 9.
    ''' </summary>
    Public Class Avaliacao

        Public Property Disciplina As String
        Public Property Situacao As String
        Public Property Ordem As Int32
        ''' <summary>
        ''' Modules default to the empty string, so a module with no row or a zero grade shows
        ''' blank.
        ''' </summary>
        Public Property M1 As String = ""
        Public Property M2 As String = ""
        Public Property M3 As String = ""
        Public Property M4 As String = ""
        Public Property M5 As String = ""
        Public Property M6 As String = ""
        Public Property M7 As String = ""
        Public Property M8 As String = ""
        Public Property M9 As String = ""
        ''' <summary>
        ''' The date properties stay Nothing unless the module has a date other than the 1900-01-01
        ''' fallback.
        ''' </summary>
        Public Property M1Data As String
        Public Property M2Data As String
        Public Property M3Data As String
        Public Property M4Data As String
        Public Property M5Data As String
        Public Property M6Data As String
        Public Property M7Data As String
        Public Property M8Data As String
        Public Property M9Data As String
        ''' <summary>
        ''' Holds the ClassificacaoFinal value of the subject's first row, as returned by Try.
        ''' </summary>
        Public Property Final As String
    End Class

End Class
End Namespace
