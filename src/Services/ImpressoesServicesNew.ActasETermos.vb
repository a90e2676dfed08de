' Builds the data tables behind printed meeting minutes (actas) and student term sheets (termos),
' and lists disciplines taught in non-official courses. The tables are assembled through SubSonic
' queries and generated DAL collections. Rows are then reshaped in memory into DataTables or DTOs
' whose column names the report layer reads. ImprimirActas picks one of two families of minute
' tables from a single flag, and the same flag drives every lookup it makes. GeraTermosAluno loads
' all its module rows in one query and then filters them per discipline in memory. No state is
' shared between the three methods.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data.OleDb
Imports System.Web

Imports System.Collections.Generic
Imports System.Linq

Imports System.Web.ApplicationServices

Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.DALIDENT
Imports SubSonic

Imports ServiceStack.Text

Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core

Imports RecorrenteService.DALDTOs

Namespace Services
    Partial Public Class ImpressoesServicesNew

        ''' <summary>
        ''' With SubReport set, returns only the agenda items of the minute IDActa. Otherwise
        ''' returns the attendance list: deduplicated active teachers, then the minute's extra
        ''' members, with the minute text on every row. ActaDireccaoTurma selects the
        ''' EquipaPedagogicaActas tables and, when false, the ActasDireccaoCurso tables.
        ''' ProfessoresDaTurma only matters when SubReport is false.
        ''' </summary>
        Public Function ImprimirActas(ByVal IDActa As Integer, ByVal IDTurma As Integer, ByVal SubReport As Boolean, ByVal ActaDireccaoTurma As Boolean, ByVal ProfessoresDaTurma As Boolean) As DataTable

            'BUSCAR PROFESSORES DA TURMA 
            Dim ds As DataSet

            ' Column names and order are what the report binds to, and Rows.Add below passes
            ' values positionally, so changing them means changing every Add call.
            Dim dt As New DataTable
            dt.Columns.Add("Disciplina", GetType(String))
            dt.Columns.Add("Docente", GetType(String))
            dt.Columns.Add("AssuntosDeliberacoes", GetType(String))
            dt.AcceptChanges()

            ' NumeroPonto is always filled with an empty string here, so only DescricaoPonto
            ' carries data.
            Dim dtOTs As New DataTable
            dtOTs.Columns.Add("NumeroPonto", GetType(String))
            dtOTs.Columns.Add("DescricaoPonto", GetType(String))
            dtOTs.AcceptChanges()

            'vai buscar professores da turma 

            ds = New DataSet

            If SubReport Then
                If ActaDireccaoTurma Then

                    ' Agenda rows come back in primary key order, which is the order they are
                    ' listed in the sub-report.
                    ds = DB.Select().From(EquipaPedagogicaActasOrdemTrabalho.Schema).Where(EquipaPedagogicaActasOrdemTrabalho.Columns.Fk_EquipaPedagogicaActas).IsEqualTo(IDActa) _
                        .OrderAsc(EquipaPedagogicaActasOrdemTrabalho.Columns.Pk_EquipaPedagogicaActasOrdemTrabalhos).ExecuteDataSet

                Else

                    ds = DB.Select().From(ActasDireccaoCursoOrdemTrabalho.Schema).Where(ActasDireccaoCursoOrdemTrabalho.Columns.Fk_ActaDireccaoCurso).IsEqualTo(IDActa) _
                        .OrderAsc(ActasDireccaoCursoOrdemTrabalho.Columns.Pk_ActaDireccaoCursoOrdemTrabalhos).ExecuteDataSet

                End If

                ' Each agenda row becomes one dtOTs row, taking only its OrdemTrabalhos text.
                For Each dataRowP As DataRow In ds.Tables(0).Rows
                    dtOTs.Rows.Add("", dataRowP("OrdemTrabalhos"))
                    dtOTs.AcceptChanges()
                Next

            Else

                'COM PROF 

                If ProfessoresDaTurma Then

                    ' Every column except Numero is grouped. The result therefore has one row per
                    ' offer and teacher assignment, with the highest shift number, and offers with
                    ' zero CargaHoraria are excluded.
                    ds = DB.Select(New SubSonic.Aggregate(Disciplina.Pk_DisciplinaColumn, "IDDisciplina", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(Disciplina.NomeExtensoColumn, "Nome", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaCurricular.OrdemColumn, "Ordem", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaCurricular.Pk_OfertaCurricularColumn, "IDOfertaCurricular", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaCurricular.CargaHorariaColumn, "CargaHoraria", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaTurno.NumeroColumn, "Numero", SubSonic.AggregateFunction.Max),
                                   New SubSonic.Aggregate(Disciplina.SiglaColumn, "NomeAbreviado", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(ProfessorTurno.Fk_ProfessorColumn, "IDProf", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(ProfessorTurno.ActivoColumn, "ProfessorActivo", SubSonic.AggregateFunction.GroupBy)).From(OfertaCurricular.Schema) _
                                 .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                 .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                                 .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                 .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                 .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
                                 .And(OfertaCurricular.Columns.CargaHoraria).IsGreaterThan(0) _
                                 .OrderAsc(OfertaCurricular.Columns.Ordem) _
                                 .ExecuteDataSet()

                Else
                    ' Without ProfessoresDaTurma the list widens to every class in the same
                    ' AnoLectivo whose curricular matrix belongs to this class's course. The class
                    ' is loaded only to read its AnoLectivo.
                    Dim oTurma As New Turma(IDTurma)
                    Dim idCurso As Integer
                    idCurso = New CursoServiceNew().DaCursoDaTurma(IDTurma).Pk_Curso

                    ds = DB.Select(New SubSonic.Aggregate(Disciplina.Pk_DisciplinaColumn, "IDDisciplina", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(Disciplina.NomeExtensoColumn, "Nome", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaCurricular.OrdemColumn, "Ordem", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaCurricular.Pk_OfertaCurricularColumn, "IDOfertaCurricular", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaCurricular.CargaHorariaColumn, "CargaHoraria", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(OfertaTurno.NumeroColumn, "Numero", SubSonic.AggregateFunction.Max),
                                   New SubSonic.Aggregate(Disciplina.SiglaColumn, "NomeAbreviado", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(ProfessorTurno.Fk_ProfessorColumn, "IDProf", SubSonic.AggregateFunction.GroupBy),
                                   New SubSonic.Aggregate(ProfessorTurno.ActivoColumn, "ProfessorActivo", SubSonic.AggregateFunction.GroupBy)).From(OfertaCurricular.Schema) _
                                .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                                .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                .Where(Turma.Columns.AnoLectivo).IsEqualTo(oTurma.AnoLectivo) _
                                .And(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(idCurso) _
                                .And(OfertaCurricular.Columns.CargaHoraria).IsGreaterThan(0) _
                                .OrderAsc(OfertaCurricular.Columns.Ordem) _
                                .ExecuteDataSet()
                End If

                ' Collecting the distinct teacher ids lets all Professor records load in one IN
                ' query instead of one lookup per row.
                Dim idsProfessores As List(Of Integer) = ds.Tables(0).Distinct("IDProf")

                Dim professores = (New InovarRecorrenteDAL.DALIDENT.ProfessorCollection).Where(InovarRecorrenteDAL.DALIDENT.Professor.Columns.Pk_Professor, Comparison.In, idsProfessores).Load.GetList

                Dim ProfJaInseridos As New List(Of String)

                For Each dataRowP As DataRow In ds.Tables(0).Rows
                    ' A row whose IDProf has no loaded Professor is skipped entirely and adds
                    ' nothing to the list.
                    Dim idProf As Integer = dataRowP.Try("IDProf", 0)
                    Dim prof = professores.Find(Function(p) p.Pk_Professor = idProf)

                    If prof Is Nothing Then Continue For

                    Dim ProfKey As String = ""

                    ' With ActaDireccaoTurma the key pairs discipline and teacher name, so a
                    ' teacher is listed once per discipline. Otherwise the key is the name alone,
                    ' and a teacher is listed once, under the discipline of their first active row in
                    ' Ordem order.
                    If ActaDireccaoTurma Then
                        ProfKey = CStr(dataRowP("IDDisciplina")) & "#" & prof.Nome
                    Else
                        ProfKey = prof.Nome
                    End If

                    If Not ProfJaInseridos.Contains(ProfKey) Then
                        ' An inactive row neither adds a line nor records the key, so a later
                        ' active row with the same key can still be listed.
                        If CBool(dataRowP("ProfessorActivo")) Then
                            dt.Rows.Add(dataRowP("Nome"), prof.Nome, "")
                            dt.AcceptChanges()
                            ProfJaInseridos.Add(ProfKey)
                        End If
                    End If
                Next

                If ActaDireccaoTurma Then

                    ' Extra members are appended after the teachers, sorted by their Disciplina
                    ' text, and are not checked against ProfJaInseridos.
                    ds = DB.Select().From(EquipaPedagogicaActasOutrosElemento.Schema).Where(EquipaPedagogicaActasOutrosElemento.Columns.Fk_EquipaPedagogicaActas).IsEqualTo(IDActa) _
                        .OrderAsc(EquipaPedagogicaActasOutrosElemento.Columns.Disciplina).ExecuteDataSet

                Else

                    ds = DB.Select().From(ActasDireccaoCursoOutrosElemento.Schema).Where(ActasDireccaoCursoOutrosElemento.Columns.Fk_ActaDireccaoCurso).IsEqualTo(IDActa) _
                        .OrderAsc(ActasDireccaoCursoOutrosElemento.Columns.Disciplina).ExecuteDataSet

                End If

                For Each dataRowDIR As DataRow In ds.Tables(0).Rows
                    ' These rows take their discipline and name straight from the stored columns
                    ' rather than from Professor records.
                    dt.Rows.Add(dataRowDIR.Try("Disciplina"), dataRowDIR.Try("Professor"), "")
                    dt.AcceptChanges()
                Next

                If ActaDireccaoTurma Then

                    ' Only the Acta text column of the single minute is read. It becomes the
                    ' AssuntosDeliberacoes value below.
                    ds = DB.Select(EquipaPedagogicaActa.Columns.Acta).From(EquipaPedagogicaActa.Schema).Where(EquipaPedagogicaActa.Columns.Pk_EquipaPedagogicaActas).IsEqualTo(IDActa) _
                           .ExecuteDataSet

                Else

                    ds = DB.Select(ActasDireccaoCurso.Columns.Acta).From(ActasDireccaoCurso.Schema).Where(ActasDireccaoCurso.Columns.Pk_ActaDireccaoCurso).IsEqualTo(IDActa) _
                           .ExecuteDataSet

                End If

                ' The row count converts to Boolean, so any nonzero count is True. With no
                ' matching minute every AssuntosDeliberacoes stays "".
                If ds.Tables(0).Rows.Count Then
                    For Each linhaDt As DataRow In dt.Rows
                        ' The whole minute text is copied onto every row, including the extra
                        ' members' rows added above.
                        linhaDt.Item("AssuntosDeliberacoes") = CStr(ds.Tables(0).Rows(0).Item(0))
                        linhaDt.AcceptChanges()
                    Next
                End If

            End If

            ' In SubReport mode dt is never filled and only the agenda table leaves the method.
            If SubReport Then
                Return dtOTs
            End If

            Return dt

        End Function

        ''' <summary>
        ''' Builds one row per module of each discipline in the qualification idHab for student
        ''' idAluno. Disciplines follow curricular matrix order and are numbered in sequence. With
        ''' comEq set, " (Equi.)" is appended to every module grade.
        ''' </summary>
        Public Function GeraTermosAluno(ByVal idHab As Integer, ByVal idAluno As Integer, comEq As Boolean) As DataTable
            Dim dtTermos As New DataTable
            dtTermos.Columns.Add("NomeAluno", GetType(String))
            dtTermos.Columns.Add("NumProcesso", GetType(String))
            dtTermos.Columns.Add("Disciplina", GetType(String))
            dtTermos.Columns.Add("DesignacaoModulo", GetType(String))
            dtTermos.Columns.Add("Classificacao", GetType(String))
            dtTermos.Columns.Add("ClassificacaoFinal", GetType(String))
            dtTermos.Columns.Add("Data", GetType(String))
            dtTermos.Columns.Add("NumTermo", GetType(String))
            dtTermos.Columns.Add("NumModulos", GetType(String))
            dtTermos.AcceptChanges()

            Dim us As New UtilService
            Dim aluno As New IdentAluno(idAluno)
            Dim hab = New HabilitacoesRecorrente(idHab)
            If hab Is Nothing Then Return dtTermos
            ' These link rows tie the qualification to its disciplines. Their ids drive both the
            ' discipline query and the module query below.
            Dim disciplinaLista = (From hd As HabilitacoesRecorrenteDisciplina In _
                (New HabilitacoesRecorrenteDisciplinaCollection).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente,
                    idHab).Load.GetList).ToList
            Dim disciplinasId = (From d In disciplinaLista
                              Select d.Fk_Disciplina).Distinct()
            Dim hrdIds = (From d In disciplinaLista
                        Select d.Pk_HabilitacoesRecorrenteDisciplinas).Distinct()
            ' The join restricts matrix rows to the qualification's course and supplies the Ordem
            ' used for sorting and the option group used for the name suffix.
            Dim disciplinasDados = (DB.Select(Disciplina.Columns.Pk_Disciplina,
                    Disciplina.Columns.NomeExtenso,
                    MatrizCurricular.Columns.Ordem,
                    MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar,
                    MatrizCurricular.Columns.Fk_ComponenteFormacao).From(Disciplina.Schema).InnerJoin(MatrizCurricular.Fk_DisciplinaColumn, Disciplina.Pk_DisciplinaColumn) _
                .Where(Disciplina.Columns.Pk_Disciplina).In(disciplinasId).And(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(hab.Fk_Curso) _
                .OrderAsc(MatrizCurricular.OrdemColumn.QualifiedName) _
                .ExecuteDataSet().Tables(0))
            ' All module rows for every linked discipline come back in one query and are split per
            ' discipline inside the loop.
            Dim modulosDisciplinas = (DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(hrdIds).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection)()).GetList
            Dim termCount = 1
            For Each linhaDisciplina As DataRow In disciplinasDados.Rows
                Dim idDisciplina = linhaDisciplina.Try(Disciplina.Columns.Pk_Disciplina, 0), idGrupoOpcao = linhaDisciplina.Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0), nomeDisciplina = linhaDisciplina.Try(Of String)(Disciplina.Columns.NomeExtenso, "")
                ' Only the first link row for a discipline is used. Disciplines with no link row
                ' are skipped and do not consume a term number.
                Dim hrd = (From x In disciplinaLista Where x.Fk_Disciplina = idDisciplina).FirstOrDefault
                If hrd Is Nothing Then Continue For
                ' The option groups 21, 24 and 43 each append their own suffix to the printed
                ' discipline name. Any other group leaves the name unchanged.
                Select Case idGrupoOpcao
                    Case 21
                        'geral 10/11
                        nomeDisciplina += " (Geral 10/11)"
                    Case 24
                        'espec 10/11
                        nomeDisciplina += " (Esp. 10/11)"
                    Case 43
                        nomeDisciplina += " (Esp. 12)"
                End Select
                Dim hrdId = hrd.Pk_HabilitacoesRecorrenteDisciplinas
                ' The module rows of this discipline also give NumModulos, the same count written
                ' on each of its rows.
                Dim hrdms = (From hrdm As HabilitacoesRecorrenteDisciplinasModulo In modulosDisciplinas Where hrdm.Fk_HabilitacoesRecorrenteDisciplinas = hrdId).ToList
                For Each hrdm As HabilitacoesRecorrenteDisciplinasModulo In hrdms
                    ' The module grade and the final classification pass "--" as the UtilService
                    ' fallback, and the grade date passes "". ClassificacaoFinal repeats on every
                    ' module row of the discipline.
                    dtTermos.Rows.Add(aluno.Nome, aluno.NumeroProcesso, nomeDisciplina, "Módulo " & hrdm.Fk_Modulo, us.IfZeroReturnVal(hrdm.Nota, "--") & If(comEq, " (Equi.)", ""), us.IfZeroReturnVal(hrd.ClassificacaoFinal, "--"), us.IfDefaultDataReturnVal(hrdm.DataNota, ""), termCount, hrdms.Count)
                Next
                ' The number advances once per kept discipline, even if it has no modules. For
                ' example, with A (3 modules), B (0) and C (2), A's rows get NumTermo 1, B leaves
                ' a gap at 2, and C's rows get 3.
                termCount += 1
            Next
            Return dtTermos
        End Function

        ''' <summary>
        ''' Returns one DTO per distinct discipline and option group among offers that have at least
        ''' one enrolment line, in courses whose CursoOficial is 0. usaNomeExterno switches the
        ''' printed label from the short name to the full name.
        ''' </summary>
        Public Function DaListaDisciplinasEmCursoNaoOficial(Optional ByVal usaNomeExterno As Boolean = False) As List(Of DTODisciplinaParaImpressao)
            ' Prefixing the first selected column with DISTINCT makes the SELECT itself distinct
            ' over all four columns. A discipline used in two option groups therefore yields two
            ' entries.
            Dim listDisciplinas = New List(Of DTODisciplinaParaImpressao)
            'Buscar disciplinas dos cursos que não tenham de figurar nos Documentos Oficiais
            Dim dtDiscplinas = DB.Select(String.Format("DISTINCT {0}", Disciplina.Columns.Pk_Disciplina), MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, Disciplina.Columns.Sigla, Disciplina.Columns.NomeExtenso).From(OfertaCurricular.Schema) _
                     .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                     .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                     .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                     .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                     .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                     .Where(Curso.Columns.CursoOficial).IsEqualTo(0).ExecuteDataSet.Tables(0)
            For Each dR As DataRow In dtDiscplinas.Rows
                ' The id and full name are converted directly, while the option group falls back
                ' to 0 and the short name to "".
                Dim idD As Integer = CInt(dR(Disciplina.Columns.Pk_Disciplina)), idGO As Integer = dR.Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0), dSigla As String = dR.Try(Of String)(Disciplina.Columns.Sigla, ""), dNome As String = CStr(dR(Disciplina.Columns.NomeExtenso))
                ' An empty short name falls back to the full name, and usaNomeExterno forces the
                ' full name in every case.
                If dSigla = "" Then dSigla = dNome
                If usaNomeExterno Then
                    dSigla = dNome
                End If
                ' The DTO key is the discipline id followed by the option group id as text. For
                ' example, discipline 12 in group 5 gives "125".
                listDisciplinas.Add(New DTODisciplinaParaImpressao(String.Format("{0}{1}", idD, idGO), idD, idGO, 0, 0, dSigla, 0))
            Next
            Return listDisciplinas
        End Function

    End Class
End Namespace
