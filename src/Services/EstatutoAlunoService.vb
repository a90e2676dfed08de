' Reads, saves and deletes two kinds of per-enrolment records: corrective measures and recovery
' tests. Each record is tied to a curriculum-matrix entry and, through it, to a subject. The two
' list functions run the same query shape against their own table, join matrix and subject to add
' the subject id and full name, order by date, and can filter in memory by matrix id. The save
' methods copy DTO fields onto DAL records built from each DTO's key and call Save per item, and
' the delete methods remove by key. The two total functions add up recovered justified or
' unjustified absences from both tables for one matrix entry.
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL

Namespace Services
''' <summary>
''' Has no fields, so each method builds its own queries and records and the methods can be called
''' in any order.
''' </summary>
Public Class EstatutoAlunoService

#Region "Medidas Correctivas"
    ''' <summary>
    ''' Returns the enrolment's corrective measures, oldest first, each carrying its subject id and
    ''' full name; IDMatriz 0 returns all of them, any other value only those for that matrix entry.
    ''' </summary>
    Public Function DaListaEstatutoAlunoMedidasCorrectDisciplina(ByVal IDMatricula As Integer, ByVal IDMatriz As Integer) As List(Of DTOEstatoAlunoMedidasCorr)
        Dim oLista As New List(Of DTOEstatoAlunoMedidasCorr)
        ' The query runs once per call and fetches every row for the enrolment whatever IDMatriz
        ' is. Because both joins are inner joins, a measure whose matrix entry or subject has no
        ' matching row is left out of the result.
        Dim Tabela As DataTable = DB.Select(EstatutoAlunoMedidasCorrectiva.Columns.Pk_EstatutoAlunoMedidasCorrectivas, EstatutoAlunoMedidasCorrectiva.Columns.Data, EstatutoAlunoMedidasCorrectiva.Columns.Modalidade, EstatutoAlunoMedidasCorrectiva.Columns.Avaliacao, EstatutoAlunoMedidasCorrectiva.Columns.FaltasJustificadasRecupera, EstatutoAlunoMedidasCorrectiva.Columns.FaltasInJustificadasRecupera, EstatutoAlunoMedidasCorrectiva.Columns.Fk_MatrizCurricular, Disciplina.Columns.NomeExtenso, Disciplina.Columns.Pk_Disciplina).From(EstatutoAlunoMedidasCorrectiva.Schema).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, EstatutoAlunoMedidasCorrectiva.Fk_MatrizCurricularColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).Where(EstatutoAlunoMedidasCorrectiva.Columns.Fk_Matricula).IsEqualTo(IDMatricula).OrderAsc(EstatutoAlunoMedidasCorrectiva.Columns.Data).ExecuteDataSet().Tables(0)
        ' Zero works as "no filter". With IDMatriz = 0 every fetched row is returned; with
        ' IDMatriz = 42 only rows whose Fk_MatrizCurricular is 42 are kept.
        If IDMatriz = 0 Then
            For Each Registo As DataRow In Tabela.Rows()
                ' The columns are converted with CInt and CStr and no DBNull check, so a null in
                ' any of them throws InvalidCastException. The total functions below skip nulls
                ' instead. The date goes into the DTO as text made by CStr, which follows the
                ' current culture's date format.
                oLista.Add(New DTOEstatoAlunoMedidasCorr(CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Pk_EstatutoAlunoMedidasCorrectivas)),
                                                         IDMatricula,
                                                         CStr(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Data)),
                                                         CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Fk_MatrizCurricular)),
                                                         CInt(Registo.Item(Disciplina.Columns.Pk_Disciplina)),
                                                         CStr(Registo.Item(Disciplina.Columns.NomeExtenso)),
                                                         CStr(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Modalidade)),
                                                         CStr(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Avaliacao)),
                                                         CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.FaltasJustificadasRecupera)),
                                                         CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.FaltasInJustificadasRecupera))))
            Next
        Else
            ' The filter is a DataTable.Select expression such as "Fk_MatrizCurricular = 42",
            ' built by concatenation. Since IDMatriz is an Integer, the expression always compares
            ' against a plain number.
            For Each Registo As DataRow In Tabela.Select(EstatutoAlunoMedidasCorrectiva.Columns.Fk_MatrizCurricular & " = " & IDMatriz & "")
                oLista.Add(New DTOEstatoAlunoMedidasCorr(CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Pk_EstatutoAlunoMedidasCorrectivas)),
                                                         IDMatricula,
                                                         CStr(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Data)),
                                                         CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Fk_MatrizCurricular)),
                                                         CInt(Registo.Item(Disciplina.Columns.Pk_Disciplina)),
                                                         CStr(Registo.Item(Disciplina.Columns.NomeExtenso)),
                                                         CStr(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Modalidade)),
                                                         CStr(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.Avaliacao)),
                                                         CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.FaltasJustificadasRecupera)),
                                                         CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.FaltasInJustificadasRecupera))))
            Next
        End If

        ' Empty when the enrolment has no measures or none match the given matrix entry.
        Return oLista
    End Function

    ''' <summary>
    ''' Items are written one at a time in list order, and this method opens no transaction. If one
    ''' Save throws, the items before it are already saved and those after it are not.
    ''' </summary>
    Public Sub GravaEstatutoAlunoMedidasCorrectivas(ByVal Lista As List(Of DTOEstatoAlunoMedidasCorr))
        For Each Item As DTOEstatoAlunoMedidasCorr In Lista
            ' The record is built from the DTO's primary key, so that key decides which row Save
            ' writes.
            Dim NovoRegisto As New DAL.EstatutoAlunoMedidasCorrectiva(Item.PK_EstatutoAlunoMedidasCorrectivas)
            NovoRegisto.Fk_Matricula = Item.FK_Matricula
            NovoRegisto.Fk_MatrizCurricular = Item.FK_MatrizCurricular
            ' The DTO holds the date as text, and the list functions fill it with CStr. Any text
            ' placed here must be in a form UtilService.CDateMinha can convert.
            NovoRegisto.Data = UtilService.CDateMinha(Item.Data_Medida)
            NovoRegisto.Modalidade = Item.Descricao_Modalidade
            NovoRegisto.Avaliacao = Item.Descricao_Avaliacao
            ' This DTO names its absence fields RecupFaltas_Justificadas and RecupFaltas_Injust.
            ' The recovery-test DTO uses Faltas_Justificadas and Faltas_Injustificadas for the
            ' same columns.
            NovoRegisto.FaltasJustificadasRecupera = Item.RecupFaltas_Justificadas
            NovoRegisto.FaltasInJustificadasRecupera = Item.RecupFaltas_Injust
            NovoRegisto.Save()
        Next
    End Sub

    ''' <summary>
    ''' Deletes by primary key alone; no enrolment or matrix check is made here.
    ''' </summary>
    Public Sub ApagaEstatutoAlunoMedidasCorrectivas(ByVal IDEstatutoMedida As Integer)
        DAL.EstatutoAlunoMedidasCorrectiva.Delete(IDEstatutoMedida)
    End Sub

#End Region

#Region "Provas Recuperação"

    ''' <summary>
    ''' Same query, IDMatriz rule and conversions as the corrective-measure list, applied to the
    ''' recovery-test table and returning its own DTO type.
    ''' </summary>
    Public Function DaListaEstatutoAlunoProvasRecupDisciplina(ByVal IDMatricula As Integer, ByVal IDMatriz As Integer) As List(Of DTOEstatutoAlunoProvaRecup)
        Dim oLista As New List(Of DTOEstatutoAlunoProvaRecup)
        Dim Tabela As DataTable = DB.Select(EstatutoAlunoProvasRecuperacao.Columns.Pk_EstatutoAlunoProvasRecuperacao, EstatutoAlunoProvasRecuperacao.Columns.Data, EstatutoAlunoProvasRecuperacao.Columns.Modalidade, EstatutoAlunoProvasRecuperacao.Columns.Avaliacao, EstatutoAlunoProvasRecuperacao.Columns.FaltasJustificadasRecupera, EstatutoAlunoProvasRecuperacao.Columns.FaltasInJustificadasRecupera, EstatutoAlunoProvasRecuperacao.Columns.Fk_MatrizCurricular, Disciplina.Columns.NomeExtenso, Disciplina.Columns.Pk_Disciplina).From(EstatutoAlunoProvasRecuperacao.Schema).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, EstatutoAlunoProvasRecuperacao.Fk_MatrizCurricularColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).Where(EstatutoAlunoProvasRecuperacao.Columns.Fk_Matricula).IsEqualTo(IDMatricula).OrderAsc(EstatutoAlunoProvasRecuperacao.Columns.Data).ExecuteDataSet().Tables(0)
        If IDMatriz = 0 Then

            For Each Registo As DataRow In Tabela.Rows()
                oLista.Add(New DTOEstatutoAlunoProvaRecup(CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Pk_EstatutoAlunoProvasRecuperacao)),
                                                         IDMatricula,
                                                         CStr(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Data)),
                                                         CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Fk_MatrizCurricular)),
                                                         CInt(Registo.Item(Disciplina.Columns.Pk_Disciplina)),
                                                         CStr(Registo.Item(Disciplina.Columns.NomeExtenso)),
                                                         CStr(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Modalidade)),
                                                         CStr(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Avaliacao)),
                                                         CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.FaltasJustificadasRecupera)),
                                                         CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.FaltasInJustificadasRecupera))))
            Next
        Else
            ' Same in-memory filter as for corrective measures, for example "Fk_MatrizCurricular =
            ' 7" when IDMatriz is 7.
            For Each Registo As DataRow In Tabela.Select(EstatutoAlunoProvasRecuperacao.Columns.Fk_MatrizCurricular & " = " & IDMatriz)
                oLista.Add(New DTOEstatutoAlunoProvaRecup(CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Pk_EstatutoAlunoProvasRecuperacao)),
                                                         IDMatricula,
                                                         CStr(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Data)),
                                                         CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Fk_MatrizCurricular)),
                                                         CInt(Registo.Item(Disciplina.Columns.Pk_Disciplina)),
                                                         CStr(Registo.Item(Disciplina.Columns.NomeExtenso)),
                                                         CStr(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Modalidade)),
                                                         CStr(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.Avaliacao)),
                                                         CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.FaltasJustificadasRecupera)),
                                                         CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.FaltasInJustificadasRecupera))))
            Next
        End If

        Return oLista
    End Function

    ''' <summary>
    ''' Same one-by-one, non-transactional save as for corrective measures; the DTO key chooses the
    ''' row each Save writes.
    ''' </summary>
    Public Sub GravaEstatutoAlunoProvasRecuperacao(ByVal Lista As List(Of DTOEstatutoAlunoProvaRecup))
        For Each Item As DTOEstatutoAlunoProvaRecup In Lista
            Dim NovoRegisto As New DAL.EstatutoAlunoProvasRecuperacao(Item.PK_EstatutoAlunoProvaRecuperacao)
            NovoRegisto.Fk_Matricula = Item.FK_Matricula
            NovoRegisto.Fk_MatrizCurricular = Item.FK_MatrizCurricular
            NovoRegisto.Data = UtilService.CDateMinha(Item.Data_Medida)
            NovoRegisto.Modalidade = Item.Descricao_Modalidade
            NovoRegisto.Avaliacao = Item.Descricao_Avaliacao
            ' Reads Faltas_Justificadas and Faltas_Injustificadas, the names this DTO uses for the
            ' recovered-absence columns.
            NovoRegisto.FaltasJustificadasRecupera = Item.Faltas_Justificadas
            NovoRegisto.FaltasInJustificadasRecupera = Item.Faltas_Injustificadas
            NovoRegisto.Save()
        Next
    End Sub

    ''' <summary>
    ''' Deletes one recovery test by primary key, with no further check here.
    ''' </summary>
    Public Sub ApagaEstatutoAlunoProvasRecuperacao(ByVal IDEstatutoProva As Integer)
        DAL.EstatutoAlunoProvasRecuperacao.Delete(IDEstatutoProva)
    End Sub

