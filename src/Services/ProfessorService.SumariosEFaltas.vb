' Manages a professor's lesson summaries (sumários), the student absences recorded against a
' summary's date and time slot, and meeting minutes (actas) for pedagogical and course-direction
' teams. A ProfessorSumario record drives most of the flow: its date and AnoLectivoTempoLectivo
' Tempo select which absence rows are read by DaListaAlunosParaFaltasSumario and written back by
' GravaMarcacaoFaltasAlunos. Absences are stored as one LinhaMatriculaFaltum row per enrolment
' line and day, with one TempoTipoFaltum child per Tempo carrying the absence type. When a summary
' is deleted, a record of the deletion is written, its documents and the summary row are removed,
' and GravaNumeracaoSumarios is then called for the same professor, discipline, turma and oferta
' over the given dates.
#Region "Imports"

Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL
Imports ServiceStack.Text
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports System.Data.Common
Imports System.Linq
Imports System.Data
Imports SubSonic
Imports System.Collections.Generic
Imports RecorrenteService.ContratosDados
Imports RecorrenteService.BizMatriculas
Imports InovarRecorrenteDAL.DAL
Imports System.Transactions
Imports RecorrenteService.DALDTOs.Recorrente
#End Region

Namespace Services

Partial Public Class ProfessorService

