' Builds two DataTables for printed reports: a per-subject absence summary for one enrolment over
' a date range, and a class photo sheet that lays out six students per row. The absence report
' builds a SQL select with SubSonic, appends the filter, grouping and ordering as raw text, runs
' it through UtilService.GetDataSet, and then groups the rows by subject in memory. The photo
' sheet takes the class list from TurmaService.DaListaAlunosTurma, sorts it with one of three
' comparers, and loads each student's photo through the image DAL. In both methods every column is
' added before any row.
Imports SubSonic
Imports InovarRecorrenteDAL.DAL
Imports System.Web
Imports RecorrenteService.pautas
Imports InovarRecorrenteDAL
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL.CustomClasses

Namespace Services

    Partial Public Class ImpressoesServicesNew

#Region "Comunicado de Faltas do aluno"
        Public Function ImprimirComunicadoFaltasAluno(ByVal IDAluno As Integer, ByVal IDMatricula As Integer, ByVal DataInicio As DateTime, ByVal DataFim As DateTime) As DataTable
            Dim retorno As New DataTable
            Dim dsFaltas As New DataSet
            Dim Disciplinas As List(Of String)

            retorno.Columns.Add("Disciplina", GetType(String))
            retorno.Columns.Add("TotalFaltas", GetType(Integer))
            retorno.Columns.Add("FaltasInjustificadas", GetType(Integer))
            retorno.Columns.Add("DiasFaltas", GetType(String))
            retorno.AcceptChanges()

            ' The built statement has no WHERE clause, so the filter, grouping and ordering below
            ' are appended as text; each piece starts with its keyword and ends with a space so
            ' that the pieces join cleanly.
            Dim strSql As String = DAL.DB.Select(LinhaMatriculaFaltum.Columns.DataFalta & " AS Data",
                                                 TipoFaltum.Columns.Letra & " AS Falta",
                                                 Disciplina.Columns.NomeExtenso & " AS Disciplina",
                                                 TempoTipoFaltum.Columns.Pk_TempoTipoFalta & " AS IDTempo",
                                                 MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " AS IDGrupoOpcaoDisciplinar") _
            .From(LinhaMatriculaFaltum.Schema).InnerJoin(LinhaMatricula.Pk_LinhaMatriculaColumn, LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn) _
            .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
            .InnerJoin(TipoFaltum.Pk_TipoFaltaColumn, TempoTipoFaltum.Fk_TipoFaltaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
            .BuildSqlStatement
            ' Dates are written as dd-MM-yyyy to match CONVERT style 105, and BETWEEN includes
            ' both bounds; lines whose situation is 5 are left out.
            strSql = strSql & "WHERE (" & LinhaMatricula.Columns.Fk_Matricula & " = " & IDMatricula & ") AND (" & LinhaMatricula.Columns.Fk_SituacaoMatricula & " <> 5) AND (" & LinhaMatriculaFaltum.Columns.DataFalta & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) "
            ' Grouping by every selected column folds duplicate joined rows into one. Because
            ' IDTempo is included, two time slots on the same date stay as separate rows, and each
            ' counts as one absence.
            strSql = strSql & "GROUP BY " & LinhaMatriculaFaltum.Columns.DataFalta & ", " & TipoFaltum.Columns.Letra & ", " & Disciplina.Columns.NomeExtenso & ", " & TempoTipoFaltum.Columns.Pk_TempoTipoFalta & ", " & MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " "
            strSql = strSql & "ORDER BY " & LinhaMatriculaFaltum.Columns.DataFalta & " "

            dsFaltas = (New UtilService).GetDataSet(InovarRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, strSql)

            Disciplinas = New List(Of String)
            ' The sorted view yields subject names in alphabetical order, and the Contains check
            ' keeps each name once, so the output rows follow subject-name order.
            Dim dadosDisciplina As DataView = dsFaltas.Tables(0).DefaultView
            dadosDisciplina.Sort = "Disciplina"
            For Each f As DataRowView In dadosDisciplina
                If Not Disciplinas.Contains(f("Disciplina")) Then
                    Disciplinas.Add(f("Disciplina"))
                End If
            Next


            For i As Integer = 0 To Disciplinas.Count - 1
                ' Quotes are doubled so that a subject name with an apostrophe does not break the
                ' filter expression. The total counts rows, which are time slots rather than days,
                ' and the unjustified count keeps only rows with type letter 'I'.
                Dim TotalFaltas As Integer = dsFaltas.Tables(0).Select("Disciplina = '" & Disciplinas(i).Replace("'", "''") & "'").Length
                Dim FaltasInjustificadas As Integer = dsFaltas.Tables(0).Select("Disciplina = '" & Disciplinas(i).Replace("'", "''") & "' AND Falta = 'I'").Length
                Dim DiasFalta As String = ""

                For Each l As DataRow In dsFaltas.Tables(0).Select("Disciplina = '" & Disciplinas(i).Replace("'", "''") & "'")
                    If Trim(DiasFalta) = "" Then

                        DiasFalta = CStr(l("Data")) & "[" & CStr(l("Falta")) & "]"
                    Else
                        DiasFalta = DiasFalta & " ; " & CStr(l("Data")) & "[" & CStr(l("Falta")) & "]"
                    End If

                Next

                retorno.Rows.Add(Disciplinas(i), TotalFaltas, FaltasInjustificadas, DiasFalta)
                retorno.AcceptChanges()
            Next

            Return retorno
        End Function

