' Reads and writes teacher records through the SubSonic query builder and generated data classes.
' It renumbers lesson summaries over a date range, loads and saves pedagogical-team minutes with
' their agenda items and extra attendees, and loads and saves summaries filtered by teacher,
' class, type and year. It also checks whether a teacher directs a class or a course, returns the
' start and end of a teacher's active period, and lists a school's teachers. Every save method
' follows the same steps: build an entity from the given key, copy the fields across, and call
' Save. Minutes are saved before their children so the children can take the parent's key.
Imports Microsoft.VisualBasic
Imports SubSonic
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Data


Namespace Services
    Partial Public Class ProfessorService
        Implements IProfessorService
        ''' <summary>
        ''' Gives the selected summaries the sequence numbers 1 to n, following date and then
        ''' time-slot order. For example, rows for day one slot 1, day one slot 3 and day two slot 2
        ''' become 1, 2 and 3. Rows outside the filter keep their numbers. If nothing matches,
        ''' nothing is saved.
        ''' </summary>
        Public Sub GravaNumeracaoSumarios(DataInicio As DateTime, DataFim As DateTime, IDProfessor As Integer, ListaIDOfertaTurno As List(Of Integer), IDDisciplina As Integer, IDTurma As Integer)

            Dim ListaSumarios As New List(Of RecorrenteService.DALDTOs.DTOsumariosAnteriores)
            Dim lst As String = UtilService.BuildIN(ListaIDOfertaTurno, "")
            Dim dss As DataSet
            Dim strSQL As String
            strSQL = DB.Select(ProfessorSumario.Columns.Pk_ProfessorSumario, ProfessorSumario.Columns.DataSumario, _
            AnoLectivoTempoLectivo.Columns.Tempo, AnoLectivoTempoLectivo.Columns.HoraInicio, AnoLectivoTempoLectivo.Columns.HoraTermo, _
            ProfessorSumario.Columns.NumeroSumario, ProfessorSumario.Columns.DescricaoSumario, ProfessorSumario.Columns.DataGravacao, _
            ProfessorSumario.Columns.Fk_Professor).From(ProfessorSumario.Schema).InnerJoin(AnoLectivoTempoLectivo.Pk_AnoLectivoTempoLectivoColumn, ProfessorSumario.Fk_TempoLectivoColumn).BuildSqlStatement
            ' Each date is written as dd-MM-yyyy and read back with SQL Server conversion style
            ' 105, which uses that same day-month-year order. This makes the meaning of the date
            ' independent of the server's language. Only the date part is written, so any time in
            ' DataInicio or DataFim is dropped, and BETWEEN includes both ends of the range.
            strSQL = strSQL & "WHERE (" & ProfessorSumario.Columns.Fk_Disciplina & " = " & IDDisciplina & ") AND (" _
            & ProfessorSumario.Columns.DataSumario & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105)" _
            & " AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) AND (" _
            & ProfessorSumario.Columns.Fk_OfertaTurno & " IN " & lst _
            & ") AND (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "
            ' This ordering sets the numbering. Changing it changes which summary receives each
            ' number.
            strSQL = strSQL & "ORDER BY " & ProfessorSumario.Columns.DataSumario & " ASC, " & AnoLectivoTempoLectivo.Columns.Tempo & " ASC"

            Dim uti As New UtilService
            dss = uti.GetDataSet(InovarMais.Core.SQL.GetConnectionString(InovarMais.Core.Shared.BdItem.Recorrente), strSQL)

            Dim i As Integer = 0
            ' Each row reloads its summary by primary key and saves only the new number. The
            ' counter goes up before it is assigned, so the first row gets 1, not 0.
            For Each dr As DataRow In dss.Tables(0).Rows
                i = i + 1
                Dim suma As New ProfessorSumario(CInt(dr.Item("Pk_ProfessorSumario")))
                suma.NumeroSumario = i
                suma.Save()

            Next

        End Sub


        ''' <summary>
        ''' Returns the class's minutes from the earliest date to the latest. For each minutes row,
        ''' the president and secretary are loaded as separate Professor objects so their names can
        ''' go into the DTO next to their keys.
        ''' </summary>
        Public Function DaListaActasEquipaPedagogica(ByVal IDTurma As Integer) As List(Of RecorrenteService.DALDTOs.DTOActasEquipaPedagogica) Implements IProfessorService.DaListaActasEquipaPedagogica
            Dim lista As New List(Of RecorrenteService.DALDTOs.DTOActasEquipaPedagogica)
            Dim dss As DataSet = DB.Select().From(EquipaPedagogicaActa.Schema).Where(EquipaPedagogicaActa.Columns.Fk_Turma).IsEqualTo(IDTurma).OrderAsc(EquipaPedagogicaActa.Columns.Data).ExecuteDataSet
            Dim Sec As DALIDENT.Professor
            Dim Pres As DALIDENT.Professor
            Dim b As Boolean

            For Each dr As DataRow In dss.Tables(0).Rows
                Pres = New DALIDENT.Professor(dr.Item("FK_Presidente"))
                Sec = New DALIDENT.Professor(dr.Item("FK_Secretario"))
                b = False
                ' A NULL lock flag is treated as unlocked. Converting DBNull to Boolean directly
                ' would throw an exception.
                If Not dr.Item("ActaBloqueada") Is DBNull.Value Then
                    b = dr.Item("ActaBloqueada")
                End If

                lista.Add(New DALDTOs.DTOActasEquipaPedagogica(dr.Item("Pk_EquipaPedagogicaActas"), dr.Item("Data"), dr.Item("Hora"), dr.Item("FK_Presidente"), Pres.Nome, dr.Item("FK_Secretario"), Sec.Nome, b))
            Next

            Return lista

        End Function
        ''' <summary>
        ''' Returns the agenda items of one minutes record in whatever order the database gives
        ''' them, because no sort is applied.
        ''' </summary>
        Public Function DaListaActasOrdemTrabalhos(IDActa As Integer) As List(Of RecorrenteService.DALDTOs.DTOActasOrdemTrabalho) Implements IProfessorService.DaListaActasOrdemTrabalhos
            Dim lista As New List(Of RecorrenteService.DALDTOs.DTOActasOrdemTrabalho)
            Dim dss As DataSet = DB.Select().From(EquipaPedagogicaActasOrdemTrabalho.Schema).Where(EquipaPedagogicaActasOrdemTrabalho.Columns.Fk_EquipaPedagogicaActas).IsEqualTo(IDActa).ExecuteDataSet
            For Each dr As DataRow In dss.Tables(0).Rows
                lista.Add(New DALDTOs.DTOActasOrdemTrabalho(dr.Item("PK_EquipaPedagogicaActasOrdemTrabalhos"), dr.Item("OrdemTrabalhos")))
            Next
            Return lista
        End Function
        ''' <summary>
        ''' Returns the extra attendees of one minutes record, sorted by the Disciplina text.
        ''' </summary>
        Public Function DaListaActasOutrosElementos(IDActa As Integer) As List(Of RecorrenteService.DALDTOs.DTOActasOutrosElementos) Implements IProfessorService.DaListaActasOutrosElementos
            Dim lista As New List(Of RecorrenteService.DALDTOs.DTOActasOutrosElementos)
            Dim dss As DataSet = DB.Select().From(EquipaPedagogicaActasOutrosElemento.Schema).Where(EquipaPedagogicaActasOutrosElemento.Columns.Fk_EquipaPedagogicaActas).IsEqualTo(IDActa).OrderAsc(EquipaPedagogicaActasOutrosElemento.Columns.Disciplina).ExecuteDataSet
            For Each dr As DataRow In dss.Tables(0).Rows
                lista.Add(New DALDTOs.DTOActasOutrosElementos(dr.Item("PK_EquipaPedagogicaActasOutrosElementos"), dr.Item("Disciplina"), dr.Item("Professor")))
            Next
            Return lista
        End Function
        ''' <summary>
        ''' Saves the minutes record, then writes each agenda item and extra attendee given. Each
        ''' child is loaded by its DTO key and tied to the parent. The method deletes nothing, so
        ''' existing children that are missing from the lists are left as they are. Both lists must
        ''' be objects, not Nothing, because the loops run over them.
        ''' </summary>
        Public Sub GravaActaEquipaPegagogica(IDActa As Integer, IDTurma As Integer, Data As Date, Hora As String, IDPresidente As Integer, IDSecretario As Integer, TextoActa As String, Bloqueada As Boolean, ListaOrdem As List(Of RecorrenteService.DALDTOs.DTOActasOrdemTrabalho), ListaOutros As List(Of RecorrenteService.DALDTOs.DTOActasOutrosElementos)) Implements IProfessorService.GravaActaEquipaPegagogica
            Dim act As New EquipaPedagogicaActa(IDActa)
            act.Fk_Turma = IDTurma
            act.Data = Data
            act.Hora = Hora
            act.Fk_Presidente = IDPresidente
            act.Fk_Secretario = IDSecretario
            act.Acta = TextoActa
            act.ActaBloqueada = Bloqueada
            act.Save()
            Dim acto As EquipaPedagogicaActasOrdemTrabalho
            For Each ot As DALDTOs.DTOActasOrdemTrabalho In ListaOrdem
                acto = New EquipaPedagogicaActasOrdemTrabalho(ot.PK_EquipaPedagogicaActasOrdemTrabalhos)
                acto.Fk_EquipaPedagogicaActas = act.Pk_EquipaPedagogicaActas
                acto.OrdemTrabalhos = ot.Descricao
                acto.Save()
            Next
            Dim outroElemento As EquipaPedagogicaActasOutrosElemento
            For Each dtoOutro As DALDTOs.DTOActasOutrosElementos In ListaOutros
                outroElemento = New EquipaPedagogicaActasOutrosElemento(dtoOutro.PK_EquipaPedagogicaActasOutrosElementos)
                outroElemento.Fk_EquipaPedagogicaActas = act.Pk_EquipaPedagogicaActas
                outroElemento.Disciplina = dtoOutro.Disciplina
                outroElemento.Professor = dtoOutro.Professor
                outroElemento.Save()
            Next

        End Sub

        ''' <summary>
        ''' Returns the teacher's summaries for one year, newest first. TipoSumario is matched with
        ''' LIKE, so SQL wildcards inside it widen the match.
        ''' </summary>
        Public Function DaListaSumariosDTurmaDCurso(FKProfessor As Integer, IDTurma As Integer, TipoSumario As String, AnoLectivo As Integer) As List(Of RecorrenteService.DALDTOs.DTOsumarioDTurmaDCurso) Implements IProfessorService.DaListaSumariosDTurmaDCurso
            Dim lista As New List(Of RecorrenteService.DALDTOs.DTOsumarioDTurmaDCurso)
            Dim dss As New DataSet
            ' When IDTurma is 0 the class filter is left out, so summaries from all of the
            ' teacher's classes are returned.
            If IDTurma = 0 Then
                dss = DB.Select.From(SumarioDTurmaDCurso.Schema).Where(SumarioDTurmaDCurso.Columns.Fk_Professor).IsEqualTo(FKProfessor).And(SumarioDTurmaDCurso.Columns.TipoSumario).Like(TipoSumario).And(SumarioDTurmaDCurso.Columns.AnoLectivo).IsEqualTo(AnoLectivo).OrderDesc(SumarioDTurmaDCurso.Columns.DataSumario).ExecuteDataSet
            Else
                dss = DB.Select.From(SumarioDTurmaDCurso.Schema).Where(SumarioDTurmaDCurso.Columns.Fk_Professor).IsEqualTo(FKProfessor).And(SumarioDTurmaDCurso.Columns.Fk_Turma).IsEqualTo(IDTurma).And(SumarioDTurmaDCurso.Columns.TipoSumario).Like(TipoSumario).And(SumarioDTurmaDCurso.Columns.AnoLectivo).IsEqualTo(AnoLectivo).OrderDesc(SumarioDTurmaDCurso.Columns.DataSumario).ExecuteDataSet
            End If

            For Each dr As DataRow In dss.Tables(0).Rows
                ' DataSumario is turned into a string and then parsed back with CDateMinha. The
                ' DTO therefore receives whatever date that helper produces from the column's text
                ' form.
                lista.Add(New DALDTOs.DTOsumarioDTurmaDCurso(dr.Item("PK_SumarioDTurmaDCurso"), UtilService.CDateMinha(CStr(dr.Item("DataSumario"))), dr.Item("Sumario"), dr.Item("FK_Professor"), dr.Item("FK_Turma"), dr.Item("TipoSumario"), dr.Item("AnoLectivo")))
            Next
            Return lista
        End Function
        ''' <summary>
        ''' Each DTO is saved on its own through the entity loaded by its key. This means an
        ''' exception partway through leaves the earlier items already saved.
        ''' </summary>
        Public Sub GravaSumarioDTurmaDCurso(Lista As List(Of RecorrenteService.DALDTOs.DTOsumarioDTurmaDCurso)) Implements IProfessorService.GravaSumarioDTurmaDCurso

            For Each dto As DALDTOs.DTOsumarioDTurmaDCurso In Lista
                Dim sd As New SumarioDTurmaDCurso(dto.PK_SumarioDTurmaDCurso)
                sd.Fk_Professor = dto.FK_Professor
                sd.TipoSumario = dto.TipoSumario
                sd.AnoLectivo = dto.AnoLectivo
                ' Only the date part is stored, so the time of day in the DTO is thrown away.
                sd.DataSumario = dto.DataSumario.Date
                sd.Sumario = dto.Sumario
                sd.Fk_Turma = dto.FK_Turma
                sd.Save()
            Next

        End Sub

        ''' <summary>
        ''' Returns True when at least one class of that year, offered at that school, has this
        ''' teacher as class director. The join can return one row per curricular offer, but only
        ''' whether any row exists matters.
        ''' </summary>
        Public Function VerificaProfessorDirectorTurma(AnoLectivo As Integer, IDProfessor As Integer, IDEscola As Integer) As Boolean Implements IProfessorService.VerificaProfessorDirectorTurma

            Dim dss As New DataSet
            dss = DB.Select(Turma.Columns.Fk_ProfessorDirectorTurma).From(Turma.Schema).InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn).Where(Turma.Columns.Fk_ProfessorDirectorTurma).IsEqualTo(IDProfessor).And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).And(OfertaCurricular.Columns.Fk_Escola).IsEqualTo(IDEscola).ExecuteDataSet
            If dss.Tables(0).Rows.Count = 0 Then
                Return False
            End If

            Return True

        End Function
        Public Function VerificaProfessorDirectorCurso(AnoLectivo As Integer, IDProfessor As Integer, IDEscola As Integer) As Boolean Implements IProfessorService.VerificaProfessorDirectorCurso
            Dim dss As New DataSet
            ' Works like the class-director check but filters on the course-director column. The
            ' column that is selected has no effect, because only the row count is used.
            dss = DB.Select(Turma.Columns.Fk_ProfessorDirectorTurma).From(Turma.Schema).InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn).Where(Turma.Columns.Fk_ProfessorDirectorCurso).IsEqualTo(IDProfessor).And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo).And(OfertaCurricular.Columns.Fk_Escola).IsEqualTo(IDEscola).ExecuteDataSet
            If dss.Tables(0).Rows.Count = 0 Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns the start date of the teacher's active assignment for the class and discipline.
        ''' It reaches the class and discipline by joining shift, curricular offer, class and
        ''' curriculum.
        ''' </summary>
        Public Function DaDataInicioProfessorActivo(IDProfessor As Integer, IDDisciplina As Integer, IDTurma As Integer) As Date Implements IProfessorService.DaDataInicioProfessorActivo
            Dim dss As New DataSet
            ' Every selected column is grouped, so duplicate rows from the joins collapse into one
            ' row per distinct combination. The start date comes first, under the alias
            ' DataInicio, which is why it is read as item 0.
            dss = DB.Select(New Aggregate(ProfessorTurno.InicioColumn, "DataInicio", AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.InicioColumn, AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.ActivoColumn, AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), New Aggregate(MatrizCurricular.Fk_DisciplinaColumn, AggregateFunction.GroupBy)).From(ProfessorTurno.Schema).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).Where(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor).And(ProfessorTurno.Columns.Activo).IsEqualTo(1).And(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina).ExecuteDataSet
            If dss.Tables(0).Rows.Count = 0 Then
                ' When there is no active assignment, today's date is returned instead of an
                ' error.
                Return Date.Now.Date
            Else
                ' Only the first row is read. With no sort applied, if several distinct active
                ' assignments match, the date returned is whichever row comes back first.
                Return UtilService.CDateMinha(CStr(dss.Tables(0).Rows(0).Item(0)))
            End If


        End Function
        Public Function DaDataTermoProfessorActivo(IDProfessor As Integer, IDDisciplina As Integer, IDTurma As Integer) As Date Implements IProfessorService.DaDataTermoProfessorActivo
            Dim dss As New DataSet
            ' This is the same grouped join as the start-date query, but the first column is the
            ' end date under the alias DataFim. Item 0 therefore holds the end date.
            dss = DB.Select(New Aggregate(ProfessorTurno.FimColumn, "DataFim", AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.Fk_ProfessorColumn, AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.InicioColumn, AggregateFunction.GroupBy), New Aggregate(ProfessorTurno.ActivoColumn, AggregateFunction.GroupBy), New Aggregate(OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), New Aggregate(MatrizCurricular.Fk_DisciplinaColumn, AggregateFunction.GroupBy)).From(ProfessorTurno.Schema).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, ProfessorTurno.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).Where(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(IDProfessor).And(ProfessorTurno.Columns.Activo).IsEqualTo(1).And(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(IDDisciplina).ExecuteDataSet
            If dss.Tables(0).Rows.Count = 0 Then
                ' When there is no active assignment, today's date is returned, matching the
                ' start-date method.
                Return Date.Now.Date
            Else
                Return UtilService.CDateMinha(CStr(dss.Tables(0).Rows(0).Item(0)))
            End If
        End Function
        ''' <summary>
        ''' Returns the key and name of each teacher at the school who is not marked as deleted,
        ''' sorted by name. Only the first table of the result set is kept.
        ''' </summary>
        Public Function DaListaProfessoresParaDisciplina(IDEscola As Integer) As DataTable Implements IProfessorService.DaListaProfessoresParaDisciplina

            Dim dss As DataTable = DALIDENT.DB.Select(DALIDENT.Professor.Columns.Pk_Professor, DALIDENT.Professor.Columns.Nome).From(DALIDENT.Professor.Schema).Where(DALIDENT.Professor.Columns.Fk_Escola).IsEqualTo(IDEscola).And(DALIDENT.Professor.Columns.Apagado).IsEqualTo(False).OrderAsc(DALIDENT.Professor.Columns.Nome).ExecuteDataSet.Tables(0)
            ' The table is passed through UnNullify before it is returned, so callers receive the
            ' table as that helper leaves it.
            DataTables.UnNullify(dss)
            Return dss
        End Function

    End Class
End Namespace
