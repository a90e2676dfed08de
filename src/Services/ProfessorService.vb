' Stores and checks teacher agenda entries for a class, answers status questions about a student's
' enrollment line, and maintains teacher records and the login account linked to each new teacher.
' Most queries use SubSonic builders or active-record objects. The month-day list and the
' per-class teacher list run hand-built SQL on the Recorrente connection; the latter joins the
' Professor table from the Ident database by its qualified name. The clash check for agenda
' entries is a separate call: the save method does not invoke it.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports System.Web.Security
Imports RecorrenteService.DALDTOs
Imports SubSonic
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections

Namespace Services
Partial Public Class ProfessorService


    ''' <summary>
    ''' Copies every DTO field onto the row loaded by Pk_ProfessorAgenda and saves it. No clash or
    ''' teacher-discipline check runs here.
    ''' </summary>
    Public Sub GravaMarcacaoAgendaProfessor(a As DTOAgendaProfessor)
        Dim pa As New ProfessorAgenda(a.Pk_ProfessorAgenda)
        pa.Fk_Turma = a.IDTurma
        pa.Fk_Professor = a.IDProfessor
        pa.Fk_Disciplina = a.IDDisciplina
        pa.Data = a.Dia
        pa.HoraInicio = a.HoraInicio
        pa.HoraTermo = a.HoraTermo
        pa.Descricao = a.Descricao
        pa.Save()
    End Sub

    Public Function VerificaPodeGravarAgendaProfessor(pkProfAgenda As Integer, pkTurma As Integer, dia As Date, horaInicio As String, todoDia As Boolean) As Boolean
        ' Both bounds of the range are the same date with the time part dropped, so only that
        ' calendar date is matched.
        Dim q As SqlQuery = DB.Select(ProfessorAgenda.Columns.Pk_ProfessorAgenda).From(ProfessorAgenda.Schema _
            ).Where(ProfessorAgenda.Columns.Fk_Turma).IsEqualTo(pkTurma _
            ).And(ProfessorAgenda.Columns.Data).IsBetweenAnd(dia.Date, dia.Date _
            ).And(ProfessorAgenda.Columns.Pk_ProfessorAgenda).IsNotEqualTo(pkProfAgenda)
        ' Start times are compared as exact strings, not as times.
        If Not todoDia Then q = q.And(ProfessorAgenda.Columns.HoraInicio).IsEqualTo(horaInicio)

        Using dt As DataTable = q.ExecuteDataSet().Tables(0)
            Return dt.Rows.Count = 0
        End Using



    End Function

    ''' <summary>
    ''' Expects the first table returned by DaListaDisciplinasProfessor to have an IDDisciplina
    ''' column. The distinct ids are then tested for membership.
    ''' </summary>
    Public Function VerificaProfTemDisciplina(IDProfessor As Integer, IDTurma As Integer, IDDisciplina As Integer) As Boolean

        Dim dados As DataSet
        Dim lista As Generic.List(Of Integer)
        dados = DaListaDisciplinasProfessor(IDProfessor, IDTurma)

        lista = DataTables.Distinct(dados.Tables(0), "IDDisciplina")

        Return lista.Contains(IDDisciplina)

    End Function

    ''' <summary>
    ''' Returns one row per distinct agenda date of the class in the given month and year. ID and
    ''' Dia both hold the same string from To_ddmmyyyy_ZeroPadded.
    ''' </summary>
    Public Function DalistaDiasMesAgendaProfessor(Ano As Integer, Mes As Integer, IDTurma As Integer) As DataTable

        Dim dtNovo As New DataTable
        dtNovo.Columns.Add("ID", GetType(String))
        dtNovo.Columns.Add("Dia", GetType(String))
        Dim dtLM As DataTable
        ' The SubSonic builder only supplies the SELECT/FROM text. The filter, grouping and order
        ' are appended by hand, and integers go straight into the string.
        Dim SQL As String = DALIDENT.DB.Select(ProfessorAgenda.Columns.Data).From(ProfessorAgenda.Schema).BuildSqlStatement()
        SQL = SQL & "WHERE (" & ProfessorAgenda.Columns.Fk_Turma & " = " & IDTurma & ") AND (MONTH(" & ProfessorAgenda.Columns.Data & ") = " & Mes & ") AND (YEAR(" & ProfessorAgenda.Columns.Data & ") = " & Ano & ") "
        ' GROUP BY on Data collapses repeated dates, so two entries on the same day yield one row.
        SQL = SQL & "GROUP BY " & ProfessorAgenda.Columns.Data & " "
        SQL = SQL & "ORDER BY " & ProfessorAgenda.Columns.Data & " "
        dtLM = InovarMais.Core.SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, SQL)
        For Each dr As DataRow In dtLM.Rows
            dtNovo.Rows.Add({CDate(dr("Data")).To_ddmmyyyy_ZeroPadded, CDate(dr("Data")).To_ddmmyyyy_ZeroPadded})
        Next
        ' Marks the added rows as unchanged so callers see a table with no pending changes.
        dtNovo.AcceptChanges()
        Return dtNovo
    End Function

    ''' <summary>
    ''' Follows the enrollment line through shift and curricular offer to the matrix, which yields
    ''' the student, discipline, option group and training component. It then finds the student's
    ''' HabilitacoesRecorrente discipline record and checks its modules. It returns False when the
    ''' line or the discipline record is not found.
    ''' </summary>
    Public Function VerificaSeAlunoConcluiuDisciplina(idLinhaMatricula As Integer) As Boolean
        Dim dtLM As DataTable
        dtLM = DB.Select(Matricula.Columns.Fk_Aluno, MatrizCurricular.Columns.Fk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, MatrizCurricular.Columns.Fk_ComponenteFormacao).From(MatrizCurricular.Schema).InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn).InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn).Where(LinhaMatricula.Columns.Pk_LinhaMatricula).IsEqualTo(idLinhaMatricula).ExecuteDataSet().Tables(0)
        If dtLM.Rows.Count = 0 Then Return False

        ' Try with default 0 turns a missing or null value into 0 before the lookups below.
        Dim fkaluno As Integer = dtLM.Rows(0).Try(Matricula.Columns.Fk_Aluno, 0)
        Dim fkDisciplina As Integer = dtLM.Rows(0).Try(MatrizCurricular.Columns.Fk_Disciplina, 0)
        Dim fkGrupoOpcao As Integer = dtLM.Rows(0).Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
        Dim fkComponente As Integer = dtLM.Rows(0).Try(MatrizCurricular.Columns.Fk_ComponenteFormacao, 0)

        Dim hr As New HabilitacoesRecorrente(HabilitacoesRecorrente.Columns.Fk_Aluno, fkaluno)
        Dim dtHabRecDisciplina As DataTable = DB.Select().From(
            HabilitacoesRecorrenteDisciplina.Schema).Where(
            HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).IsEqualTo(
            hr.Pk_HabilitacoesRecorrente).And(
            HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina).IsEqualTo(
            fkDisciplina).And(
            HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina).IsEqualTo(
            fkGrupoOpcao).And(
            HabilitacoesRecorrenteDisciplina.Columns.Fk_Componente).IsEqualTo(
            fkComponente).ExecuteDataSet().Tables(0)
        If dtHabRecDisciplina.Rows.Count = 0 Then Return False

        Dim pkHabRecDisc As Integer = dtHabRecDisciplina.Rows(0).Try(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas, 0)

        ' Loads every module record under the discipline record found above.
        Dim h As List(Of HabilitacoesRecorrenteDisciplinasModulo) = New HabilitacoesRecorrenteDisciplinasModuloCollection().Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, pkHabRecDisc).Load.GetList()
        Dim i As Integer = 0
        For Each o In h
            If o.Nota <> 0 Then i += 1
        Next

        ' True only when every module has a nonzero Nota. Example: notes 12, 0 and 15 give i = 2
        ' against 3 modules, so False. An empty module list gives 0 = 0, so True.
        Return i = h.Count

    End Function

    ''' <summary>
    ''' True when the line's Fk_SituacaoMatricula is 2, 3 or 4.
    ''' </summary>
    Public Function VerificaEFAMTRMT(idLM As Integer) As Boolean
        Dim l As New LinhaMatricula(idLM)
        Return l.Fk_SituacaoMatricula.IsIn(2, 3, 4)
    End Function

    ''' <summary>
    ''' An idLM that matches nothing leaves the table empty, and dt.Rows(0) then throws. No False is
    ''' returned in that case.
    ''' </summary>
    Public Function VerificaAlunoNP(idLM As Integer, periodo As Integer) As Boolean
        'Descobre aluno matriz disciplina e grupo
        Dim dt As DataTable = DB.Select(Matricula.Columns.Fk_Aluno, _
                                MatrizCurricular.Columns.Fk_Disciplina, _
                                MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, _
                                Turma.Columns.Fk_Ano _
            ).From(Matricula.Schema).InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn _
            ).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn _
            ).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn _
            ).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn _
            ).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn _
            ).Where(LinhaMatricula.Columns.Pk_LinhaMatricula).IsEqualTo(idLM).ExecuteDataSet().Tables(0)

        Dim idaluno As Integer = dt.Rows(0).Try(Matricula.Columns.Fk_Aluno, 0)
        Dim iddisciplina As Integer = dt.Rows(0).Try(MatrizCurricular.Columns.Fk_Disciplina, 0)
        Dim grupdisc As Integer = dt.Rows(0).Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
        Dim ano As Integer = dt.Rows(0).Try(Turma.Columns.Fk_Ano, 0)

        'verifica se o aluno tem uma situação de modulo no histórico
        Dim sit As Integer = SituacaoModuloService.GetSitacao(idaluno, iddisciplina, grupdisc, ano, periodo)

        ' A status of 0 from the history service is treated as "no record". In that case the
        ' line's own status decides the result, against the same value 7.
        If sit = 0 Then
            'Não há no Historico , pois é recente.
            'Verifica então na Linha de Matricula
            Dim l As New LinhaMatricula(idLM)
            Return l.Fk_SituacaoMatricula = 7

        End If

        Return (sit = 7)

    End Function

    ''' <summary>
    ''' Lists the non-deleted teachers of one school. Null Nome, NomeReduzido and Email become "",
    ''' and the two text arguments after NumID are always passed empty.
    ''' </summary>
    Public Function DaListaProfessores(IDEscola As Integer) As List(Of RecorrenteService.DALDTOs.DTOProfessores)
        Dim u As UtilService = New UtilService
        Dim lp As New List(Of RecorrenteService.DALDTOs.DTOProfessores)
        Dim cp As Generic.List(Of DALIDENT.Professor) = New DALIDENT.ProfessorCollection().Where(DALIDENT.Professor.Columns.Apagado, False).Where(DALIDENT.Professor.Columns.Fk_Escola, IDEscola).Load.GetList()
        For Each p As DALIDENT.Professor In cp
            lp.Add(New RecorrenteService.DALDTOs.DTOProfessores(If(p.Nome Is Nothing, "", p.Nome), If(p.NomeReduzido Is Nothing, "", p.NomeReduzido), p.NumeroContribuinte, If(p.Email Is Nothing, "", p.Email), p.Fk_Escola, p.Pk_Professor, p.Telefone, p.NumID, "", "", p.ProfessorExternoEscola))
        Next
        Return lp
    End Function
    ''' <summary>
    ''' Soft delete: only sets Apagado and saves, so the row and its linked user remain. Always
    ''' returns True.
    ''' </summary>
    Public Function ApagaProfessor(IDProfessor As Integer) As Boolean
        Dim p As New DALIDENT.Professor(IDProfessor)
        p.Apagado = True
        p.Save()
        Return True
    End Function
    ''' <summary>
    ''' Saves each DTO in order. Apagado is reset to False, so saving a previously deleted teacher
    ''' makes it visible again. For a new teacher it also creates a membership user, adds it to the
    ''' "Pessoal Docente" role, and stores the user-teacher link. The method itself never returns
    ''' False.
    ''' </summary>
    Public Function GravaProfessor(Lista As List(Of RecorrenteService.DALDTOs.DTOProfessores)) As Boolean

        For Each l As DTOProfessores In Lista
            Dim novo As Boolean = False
            ' The new-record test must be taken before Save, because after Save the row carries
            ' its generated key.
            If l.PK_Professor = 0 Then novo = True Else novo = False
            Dim p As New DALIDENT.Professor(l.PK_Professor)
            p.Nome = l.Nome
            p.NomeReduzido = l.NomeReduzido
            p.NumeroContribuinte = l.NumeroContribuinte
            p.Email = l.Email
            p.Apagado = False
            p.Fk_Escola = l.FK_Escola
            p.Telefone = l.Telefone
            p.NumID = l.NumBI
            p.ProfessorExternoEscola = l.Professor_Externo
            p.Save()
            If novo = True Then
                Dim login As String = ""
                Dim pass As String = ""
                ' With no login given, the NumBI value serves as both login and password.
                If l.Login = "" Then
                    login = l.NumBI
                    pass = l.NumBI
                Else
                    login = l.Login
                    pass = l.Passw
                End If
                InovarMembership.CreateUser(login, pass, l.Email)

                Roles.AddUserToRole(login, "Pessoal Docente")

                Dim lg As New DALIDENT.LigacaoUtilizadorProfessor()
                ' Relies on the Save above having filled Pk_Professor for the new row.
                lg.Fk_Professor = p.Pk_Professor
                ' GetUser is called after CreateUser so the new account exists. Its
                ' ProviderUserKey must convert to Integer through CInt.
                lg.Fk_Utilizador = CInt(InovarMembership.GetUser(login).ProviderUserKey)
                lg.Save()
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns one DTO per teacher-shift assignment across all shifts of the curricular offer, with
    ''' the shift number taken from the join.
    ''' </summary>
    Public Function DaListaProfessoresTurmaDisciplina(IDOfertaCurricular As Integer) As List(Of DTOProfessoresDaDisciplina)
        Dim l As New List(Of DTOProfessoresDaDisciplina)
        Dim ds As DataSet = DB.Select(ProfessorTurno.Columns.Pk_ProfessorTurno, ProfessorTurno.Columns.Fk_OfertaTurno, ProfessorTurno.Columns.Fk_Professor, ProfessorTurno.Columns.Inicio, ProfessorTurno.Columns.Fim, ProfessorTurno.Columns.Activo, ProfessorTurno.Columns.Fk_ProfessorSubstitui, OfertaTurno.Columns.Numero _
        ).From(ProfessorTurno.Schema _
        ).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn _
        ).Where(OfertaTurno.Columns.Fk_OfertaCurricular).IsEqualTo(IDOfertaCurricular _
        ).ExecuteDataSet()

        Dim lpk As Generic.List(Of Integer) = DataTables.Distinct(ds.Tables(0), ProfessorTurno.Columns.Fk_Professor)

        ' Loads all referenced teachers in one IN query instead of one load per row. A teacher id
        ' with no row here makes Find return Nothing, and p.Nome then throws.
        Dim lp As Generic.List(Of DALIDENT.Professor) = New DALIDENT.ProfessorCollection().Where(DALIDENT.Professor.Columns.Pk_Professor, Comparison.In, lpk).Load.GetList()

        For Each dr As DataRow In ds.Tables(0).Rows
            Dim nome As String
            Dim p As DALIDENT.Professor = lp.Find(Function(prof) prof.Pk_Professor = dr.Try(ProfessorTurno.Columns.Fk_Professor, 0))
            nome = p.Nome
            Dim PSubstitui As Nullable(Of Integer) = Nothing
            ' A null substitute column becomes an empty Nullable rather than 0.
            If dr("Fk_ProfessorSubstitui") IsNot DBNull.Value Then
                PSubstitui = CInt(dr("Fk_ProfessorSubstitui"))
            End If

            ' Inicio and Fim are turned into strings with CStr and then parsed by
            ' UtilService.CDateMinha.
            l.Add(New DTOProfessoresDaDisciplina(CInt(dr("Pk_ProfessorTurno")), CInt(dr("Fk_OfertaTurno")), CInt(dr("Numero")), CInt(dr("FK_Professor")), nome, UtilService.CDateMinha(CStr(dr("Inicio"))), UtilService.CDateMinha(CStr(dr("Fim"))), CBool(dr("Activo")), PSubstitui))

        Next

        Return l

    End Function

    ''' <summary>
    ''' Returns the distinct teachers assigned to any shift of any curricular offer of the class.
    ''' The columns are aliased IDProfessor, Professor and ProfessorReduzido, plus the class column.
    ''' </summary>
    Public Function DaListaProfessoresTurma(IDTurma As Integer) As DataTable

        ' The Professor table lives in the Ident database, so it is qualified with that database
        ' name and dbo while the query runs on the Recorrente connection. DISTINCT keeps a teacher
        ' with several shifts to one row.
        Dim sql As String = "SELECT DISTINCT " & _
        DALIDENT.Professor.Columns.Pk_Professor & " IDProfessor, " & _
        DALIDENT.Professor.Columns.Nome & " Professor, " & _
        DALIDENT.Professor.Columns.NomeReduzido & " ProfessorReduzido, " & _
        OfertaCurricular.Columns.Fk_Turma & " FROM " & _
        Tables.ProfessorTurno & " INNER JOIN " & _
        Tables.OfertaTurno & " ON " & _
        ProfessorTurno.Columns.Fk_OfertaTurno & " = " & _
        OfertaTurno.Columns.Pk_OfertaTurno & " INNER JOIN " & _
        Tables.OfertaCurricular & " ON " & _
        OfertaTurno.Columns.Fk_OfertaCurricular & " = " & _
        OfertaCurricular.Columns.Pk_OfertaCurricular & " INNER JOIN " & _
        SubSonicHelper.DataBaseName.SubsonicProviderHelpers.Ident & ".dbo." & _
        DALIDENT.Tables.Professor & " ON " & _
        ProfessorTurno.Columns.Fk_Professor & " = " & _
        DALIDENT.Professor.Columns.Pk_Professor & " Where " & _
        OfertaCurricular.Columns.Fk_Turma & " = " & _
        IDTurma


        Dim dt As DataTable = InovarMais.Core.SQL.Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sql)
        Return dt

    End Function

End Class
End Namespace