#End Region

#Region "Mapa039"

        Public Function ImprimirMapa039(ByVal IDTurma As Integer, ByVal NumPautaTurmaProcesso As Boolean, ByVal OrdemAlfabetica As Boolean) As DataTable

            Dim turmaService As New TurmaService
            Dim alunosTurma As List(Of DTOListaAlunosDirectorTurma)
            Dim retorno As New DataTable
            Dim ultimo As Integer = 0
            ' Column order matters because Rows.Add below passes its values by position: six
            ' numbers, then six photos, six names and six situations.
            For x As Integer = 1 To 6
                retorno.Columns.Add("NumAluno_" & x, GetType(Integer))
                retorno.AcceptChanges()
            Next


            For x As Integer = 1 To 6

                retorno.Columns.Add("Foto_" & x, GetType(Byte()))
                retorno.AcceptChanges()
            Next


            For x As Integer = 1 To 6
                retorno.Columns.Add("NomeAluno_" & x, GetType(String))
                retorno.AcceptChanges()

            Next

            For x As Integer = 1 To 6
                retorno.Columns.Add("SituacaoAluno_" & x, GetType(String))
                retorno.AcceptChanges()

            Next


            'Obter Lista de Alunos da Turma
            alunosTurma = turmaService.DaListaAlunosTurma(IDTurma)

            ' OrdemAlfabetica takes precedence in sorting, but NumPautaTurmaProcesso still decides
            ' which number is shown for each student.
            If OrdemAlfabetica Then
                alunosTurma.Sort(New ComparadorDTOAlunosTurma)
            ElseIf NumPautaTurmaProcesso Then
                alunosTurma.Sort(New ComparadorDTOAlunosTurmaProcesso)
            Else
                alunosTurma.Sort(New ComparadorDTOAlunosTurmaOrdem)
            End If

            ' Each pass fills one row of six slots. With 14 students, i takes the values 0, 6 and
            ' 12, giving three rows; the last row holds two students and four empty slots (0,
            ' Nothing, "").
            For i As Integer = 0 To alunosTurma.Count - 1 Step 6
                'Valores das Colunas
                Dim numAlunos As New List(Of Integer)
                Dim fotos As New List(Of Byte())
                Dim nomesAlunos As New List(Of String)
                For j As Integer = i To i + 5
                    If j <= alunosTurma.Count - 1 Then
                        If NumPautaTurmaProcesso Then
                            numAlunos.Add(alunosTurma(j).Processo)
                        Else
                            numAlunos.Add(alunosTurma(j).NumOrdem)
                        End If
                        ' One image lookup is made per student, keyed by the student's FK_Aluno.
                        Dim tbImagemAluno As New InovarRecorrenteDAL.DALIMAGENS.Imagem(DALIMAGENS.Imagem.Columns.Fk_Aluno, alunosTurma(j).FK_Aluno)
                        fotos.Add(tbImagemAluno.ImagemX)
                        ' Only the first and last words of the trimmed name are kept, so a
                        ' one-word name such as "Ana" becomes "Ana Ana".
                        Dim nome() As String = Split(Trim(alunosTurma(j).NomeAluno), " ", -1)
                        nomesAlunos.Add(nome(0) & " " & nome(UBound(nome)))
                    Else
                        numAlunos.Add(0)
                        fotos.Add(Nothing)
                        nomesAlunos.Add("")
                    End If
                Next
                ' The situation columns are always filled with empty strings.
                retorno.Rows.Add(numAlunos(0), numAlunos(1), numAlunos(2), numAlunos(3), numAlunos(4), numAlunos(5),
                    fotos(0), fotos(1), fotos(2), fotos(3), fotos(4), fotos(5),
                    nomesAlunos(0), nomesAlunos(1), nomesAlunos(2), nomesAlunos(3), nomesAlunos(4), nomesAlunos(5),
                                 "", "", "", "", "", "")

                retorno.AcceptChanges()
            Next

            Return retorno
        End Function

#End Region

    End Class

End Namespace