#Region "Funções Sumários"

    ''' <summary>
    ''' Retorna string com nome da disciplinas que tem sumarios na tabela de sumarios para a turma e dia e tempo 
    ''' O visualizador de tempos lectivos marca dia com sumario se houve sumario em 1 tempo lectivo independentemente da disciplina existir ou não. Neste caso podemos ter um sumario não contado para numeração e avisar o user de que já estão outras disciplinas marcadas nesse tempo lectivo
    ''' </summary>
    ''' <param name="IDTurma"></param>
    ''' <param name="Dia"></param>
    ''' <param name="IDTempoLectivo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerificaJaExisteSumarioTurma_Disciplina_Dia_Tempo(ByVal Dia As Date, ByVal IDTurma As Integer, ByVal IDDisciplina As Integer, ByVal IDOfertaTurno As Integer, ByVal IDTempoLectivo As Integer) As String
        ' Stays empty unless a matching row sets it, so an empty result means no other summary
        ' clashes with this slot.
        Dim NomeDisciplina As String = ""
        Dim DS As DataSet
        Dim OutraDisciplina As DAL.Disciplina
        Dim Disciplina As DAL.Disciplina

        ' The SELECT comes from SubSonic and the WHERE clause is appended by hand; CONVERT style
        ' 105 reads dd-mm-yyyy, which is why Dia is formatted "dd-MM-yyyy".
        Dim StrSQL As String = DAL.DB.Select(DAL.ProfessorSumario.Columns.Pk_ProfessorSumario,
                                             DAL.ProfessorSumario.Columns.Fk_Disciplina,
                                             DAL.ProfessorSumario.Columns.Fk_OfertaTurno).From(DAL.ProfessorSumario.Schema).BuildSqlStatement

        ' Filters only by turma, time slot and date, not by discipline, so summaries of every
        ' discipline in that slot come back and are sorted out in the loop below.
        StrSQL += "WHERE (" & DAL.ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ")" & " AND " &
        "(" & DAL.ProfessorSumario.Columns.Fk_TempoLectivo & " = " & IDTempoLectivo & ")" & " AND " &
        "(" & DAL.ProfessorSumario.Columns.DataSumario & " = CONVERT(DATETIME,'" & Dia.ToString("dd-MM-yyyy") & "',105))" & " "
        DS = New UtilService().GetDataSet(SQL.GetConnectionString([Shared].BdItem.Recorrente), StrSQL)

        If DS.Tables(0).Rows.Count = 0 Then Return ""
        ' Each row may overwrite the name, so the last qualifying row wins. Example: rows (disc 5,
        ' oferta 2) then (disc 7, oferta 1) with IDDisciplina 5 and IDOfertaTurno 2 return the
        ' name of 7; a single row (disc 5, oferta 3) returns "".
        For Each Row As DataRow In DS.Tables(0).Rows

            ' A row of the same discipline only counts when its oferta turno also matches; a
            ' different discipline always counts.
            If CInt(Row("FK_Disciplina")) = IDDisciplina Then
                '---Mesma hora e mesma disciplina = bloco ou mútlos módulos
                If CInt(Row("FK_OfertaTurno")) = IDOfertaTurno Then
                    Disciplina = New DAL.Disciplina(IDDisciplina)
                    NomeDisciplina = Disciplina.NomeExtenso
                End If
            Else
                '----Mesma hora disciplinas diferentes
                OutraDisciplina = New DAL.Disciplina(CInt(Row("FK_Disciplina")))
                NomeDisciplina = OutraDisciplina.NomeExtenso
            End If
        Next

        Return NomeDisciplina
    End Function

    ''' <summary>
    ''' Lists the summary's students from DaListaAlunosProfessor, using the summary's professor,
    ''' turma, discipline and oferta, and attaches any absence already recorded for each student on
    ''' the summary's date and Tempo.
    ''' </summary>
    Public Function DaListaAlunosParaFaltasSumario(ByVal IDSumario As Integer, ByVal periodo As Integer) As List(Of DTOFaltasAlunoParaSumario)
        Dim ListaAlunos As New List(Of DTOFaltasAlunoParaSumario)
        Dim P As DAL.ProfessorSumario

        P = New DAL.ProfessorSumario(IDSumario)

        Dim listaM As List(Of DTOAlunosDaDisciplinaDoProfessor) = DaListaAlunosProfessor(P.Fk_Professor, P.Fk_Turma, P.Fk_Disciplina, P.Fk_OfertaTurno, periodo)

        For Each Aluno As DTOAlunosDaDisciplinaDoProfessor In listaM

            ' Reset for every student, so a student with no absence row yields a DTO with key 0
            ' and all flags 0.
            Dim Pk_LinhaMatriculaFalta, Falta_Injustificada, Falta_Material, Falta_Disciplinar, Falta_Justificada As Integer
            Pk_LinhaMatriculaFalta = 0
            Falta_Injustificada = 0
            Falta_Material = 0
            Falta_Disciplinar = 0
            Falta_Justificada = 0


            ' Supplies the Tempo value that TempoTipoFaltum rows store, which is the key matched
            ' against the summary's slot.
            Dim LectivoSumario As New DAL.AnoLectivoTempoLectivo(P.Fk_TempoLectivo)

            ' Joins the per-day absence row to its per-Tempo type rows; the WHERE clause below
            ' narrows this to one enrolment line, one date and one Tempo.
            Dim sql2 As String = DAL.DB.Select(DAL.LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta,
                                           DAL.TempoTipoFaltum.Columns.Fk_TipoFalta).
                                        From(DAL.LinhaMatriculaFaltum.Schema).
                                        InnerJoin(DAL.TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, DAL.LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn).BuildSqlStatement

            sql2 += "WHERE (" & DAL.LinhaMatriculaFaltum.Columns.Fk_LinhaMatricula & " = " & Aluno.IDLinhaMatricula & ")" & " AND " &
                    "(" & DAL.LinhaMatriculaFaltum.Columns.DataFalta & " = CONVERT(DATETIME,'" & P.DataSumario.ToString("dd-MM-yyyy") & "',105))" & " AND " &
                    "(" & DAL.TempoTipoFaltum.Columns.Tempo & " = " & LectivoSumario.Tempo & ")" & " "
            Dim DS2 As DataSet = New UtilService().GetDataSet(SQL.GetConnectionString([Shared].BdItem.Recorrente), sql2)
            ' If several rows match, each one sets its own flag, so more than one flag can end up
            ' as 1; the key kept is the one from the last row.
            For Each Row As DataRow In DS2.Tables(0).Rows
                Pk_LinhaMatriculaFalta = CInt(Row("Pk_LinhaMatriculaFalta"))

                ' Type codes map to flags as 1 Injustificada, 2 Material, 3 Disciplinar, 4
                ' Justificada; any other code sets no flag.
                Select Case CInt(Row("Fk_TipoFalta"))
                    Case 1 : Falta_Injustificada = 1
                    Case 2 : Falta_Material = 1
                    Case 3 : Falta_Disciplinar = 1
                    Case 4 : Falta_Justificada = 1
                End Select

            Next

            ' The constructor takes the flags in the order Injustificada, Justificada, Material,
            ' Disciplinar, which differs from the type code order above.
            ListaAlunos.Add(New DTOFaltasAlunoParaSumario(Pk_LinhaMatriculaFalta, Aluno.IDLinhaMatricula, Aluno.FK_Aluno, Aluno.NomeAluno, Aluno.Processo, Aluno.NumOrdem, Falta_Injustificada, Falta_Justificada, Falta_Material, Falta_Disciplinar))

        Next
        Return ListaAlunos
    End Function

    ''' <summary>
    ''' Turmas da Pós-Graduação e Cursos Vocacionais, grava as faltas marcadas nos alunos quando professor cria sumario
    ''' </summary>
    ''' <param name="Lista"></param>
    ''' <param name="IDSumario"></param>
    ''' <param name="Utilizador"></param>
    ''' <remarks></remarks>
    Public Sub GravaMarcacaoFaltasAlunos(ByVal Lista As List(Of DTOFaltasAlunoParaSumario), ByVal IDSumario As Integer, ByVal NomeUtilizador As String, ByVal TipoPrograma As String)
        ' The summary supplies both the absence date and, through its time slot, the Tempo that
        ' every row written below is keyed on.
        Dim P As New DAL.ProfessorSumario(IDSumario)
        Dim LectivoSumario As New DAL.AnoLectivoTempoLectivo(P.Fk_TempoLectivo)
        ' Collects parent absence rows that were unmarked on this Tempo; each one is checked after
        ' the loop and deleted if it has no type rows left.
        Dim LFal As New List(Of Integer)
        Dim FaltasService As New FaltasService


        For Each Dados In Lista
            Dim Tipo As Integer = 0
            Dim Pk_LinhaMatriculaFalta As Integer = 0
            Pk_LinhaMatriculaFalta = Dados.PK_LinhaMatriculaFalta
            ' A DTO key of 0 triggers a lookup by enrolment line and date, so a parent created
            ' earlier for another Tempo on the same day is reused rather than duplicated.
            If Pk_LinhaMatriculaFalta = 0 Then Pk_LinhaMatriculaFalta = Me.DaIDLinhaMatriculaFalta(Dados.FK_LinhaMatricula, P.DataSumario.Date)


            ' Select Case True takes the first flag that is set, so the priority is Injustificada,
            ' Material, Disciplinar, Justificada; Material=1 with Justificada=1 gives Tipo 2. Tipo
            ' 0 means the student is unmarked.
            Select Case True
                Case Dados.Falta_Injustificada = 1 : Tipo = 1
                Case Dados.Falta_Material = 1 : Tipo = 2
                Case Dados.Falta_Disciplinar = 1 : Tipo = 3
                Case Dados.Falta_Justificada = 1 : Tipo = 4
            End Select

            Dim DS As DataSet
            If Tipo = 0 Then
                '--- Deixou de estar marcada --> Se Pk_LinhaMatriculaFalta<>0 e existe tipo falta e existir e tempo lectivo apaga TempoTipoFAlta
                If Not Pk_LinhaMatriculaFalta = 0 Then
                    'Se já tiver outro tempo lectivo marcado fica LineMatriculaFAlta e apagamos só o TipoTempoFAlta para o tempo clicado.
                    'Logo só apaga o TipoTempoFAlta do TempoLectivo da DataSumario!
                    DS = DAL.DB.Select().From(DAL.TempoTipoFaltum.Schema).
                                    Where(DAL.TempoTipoFaltum.Columns.Fk_LinhaMatriculaFalta).IsEqualTo(Pk_LinhaMatriculaFalta).
                                    And(DAL.TempoTipoFaltum.Columns.Tempo).IsEqualTo(LectivoSumario.Tempo).ExecuteDataSet
                    If Not DS.Tables(0).Rows.Count = 0 Then
                        ' Only the first matching type row is handled; the deletion record is
                        ' written before that row is deleted.
                        FaltasService.GravaRegistoApagouFaltaAluno(Pk_LinhaMatriculaFalta, CInt(DS.Tables(0).Rows(0)("Pk_TempoTipoFalta")), NomeUtilizador, TipoPrograma)
                        DAL.TempoTipoFaltum.Delete(CInt(DS.Tables(0).Rows(0)("Pk_TempoTipoFalta")))
                    End If
                    ' Added even when no type row was found, because the cleanup loop decides from
                    ' the remaining children whether the parent goes.
                    LFal.Add(Pk_LinhaMatriculaFalta)
                End If

            Else
                ' With key 0 this builds a new row that Save inserts; the code below relies on
                ' LMF.Pk_LinhaMatriculaFalta holding the inserted key after Save.
                Dim LMF As New DAL.LinhaMatriculaFaltum(Pk_LinhaMatriculaFalta)
                LMF.Fk_LinhaMatricula = Dados.FK_LinhaMatricula
                LMF.DataFalta = P.DataSumario.Date
                LMF.Save()
                ' A newly inserted parent cannot have type rows yet, so one is created directly
                ' without a lookup.
                If Pk_LinhaMatriculaFalta = 0 Then
                    Dim TempTipoFalta As New DAL.TempoTipoFaltum(0)
                    TempTipoFalta.Fk_LinhaMatriculaFalta = LMF.Pk_LinhaMatriculaFalta
                    TempTipoFalta.Fk_TipoFalta = Tipo
                    TempTipoFalta.Tempo = LectivoSumario.Tempo
                    TempTipoFalta.Save()

                Else
                    ' For an existing parent, the type row for this Tempo is updated if present
                    ' and inserted otherwise, so each parent and Tempo ends up with a type row.
                    DS = DAL.DB.Select().From(DAL.TempoTipoFaltum.Schema).
                                    Where(DAL.TempoTipoFaltum.Columns.Fk_LinhaMatriculaFalta).IsEqualTo(Pk_LinhaMatriculaFalta).And(DAL.TempoTipoFaltum.Columns.Tempo).IsEqualTo(LectivoSumario.Tempo).ExecuteDataSet
                    If DS.Tables(0).Rows.Count = 0 Then
                        Dim TempTipoFalta As New DAL.TempoTipoFaltum(0)
                        TempTipoFalta.Fk_LinhaMatriculaFalta = LMF.Pk_LinhaMatriculaFalta
                        TempTipoFalta.Fk_TipoFalta = Tipo
                        TempTipoFalta.Tempo = LectivoSumario.Tempo
                        TempTipoFalta.Save()
                    Else
                        Dim Ttf As New DAL.TempoTipoFaltum(CInt(DS.Tables(0).Rows(0)("Pk_TempoTipoFalta")))
                        Ttf.Fk_TipoFalta = Tipo
                        Ttf.Save()
                    End If
                End If


            End If
        Next

        'Elimina LinhasMatriculaFaltas que não têm tipos faltas associadas
        For k As Integer = 0 To LFal.Count - 1
            ' Deletes a parent when no type rows remain for it, or when the first returned key is
            ' null, leaving no day-level absence without a Tempo entry.
            Dim DS2 As DataSet = DAL.DB.Select(DAL.TempoTipoFaltum.Columns.Pk_TempoTipoFalta).From(DAL.TempoTipoFaltum.Schema).Where(DAL.TempoTipoFaltum.Columns.Fk_LinhaMatriculaFalta).IsEqualTo(LFal(k)).ExecuteDataSet
            If DS2.Tables(0).Rows.Count = 0 Then
                DAL.LinhaMatriculaFaltum.Delete(LFal(k))
            Else
                If DS2.Tables(0).Rows(0)(0) Is DBNull.Value Then DAL.LinhaMatriculaFaltum.Delete(LFal(k))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the key of the first absence row for the enrolment line on that date, or 0 when
    ''' there is none or it is null; GravaMarcacaoFaltasAlunos treats 0 as "insert new".
    ''' </summary>
    Public Function DaIDLinhaMatriculaFalta(ByVal IDLinhaMatricula As Integer, ByVal Data As Date) As Integer
        Dim Sql As String

        Sql = DAL.DB.Select(DAL.LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta).From(DAL.LinhaMatriculaFaltum.Schema).BuildSqlStatement

        Sql += "WHERE (" & DAL.LinhaMatriculaFaltum.Columns.Fk_LinhaMatricula & " = " & IDLinhaMatricula & ")" & " AND " &
                "(" & DAL.LinhaMatriculaFaltum.Columns.DataFalta & " = CONVERT(DATETIME,'" & Data.ToString("dd-MM-yyyy") & "',105))" & " "
        Dim DS As DataSet = New UtilService().GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, Sql)
        If DS.Tables(0).Rows.Count = 0 Then Return 0
        If DS.Tables(0).Rows(0)(0) Is DBNull.Value Then Return 0
        Return CInt(DS.Tables(0).Rows(0)(0))

    End Function
    ''' <summary>
    ''' Escreve registo de sumario apagado do professor e faz delete em cascade
    ''' </summary>
    ''' <param name="IDSumario"></param>
    ''' <remarks></remarks>
    Public Sub ApagaSumarioWeb(ByVal IDSumario As Integer, ByVal DataInicio As Date, ByVal DataFim As Date, ByVal IDUtilizador As Integer, ByVal TipoUtilizador As String, ByVal EnderecoIP As String)

        ' The deletion record is written first, then the documents linked to the summary are
        ' removed.
        GuardaRegistoSumarioApagado(IDSumario, IDUtilizador, TipoUtilizador, EnderecoIP)

        DALIMAGENS.DocumentosSumariosRecorrente.Delete(DALIMAGENS.DocumentosSumariosRecorrente.Columns.Fk_Sumario, IDSumario)

        ' The summary's professor, discipline, turma and oferta are read before the delete so they
        ' can still be passed to the numbering call afterwards.
        Dim P As New DAL.ProfessorSumario(IDSumario)
        Dim IDProfessor, IDDisciplina, IDTurma, IDOfertaTurno As Integer

        IDProfessor = P.Fk_Professor
        IDDisciplina = P.Fk_Disciplina
        IDTurma = P.Fk_Turma
        IDOfertaTurno = P.Fk_OfertaTurno

        DAL.ProfessorSumario.Delete(IDSumario)

        Dim ListaIDOfertaTurno As New List(Of Integer)
        ListaIDOfertaTurno.Add(IDOfertaTurno)

        Dim PS As New ProfessorService

        ' Only the deleted summary's oferta is passed, together with the caller's date range.
        PS.GravaNumeracaoSumarios(DataInicio, DataFim, IDProfessor, ListaIDOfertaTurno, IDDisciplina, IDTurma)
    End Sub

    ''' <summary>
    ''' Retorna lista de sumários para apresentação na WEB
    ''' </summary>
    ''' <param name="DataInicio"></param>
    ''' <param name="DataFim"></param>
    ''' <param name="ListaIDOfertaTurno"></param>
    ''' <param name="IDDisciplina"></param>
    ''' <param name="IDTurma"></param>
    ''' <param name="IDProfessor">0 traz todos. Qq id traz para Professor</param>
    ''' <param name="OrdemNaturalModulos"></param>
    ''' <returns></returns>
    ''' <remarks>Diz se é bloco ou não (SumarioAulasConjuntas)</remarks>
    Public Function DaListaSumariosWeb(ByVal DataInicio As Date, ByVal DataFim As Date, ByVal ListaIDOfertaTurno As List(Of Integer), ByVal IDDisciplina As Integer, ByVal IDTurma As Integer, ByVal IDProfessor As Integer, ByVal OrdemNaturalModulos As Boolean) As List(Of DTOsumariosAnteriores)
        ' Builds one display entry per summary of a discipline and turma between two dates, for
        ' any of the given ofertas, with newest first.
        Dim ListaSumarios As New List(Of DTOsumariosAnteriores)
        Dim DT As DataTable
        Dim strIN As String = UtilService.BuildIN(ListaIDOfertaTurno, "")
        Dim Total As Integer

        Dim StrSql As String = DAL.DB.Select(DAL.ProfessorSumario.Columns.Pk_ProfessorSumario,
            DAL.ProfessorSumario.Columns.DataSumario,
            DAL.AnoLectivoTempoLectivo.Columns.Tempo,
            DAL.AnoLectivoTempoLectivo.Columns.HoraInicio,
            DAL.AnoLectivoTempoLectivo.Columns.HoraTermo,
            DAL.ProfessorSumario.Columns.NumeroSumario,
            DAL.ProfessorSumario.Columns.DescricaoSumario,
            DAL.ProfessorSumario.Columns.DataGravacao,
            DAL.ProfessorSumario.Columns.Fk_DistribuicaoModulo,
            DAL.ProfessorSumario.Columns.Fk_Professor,
            DAL.Tables.ProfessorSumario & "." & DAL.ProfessorSumario.Columns.HoraInicio & " AS InicioSumario ",
            DAL.Tables.ProfessorSumario & "." & DAL.ProfessorSumario.Columns.HoraFim & " AS FimSumario ",
            DAL.Tables.ProfessorSumario & "." & DAL.ProfessorSumario.Columns.SumarioAulasConjuntas & " AS SumarioAulasConjuntas "
            ).From(DAL.ProfessorSumario.Schema).
              InnerJoin(DAL.AnoLectivoTempoLectivo.Pk_AnoLectivoTempoLectivoColumn, DAL.ProfessorSumario.Fk_TempoLectivoColumn).BuildSqlStatement

        ' The date range is inclusive at both ends because BETWEEN is used, and both bounds are
        ' formatted for CONVERT style 105.
        StrSql += "WHERE (" & DAL.ProfessorSumario.Columns.Fk_Disciplina & " = " & IDDisciplina & ")" & " AND " &
        "(" & DAL.ProfessorSumario.Columns.DataSumario & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105))" & " AND " &
        "(" & DAL.ProfessorSumario.Columns.Fk_OfertaTurno & " IN " & strIN & ") AND " &
        "(" & DAL.ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "

        ' IDProfessor 0 leaves out the professor filter and returns summaries from all professors.
        If Not IDProfessor = 0 Then
            StrSql += "AND " &
            "(" & DAL.ProfessorSumario.Columns.Fk_Professor & " = " & IDProfessor & ") "
        End If


        ' Sorts by date and then Tempo, both descending, which the positional numbering below
        ' depends on.
        StrSql += "ORDER BY " & DAL.ProfessorSumario.Columns.DataSumario & " DESC, " & DAL.AnoLectivoTempoLectivo.Columns.Tempo & " DESC"
        DT = New UtilService().GetDataSet(SubsonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, StrSql).Tables(0)
        DT.UnNullify()

        Total = DT.Rows.Count
        Dim c As Integer = 0
        For Each Row As DataRow In DT.Rows

            Dim StrTempo As String = ""
            Dim StrDia, StrHoraInicio, StrHoraTermo, StrSumarioAulaConjunta, StrDescricaoSumario, StrDataGravacao As String
            ' The hours shown come from the summary's own columns (aliased InicioSumario and
            ' FimSumario), not from the time slot's HoraInicio and HoraTermo.
            StrHoraInicio = Row("InicioSumario")
            StrHoraTermo = Row("FimSumario")
            StrSumarioAulaConjunta = Row("SumarioAulasConjuntas")


            StrDia = Row("DataSumario")
            StrDataGravacao = Row("DataGravacao")
            StrDescricaoSumario = Row("DescricaoSumario")
            ' With a professor filter, the number is derived from position: rows are newest first,
            ' so with 3 rows the numbers are 3, 2 and 1. Without the filter, the stored
            ' NumeroSumario is shown instead.
            If Not IDProfessor = 0 Then
                StrTempo = Total - c
                c += 1
            Else
                StrTempo = Row("NumeroSumario")
            End If

            Dim StrLinha As String

            ' Layout: date, then "start - end" on the next line, then the summary number, then a
            ' blank line and the save date.
            StrLinha = StrDia & vbCrLf & StrHoraInicio & " - " & StrHoraTermo

            StrLinha += vbCrLf & "Sumário Nº : " & StrTempo

            StrLinha += vbCrLf & vbCrLf & StrDataGravacao

            ListaSumarios.Add(New DTOsumariosAnteriores(CInt(Row("Pk_ProfessorSumario")), CInt(Row("FK_Professor")), StrLinha, StrDescricaoSumario, StrSumarioAulaConjunta))


        Next

        Return ListaSumarios

    End Function

#End Region

#Region "Actas Equipa Pedagógica"
    ''' <summary>
    ''' Apaga Ata e todos os membros da Equipa Pedagógica associados
    ''' </summary>
    ''' <param name="IDActa"></param>
    ''' <remarks></remarks>
    Public Sub ApagaActasEquipaPedagogica(ByVal IDActa As Integer, ByVal ActaDireccaoCurso As Boolean)

        ' Child rows (other elements and agenda items) are deleted before the acta itself; the
        ' flag chooses between the course-direction tables and the pedagogical-team tables.
        If ActaDireccaoCurso Then
            DAL.ActasDireccaoCursoOutrosElemento.Delete(DAL.ActasDireccaoCursoOutrosElemento.Columns.Fk_ActaDireccaoCurso, IDActa)
            DAL.ActasDireccaoCursoOrdemTrabalho.Delete(DAL.ActasDireccaoCursoOrdemTrabalho.Columns.Fk_ActaDireccaoCurso, IDActa)
            DAL.ActasDireccaoCurso.Delete(IDActa)
        Else
            DAL.EquipaPedagogicaActasOutrosElemento.Delete(DAL.EquipaPedagogicaActasOutrosElemento.Columns.Fk_EquipaPedagogicaActas, IDActa)
            DAL.EquipaPedagogicaActasOrdemTrabalho.Delete(DAL.EquipaPedagogicaActasOrdemTrabalho.Columns.Fk_EquipaPedagogicaActas, IDActa)
            DAL.EquipaPedagogicaActa.Delete(IDActa)
        End If

    End Sub

    ''' <summary>
    ''' Returns a course's course-direction actas ordered by date ascending, resolving the
    ''' president's and secretary's names through DALIDENT.Professor for each row.
    ''' </summary>
    Public Function DaListaActasDireccaoCurso(ByVal IDCurso As Integer) As List(Of DTOActasEquipaPedagogica)

        Dim Lista As New List(Of DTOActasEquipaPedagogica)
        Dim Ds As DataSet
        Dim ID As Integer

        Ds = DAL.DB.Select().From(DAL.ActasDireccaoCurso.Schema).
            Where(DAL.ActasDireccaoCurso.Columns.Fk_Curso).IsEqualTo(IDCurso).OrderAsc(DAL.ActasDireccaoCurso.Columns.Data).ExecuteDataSet


        For Each Row As DataRow In Ds.Tables(0).Rows

            Dim strPresidente, strSecretario As String
            Dim P, S As DALIDENT.Professor
            P = New DALIDENT.Professor(Row("FK_Presidente"))
            S = New DALIDENT.Professor(Row("FK_Secretario"))

            strPresidente = P.Nome
            strSecretario = S.Nome
            ID = CInt(Row("Pk_ActaDireccaoCurso"))

            Dim bloq As Boolean = False
            ' A null ActaBloqueada is treated as not locked.
            If Not Row("ActaBloqueada") Is DBNull.Value Then bloq = CBool(Row("ActaBloqueada"))

            Lista.Add(New DTOActasEquipaPedagogica(ID,
                                                   CStr(Row("Data")),
                                                   CStr(Row("Hora")),
                                                   CInt(Row("FK_Presidente")),
                                                   strPresidente,
                                                   CInt(Row("FK_Secretario")),
                                                   strSecretario,
                                                   bloq)
                                                    )
        Next

        Return Lista

    End Function

#End Region

End Class
End Namespace
