' Reads, creates, edits and deletes a student's habilitation records, which form a three-level
' tree: a HabilitacoesRecorrente row per course, its HabilitacoesRecorrenteDisciplina rows, and
' their HabilitacoesRecorrenteDisciplinasModulo rows. Creation methods build this tree from a
' course's MatrizCurricular rows. The number of DistribuicaoCurricular rows on a matrix row sets
' how many modules a discipline gets. Each parent must be saved before its children, because the
' children store the parent's generated key. Read methods bulk-load each level with IN queries and
' join the levels in memory into DTOHabilitacaoDoAluno, DTOHabilitacaoDisciplina and
' DTOHabilitacaoDisciplinaModulo objects, and the Guarda methods take those DTOs back to write
' edited fields.
Imports InovarRecorrenteDAL.DAL
Imports SubSonic
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Collections
Imports RecorrenteService.DALDTOs
Namespace Services
''' <summary>
''' Holds no fields, so each method works only from its arguments and the rows it loads itself.
''' </summary>
Public Class HabilitacoesServiceNew

    ''' <summary>
    ''' Builds every habilitation of the student with its disciplines and modules. It runs one query
    ''' per level (habilitations, their disciplines, those disciplines' modules) plus one load of
    ''' the whole ModuloCurricular table, then groups the rows in memory with FindAll instead of
    ''' querying per row.
    ''' </summary>
    Public Function DaListaHabilitacoesDoAluno(idAluno As Integer) As List(Of DTOHabilitacaoDoAluno)

        Dim lH As HabilitacoesRecorrenteCollection = New HabilitacoesRecorrenteCollection().Where(HabilitacoesRecorrente.Columns.Fk_Aluno, idAluno).Load()

        Dim lHD As List(Of HabilitacoesRecorrenteDisciplina)
        Dim lHDM As List(Of HabilitacoesRecorrenteDisciplinasModulo)

        ' The keys of the loaded habilitations feed the IN clause of the discipline query, and the
        ' discipline keys gathered next feed the module query the same way, so each level is
        ' fetched once.
        Dim listaHab As IEnumerable(Of Integer) = lH.Distinct(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente)

        lHD = DB.Select().From(HabilitacoesRecorrenteDisciplina.Schema).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).In(listaHab).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection).GetList()

        Dim lHab As IEnumerable(Of Integer) = lHD.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)

        lHDM = DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(lHab).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList()

        ' All curricular modules are loaded once, so each module row can get its designation and
        ' code by a lookup.
        Dim lM As List(Of ModuloCurricular) = New ModuloCurricularCollection().Load().GetList()

        Dim l As New List(Of DTOHabilitacaoDoAluno)

        For Each hab As HabilitacoesRecorrente In lH
            Dim idHabilitacao As Integer = hab.Pk_HabilitacoesRecorrente
            Dim lDisciplinas As List(Of HabilitacoesRecorrenteDisciplina) = lHD.FindAll(Function(x) x.Fk_HabilitacoesRecorrente = idHabilitacao)
            Dim lDDTO As New List(Of DTOHabilitacaoDisciplina)


            ' The course matrix is queried once per habilitation, since each habilitation carries
            ' its own Fk_Curso; here it only supplies the display order.
            Dim lMC As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, hab.Fk_Curso).Load().GetList()

            For Each disciplina As HabilitacoesRecorrenteDisciplina In lDisciplinas

                Dim idDis As Integer = disciplina.Pk_HabilitacoesRecorrenteDisciplinas
                Dim lDM As List(Of HabilitacoesRecorrenteDisciplinasModulo) = lHDM.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = idDis)
                Dim lModulosDTO As New List(Of DTOHabilitacaoDisciplinaModulo)
                For Each modulo As HabilitacoesRecorrenteDisciplinasModulo In lDM

                    Dim idModulo As Integer = modulo.Fk_Modulo
                    Dim mCurr As ModuloCurricular = lM.Find(Function(x) x.Pk_ModuloCurricular = idModulo)
                    ' A module row whose Fk_Modulo has no ModuloCurricular row is dropped from the
                    ' DTO rather than shown without a name.
                    If mCurr Is Nothing Then Continue For
                    lModulosDTO.Add(New DTOHabilitacaoDisciplinaModulo(modulo.Pk_HabilitacoesRecorrenteDisciplinasModulos, modulo.Fk_HabilitacoesRecorrenteDisciplinas, modulo.Fk_Modulo, modulo.Nota, modulo.DataNota, modulo.ProvaRecuperacao, modulo.NotaEquivalencia, mCurr.Designacao, mCurr.Codigo, modulo.Fk_Situacao, modulo.AprovacaoAdministrativa))

                Next


                Dim idDisc As Integer = disciplina.Fk_Disciplina
                Dim idGrupoDisciplina As Integer = disciplina.Fk_GrupoOpcaoDisciplina
                ' The matrix row is matched on both discipline and option group, so the same
                ' discipline placed in two groups takes each group's own order.
                Dim mc As MatrizCurricular = lMC.Find(Function(x) x.Fk_Disciplina = idDisc And x.Fk_GrupoOpcaoDisciplinar = idGrupoDisciplina)
                Dim ordemNaDisciplina As Integer = 1000
                ' A discipline with no matching matrix row gets order 1000 instead of a matrix
                ' order.
                If Not mc Is Nothing Then ordemNaDisciplina = mc.Ordem

                lDDTO.Add(New DTOHabilitacaoDisciplina(disciplina.Pk_HabilitacoesRecorrenteDisciplinas, disciplina.Fk_HabilitacoesRecorrente, disciplina.Fk_Disciplina, disciplina.Fk_GrupoOpcaoDisciplina, disciplina.NomeDisciplina, disciplina.ClassificacaoFinal, lModulosDTO, disciplina.Fk_Componente, ordemNaDisciplina))
            Next

            l.Add(New DTOHabilitacaoDoAluno(hab.Pk_HabilitacoesRecorrente, hab.Fk_Curso, hab.Fk_Aluno, hab.MediaCurso, hab.DataCartaCurso, hab.MediaAcessoES, hab.TermoLivro, hab.TermoFolha, hab.AnoLectivoConclusao, hab.NomeCurso, lDDTO, hab.Data))

        Next

        Return l

    End Function


    ''' <summary>
    ''' Returns only the courses whose CursoOficial column equals 1.
    ''' </summary>
    Public Function DaCurriculosParaHabilitacoes() As CursoCollection

        Return New CursoCollection().Where(Curso.Columns.CursoOficial, 1).Load()


    End Function

    ''' <summary>
    ''' Creates a full habilitation for the student from every matrix row of the course: one
    ''' HabilitacoesRecorrente row, one discipline row per matrix row, and module rows whose count
    ''' depends on that matrix row's distributions.
    ''' </summary>
    Public Sub CriaCurriculoNasHabilitacoes(idCurso As Integer, idAluno As Integer)

        Dim curso As New Curso(idCurso)

        Dim matrizes As MatrizCurricularCollection = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, curso.Pk_Curso).Load()
        Dim lModulos As List(Of ModuloCurricular) = New ModuloCurricularCollection().Load().GetList()

        Dim distribuicoes As List(Of DistribuicaoCurricular)
        Dim lDisciplinas As List(Of Disciplina)

        ' Matrix keys and discipline keys are collected so that distributions and discipline names
        ' are each fetched in a single query before the loop.
        Dim listaMatrizes As IEnumerable(Of Integer) = matrizes.Distinct(MatrizCurricular.Columns.Pk_MatrizCurricular)
        distribuicoes = DB.Select().From(DistribuicaoCurricular.Schema).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular).In(listaMatrizes).ExecuteAsCollection(Of DistribuicaoCurricularCollection).GetList()
        Dim lisDisciplinas As IEnumerable(Of Integer) = matrizes.Distinct(MatrizCurricular.Columns.Fk_Disciplina)
        lDisciplinas = DB.Select().From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(lisDisciplinas).ExecuteAsCollection(Of DisciplinaCollection).GetList()

        Dim hReg As New HabilitacoesRecorrente

        hReg.Fk_Aluno = idAluno
        hReg.Fk_Curso = idCurso
        hReg.NomeCurso = curso.Nome
        ' Saved first so Pk_HabilitacoesRecorrente is filled before the discipline rows copy it as
        ' their parent key.
        hReg.Save()

        For Each m As MatrizCurricular In matrizes


            Dim hrdis As New InovarRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplina
            hrdis.Fk_Disciplina = m.Fk_Disciplina
            hrdis.Fk_GrupoOpcaoDisciplina = m.Fk_GrupoOpcaoDisciplinar
            hrdis.Fk_HabilitacoesRecorrente = hReg.Pk_HabilitacoesRecorrente
            hrdis.Fk_Componente = m.Fk_ComponenteFormacao

            Dim disci As Disciplina = lDisciplinas.Find(Function(x) x.Pk_Disciplina = hrdis.Fk_Disciplina)
            ' Find returns Nothing when the matrix discipline has no Disciplina row, and reading
            ' NomeExtenso then throws, leaving the rows saved so far in place.
            hrdis.NomeDisciplina = disci.NomeExtenso

            ' Must be saved before the module loop, whose rows take
            ' Pk_HabilitacoesRecorrenteDisciplinas as their parent key.
            hrdis.Save()

            Dim distribsDaDis As List(Of DistribuicaoCurricular) = distribuicoes.FindAll(Function(x) x.Fk_MatrizCurricular = m.Pk_MatrizCurricular)

            ' The number of distributions of the matrix row sets the module numbers: 1 gives
            ' Numero 1 to 3, 2 gives 1 to 6, and 3 gives 1 to 9. Any other count, including 0,
            ' matches no Case, and the discipline is saved with no modules. Every ModuloCurricular
            ' with a matching Numero gets a row, so duplicate Numero values yield extra rows.
            Select Case distribsDaDis.Count
                Case 1
                    ''ANUAL
                    ''POR ENQUANTO SÃO TRES MODULOS
                    For Each b In lModulos.FindAll(Function(x) x.Numero = 1 Or x.Numero = 2 Or x.Numero = 3)
                        Dim hmod As New HabilitacoesRecorrenteDisciplinasModulo
                        hmod.Fk_HabilitacoesRecorrenteDisciplinas = hrdis.Pk_HabilitacoesRecorrenteDisciplinas
                        hmod.Fk_Modulo = b.Pk_ModuloCurricular
                        hmod.Save()
                    Next

                Case 2
                    ''SEMESTRAL
                    ''POR ENQUANTO SÃO TRES MODULOS
                    For Each b In lModulos.FindAll(Function(x) x.Numero = 1 Or x.Numero = 2 Or x.Numero = 3 Or x.Numero = 4 Or x.Numero = 5 Or x.Numero = 6)
                        Dim hmod As New HabilitacoesRecorrenteDisciplinasModulo
                        hmod.Fk_HabilitacoesRecorrenteDisciplinas = hrdis.Pk_HabilitacoesRecorrenteDisciplinas
                        hmod.Fk_Modulo = b.Pk_ModuloCurricular
                        hmod.Save()
                    Next


                Case 3
                    ''TRIMESTRAL
                    ''POR ENQUANTO SÃO TRES MODULOS
                    For Each b In lModulos.FindAll(Function(x) x.Numero = 1 Or x.Numero = 2 Or x.Numero = 3 Or x.Numero = 4 Or x.Numero = 5 Or x.Numero = 6 Or x.Numero = 7 Or x.Numero = 8 Or x.Numero = 9)
                        Dim hmod As New HabilitacoesRecorrenteDisciplinasModulo
                        hmod.Fk_HabilitacoesRecorrenteDisciplinas = hrdis.Pk_HabilitacoesRecorrenteDisciplinas
                        hmod.Fk_Modulo = b.Pk_ModuloCurricular
                        hmod.Save()
                    Next

            End Select

        Next

    End Sub


    ''' <summary>
    ''' Follows the same steps as CriaCurriculoNasHabilitacoes, but a matrix row becomes a
    ''' discipline only if dMatricula holds an entry with the same discipline and option group. The
    ''' habilitation row is saved even when nothing in dMatricula matches, which leaves a
    ''' habilitation with no disciplines.
    ''' </summary>
    Public Sub CriaCurriculoNasHabilitacoesComListaDisciplinas(idCurso As Integer, idAluno As Integer, dMatricula As List(Of DTODisciplinasMatriculaNew))

        Dim curso As New Curso(idCurso)

        Dim matrizes As MatrizCurricularCollection = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, curso.Pk_Curso).Load()
        Dim lModulos As List(Of ModuloCurricular) = New ModuloCurricularCollection().Load().GetList()

        Dim distribuicoes As List(Of DistribuicaoCurricular)
        Dim lDisciplinas As List(Of Disciplina)

        Dim listaMatrizes As IEnumerable(Of Integer) = matrizes.Distinct(MatrizCurricular.Columns.Pk_MatrizCurricular)
        distribuicoes = DB.Select().From(DistribuicaoCurricular.Schema).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular).In(listaMatrizes).ExecuteAsCollection(Of DistribuicaoCurricularCollection).GetList()
        Dim lisDisciplinas As IEnumerable(Of Integer) = matrizes.Distinct(MatrizCurricular.Columns.Fk_Disciplina)
        lDisciplinas = DB.Select().From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(lisDisciplinas).ExecuteAsCollection(Of DisciplinaCollection).GetList()

        Dim hReg As New HabilitacoesRecorrente

        hReg.Fk_Aluno = idAluno
        hReg.Fk_Curso = idCurso
        hReg.NomeCurso = curso.Nome
        hReg.Save()

        For Each m As MatrizCurricular In matrizes

            Dim dM As DTODisciplinasMatriculaNew = dMatricula.Find(Function(x) x.PK_Disciplina = m.Fk_Disciplina And x.FK_GrupoOpcaoDisciplinar = m.Fk_GrupoOpcaoDisciplinar)
            ' For example, matrix row (discipline 7, group 2) is kept only if some entry has
            ' PK_Disciplina 7 and FK_GrupoOpcaoDisciplinar 2; an entry for discipline 7 with group
            ' 3 does not match it.
            If dM Is Nothing Then Continue For

            Dim hrdis As New InovarRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplina
            hrdis.Fk_Disciplina = m.Fk_Disciplina
            hrdis.Fk_GrupoOpcaoDisciplina = m.Fk_GrupoOpcaoDisciplinar
            hrdis.Fk_HabilitacoesRecorrente = hReg.Pk_HabilitacoesRecorrente
            hrdis.Fk_Componente = m.Fk_ComponenteFormacao

            Dim disci As Disciplina = lDisciplinas.Find(Function(x) x.Pk_Disciplina = hrdis.Fk_Disciplina)
            hrdis.NomeDisciplina = disci.NomeExtenso

            hrdis.Save()

            Dim distribsDaDis As List(Of DistribuicaoCurricular) = distribuicoes.FindAll(Function(x) x.Fk_MatrizCurricular = m.Pk_MatrizCurricular)

            ' Module numbers follow the same rule as in CriaCurriculoNasHabilitacoes: 1
            ' distribution gives 3 modules, 2 give 6, 3 give 9, and other counts give none.
            Select Case distribsDaDis.Count
                Case 1
                    ''ANUAL
                    ''POR ENQUANTO SÃO TRES MODULOS
                    For Each b In lModulos.FindAll(Function(x) x.Numero = 1 Or x.Numero = 2 Or x.Numero = 3)
                        Dim hmod As New HabilitacoesRecorrenteDisciplinasModulo
                        hmod.Fk_HabilitacoesRecorrenteDisciplinas = hrdis.Pk_HabilitacoesRecorrenteDisciplinas
                        hmod.Fk_Modulo = b.Pk_ModuloCurricular
                        hmod.Save()
                    Next

                Case 2
                    ''SEMESTRAL
                    ''POR ENQUANTO SÃO TRES MODULOS
                    For Each b In lModulos.FindAll(Function(x) x.Numero = 1 Or x.Numero = 2 Or x.Numero = 3 Or x.Numero = 4 Or x.Numero = 5 Or x.Numero = 6)
                        Dim hmod As New HabilitacoesRecorrenteDisciplinasModulo
                        hmod.Fk_HabilitacoesRecorrenteDisciplinas = hrdis.Pk_HabilitacoesRecorrenteDisciplinas
                        hmod.Fk_Modulo = b.Pk_ModuloCurricular
                        hmod.Save()
                    Next


                Case 3
                    ''TRIMESTRAL
                    ''POR ENQUANTO SÃO TRES MODULOS
                    For Each b In lModulos.FindAll(Function(x) x.Numero = 1 Or x.Numero = 2 Or x.Numero = 3 Or x.Numero = 4 Or x.Numero = 5 Or x.Numero = 6 Or x.Numero = 7 Or x.Numero = 8 Or x.Numero = 9)
                        Dim hmod As New HabilitacoesRecorrenteDisciplinasModulo
                        hmod.Fk_HabilitacoesRecorrenteDisciplinas = hrdis.Pk_HabilitacoesRecorrenteDisciplinas
                        hmod.Fk_Modulo = b.Pk_ModuloCurricular
                        hmod.Save()
                    Next

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Deletes a habilitation with all its disciplines and modules, child rows first. The
    ''' discipline keys are gathered before any delete, because once the discipline rows are gone
    ''' nothing is left to show which module rows belonged to them.
    ''' </summary>
    Public Sub ApagaCurriculo(idHabilitacao As Integer, user As String)

        Dim habs As IEnumerable(Of Integer) = New HabilitacoesRecorrenteDisciplinaCollection().Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, idHabilitacao).Load().Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
        Dim hab As New HabilitacoesRecorrente(idHabilitacao)


        Dim log As New Log
        log.Assuntos = "Habilitação pk_aluno:" & hab.Fk_Aluno & "apagada."
        ' The log is written before deleting, while the habilitation row still exists to supply
        ' Fk_Aluno; Left cuts the user name to 50 characters.
        log.Save(Left(user, 50))

        ' Module rows go first, since they are found only through the discipline keys gathered
        ' above; the discipline rows are then removed by parent key, and the habilitation itself
        ' last.
        DB.Delete.From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(habs).Execute()


        HabilitacoesRecorrenteDisciplina.Delete(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, idHabilitacao)
        HabilitacoesRecorrente.Delete(idHabilitacao)

    End Sub

    ''' <summary>
    ''' Writes the edited grade fields of existing module rows, each loaded by the key in its DTO;
    ''' ProvaRecuperacao, Fk_Modulo and the parent key keep their stored values.
    ''' </summary>
    Public Sub GuardaModulos(lModulosParaGuardar As List(Of DTOHabilitacaoDisciplinaModulo), user As String)

        For Each [mod] In lModulosParaGuardar

            Dim m As New HabilitacoesRecorrenteDisciplinasModulo([mod].PK_HabilitacaoDisciplinaModulo)
            m.Nota = [mod].Nota
            m.DataNota = [mod].DataNota
            m.NotaEquivalencia = [mod].NotaEquivalencia
            m.Fk_Situacao = [mod].FK_Situacao
            m.AprovacaoAdministrativa = [mod].AprovacaoAdm

            m.Save(Left(user, 50))
        Next
    End Sub

    ''' <summary>
    ''' Only ClassificacaoFinal is copied back; the other discipline fields keep their stored
    ''' values.
    ''' </summary>
    Public Sub GuardaDisciplinas(lDisciplinasParaGuardar As List(Of DTOHabilitacaoDisciplina),   user As String)

        For Each dis In lDisciplinasParaGuardar
            Dim hrd As New HabilitacoesRecorrenteDisciplina(dis.PK_HabilitacoesREcorrenteDisciplina)
            hrd.ClassificacaoFinal = dis.ClassificacaoFinal
            hrd.Save(Left(user, 50))
        Next

    End Sub

    ''' <summary>
    ''' Copies the editable header fields of the habilitation, while the course, the student and the
    ''' course name keep their stored values. DataConclusao in the DTO is written to the Data
    ''' column.
    ''' </summary>
    Public Sub GuardaHabilitacao(hab As DTOHabilitacaoDoAluno, user As String)

        Dim hh As New HabilitacoesRecorrente(hab.PK_HabilitacoesRecorrente)
        hh.MediaCurso = hab.MediaCurso
        hh.MediaAcessoES = hab.MediaAcessoES
        hh.TermoLivro = hab.TermoLivro
        hh.TermoFolha = hab.TermoFolha
        hh.AnoLectivoConclusao = hab.AnoLectivoConclusao
        hh.DataCartaCurso = hab.DataCartaCurso
        hh.Data = hab.DataConclusao
        hh.Save(Left(user, 50))

    End Sub

    ''' <summary>
    ''' Logs the removed discipline keys as CSV together with the habilitation key of the first
    ''' entry, then deletes each discipline row and its module rows. First throws on an empty list,
    ''' so nothing is deleted in that case, and only the first entry's habilitation key reaches the
    ''' log.
    ''' </summary>
    Public Sub RemoveDisciplinaHabilitacao(rDisciplina As List(Of DTOHabilitacaoDisciplina),   user As String)
        Dim log As New Log
        log.Assuntos = "Disciplina Hab. Apagada"
        log.Descricao = "Disciplinas apagadas: " & rDisciplina.Select(Function(x) x.FK_Disciplina).ToCsv & ", IDHab:" & rDisciplina.First.FK_HabilitacoesRecorrente
        log.Data = Now()
        log.Save(Left(user, 50))

        For Each dis In rDisciplina
            HabilitacoesRecorrenteDisciplina.Delete(dis.PK_HabilitacoesREcorrenteDisciplina)
            HabilitacoesRecorrenteDisciplinasModulo.Delete(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, dis.PK_HabilitacoesREcorrenteDisciplina)
        Next
    End Sub

    ''' <summary>
    ''' Proposes, without saving, the course matrix disciplines that the given habilitation lacks,
    ''' each with the modules it would get on creation. Every key is 0, grades are 0.0, flags are
    ''' False, and the date is the same fixed one used in AdicionaDisciplinasDeOutroCurso.
    ''' GuardaEDevolveDisciplinasAdicionadas accepts such DTOs and writes the keys it obtains back
    ''' into them.
    ''' </summary>
    Public Function DaDisciplinasDoCursoForaHab(hab As DTOHabilitacaoDoAluno) As List(Of DTOHabilitacaoDisciplina)


        Dim matrizes As MatrizCurricularCollection = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, hab.FK_Curso).Load()
        Dim lModulos As List(Of ModuloCurricular) = New ModuloCurricularCollection().Load().GetList()

        Dim lDisciplinas As List(Of Disciplina)

        Dim lisDisciplinas As IEnumerable(Of Integer) = matrizes.Distinct(MatrizCurricular.Columns.Fk_Disciplina)
        lDisciplinas = DB.Select().From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(lisDisciplinas).ExecuteAsCollection(Of DisciplinaCollection).GetList()

        Dim lReturn As New List(Of DTOHabilitacaoDisciplina)

        For Each m As MatrizCurricular In matrizes

            Dim d As DTOHabilitacaoDisciplina = hab.ListaDisciplinasHabilitacao.Find(Function(x) x.Fk_Disciplina = m.Fk_Disciplina And x.FK_GrupoOpcaoDisciplinar = m.Fk_GrupoOpcaoDisciplinar)
            ' A matrix row already present in the habilitation, matched on discipline and option
            ' group, is skipped; the same discipline in another group is still proposed.
            If Not d Is Nothing Then Continue For

            ' Unlike the creation methods, distributions are counted with one query for each
            ' missing matrix row.
            Dim distribsDaDis As DistribuicaoCurricularCollection = New DistribuicaoCurricularCollection().Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular, m.Pk_MatrizCurricular).Load
            Dim numDist As Integer = distribsDaDis.Count

            Dim lModDTOS As New List(Of DTOHabilitacaoDisciplinaModulo)
            ' A count outside 1 to 3 leaves lModDTOS empty, but the discipline is still proposed.
            Select Case numDist
                Case 1
                    ''ANUAL
                    ''POR ENQUANTO SÃO TRES MODULOS
                    For Each b In lModulos.FindAll(Function(x) x.Numero = 1 Or x.Numero = 2 Or x.Numero = 3)

                        lModDTOS.Add(New DTOHabilitacaoDisciplinaModulo(0, 0, b.Pk_ModuloCurricular, 0.0, New Date(1900, 1, 1), False, False, b.Designacao, b.Codigo, 0, False))

                    Next

                Case 2
                    ''SEMESTRAL
                    ''POR ENQUANTO SÃO TRES MODULOS
                    For Each b In lModulos.FindAll(Function(x) x.Numero = 1 Or x.Numero = 2 Or x.Numero = 3 Or x.Numero = 4 Or x.Numero = 5 Or x.Numero = 6)
                        lModDTOS.Add(New DTOHabilitacaoDisciplinaModulo(0, 0, b.Pk_ModuloCurricular, 0.0, New Date(1900, 1, 1), False, False, b.Designacao, b.Codigo, 0, False))

                    Next


                ' With three distributions this proposes Numero 1 to 9, as in the creation
                ' methods.
                Case 3
                    ''TRIMESTRAL
                    ''POR ENQUANTO SÃO TRES MODULOS
                    For Each b In lModulos.FindAll(Function(x) x.Numero = 1 Or x.Numero = 2 Or x.Numero = 3 Or x.Numero = 4 Or x.Numero = 5 Or x.Numero = 6 Or x.Numero = 7 Or x.Numero = 8 Or x.Numero = 9)
                        lModDTOS.Add(New DTOHabilitacaoDisciplinaModulo(0, 0, b.Pk_ModuloCurricular, 0.0, New Date(1900, 1, 1), False, False, b.Designacao, b.Codigo, 0, False))

                    Next

            End Select


            ' As in the creation methods, this throws when the matrix discipline has no Disciplina
            ' row.
            Dim disci As Disciplina = lDisciplinas.Find(Function(x) x.Pk_Disciplina = m.Fk_Disciplina)

            ' The order comes straight from the matrix row, since every proposed discipline has
            ' one.
            lReturn.Add(New DTOHabilitacaoDisciplina(0, 0, m.Fk_Disciplina, m.Fk_GrupoOpcaoDisciplinar, disci.NomeExtenso, 0.0, lModDTOS, m.Fk_ComponenteFormacao, m.Ordem))

        Next

        Return lReturn


    End Function

    ''' <summary>
    ''' Saves the given discipline DTOs and their modules under the habilitation, writes the
    ''' resulting keys back into the same DTO objects, and returns the list it received. Each row is
    ''' opened through the key its DTO carries and then saved.
    ''' </summary>
    Public Function GuardaEDevolveDisciplinasAdicionadas(hab As DTOHabilitacaoDoAluno, lista As List(Of DTOHabilitacaoDisciplina),  user As String) As List(Of DTOHabilitacaoDisciplina)

        ' The distinct discipline keys of the DTOs, taken by the name Fk_Disciplina, feed one
        ' query that fetches the discipline names.
        Dim lDis = lista.Distinct("Fk_Disciplina")

        Dim disciplinas As List(Of Disciplina) = DB.Select.From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(lDis).ExecuteAsCollection(Of DisciplinaCollection).GetList

        For Each dis In lista

            Dim d As Disciplina = disciplinas.Find(Function(x) x.Pk_Disciplina = dis.FK_Disciplina)

            Dim hrd As New HabilitacoesRecorrenteDisciplina(dis.PK_HabilitacoesREcorrenteDisciplina)
            hrd.ClassificacaoFinal = dis.ClassificacaoFinal
            hrd.Fk_Disciplina = dis.FK_Disciplina
            ' d is Nothing, and this line throws, when a DTO's discipline key has no Disciplina
            ' row.
            hrd.NomeDisciplina = d.NomeExtenso
            hrd.Fk_GrupoOpcaoDisciplina = dis.FK_GrupoOpcaoDisciplinar
            hrd.Fk_HabilitacoesRecorrente = hab.PK_HabilitacoesRecorrente
            hrd.Fk_Componente = dis.FK_Componente
            hrd.Save(Left(user, 50))

            ' Copying the saved keys back lets the caller hold the stored keys without reloading.
            dis.PK_HabilitacoesREcorrenteDisciplina = hrd.Pk_HabilitacoesRecorrenteDisciplinas
            dis.FK_HabilitacoesRecorrente = hab.PK_HabilitacoesRecorrente

            ' Only the parent key and Fk_Modulo are written for modules; grades and flags in the
            ' module DTOs are not saved here.
            For Each [mod] In dis.ListaModulos
                Dim h As New HabilitacoesRecorrenteDisciplinasModulo([mod].PK_HabilitacaoDisciplinaModulo)
                h.Fk_HabilitacoesRecorrenteDisciplinas = hrd.Pk_HabilitacoesRecorrenteDisciplinas
                h.Fk_Modulo = [mod].FK_Modulo
                h.Save(Left(user, 50))

                [mod].PK_HabilitacaoDisciplinaModulo = h.Pk_HabilitacoesRecorrenteDisciplinasModulos
                [mod].FK_HabilitacoesDisciplinas = hrd.Pk_HabilitacoesRecorrenteDisciplinas
            Next
        Next


        Return lista

    End Function

    ''' <summary>
    ''' Loads one habilitation by key, using the same bulk queries and in-memory joins as
    ''' DaListaHabilitacoesDoAluno without its loop over habilitations.
    ''' </summary>
    Public Function DaHabilitacaoDoAluno(idHabil As Integer) As DTOHabilitacaoDoAluno

        Dim hRec As New HabilitacoesRecorrente(idHabil)

        Dim lHD As List(Of HabilitacoesRecorrenteDisciplina)
        Dim lHDM As List(Of HabilitacoesRecorrenteDisciplinasModulo)

        ' The course matrix is loaded only to look up each discipline's order.
        Dim lMC As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, hRec.Fk_Curso).Load().GetList()

        lHD = DB.Select.From(HabilitacoesRecorrenteDisciplina.Schema).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).IsEqualTo(hRec.Pk_HabilitacoesRecorrente).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection).GetList
        Dim lHab As IEnumerable(Of Integer) = lHD.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)
        lHDM = DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(lHab).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList
        Dim lM As List(Of ModuloCurricular) = New ModuloCurricularCollection().Load().GetList()

        Dim lDisciplinas As List(Of HabilitacoesRecorrenteDisciplina) = lHD.FindAll(Function(x) x.Fk_HabilitacoesRecorrente = hRec.Pk_HabilitacoesRecorrente)
        Dim lDDTO As List(Of DTOHabilitacaoDisciplina) = New List(Of DTOHabilitacaoDisciplina)

        For Each disciplina As HabilitacoesRecorrenteDisciplina In lDisciplinas

            Dim idDis As Integer = disciplina.Pk_HabilitacoesRecorrenteDisciplinas
            Dim lDM As List(Of HabilitacoesRecorrenteDisciplinasModulo) = lHDM.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = idDis)
            Dim lModulosDTO As New List(Of DTOHabilitacaoDisciplinaModulo)
            For Each modulo As HabilitacoesRecorrenteDisciplinasModulo In lDM

                Dim idModulo As Integer = modulo.Fk_Modulo
                ' Modules whose ModuloCurricular row is missing are left out of the result,
                ' as in DaListaHabilitacoesDoAluno.
                Dim mCurr As ModuloCurricular = lM.Find(Function(x) x.Pk_ModuloCurricular = idModulo)
                If mCurr Is Nothing Then Continue For
                lModulosDTO.Add(New DTOHabilitacaoDisciplinaModulo(modulo.Pk_HabilitacoesRecorrenteDisciplinasModulos, modulo.Fk_HabilitacoesRecorrenteDisciplinas, idModulo, modulo.Nota, modulo.DataNota, modulo.ProvaRecuperacao, modulo.NotaEquivalencia, mCurr.Designacao, mCurr.Codigo, modulo.Fk_Situacao, modulo.AprovacaoAdministrativa))

            Next

            Dim idDisc As Integer = disciplina.Fk_Disciplina
            Dim idGrupoDisciplina As Integer = disciplina.Fk_GrupoOpcaoDisciplina
            Dim mc As MatrizCurricular = lMC.Find(Function(x) x.Fk_Disciplina = idDisc And x.Fk_GrupoOpcaoDisciplinar = idGrupoDisciplina)
            ' Here a discipline without a matrix row gets order 0, while
            ' DaListaHabilitacoesDoAluno gives it 1000.
            Dim ordemNaDisciplina As Integer = 0
            If Not mc Is Nothing Then ordemNaDisciplina = mc.Ordem
            lDDTO.Add(New DTOHabilitacaoDisciplina(disciplina.Pk_HabilitacoesRecorrenteDisciplinas, disciplina.Fk_HabilitacoesRecorrente, disciplina.Fk_Disciplina, disciplina.Fk_GrupoOpcaoDisciplina, disciplina.NomeDisciplina, disciplina.ClassificacaoFinal, lModulosDTO, disciplina.Fk_Componente, ordemNaDisciplina))

        Next


        Return (New DTOHabilitacaoDoAluno(hRec.Pk_HabilitacoesRecorrente, hRec.Fk_Curso, hRec.Fk_Aluno, hRec.MediaCurso, hRec.DataCartaCurso, hRec.MediaAcessoES, hRec.TermoLivro, hRec.TermoFolha, hRec.AnoLectivoConclusao, hRec.NomeCurso, lDDTO, hRec.Data))

    End Function

    ''' <summary>
    ''' Detaches a module instead of deleting it. The parent key is negated, so a parent key of 42
    ''' becomes -42, the row no longer matches parent 42, and its grades stay stored. Calling this
    ''' twice on the same module flips the key back. A log entry records the module key and the
    ''' caller's IP.
    ''' </summary>
    Public Sub ApagaModulo(idModulo As Integer, utilizador As String, ip As String)

        Dim [mod] As New HabilitacoesRecorrenteDisciplinasModulo(idModulo)

        [mod].Fk_HabilitacoesRecorrenteDisciplinas = [mod].Fk_HabilitacoesRecorrenteDisciplinas * -1
        [mod].Save()

        Dim l As New Log
        l.Assuntos = "Modulo Apagado"
        l.Descricao = "ID Apagado: " & [mod].Pk_HabilitacoesRecorrenteDisciplinasModulos & ", IP: " & ip
        ' Here the user name is stored and passed without the 50-character cut used elsewhere.
        l.CreatedBy = utilizador
        l.Save(utilizador)

    End Sub

    Public Function VerificaEquivalenciasDoProgramaDeAlunos(idAluno As Integer) As Object

        Return Nothing

    End Function


    ''' <summary>
    ''' Adds to an existing habilitation the requested disciplines taken from another course's
    ''' matrix, saves the discipline and module rows at once, and returns DTOs for them. An entry is
    ''' skipped silently if that course has no matrix row for the same discipline and option group,
    ''' or if the matrix row has no distributions.
    ''' </summary>
    Public Function AdicionaDisciplinasDeOutroCurso(idHabilitacao As Integer, idCurso As Integer, lDisciplinas As List(Of DTODisciplinasMatriculaNew)) As List(Of DTOHabilitacaoDisciplina)

        Dim toReturn As New List(Of DTOHabilitacaoDisciplina)

        Dim matrizes As List(Of MatrizCurricular) = New MatrizCurricularCollection().Where(MatrizCurricular.Columns.Fk_Curso, idCurso).Load.GetList()


        Dim hab As New Habilitacao(idHabilitacao)

        For Each dis In lDisciplinas
            ' Local copy of the loop variable, which the Find lambda reads.
            Dim disMat = dis
            Dim m As MatrizCurricular = matrizes.Find(Function(x) x.Fk_Disciplina = disMat.PK_Disciplina And x.Fk_GrupoOpcaoDisciplinar = disMat.FK_GrupoOpcaoDisciplinar)
            If m Is Nothing Then Continue For
            Dim distribuicoes As List(Of DistribuicaoCurricular) = New DistribuicaoCurricularCollection().Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular, m.Pk_MatrizCurricular).Load.GetList
            If distribuicoes.Count = 0 Then Continue For

            Dim disciplina As New InovarRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplina
            disciplina.Fk_Componente = m.Fk_ComponenteFormacao
            disciplina.Fk_Disciplina = disMat.PK_Disciplina
            disciplina.Fk_GrupoOpcaoDisciplina = disMat.FK_GrupoOpcaoDisciplinar
            disciplina.Fk_HabilitacoesRecorrente = idHabilitacao

            Dim disc As New Disciplina(disMat.PK_Disciplina)
            disciplina.NomeDisciplina = disc.NomeExtenso
            ' Saved before the modules so its generated key can become their parent key.
            disciplina.Save()

            Dim lModulos As New List(Of DTOHabilitacaoDisciplinaModulo)

            ' The module count is three per distribution, with no upper limit: 2 distributions
            ' give i = 1 to 6, and 4 give 1 to 12. The counter itself is stored as Fk_Modulo and
            ' used for the DTO's code and its name Módulo i, instead of being looked up in
            ' ModuloCurricular as in the other methods.
            For i As Integer = 1 To distribuicoes.Count * 3

                Dim hmod As New HabilitacoesRecorrenteDisciplinasModulo
                hmod.Fk_HabilitacoesRecorrenteDisciplinas = disciplina.Pk_HabilitacoesRecorrenteDisciplinas
                hmod.Fk_Modulo = i
                hmod.Save()

                lModulos.Add(New DTOHabilitacaoDisciplinaModulo(hmod.Pk_HabilitacoesRecorrenteDisciplinasModulos, disciplina.Pk_HabilitacoesRecorrenteDisciplinas, i, 0.0, New Date(1900, 1, 1), False, False, "Módulo " & i, i.ToString, 0, False))

            Next


            ' The returned DTO carries grade 0.0 and takes its order and component from the matrix
            ' row.
            toReturn.Add(New DTOHabilitacaoDisciplina(disciplina.Pk_HabilitacoesRecorrenteDisciplinas, idHabilitacao, disMat.PK_Disciplina, disMat.FK_GrupoOpcaoDisciplinar, disciplina.NomeDisciplina, 0.0, lModulos, m.Fk_ComponenteFormacao, m.Ordem))

        Next

        Return toReturn

    End Function

End Class
End Namespace
