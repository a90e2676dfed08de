' Builds the assessment list for one module of a class offer, and saves module grades before
' recomputing each discipline's final classification. DaRegistoParaAvaliacao reads enrolment lines
' through a left join, so lines without a module row still appear. Reading also has a side effect:
' it saves a new LinhaMatriculaModulo row for any line that lacks one. GuardaAvaliacoes
' batch-saves the module grades before querying them again, because the averages come from the
' stored rows and not from the incoming list.
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.DALIDENT
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports RecorrenteService.DALDTOs
Imports SubSonic
Imports System.Data.SqlClient
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports RecorrenteService.DALDTOs.ViewModels
Imports InovarRecorrenteDAL

Public Class GestorAvaliacoes

    ''' <summary>
    ''' Returns one record per enrolment line of the offer for module nModulo, in the order the
    ''' query returns the lines.
    ''' </summary>
    Function DaRegistoParaAvaliacao(ByVal idOfertaTurno As Integer, ByVal nModulo As Integer) As List(Of RegistoAvaliacaoModulo)

        Dim lista As New List(Of GestorAvaliacoes.RegistoAvaliacaoModulo)
        Dim MatriculasAtivas As List(Of LinhaMatricula)
        MatriculasAtivas = (New LinhaMatriculaCollection).Where(LinhaMatricula.Columns.Fk_OfertaTurno, idOfertaTurno).Load.GetList.FindAll(Function(x) {6, 7}.Contains(x.Fk_SituacaoMatricula))
        ' The left outer join gives one row for each existing module row of a line, or a single
        ' row with empty module columns when the line has none.
        Dim dt As DataTable = InovarRecorrenteDAL.DAL.DB.Select(Matricula.Columns.Fk_Aluno, LinhaMatricula.Columns.Pk_LinhaMatricula, LinhaMatriculaModulo.Columns.Pk_LinhaMatriculaModulo, LinhaMatriculaModulo.Columns.Fk_Modulo, LinhaMatriculaModulo.Columns.Nota, LinhaMatriculaModulo.Columns.Data) _
                               .From(Matricula.Schema) _
                               .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                               .LeftOuterJoin(LinhaMatriculaModulo.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
                               .Where(LinhaMatricula.Columns.Fk_OfertaTurno).IsEqualTo(idOfertaTurno) _
                               .ExecuteDataSet.Tables(0)
        Dim ListaAlunos = DataTables.Distinct(dt, Matricula.Columns.Fk_Aluno)

        Dim ListaEADAluno = InovarRecorrenteDAL.DALIDENT.DB.Select().From(IdentAluno.Schema).Where(IdentAluno.Columns.Pk_IdentAluno).In(ListaAlunos).ExecuteAsCollection(Of IdentAlunoCollection).GetList

        ' Lines that already hold a row for nModulo. Rows of other modules on these lines are
        ' skipped later so they don't add a blank duplicate.
        Dim ComModulo As New HashSet(Of Integer)
        For Each r As DataRow In dt.Rows
            If DataRows.Try(r, LinhaMatriculaModulo.Columns.Fk_Modulo, 0) = nModulo Then ComModulo.Add(DataRows.Try(r, LinhaMatricula.Columns.Pk_LinhaMatricula, 0))
        Next
        Dim Tratadas As New HashSet(Of Integer)

        For Each r As DataRow In dt.Rows
            Dim PkAluno As Integer = DataRows.Try(r, Matricula.Columns.Fk_Aluno, 0)
            Dim IDLM As Integer = DataRows.Try(r, LinhaMatricula.Columns.Pk_LinhaMatricula, 0)
            Dim IDLMM As Integer = DataRows.Try(r, LinhaMatriculaModulo.Columns.Pk_LinhaMatriculaModulo, 0)
            Dim IDMod As Integer = DataRows.Try(r, LinhaMatriculaModulo.Columns.Fk_Modulo, nModulo)
            Dim Nota As String = DataRows.Try(r, LinhaMatriculaModulo.Columns.Nota, "")
            Dim DataAval As Date = DataRows.Try(r, LinhaMatriculaModulo.Columns.Data, New Date(1900, 1, 1))

            If IDLM = 0 Then Continue For
            If IDMod <> nModulo Then
                If ComModulo.Contains(IDLM) Then Continue For
                IDLMM = 0 : IDMod = nModulo : Nota = "" : DataAval = New Date(1900, 1, 1)
            End If
            ' Stops a line with several non-matching rows from being listed more than once.
            If Not Tratadas.Add(IDLM) Then Continue For

            ' A zero key means no module row exists yet. One is saved and its generated key is
            ' used, so every returned record points at a stored row.
            If IDLMM = 0 Then
                Dim itm As New LinhaMatriculaModulo
                itm.Fk_Modulo = nModulo
                itm.Fk_LinhaMatricula = IDLM
                itm.Save()
                IDLMM = itm.Pk_LinhaMatriculaModulo
            End If

            lista.Add(New RegistoAvaliacaoModulo(IDLMM, IDLM, IDMod, Nota, DataAval))
        Next

        Return lista
    End Function

    ''' <summary>
    ''' Holds one line's assessment for the caller. An empty Nota with Data 1900-01-01 marks a
    ''' missing grade.
    ''' </summary>
    Class RegistoAvaliacaoModulo
        Property IDLinhaMatriculaModulo As Integer
        Property IDLinhaMatricula As Integer
        Property IDModulo As Integer
        Property Nota As String
        Property Data As Date
        Sub New(ByVal IDLinhaMatriculaModulo As Integer, IDLinhaMatricula As Integer, IDModulo As Integer, Nota As String, Data As Date)
            Me.IDLinhaMatriculaModulo = IDLinhaMatriculaModulo
            Me.IDLinhaMatricula = IDLinhaMatricula
            Me.IDModulo = IDModulo
            Me.Nota = Nota
            Me.Data = Data
        End Sub
    End Class

    Sub GuardaAvaliacoes(ByVal lista As List(Of DTOAvaliacaoNew))

        ' Disciplines touched by this batch; their final classification is recomputed below.
        Dim ListaIDS = lista.Distinct("Fk_HabDisciplina")

        Dim coll As New InovarRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinasModuloCollection
        For Each rg In lista
            Dim car As New InovarRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinasModulo(rg.Pk_HabilitacaoModulo)
            car.Nota = rg.Nota
            car.DataNota = rg.DataNota
            car.Fk_Alinea = rg.Fk_Alinea
            coll.Add(car)
        Next

        ' Saved before the reload below so the averages include the new grades.
        coll.BatchSave()

        Dim RegistoAllModulos = InovarRecorrenteDAL.DAL.DB.Select().From(InovarRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(InovarRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(ListaIDS).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList

        Dim coll2 As New InovarRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinaCollection
        For Each idx In ListaIDS
            Dim Registos = RegistoAllModulos.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = idx)
            ' A zero Nota counts as ungraded. The final mark is set only when every module row of
            ' the discipline has a grade.
            Dim RegistosComAval = Registos.FindAll(Function(x) x.Nota <> 0).Count
            If Registos.Count = RegistosComAval Then
                Dim soma = Registos.Sum(Function(x) x.Nota)
                ' Mean rounded half away from zero; for example, grades 12 and 13 give 12.5, which
                ' becomes 13.
                Dim Media = System.Math.Round((soma / Registos.Count), 0, MidpointRounding.AwayFromZero)
                Dim car As New InovarRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplina(idx)
                car.ClassificacaoFinal = Media
                coll2.Add(car)
            End If
        Next
        ' Disciplines with any ungraded module are not added, so their stored classification stays
        ' as it was.
        coll2.BatchSave()

    End Sub

End Class
