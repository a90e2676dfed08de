' Copies, lists, checks, deletes and edits courses together with their curriculum matrices, the
' per-year distributions of each matrix and the nine module links each matrix gets, all through
' the SubSonic data layer. Creation saves the course first so its key exists, then saves each
' matrix to get its key, and only then builds the distributions and module links that point at
' that matrix. The listing methods load each table once for a set of keys and then group rows in
' memory with FindAll and Find, instead of querying per item. The two Verifica methods answer
' whether any curricular offer still reaches a course or a matrix, while the Apaga methods delete
' children before parents without looking at offers.
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports RecorrenteService.DALDTOs

Namespace Services
''' <summary>
''' Holds no fields, so every method works only from its arguments and the database, and calls on
''' one instance do not affect each other.
''' </summary>
Public Class CursoServiceNew

    Public Function CriaCurso(codigo As String) As Curso

        ' Only a course with this internal code and a nonzero official flag qualifies. The next
        ' line reads cursoOfi.Pk_Curso with no check, so such a course is expected to exist.
        Dim cursoOfi As Curso = DB.Select().From(Curso.Schema).Where(Curso.Columns.CodigoInterno).IsEqualTo(codigo).And(Curso.Columns.CursoOficial).IsNotEqualTo(0).ExecuteSingle(Of Curso)()
        Dim lMatrizOf As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, cursoOfi.Pk_Curso).Load().GetList()
        ' Despite its name, this holds the distinct matrix keys of the official course, not
        ' discipline keys; they drive the distribution query below.
        Dim idsDisciplinasOf As IEnumerable(Of Integer) = Lists.Distinct(lMatrizOf, MatrizCurricular.Columns.Pk_MatrizCurricular)

        ' Loads the distributions of every official matrix in one query; the loop then picks each
        ' matrix's rows from this list at the FindAll further down, instead of querying once per
        ' matrix.
        Dim ldConfigDisc As List(Of DistribuicaoCurricular) = DB.Select().From(DistribuicaoCurricular.Schema).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular).In(idsDisciplinasOf).ExecuteAsCollection(Of DistribuicaoCurricularCollection)().GetList()

        Dim cursoNP As Curso = New Curso()

        cursoNP.Abreviatura = cursoOfi.Abreviatura
        cursoNP.AnoInicial = cursoOfi.AnoInicial
        cursoNP.Cod_Me = cursoOfi.Cod_Me
        cursoNP.CodigoInterno = cursoOfi.CodigoInterno
        cursoNP.CursoOficial = False
        cursoNP.DataPortaria = cursoOfi.DataPortaria
        cursoNP.Duracao = cursoOfi.Duracao
        cursoNP.FamiliaProfissional = cursoOfi.FamiliaProfissional
        cursoNP.Fk_AreaFormacao = cursoOfi.Fk_AreaFormacao
        ' This field gets a fixed value here rather than the official course's value, unlike the
        ' neighbouring fields.
        cursoNP.Fk_AreaFormacaoMisi = 22
        cursoNP.Fk_Escola = cursoOfi.Fk_Escola
        cursoNP.Fk_NivelEnsino = cursoOfi.Fk_NivelEnsino
        cursoNP.Fk_SistemaEnsino = cursoOfi.Fk_SistemaEnsino
        cursoNP.Fk_TipoAvaliacao = cursoOfi.Fk_TipoAvaliacao
        cursoNP.Fk_TipologiaCurso = cursoOfi.Fk_TipologiaCurso
        cursoNP.Nome = cursoOfi.Nome
        cursoNP.Portaria = cursoOfi.Portaria
        cursoNP.SaidaProfissional = cursoOfi.SaidaProfissional


        ' The course must be saved before the loop, because each new matrix takes cursoNP.Pk_Curso
        ' as its course key.
        cursoNP.Save()
        Dim BatchDistCurric As DistribuicaoCurricularCollection = New DistribuicaoCurricularCollection()
        Dim BatchModuloDisc As ModuloDisciplinaCollection = New ModuloDisciplinaCollection()
        For Each matrizOf In lMatrizOf
            ' Copied into a local so the FindAll lambda below compares against this matrix's key,
            ' not the loop variable.
            Dim idMatrizTemp As Integer = matrizOf.Pk_MatrizCurricular

            Dim MatrizNP As MatrizCurricular = New MatrizCurricular()
            MatrizNP.CargaHorariaTotal = matrizOf.CargaHorariaTotal
            MatrizNP.Fk_Curso = cursoNP.Pk_Curso
            MatrizNP.Fk_Disciplina = matrizOf.Fk_Disciplina
            MatrizNP.Fk_GrupoOpcaoDisciplinar = matrizOf.Fk_GrupoOpcaoDisciplinar
            MatrizNP.Fk_TipoAvaliacao = matrizOf.Fk_TipoAvaliacao
            MatrizNP.Ordem = matrizOf.Ordem
            MatrizNP.TemAvaliacaoExterna = matrizOf.TemAvaliacaoExterna
            MatrizNP.MatrizOficial = True
            ' Saved at once, unlike the children, so that Pk_MatrizCurricular is set before the
            ' distributions and module links copy it.
            MatrizNP.Save()
            Dim dList = ldConfigDisc.FindAll(Function(x) x.Fk_MatrizCurricular = idMatrizTemp)

            For Each dto In dList
                Dim newdto As DistribuicaoCurricular = New DistribuicaoCurricular()
                newdto.Ano = dto.Ano
                newdto.CargaHorariaMaxima = dto.CargaHorariaMaxima
                newdto.Fk_Escola = dto.Fk_Escola
                ' Only the parent key changes; year, order, school and maximum hours are carried
                ' over from the official distribution.
                newdto.Fk_MatrizCurricular = MatrizNP.Pk_MatrizCurricular
                newdto.Ordem = dto.Ordem
                BatchDistCurric.Add(newdto)
            Next
            ' Each copied matrix is linked to module numbers 1 through 9, whatever the official
            ' matrix had.
            For modInt As Integer = 1 To 9 Step 1
                Dim modulo As ModuloDisciplina = New ModuloDisciplina()
                modulo.Fk_MatrizCurricular = MatrizNP.Pk_MatrizCurricular
                modulo.Fk_ModuloCurricular = modInt
                BatchModuloDisc.Add(modulo)
            Next

        Next
        ' The batches are saved after the loop; every matrix they reference has already been saved
        ' inside it. For example, 5 official matrices with 3 distributions each give 15
        ' distributions and 45 module links.
        BatchDistCurric.BatchSave()
        BatchModuloDisc.BatchSave()

        Return cursoNP
    End Function


    Public Function DaListaCursos() As List(Of DTOCursoNew)
        ' Loads only the non-official courses; the official ones are returned separately by
        ' DaListaCursosOficiais.
        Dim lCurso As CursoCollection = New CursoCollection().Where(Curso.Columns.CursoOficial, False).Load()

        ' Holds course keys despite the name, and restricts the matrix query to these courses.
        Dim idsDisciplinasOf As IEnumerable(Of Integer) = Lists.Distinct(lCurso, Curso.Columns.Pk_Curso)

        ' Of those courses' matrices, only rows whose MatrizOficial flag is nonzero are listed, so
        ' matrices saved by GuardaNovasDisciplinasCurso with the flag False are left out.
        Dim lMatrizOf As List(Of MatrizCurricular) = DB.Select().From(MatrizCurricular.Schema).Where(MatrizCurricular.Columns.Fk_Curso).In(idsDisciplinasOf).And(MatrizCurricular.Columns.MatrizOficial).IsNotEqualTo(0).ExecuteAsCollection(Of MatrizCurricularCollection)().GetList()
        Dim idsMatrizesOf As IEnumerable(Of Integer) = Lists.Distinct(lMatrizOf, MatrizCurricular.Columns.Pk_MatrizCurricular)
        Dim idsDisciplinas As IEnumerable(Of Integer) = Lists.Distinct(lMatrizOf, MatrizCurricular.Columns.Fk_Disciplina)
        Dim ldConfigDic As List(Of DistribuicaoCurricular) = DB.Select().From(DistribuicaoCurricular.Schema).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular).In(idsMatrizesOf).ExecuteAsCollection(Of DistribuicaoCurricularCollection)().GetList()
        ' The discipline names for all listed matrices come from this one query and are matched by
        ' key inside the loop.
        Dim discs As List(Of Disciplina) = DB.Select().From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(idsDisciplinas).ExecuteAsCollection(Of DisciplinaCollection)().GetList()

        Dim lRetorno As List(Of DTOCursoNew) = New List(Of DTOCursoNew)()
        For Each c In lCurso
            Dim idCursoTemp As Integer = c.Pk_Curso
            Dim listaMatrizCurso = lMatrizOf.FindAll(Function(x) x.Fk_Curso = idCursoTemp)
            ' Orders the matrices of one course by Ordem, so each DTO lists its disciplines in the
            ' curriculum order.
            Dim listaMatrizOrdenada = From t In listaMatrizCurso Order By t.Ordem
            Dim listaMatrizNP As List(Of DTOMatrizDoCursoNew) = New List(Of DTOMatrizDoCursoNew)()
            For Each mat In listaMatrizOrdenada
                Dim idmatriz As Integer = mat.Pk_MatrizCurricular
                Dim idDisciplina As Integer = mat.Fk_Disciplina
                Dim listaConfigDisc = ldConfigDic.FindAll(Function(x) x.Fk_MatrizCurricular = idmatriz)
                Dim lConfigDiscDTO As List(Of DTODistribuicaoDaMatrizNew) = New List(Of DTODistribuicaoDaMatrizNew)()

                For Each dis In listaConfigDisc
                    lConfigDiscDTO.Add(New DTODistribuicaoDaMatrizNew(dis.Pk_DistribuicaoCurricular, mat.Pk_MatrizCurricular, dis.Ano, dis.Ordem, dis.CargaHorariaMaxima))
                Next

                Dim disc As Disciplina = discs.Find(Function(x) x.Pk_Disciplina = idDisciplina)
                ' Fills the DTO from the matrix, its distributions and the discipline's long name;
                ' the last argument is always 0 here.
                listaMatrizNP.Add(New DTOMatrizDoCursoNew(mat.Pk_MatrizCurricular, idCursoTemp, mat.Ordem, mat.CargaHorariaTotal, mat.Fk_Disciplina, mat.Fk_GrupoOpcaoDisciplinar, mat.Fk_TipoAvaliacao, lConfigDiscDTO, disc.NomeExtenso, 0))

            Next
            lRetorno.Add(New DTOCursoNew(c.Pk_Curso, c.Nome, c.Fk_NivelEnsino, c.CodigoInterno, c.CursoOficial, listaMatrizNP, c.Cod_Me))
        Next

        Return lRetorno

    End Function

    Public Function DaListaCursosOficiais() As CursoCollection
        Return New CursoCollection().Where(Curso.Columns.CursoOficial, True).Load()
    End Function

    Public Function VerificaPodeApagarCurso(idCurso As Integer) As Boolean
        ' Joins course to matrix to offer, so a row appears only for an offer on one of the
        ' course's matrices. For example, course 7 with two matrices, one of them offered to one
        ' class, gives one row and the method returns False.
        Dim dados = DB.Select().From(Curso.Schema).InnerJoin(MatrizCurricular.Fk_CursoColumn, Curso.Pk_CursoColumn).InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn).Where(Curso.Columns.Pk_Curso).IsEqualTo(idCurso).ExecuteDataSet().Tables(0)
        If (dados.Rows.Count > 0) Then Return False
        Return True
    End Function

    Public Function VerificaSePodeApagarDisciplinaCurso(idMatriz As Integer) As Boolean
        ' The same check for a single matrix: any offer referencing it makes the result False.
        Dim dados = DB.Select().From(MatrizCurricular.Schema).InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn).Where(MatrizCurricular.Columns.Pk_MatrizCurricular).IsEqualTo(idMatriz).ExecuteDataSet().Tables(0)
        If (dados.Rows.Count > 0) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Deletes children before parents: distributions and module links, then matrices, then the course. It does not
    ''' check offers itself; VerificaPodeApagarCurso does that.
    ''' </summary>
    Public Sub ApagaCurso(idCurso As Integer)

        Dim lMatrizOf As MatrizCurricularCollection = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, idCurso).Load()
        ' These are the course's matrix keys, used to delete their distributions and module links
        ' before the matrices themselves.
        Dim idsDisciplinasOf As IEnumerable(Of Integer) = Lists.Distinct(lMatrizOf, MatrizCurricular.Columns.Pk_MatrizCurricular)
        DB.Delete().From(DistribuicaoCurricular.Schema).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular).In(idsDisciplinasOf).Execute()
        DB.Delete().From(ModuloDisciplina.Schema).Where(ModuloDisciplina.Columns.Fk_MatrizCurricular).In(idsDisciplinasOf).Execute()
        ' Removes every matrix of the course by its course key once nothing else in these tables
        ' points at them.
        SubSonic.ActiveRecord(Of MatrizCurricular).Delete(MatrizCurricular.Columns.Fk_Curso, idCurso)
        SubSonic.ActiveRecord(Of Curso).Delete(idCurso)

    End Sub

    Public Sub ApagaDisciplinaDoCurso(idMatriz As Integer)
        ' Distributions and module links go first so that none is left pointing at the deleted matrix.
        SubSonic.ActiveRecord(Of DistribuicaoCurricular).Delete(DistribuicaoCurricular.Columns.Fk_MatrizCurricular, idMatriz)
        SubSonic.ActiveRecord(Of ModuloDisciplina).Delete(ModuloDisciplina.Columns.Fk_MatrizCurricular, idMatriz)
        SubSonic.ActiveRecord(Of MatrizCurricular).Delete(idMatriz)
    End Sub

    ''' <summary>
    ''' Each matrix and each distribution is loaded by key, only its hours field is overwritten, and
    ''' it is saved, so the other stored fields keep their values. Rows are saved one at a time in
    ''' list order.
    ''' </summary>
    Public Sub GuardaCargaHorariaCurso(lMatriz As List(Of DTOMatrizDoCursoNew))

        For Each mat In lMatriz
            Dim MatrizNP As MatrizCurricular = New MatrizCurricular(mat.PK_MatrizCurricular)
            MatrizNP.CargaHorariaTotal = mat.CargaHoraria
            MatrizNP.Save()
            For Each dMat In mat.ListaDistribuicao
                Dim DistrCurr As DistribuicaoCurricular = New DistribuicaoCurricular(dMat.PK_DistribuicaoCurricular)
                DistrCurr.CargaHorariaMaxima = dMat.CargaHoraria
                DistrCurr.Save()
            Next
        Next


    End Sub

    Public Function DaListaDisciplinasCurso(idCurso As Integer) As List(Of Disciplina)
        Dim lMatrizCurso As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, idCurso).Load().GetList()
        ' The distinct discipline keys of the course's matrices; a discipline that appears in
        ' several option groups is loaded once.
        Dim idsDisc As IEnumerable(Of Integer) = Lists.Distinct(lMatrizCurso, MatrizCurricular.Columns.Fk_Disciplina)
        Return New DisciplinaCollection().Where(Disciplina.Columns.Pk_Disciplina, SubSonic.Comparison.In, idsDisc).Load().GetList()
    End Function

    Public Function DaListaDisciplinasParaAdicionarCurso(idCurso As Integer) As List(Of Disciplina)
        Dim lMatrizCurso As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, idCurso).Load().GetList()
        Dim idsDisc As IEnumerable(Of Integer) = Lists.Distinct(lMatrizCurso, MatrizCurricular.Columns.Fk_Disciplina)
        ' Lists the disciplines used by matrices of other courses, minus those this course already
        ' has. For example, asking for course 3 when discipline 12 is in courses 3 and 5 excludes
        ' 12, while discipline 20, used only by course 5, is kept.
        Dim dTable As DataTable = DB.Select(Disciplina.Columns.Pk_Disciplina).From(Curso.Schema).InnerJoin(MatrizCurricular.Fk_CursoColumn, Curso.Pk_CursoColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).Where(Curso.Columns.Pk_Curso).IsNotEqualTo(idCurso).And(Disciplina.Columns.Pk_Disciplina).NotIn(idsDisc).ExecuteDataSet().Tables(0)
        ' A discipline used by several other matrices comes back once per joined row, so its keys
        ' are reduced to distinct values before the final load.
        Dim listaIds As List(Of Integer) = DataTables.Distinct(dTable, Disciplina.Columns.Pk_Disciplina)
        Return DB.Select().From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(listaIds).ExecuteAsCollection(Of DisciplinaCollection)().GetList()
    End Function

    Public Function DaListaDisciplinasParaAdicionarDoCurso(turma As DTOTurmaNew) As List(Of DTODisciplinasDaTurma)
        ' The course is taken from the class DTO, and the result holds one entry for each of its
        ' matrices that the class list lacks.
        Dim lMatrizCurso As MatrizCurricularCollection = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, turma.FK_Curso).Load()

        Dim lRetorno As List(Of DTODisciplinasDaTurma) = New List(Of DTODisciplinasDaTurma)()

        For Each matriz In lMatrizCurso
            Dim idDisc = matriz.Fk_Disciplina
            Dim idGrupo = matriz.Fk_GrupoOpcaoDisciplinar
            ' A matrix counts as already present only when both its discipline and its option
            ' group match an entry in the class's list.
            Dim disc = turma.ListaDisciplina.Find(Function(x) x.FK_Disciplina = idDisc And x.FK_GrupoOpcaoDisciplinar = idGrupo)
            If Not disc Is Nothing Then
            Else
                ' Each missing matrix loads its discipline by key on its own, so this issues one
                ' query per matrix not yet in the class.
                Dim nDisc = New Disciplina(idDisc)
                ' The new entry takes the matrix's key, total hours and order; the other fields
                ' get fixed starting values such as 0, 1 and an empty string.
                lRetorno.Add(New DTODisciplinasDaTurma(0, idDisc, idGrupo, nDisc.NomeExtenso, matriz.CargaHorariaTotal, 1, 0, matriz.Pk_MatrizCurricular, matriz.Ordem, "", 0))

            End If

        Next

        Return lRetorno
    End Function

    Public Function GuardaNovasDisciplinasCurso(lDisciplinas As List(Of DTOMatrizDoCursoNew)) As List(Of DTOMatrizDoCursoNew)
        For Each discp In lDisciplinas
            Dim matriz = New MatrizCurricular()
            ' Every new matrix starts with a total of 3 hours and a non-official flag, whatever
            ' the DTO carries.
            matriz.CargaHorariaTotal = 3
            matriz.Fk_Curso = discp.FK_Curso
            matriz.Fk_Disciplina = discp.FK_Disciplina
            matriz.Fk_GrupoOpcaoDisciplinar = discp.FK_GrupoOpcaoDisciplinar
            matriz.Fk_TipoAvaliacao = discp.FK_TipoAvaliacao
            ' Takes the course's current highest Ordem as read at this moment, so with existing
            ' orders 1 to 4 the new matrix gets 4.
            matriz.Ordem = DaUltimaOrdenacaoDisciplinaCurso(discp.FK_Curso)
            matriz.TemAvaliacaoExterna = False
            matriz.MatrizOficial = False
            matriz.Save()
            ' The new key is written back into the caller's DTO, so the returned list carries the
            ' keys of the rows just created.
            discp.PK_MatrizCurricular = matriz.Pk_MatrizCurricular
            For Each distri In discp.ListaDistribuicao
                Dim nDistr As DistribuicaoCurricular = New DistribuicaoCurricular()
                nDistr.Fk_Escola = 0
                nDistr.Fk_MatrizCurricular = matriz.Pk_MatrizCurricular
                nDistr.CargaHorariaMaxima = distri.CargaHoraria
                nDistr.Ano = distri.Ano
                nDistr.Ordem = distri.Ordem
                ' Saved one by one, not in a batch, because the new distribution key is read back
                ' into the DTO right after.
                nDistr.Save()
                ' Gets the key of the new matrix and the distribution's own new key.
                distri.FK_MatrizCurricular = matriz.Pk_MatrizCurricular
                distri.PK_DistribuicaoCurricular = nDistr.Pk_DistribuicaoCurricular
            Next

            For modInt As Integer = 1 To 9 Step 1
                Dim modulo As ModuloDisciplina = New ModuloDisciplina()
                modulo.Fk_MatrizCurricular = matriz.Pk_MatrizCurricular
                modulo.Fk_ModuloCurricular = modInt
                ' Each of the nine module links is saved individually here, unlike the batch saves
                ' in CriaCurso and CriaCursoNP.
                modulo.Save()
            Next
        Next

        Return lDisciplinas
    End Function

    Private Function DaUltimaOrdenacaoDisciplinaCurso(idCurso As Integer) As Integer
        ' Reads MAX(Ordem) over the course's matrices and returns that first cell as an integer.
        Dim dTable As DataTable = DB.Select("MAX(Ordem)").From(MatrizCurricular.Schema).Where(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(idCurso).ExecuteDataSet().Tables(0)
        Return DataTables.FirstCell(Of Integer)(dTable, 0)
    End Function

    Public Function DaCursoOficial(codigoInterno As String) As Curso
        ' Runs the same official-course lookup by internal code that CriaCurso starts with.
        Return DB.Select().From(Curso.Schema).Where(Curso.Columns.CodigoInterno).IsEqualTo(codigoInterno).And(Curso.Columns.CursoOficial).IsNotEqualTo(0).ExecuteSingle(Of Curso)()
    End Function

    Public Function DaCursoDaTurma(idTurma As Integer) As Curso
        ' Follows class offers to their matrices and then to the course; if several offers match,
        ' the first row is returned, and with none FirstOrDefault gives Nothing.
        Return DB.Select().From(Curso.Schema).InnerJoin(MatrizCurricular.Fk_CursoColumn, Curso.Pk_CursoColumn).InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn).Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).ExecuteAsCollection(Of CursoCollection)().FirstOrDefault()
    End Function

    Public Function DaTotalTemposDisciplinaTurma(IDTurma As Integer, IDDisciplina As Integer, ValorFormulaParaMinutosTempoLectivo As Double, TotalFaltasPorAnoLectivo As Boolean, IDEscola As Integer) As Double
        Dim TotalTempos As Double = 0
        Dim _turmaService As TurmaService = New TurmaService()
        ' Collects the hours of every offer of this class whose matrix belongs to the given
        ' discipline.
        Dim oTable As DataTable = DB.Select(OfertaCurricular.Columns.CargaHoraria).From(OfertaCurricular.Schema).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina).ExecuteDataSet().Tables(0)

        For Each sRow As DataRow In oTable.Rows
            TotalTempos += CDbl(sRow("CargaHoraria"))
        Next

        ' The total is rounded to an integer, divided by the minutes value and rounded up. For
        ' example, hours 90 and 45 give 135, and 135 / 50 = 2.7 becomes 3.
        Return Math.Ceiling(CInt(TotalTempos) / ValorFormulaParaMinutosTempoLectivo)
    End Function

    Public Function CriaCursoNP(idCurso As Integer, listaDisciplinas As List(Of Disciplina), codExp As Integer) As Curso
        ' The official course is the one loaded by its Cod_Me value; only its internal code is
        ' copied into the new course.
        Dim cursoOfi As Curso = New Curso(Curso.Columns.Cod_Me, codExp)
        ' The record is built from idCurso and then has every listed field overwritten with fixed
        ' values before the save.
        Dim cursoNP As Curso = New Curso(idCurso)

        cursoNP.Abreviatura = "Curso NP"
        cursoNP.AnoInicial = Now.Date.Year
        cursoNP.Cod_Me = codExp
        cursoNP.CodigoInterno = cursoOfi.CodigoInterno
        cursoNP.CursoOficial = False
        ' Stored as a date string in the current culture's short format.
        cursoNP.DataPortaria = Now.Date.ToShortDateString()
        cursoNP.Duracao = 3
        cursoNP.FamiliaProfissional = ""
        cursoNP.Fk_AreaFormacao = 0
        cursoNP.Fk_AreaFormacaoMisi = 22
        cursoNP.Fk_Escola = 1
        cursoNP.Fk_NivelEnsino = 5
        cursoNP.Fk_SistemaEnsino = 0
        cursoNP.Fk_TipoAvaliacao = 3
        cursoNP.Fk_TipologiaCurso = 0
        cursoNP.Nome = "Curso Não Presencial"
        cursoNP.Portaria = ""
        cursoNP.SaidaProfissional = ""

        cursoNP.Save()
        Dim BatchDistCurric As DistribuicaoCurricularCollection = New DistribuicaoCurricularCollection()
        Dim BatchModuloDisc As ModuloDisciplinaCollection = New ModuloDisciplinaCollection()
        ' Each discipline gets one matrix with 3 hours, three distributions and nine module links.
        ' For example, 4 disciplines give 4 matrices, 12 distributions and 36 module links.
        For Each discip In listaDisciplinas
            Dim MatrizNP As MatrizCurricular = New MatrizCurricular()
            MatrizNP.CargaHorariaTotal = 3
            MatrizNP.Fk_Curso = cursoNP.Pk_Curso
            MatrizNP.Fk_Disciplina = discip.Pk_Disciplina
            MatrizNP.Fk_GrupoOpcaoDisciplinar = 0
            MatrizNP.Fk_TipoAvaliacao = 3
            MatrizNP.TemAvaliacaoExterna = False
            MatrizNP.MatrizOficial = True
            MatrizNP.Save()

            ' One distribution per year 1 to 3, each with maximum hours 1 and its order equal to
            ' the year.
            For cAno As Integer = 1 To 3
                Dim disCursCurric As DistribuicaoCurricular = New DistribuicaoCurricular()
                disCursCurric.Ano = cAno
                disCursCurric.CargaHorariaMaxima = 1
                disCursCurric.Fk_Escola = 1
                disCursCurric.Fk_MatrizCurricular = MatrizNP.Pk_MatrizCurricular
                disCursCurric.Ordem = cAno
                BatchDistCurric.Add(disCursCurric)
            Next

            For modInt As Integer = 1 To 9 Step 1
                Dim modulo As ModuloDisciplina = New ModuloDisciplina()
                modulo.Fk_MatrizCurricular = MatrizNP.Pk_MatrizCurricular
                modulo.Fk_ModuloCurricular = modInt
                BatchModuloDisc.Add(modulo)
            Next

        Next

        ' The batches are saved only after every matrix has been saved and has its key.
        BatchDistCurric.BatchSave()
        BatchModuloDisc.BatchSave()
        Return cursoNP
    End Function

    Public Function DaListaDisciplinasParaHabilitacao(idCurso As Integer) As List(Of DTODisciplinasMatriculaNew)
        Dim lRetValues As List(Of DTODisciplinasMatriculaNew) = New List(Of DTODisciplinasMatriculaNew)()
        Dim lMatrizCurso As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, idCurso).Load().GetList()
        ' Same distinct discipline keys as elsewhere, built here with a LINQ Distinct instead of
        ' the list helper.
        Dim idsDisciplinas As IEnumerable(Of Integer) = (From data In lMatrizCurso Select data.Fk_Disciplina).Distinct()
        Dim discps As List(Of Disciplina) = New DisciplinaCollection().Where(Disciplina.Columns.Pk_Disciplina, SubSonic.Comparison.In, idsDisciplinas).Load().GetList()
        For Each maCurr In lMatrizCurso
            Dim IDDisciplina As Integer = maCurr.Fk_Disciplina
            Dim discp = discps.Find(Function(x) x.Pk_Disciplina = IDDisciplina)

            ' One entry per matrix rather than per discipline, so a discipline in two option
            ' groups appears twice, each with its own order and training component.
            lRetValues.Add(New DTODisciplinasMatriculaNew(maCurr.Fk_Disciplina, maCurr.Fk_GrupoOpcaoDisciplinar, 0, 0, 0, Nothing, 0.0, discp.NomeExtenso, maCurr.Ordem, maCurr.Fk_ComponenteFormacao))
        Next

        Return lRetValues

    End Function

End Class
End Namespace
