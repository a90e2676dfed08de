' Lists a course's subjects from its curriculum matrix, each with its maximum hours for years 1, 2
' and 3, and writes edited hours and active flags back. GetDisciplinas loads the matrix rows,
' their subjects and their yearly distributions in three bulk queries, then joins them in memory
' into DisciplinaCurso objects. SaveCargas and SaveAtivo take those same objects back and update
' the stored rows they point to through idMatriz. Hours travel as strings, with "--" meaning zero
' or no value in both directions.
Imports InovarServices
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Collections
Imports SubSonic
Imports ServiceStack.Text

Public Class GestorDeDisciplinasCurso

    Function GetDisciplinas(idCurso As Integer) As List(Of DisciplinaCurso)
        Dim saida As New List(Of DisciplinaCurso)
        ' Var to List... 
        Dim dMatriz = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, idCurso).Load.GetList()
        ' The distinct subject keys let every subject be fetched in one IN query instead of once
        ' per matrix row.
        Dim lDisciplinas = dMatriz.Distinct(Of Integer)(MatrizCurricular.Columns.Fk_Disciplina)
        Dim ldiscOferta = New DisciplinaCollection().Where(Disciplina.Columns.Pk_Disciplina, Comparison.In, lDisciplinas).Load.GetList()
        ' Distributions for all matrix rows are loaded at once and later matched to each row in
        ' memory by Fk_MatrizCurricular.
        Dim lDistCurDetail = New DistribuicaoCurricularCollection().Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular, Comparison.In, dMatriz.Distinct(Of Integer)(MatrizCurricular.Columns.Pk_MatrizCurricular)).Load.GetList()


        For Each i In dMatriz.OrderBy(Function(x) x.Ordem)

            ' Only official matrix rows reach the output, although subjects and distributions were
            ' loaded for every row of the course.
            If i.MatrizOficial = False Then Continue For

            Dim disciplina = ldiscOferta.Find(Function(x) x.Pk_Disciplina = i.Fk_Disciplina)
            Dim distribuicoes = lDistCurDetail.FindAll(Function(x) x.Fk_MatrizCurricular = i.Pk_MatrizCurricular)

            ' A year with no distribution row and a year with zero hours both show "--". For
            ' example, rows with Ano 1 = 30 and Ano 2 = 0, and none for Ano 3, give "30", "--",
            ' "--".
            Dim carga10 = "--"
            Dim carga11 = "--"
            Dim carga12 = "--"

            For Each dl As DistribuicaoCurricular In distribuicoes

                ' Ano values other than 1 to 3 are ignored, and if two rows share an Ano, the last
                ' one read wins.
                Select Case dl.Ano
                    Case 1
                        carga10 = If(dl.CargaHorariaMaxima = 0, "--", dl.CargaHorariaMaxima.ToString)
                    Case 2
                        carga11 = If(dl.CargaHorariaMaxima = 0, "--", dl.CargaHorariaMaxima.ToString)
                    Case 3
                        carga12 = If(dl.CargaHorariaMaxima = 0, "--", dl.CargaHorariaMaxima.ToString)
                End Select

            Next
            saida.Add(New DisciplinaCurso With {.idMatriz = i.Pk_MatrizCurricular, .idDisciplina = i.Fk_Disciplina, .idGrupo = i.Fk_GrupoOpcaoDisciplinar, .disciplina = disciplina.NomeExtenso, .ativa = i.Ativo, .ordem = i.Ordem, .carga10 = carga10, .carga11 = carga11, .carga12 = carga12})
        Next
        Return saida
    End Function

    Sub SaveCargas(lista As List(Of DisciplinaCurso))
        For Each i In lista

            ' Distributions are reloaded per item, so the values saved reflect the current stored
            ' rows and not the ones read by GetDisciplinas.
            Dim d = New DistribuicaoCurricularCollection().Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular, i.idMatriz).Load().GetList()
            Dim a1 As DistribuicaoCurricular = d.Find(Function(x) x.Ano = 1)
            Dim a2 As DistribuicaoCurricular = d.Find(Function(x) x.Ano = 2)
            Dim a3 As DistribuicaoCurricular = d.Find(Function(x) x.Ano = 3)

            ' A year with no existing distribution row is skipped, so saving never creates new
            ' rows.
            If a1 IsNot Nothing Then
                ' "--" maps back to 0, the inverse of GetDisciplinas, and any other text is
                ' converted with CInt.
                a1.CargaHorariaMaxima = If(i.carga10 = "--", 0, CInt(i.carga10))
                a1.Save()
            End If
            If a2 IsNot Nothing Then
                a2.CargaHorariaMaxima = If(i.carga11 = "--", 0, CInt(i.carga11))
                a2.Save()
            End If
            If a3 IsNot Nothing Then
                a3.CargaHorariaMaxima = If(i.carga12 = "--", 0, CInt(i.carga12))
                a3.Save()
            End If

        Next
    End Sub

    Sub SaveAtivo(lDisciplinas As List(Of DisciplinaCurso))

        For Each i In lDisciplinas
            ' The matrix row is loaded by its key so that only Ativo changes before saving.
            Dim mc = New MatrizCurricular(i.idMatriz)
            mc.Ativo = i.ativa
            mc.Save()
        Next
    End Sub

#Region "Classes Auxiliares para Serialização"

    ''' <summary>
    ''' Carries one matrix row between the manager and its callers; carga10, carga11 and carga12
    ''' hold the hours for years 1, 2 and 3.
    ''' </summary>
    Public Class DisciplinaCurso
        Public Property idMatriz As Integer
        Public Property idDisciplina As Integer
        Public Property idGrupo As Integer
        Public Property disciplina As String
        Public Property ativa As Boolean
        Public Property ordem As Integer



        Public Property carga10 As String
        Public Property carga11 As String
        Public Property carga12 As String

    End Class

#End Region


End Class
