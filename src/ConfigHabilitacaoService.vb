' Turns curriculum data into lists of Matriz objects for the habilitation setup.
' ListaDisciplinasParaHabs reads one course's curriculum entries joined to their disciplines.
' LoadHabilitacao reads the discipline records already stored under one habilitation. The two
' methods share no state and can be called in any order.
Imports SubSonic
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL.DAL

Public Class ConfigHabilitacaoService


    Function ListaDisciplinasParaHabs(ByVal idCurso As Integer) As List(Of Matriz)
        Dim lista As New List(Of Matriz)

        ' Produces one row per curriculum entry of the course; the inner join leaves out entries
        ' that have no matching discipline row.
        Dim dt As DataTable = DB.Select.From(MatrizCurricular.Schema).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).Where(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(idCurso).ExecuteDataSet.Tables(0)

        Dim id, idDisc, idGrupo, idComponente As Integer
        Dim nomeDisciplina As String

        For Each dr As DataRow In dt.Rows
            ' Each column is read through Try, with 0 or an empty string passed as the fallback
            ' value.
            id = dr.Try(MatrizCurricular.Columns.Pk_MatrizCurricular, 0)
            idDisc = dr.Try(MatrizCurricular.Columns.Fk_Disciplina, 0)
            idGrupo = dr.Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
            idComponente = dr.Try(MatrizCurricular.Columns.Fk_ComponenteFormacao, 0)
            nomeDisciplina = dr.Try(Of String)(Disciplina.Columns.NomeExtenso, "")
            lista.Add(New Matriz(id, idDisc, idGrupo, idComponente, nomeDisciplina))
        Next
        Return lista
    End Function

    Function LoadHabilitacao(ByVal idHab As Integer) As List(Of Matriz)
        Dim hab As HabilitacoesRecorrenteDisciplinaCollection = (New HabilitacoesRecorrenteDisciplinaCollection).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, idHab).Load()
        Dim lista As New List(Of Matriz)
        For Each disc As HabilitacoesRecorrenteDisciplina In hab
            ' Here ID holds the habilitation-discipline key, not the curriculum key that
            ' ListaDisciplinasParaHabs puts in the same property.
            lista.Add(New Matriz(disc.Pk_HabilitacoesRecorrenteDisciplinas, disc.Fk_Disciplina, disc.Fk_GrupoOpcaoDisciplina, disc.Fk_Componente, disc.NomeDisciplina))
        Next
        Return lista
    End Function
End Class
