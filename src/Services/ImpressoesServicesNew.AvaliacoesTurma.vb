' Builds a printable DataTable of one class's students with absences and a grade per discipline,
' plus a notes column, the process number and a legend. All data is fetched in bulk up front:
' enrollments of the class, absence counts per enrollment line and type, the adaptation chain
' (student record, its disciplines, their modules), identity records, the situation of each
' enrollment line, and module grades. The method then walks every enrollment row and, inside it,
' every entry of lDisc, filtering the in-memory tables so no query runs inside the loops. Each
' discipline always contributes exactly three cells, which keeps the row aligned with the FJ/FI/CF
' columns.
Imports RecorrenteService.Services
Imports System.Linq
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs
Imports SubSonic

Namespace Services
Partial Public Class ImpressoesServicesNew
    Public Function DaListaAvaliacoesAlunosTurma(lDisc As List(Of DTODisciplinasDaTurma), idTurma As Integer, periodo As Integer, anoLectivo As Integer, inicio As DateTime, fim As DateTime, nOrdem As Boolean, faltasacumuladas As Boolean, semNotasEquivalencia As Boolean, podeLancarNegativas As Boolean, Optional soPresenciais As Boolean = False) As DataTable
        '
        'Prepara DataTable para receber os dados
        '
        Dim uService As New UtilService
        ' The layout fixes the row shape: two identity cells, three cells per discipline, then
        ' Averbamentos and Num_Processo. The per-discipline loop adds three cells for every lDisc
        ' entry, so Rows.Add accepts the array only when lDisc holds at most ten entries.
        Dim dtRes As New DataTable
        dtRes.Columns.Add("Num_Matricula", GetType(Integer))
        dtRes.Columns.Add("Nome", GetType(String))
        For I As Integer = 1 To 10
            dtRes.Columns.Add("FJ" & I, GetType(String))
            dtRes.Columns.Add("FI" & I, GetType(String))
            ' CF holds the grade text of the discipline, FJ the count of absence type 4 and FI the
            ' count of type 1, filled in that order further down.
            dtRes.Columns.Add("CF" & I, GetType(String))
        Next
        dtRes.Columns.Add("Averbamentos", GetType(String))
        dtRes.Columns.Add("Num_Processo", GetType(String))

        '
        'Inicializa Variáveis
        '
        Dim uTurma = New Turma(idTurma)
        '
        'Prepara a Lista de Disciplinas
        '
        Dim lDisciplinas = lDisc.Distinct("FK_Disciplina")
        '
        'Obtém os alunos que frequentam essa turma, para nao correr querie 
        '
        Dim qMatriculas = DB.Select("DISTINCT " & Matricula.Columns.Pk_Matricula, Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma).From(Matricula.Schema).
                         InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn).
                         InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn).
                         InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).
                         InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).
                         InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).
                         Where(Turma.Columns.Pk_Turma).IsEqualTo(idTurma)
        ' This only narrows which enrollments are listed, to those having a line with situation 6.
        ' The later line queries still read every line of those enrollments, so other situations,
        ' such as 7, can still appear per discipline.
        If soPresenciais Then
            qMatriculas.And(LinhaMatricula.Columns.Fk_SituacaoMatricula).IsEqualTo(6)
        End If

        ' DISTINCT over enrollment, student and order number gives one row per enrollment even
        ' though the joins produce one row per enrollment line.
        Dim dtMatriculas As DataTable = qMatriculas.ExecuteDataSet.Tables(0)

        Dim lIDAlunos = dtMatriculas.Distinct(Matricula.Columns.Fk_Aluno)
        Dim lIDMatriculas = dtMatriculas.Distinct(Matricula.Columns.Pk_Matricula)

        ' This is raw SQL rather than a SubSonic query so that the IN list and the date filter can
        ' be appended as text. The result columns are line id, absence type and count, and the
        ' count is later read by position 2.
        Dim qFaltas As String = DB.Select(LinhaMatricula.Columns.Pk_LinhaMatricula, TempoTipoFaltum.Columns.Fk_TipoFalta, "COUNT(" & LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta & ")") _
               .From(LinhaMatricula.Schema) _
               .InnerJoin(LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
               .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
               .BuildSqlStatement() & " Where " & LinhaMatricula.Columns.Fk_Matricula & " IN " & UtilService.BuildIN(lIDMatriculas, "")
        If Not faltasacumuladas Then
            ' Dates are embedded as dd-MM-yyyy text and read back with SQL Server style 105
            ' (dd-mm-yyyy).
            qFaltas &= " AND " & LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & inicio.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105) AND " & LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & fim.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "', 105)"
        End If
        ' Only types 1 and 4 are kept. Grouping by line and type leaves at most one row per pair,
        ' which is why the loop reads only the first match.
        qFaltas &= " AND " & TempoTipoFaltum.Columns.Fk_TipoFalta & " IN (1, 4) GROUP BY " & LinhaMatricula.Columns.Pk_LinhaMatricula & ", " & TempoTipoFaltum.Columns.Fk_TipoFalta

        ' Each query runs only once. Every student row below filters these tables in memory
        ' instead.
        Dim dtFaltas As DataTable = uService.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, qFaltas).Tables(0)

        ' The adaptation chain is loaded level by level. Each query's IN list comes from the
        ' distinct keys of the previous result: students, then adaptation records, then their
        ' disciplines, then their modules.
        Dim qAdaptacao As String = DB.Select().From(HabilitacoesRecorrente.Schema).BuildSqlStatement() & " WHERE (" & HabilitacoesRecorrente.Columns.Fk_Aluno & " IN " & UtilService.BuildIN(lIDAlunos, "") & ") "
        Dim listAdaptacao As List(Of HabilitacoesRecorrente) = (New InlineQuery("SubSonicProviderInovarRecorrente").ExecuteAsCollection(Of HabilitacoesRecorrenteCollection)(qAdaptacao)).GetList()
        Dim ldistinctAdaptacao = listAdaptacao.Distinct(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente)

        'obtem disciplinas adaptadas
        Dim qAdaptacaoDisc As String = DB.Select().From(HabilitacoesRecorrenteDisciplina.Schema).BuildSqlStatement() & " WHERE (" & HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente & " IN " & UtilService.BuildIN(ldistinctAdaptacao, "") & ") "
        Dim listAdaptacaoDisc As List(Of HabilitacoesRecorrenteDisciplina) = (New InlineQuery("SubSonicProviderInovarRecorrente").ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection)(qAdaptacaoDisc)).GetList()
        Dim ldistinctAdaptacaoDisc = listAdaptacaoDisc.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)

        'obtem modulos adaptados
        Dim qAdaptacaoDiscMod As String = DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema).BuildSqlStatement() & " Where (" & HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas & " In " & UtilService.BuildIN(ldistinctAdaptacaoDisc, "") & ") "
        ' When set, modules flagged with a non-zero NotaEquivalencia are dropped. Those
        ' disciplines then fall back to the no-module path and show "--".
        If semNotasEquivalencia Then
            qAdaptacaoDiscMod = qAdaptacaoDiscMod & " and " & HabilitacoesRecorrenteDisciplinasModulo.Columns.NotaEquivalencia & " = 0"
        End If
        Dim listAdaptacaoDiscMod As List(Of HabilitacoesRecorrenteDisciplinasModulo) = (New InlineQuery("SubSonicProviderInovarRecorrente").ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection)(qAdaptacaoDiscMod)).GetList()


        'Obtém processos dos alunos
        Dim qProcessos As String = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).BuildSqlStatement() & " Where (" & DALIDENT.IdentAluno.Columns.Pk_IdentAluno & " IN " & UtilService.BuildIN(lIDAlunos, "") & ") "
        ' The identity records supply the name and process number of each student, matched by
        ' student id.
        Dim listProcessos As List(Of DALIDENT.IdentAluno) = (New InlineQuery("SubSonicProviderIdentificacao").ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection)(qProcessos)).GetList()

        'trata transferidos
        Dim qTransf As String = DB.Select(OfertaCurricular.Columns.Fk_MatrizCurricular, LinhaMatricula.Columns.Fk_Matricula, LinhaMatricula.Columns.Pk_LinhaMatricula, LinhaMatricula.Columns.Fk_SituacaoMatricula, LinhaMatricula.Columns.DataSituacao) _
                                    .From(LinhaMatricula.Schema) _
                                    .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                    .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                    .BuildSqlStatement() & " Where (" & LinhaMatricula.Columns.Fk_Matricula & " IN " & UtilService.BuildIN(lIDMatriculas, "") & ") "
        ' This table gives, per enrollment and curricular matrix, the line id and its situation
        ' and date. It drives both the absence lookup and the AM/TR/EF overrides.
        Dim dtTransfLinhaMatricula As DataTable = uService.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, qTransf).Tables(0)

        Dim lIDLinhaMatricula = dtTransfLinhaMatricula.Distinct(LinhaMatricula.Columns.Pk_LinhaMatricula)

        'obtém disciplinas dos alunos
        Dim dtLMD As DataTable = DB.Select(LinhaMatricula.Columns.Fk_Matricula, LinhaMatriculaModulo.Columns.Fk_Modulo, LinhaMatriculaModulo.Columns.Nota, _
                                                        MatrizCurricular.Columns.Fk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar) _
                                   .From(LinhaMatricula.Schema) _
                                   .InnerJoin(LinhaMatriculaModulo.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
                                   .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                   .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                   .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                   .Where(LinhaMatricula.Columns.Fk_Matricula).In(lIDMatriculas) _
                                   .ExecuteDataSet.Tables(0)

        'Carrega todas as Alíneas
        Dim listAlineas As List(Of InovarRecorrenteDAL.DAL.Alinea) = New AlineasService().ListAlineas
        ' This collects every alínea whose code replaced a grade, so the legend lists only codes
        ' that appear in the report.
        Dim listAlineasTT As New List(Of InovarRecorrenteDAL.DAL.Alinea)
        '
        'Ciclo para percorrer todos os alunos da turma
        '
        For Each r As DataRow In dtMatriculas.Rows
            Dim celulas As New List(Of String)
            Dim F As Integer = r.Item(Matricula.Columns.Fk_Aluno)
            Dim M As Integer = r.Item(Matricula.Columns.Pk_Matricula)
            ' The order number is written as the first cell, so the Num_Matricula column and the
            ' sort on it carry the class order number.
            Dim numeroOrdem As Integer = r.Item(Matricula.Columns.NumeroOrdemTurma)

            ' Only the first adaptation record of the student is used. Without one, the student is
            ' skipped unless podeLancarNegativas is set.
            Dim adaptacao As HabilitacoesRecorrente = listAdaptacao.Find(Function(M1) M1.Fk_Aluno = F)
            'MANDA ESTE ALUNO FORA!!!
            If adaptacao Is Nothing And Not podeLancarNegativas Then
                Continue For
            End If


            'Carrega Identificação do Aluno já que existe
            Dim Iden As DALIDENT.IdentAluno = listProcessos.Find(Function(M1) M1.Pk_IdentAluno = F)

            'Adiciona celulas à linha preenchida
            celulas.Add(numeroOrdem)
            celulas.Add(Iden.Nome)

            'Tratar transferencia
            Dim aluTRF As Boolean = False
            ' The 1900-01-01 value marks that no situation date was seen yet. Each discipline with
            ' situation 2, 3 or 4 overwrites it, whatever the date, so the last such discipline
            ' determines the date shown in Averbamentos.
            Dim daTrf As Date = New Date(1900, 1, 1)
            '
            'Corre todas as disciplinas atribuindo notas em listas auxialiares
            '
            For Each Dd In lDisc
                Dim ano As Integer = 0
                Dim sigla As String = ""

                'tenho que saber o ano da disciplina para o aluno
                Dim rowsLMD() As DataRow = dtLMD.Select(LinhaMatricula.Columns.Fk_Matricula & " = " & M & " AND " & MatrizCurricular.Columns.Fk_Disciplina & " = " & Dd.FK_Disciplina & " AND " & MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " = " & Dd.FK_GrupoOpcaoDisciplinar)

                ' When the student has no adaptation, which is reachable only with
                ' podeLancarNegativas, any adaptation discipline with the same discipline id
                ' matches, including one from another student.
                Dim modulodisciplina As HabilitacoesRecorrenteDisciplina = listAdaptacaoDisc.Find(Function(M1) M1.fk_disciplina = Dd.FK_Disciplina AndAlso (adaptacao Is Nothing OrElse M1.Fk_HabilitacoesRecorrente = adaptacao.Pk_HabilitacoesRecorrente))
                If modulodisciplina Is Nothing Then
                    ' These three placeholders replace FJ, FI and CF, so no absences are looked up
                    ' for this discipline.
                    celulas.AddRange({"--", "--", "--"})
                    Continue For 'PODE DAR PROBLEMA SE O UTILIZADOR POR UMAS ALUNOS TER DISCIPLINA E OUTRAS NAO...
                Else
                    Dim listmodulos As List(Of HabilitacoesRecorrenteDisciplinasModulo) = listAdaptacaoDiscMod.FindAll(Function(M1) M1.fk_HabilitacoesRecorrenteDisciplinas = modulodisciplina.Pk_HabilitacoesRecorrenteDisciplinas)

                    If podeLancarNegativas Then
                        ' The module number comes from how many modules exist and the class's
                        ' Fk_Ano. For example, with 9 rows, Fk_Ano 16 and periodo 2, the module is
                        ' 2 + 6 = 8. Any other count or year leaves ano at 0.
                        Select Case rowsLMD.Length
                            Case 3 'Nao tem X Disciplinas
                                ano = periodo
                            Case 6
                                Select Case uTurma.Fk_Ano
                                    Case 14
                                        ano = periodo
                                    Case 15, 16
                                        ano = periodo + 3
                                End Select
                            Case 9
                                Select Case uTurma.Fk_Ano
                                    Case 14
                                        ano = periodo
                                    Case 15
                                        ano = periodo + 3
                                    Case 16
                                        ano = periodo + 6
                                End Select
                        End Select
                        ' The grade is the Nota of the first row whose Fk_Modulo equals the
                        ' computed module number.
                        sigla = rowsLMD.FirstOrDefault(Function(x) x.Try(Of Integer)(LinhaMatriculaModulo.Columns.Fk_Modulo) = ano).Try(LinhaMatriculaModulo.Columns.Nota)
                    Else
                        ' MinValue remains when no module is found. It is earlier than any inicio
                        ' and differs from 1900-01-01, so the check below then prints three "--"
                        ' cells.
                        Dim dataNota As Date = Date.MinValue

                        ' This is the same module-number rule as above, but counted on the
                        ' student's adapted modules instead of the grade rows.
                        Select Case listmodulos.Count
                            Case 3 'Nao tem X Disciplinas
                                ano = periodo
                            Case 6
                                Select Case uTurma.Fk_Ano
                                    Case 14
                                        ano = periodo
                                    Case 15, 16
                                        ano = periodo + 3
                                End Select
                            Case 9
                                Select Case uTurma.Fk_Ano
                                    Case 14
                                        ano = periodo
                                    Case 15
                                        ano = periodo + 3
                                    Case 16
                                        ano = periodo + 6
                                End Select
                        End Select

                        Dim modulo As HabilitacoesRecorrenteDisciplinasModulo = listmodulos.Find(Function(M1) M1.fk_modulo = ano)
                        If Not modulo Is Nothing Then
                            sigla = modulo.Nota
                            dataNota = modulo.DataNota
                            ' A grade of "0" with an alínea is shown as that alínea's sigla. The
                            ' alínea is remembered so the legend can explain it.
                            If sigla = "0" And Not modulo.Fk_Alinea = 0 Then 'vamos lá buscar a alinea!! Isto normalmente é para as disciplinas
                                Dim alinea As InovarRecorrenteDAL.DAL.Alinea = listAlineas.Find(Function(M1) M1.pk_alinea = modulo.Fk_Alinea)
                                sigla = alinea.Sigla
                                listAlineasTT.Add(alinea)
                            End If
                        End If

                        ' Grades dated before the start of the period are hidden. 1900-01-01 is
                        ' exempt, so modules carrying that date still show their grade.
                        If dataNota < inicio And Not dataNota = New Date(1900, 1, 1) Then 'SE A DATA FOR MENOR QUE O INICE NÃO APRESENTA NADA!
                            celulas.AddRange({"--", "--", "--"})
                            Continue For 'PODE DAR PROBLEMA SE O UTILIZADOR POR UMAS ALUNOS TER DISCIPLINA E OUTRAS NAO...
                        End If
                    End If


                End If

                'obter as faltas do aluno na linha da matricula respectiva
                Dim rowsLM() As DataRow = dtTransfLinhaMatricula.Select(LinhaMatricula.Columns.Fk_Matricula & " = " & M & " AND " & OfertaCurricular.Columns.Fk_MatrizCurricular & " = " & Dd.FK_MatrizCurricular)
                Dim lineamatricula As Integer = 0
                If rowsLM.Length > 0 Then
                    lineamatricula = rowsLM(0).Item(LinhaMatricula.Columns.Pk_LinhaMatricula)

                    ' Annulment (2), transfer (3) and exclusion for absences (4) replace the grade
                    ' with AM, TR or EF only when dated on or before the end date. Only a transfer
                    ' sets aluTRF.
                    Select Case CInt(rowsLM(0).Item(LinhaMatricula.Columns.Fk_SituacaoMatricula))
                        Case 2  'anulou
                            daTrf = CType(rowsLM(0).Item(LinhaMatricula.Columns.DataSituacao), Date)
                            If daTrf.Date <= fim.Date Then
                                sigla = "AM"
                            End If
                        Case 3  'transferiu
                            daTrf = CType(rowsLM(0).Item(LinhaMatricula.Columns.DataSituacao), Date)
                            If daTrf.Date <= fim.Date Then
                                sigla = "TR"
                                aluTRF = True
                            End If
                        Case 4  'excluido por faltas
                            daTrf = CType(rowsLM(0).Item(LinhaMatricula.Columns.DataSituacao), Date)
                            If daTrf.Date <= fim.Date Then
                                sigla = "EF"
                            End If
                    End Select

                End If
                '
                'Obter as faltas
                '
                Dim qFI() As DataRow = dtFaltas.Select(LinhaMatricula.Columns.Pk_LinhaMatricula & " = " & lineamatricula & " AND " & TempoTipoFaltum.Columns.Fk_TipoFalta & " = 1")
                Dim qFJ() As DataRow = dtFaltas.Select(LinhaMatricula.Columns.Pk_LinhaMatricula & " = " & lineamatricula & " AND " & TempoTipoFaltum.Columns.Fk_TipoFalta & " = 4")
                Dim FI As Integer = 0
                Dim FJ As Integer = 0
                If qFI.Length > 0 Then
                    ' Position 2 is the COUNT column of the absence query.
                    FI = qFI(0).Item(2)
                End If
                If qFJ.Length > 0 Then
                    FJ = qFJ(0).Item(2)
                End If
                ' Zero counts are passed to IfZeroReturnVal with "--".
                celulas.Add(uService.IfZeroReturnVal(FJ, "--"))
                celulas.Add(uService.IfZeroReturnVal(FI, "--"))

                '
                'Adiciona as notas às colunas
                '
                '
                'Tratar nota
                '
                If soPresenciais And rowsLM.Length > 0 Then
                    If CInt(rowsLM(0).Item(LinhaMatricula.Columns.Fk_SituacaoMatricula)) = 7 Then
                        celulas.Add("NP")
                    Else
                        If IsNumeric(sigla) Then
                            ' Numeric text such as "14" goes through CInt and IfZeroReturnVal.
                            ' Codes such as "TR" or an alínea sigla are written as they are, and
                            ' "" remains when nothing was found.
                            celulas.Add(uService.IfZeroReturnVal(CInt(sigla), "--"))
                        Else
                            celulas.Add(sigla)
                        End If
                    End If
                Else
                    If IsNumeric(sigla) Then
                        celulas.Add(uService.IfZeroReturnVal(CInt(sigla), "--"))
                    Else
                        celulas.Add(sigla)
                    End If

                End If
            Next

            '
            'AVERBAMENTOS DO NR
            '
            Dim anulou As Boolean = EAnulacaoAverbamento(M, fim.Date)
            Dim excluidoFaltas As Boolean = EExcluidoPorFaltasAverbamento(M, fim.Date)

            'preenche com transferido, ainda que isto tb aconteça quando entra outro aluno quando o aluno se desloca para outro sitio, mas neste caso khá outros campos
            Dim temtrf As String = New UtilService().IfDefaultDataReturnVal(daTrf, "")
            Dim infoTransf = ""
            If Not temtrf = "" Then
                infoTransf = " - " & temtrf
            End If

            ' The order sets priority: a transfer before the end date wins over an annulment,
            ' which wins over exclusion for absences. The date suffix is shared by all three.
            If aluTRF Then
                celulas.Add("Transferido" & infoTransf)
            ElseIf anulou Then
                celulas.Add("Anulou Matricula" & infoTransf)
            ElseIf excluidoFaltas Then
                celulas.Add("Excluido Faltas" & infoTransf)
            Else
                celulas.Add("")
            End If
            '
            'NUMERO DO PROCESSO
            '
            celulas.Add(Iden.NumeroProcesso)
            '
            'Adiciona a celula ao DataTable
            '
            dtRes.Rows.Add(celulas.ToArray)

        Next
        Dim Legenda As String = ""
        ' The collected alíneas are de-duplicated with default equality and ordered by sigla. Each
        ' one becomes a "sigla - descrição; " entry.
        For Each al In listAlineasTT.Distinct().OrderBy(Of String)(Function(m1) m1.Sigla)
            Legenda = Legenda & al.Sigla & " - " & al.Descricao & "; "
        Next

        '
        'Adiciona aqui legenda
        '
        dtRes.AddColumn("Legenda", Legenda)

        '
        'Ordena por nome
        '
        Dim v As DataView
        ' nOrdem sorts by the Num_Matricula column, which holds the class order number. Otherwise
        ' the rows are sorted by name.
        If nOrdem Then
            v = dtRes.Sort("Num_Matricula", True)
        Else
            v = dtRes.Sort("Nome", True)
        End If
        Return v.ToTable
    End Function

End Class
End Namespace