#End Region

    ''' <summary>
    ''' Adds up recovered unjustified absences for one matrix entry across corrective measures and
    ''' recovery tests. If SoFaltasDoAnoLectivo is True, only IDMatricula is counted and IDTurma and
    ''' IDAluno are not used. If it is False, the set of enrolments comes wholly from
    ''' MatriculaService.
    ''' </summary>
    Public Function DaTotalFaltasRecuperaInjustificadas(ByVal IDMatricula As Integer, ByVal IDMatriz As Integer, ByVal IDTurma As Integer, ByVal IDAluno As Integer, ByVal SoFaltasDoAnoLectivo As Boolean) As Integer
        Dim TabelaMC As DataTable
        Dim TabelaPR As DataTable
        Dim Total1 As Integer = 0
        Dim Total2 As Integer = 0
        Dim oMatriculas As New List(Of Integer)
        Dim MatriculaSVC As New MatriculaService

        ' Starts with the single given enrolment, which is the whole set when only the current
        ' year is wanted.
        oMatriculas.Add(IDMatricula)
        If Not SoFaltasDoAnoLectivo Then
            ' Replaces the list rather than adding to it. IDMatricula is therefore counted only if
            ' DaListaIDsMatriculasCursoAluno returns it.
            oMatriculas = MatriculaSVC.DaListaIDsMatriculasCursoAluno(IDAluno, IDTurma)
        End If
        ' Selects only the unjustified-recovery column for rows whose enrolment is in the list and
        ' whose matrix entry equals IDMatriz.
        TabelaMC = DB.Select(EstatutoAlunoMedidasCorrectiva.Columns.FaltasInJustificadasRecupera).From(EstatutoAlunoMedidasCorrectiva.Schema).Where(EstatutoAlunoMedidasCorrectiva.Columns.Fk_Matricula).In(oMatriculas).And(EstatutoAlunoMedidasCorrectiva.Columns.Fk_MatrizCurricular).IsEqualTo(IDMatriz).ExecuteDataSet().Tables(0)
        For Each Registo As DataRow In TabelaMC.Rows()
            ' Null counts are skipped and so count as zero. Values 2, null and 3 give Total1 = 5.
            If Not Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.FaltasInJustificadasRecupera) Is DBNull.Value Then
                Total1 += CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.FaltasInJustificadasRecupera))
            End If
        Next

        ' Same filter applied to recovery tests; both tables share the same enrolment list and
        ' matrix id.
        TabelaPR = DB.Select(EstatutoAlunoProvasRecuperacao.Columns.FaltasInJustificadasRecupera).From(EstatutoAlunoProvasRecuperacao.Schema).Where(EstatutoAlunoProvasRecuperacao.Columns.Fk_Matricula).In(oMatriculas).And(EstatutoAlunoProvasRecuperacao.Columns.Fk_MatrizCurricular).IsEqualTo(IDMatriz).ExecuteDataSet().Tables(0)
        For Each Registo As DataRow In TabelaPR.Rows()
            ' Nulls are skipped here as well, so a recovery test with no recorded count adds
            ' nothing.
            If Not Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.FaltasInJustificadasRecupera) Is DBNull.Value Then
                Total2 += CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.FaltasInJustificadasRecupera))
            End If
        Next

        ' The sum of both sources; Total1 = 5 and Total2 = 1 return 6.
        Return (Total1 + Total2)
    End Function

    ''' <summary>
    ''' Mirrors the unjustified total but reads the justified-recovery column in both tables.
    ''' SoFaltasDoAnoLectivo, IDTurma and IDAluno follow the same rules, so changes to one total
    ''' usually belong in the other too.
    ''' </summary>
    Public Function DaTotalFaltasRecuperaJustificadas(ByVal IDMatricula As Integer, ByVal IDMatriz As Integer, ByVal IDTurma As Integer, ByVal IDAluno As Integer, ByVal SoFaltasDoAnoLectivo As Boolean) As Integer
        Dim TabelaMC As DataTable
        Dim TabelaPR As DataTable
        Dim Total1 As Integer = 0
        Dim Total2 As Integer = 0
        Dim oMatriculas As New List(Of Integer)
        Dim MatriculaSVC As New MatriculaService

        oMatriculas.Add(IDMatricula)
        ' When False, the enrolment list from MatriculaService is used in place of IDMatricula
        ' alone.
        If Not SoFaltasDoAnoLectivo Then
            oMatriculas = MatriculaSVC.DaListaIDsMatriculasCursoAluno(IDAluno, IDTurma)
        End If

        ' Selects only the justified-recovery column, with the same enrolment and matrix filter.
        TabelaMC = DB.Select(EstatutoAlunoMedidasCorrectiva.Columns.FaltasJustificadasRecupera).From(EstatutoAlunoMedidasCorrectiva.Schema).Where(EstatutoAlunoMedidasCorrectiva.Columns.Fk_Matricula).In(oMatriculas).And(EstatutoAlunoMedidasCorrectiva.Columns.Fk_MatrizCurricular).IsEqualTo(IDMatriz).ExecuteDataSet().Tables(0)
        For Each Registo As DataRow In TabelaMC.Rows()
            ' Null justified counts add nothing to Total1.
            If Not Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.FaltasJustificadasRecupera) Is DBNull.Value Then
                Total1 += CInt(Registo.Item(EstatutoAlunoMedidasCorrectiva.Columns.FaltasJustificadasRecupera))
            End If
        Next

        TabelaPR = DB.Select(EstatutoAlunoProvasRecuperacao.Columns.FaltasJustificadasRecupera).From(EstatutoAlunoProvasRecuperacao.Schema).Where(EstatutoAlunoProvasRecuperacao.Columns.Fk_Matricula).In(oMatriculas).And(EstatutoAlunoProvasRecuperacao.Columns.Fk_MatrizCurricular).IsEqualTo(IDMatriz).ExecuteDataSet().Tables(0)
        For Each Registo As DataRow In TabelaPR.Rows()
            ' Null justified counts add nothing to Total2.
            If Not Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.FaltasJustificadasRecupera) Is DBNull.Value Then
                Total2 += CInt(Registo.Item(EstatutoAlunoProvasRecuperacao.Columns.FaltasJustificadasRecupera))
            End If
        Next

        ' Justified absences recovered through both measures and tests together.
        Return (Total1 + Total2)
    End Function

End Class
End Namespace
