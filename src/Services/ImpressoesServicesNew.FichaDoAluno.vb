' Builds DataTables for student report printing: a photo table, a biographical record that pivots
' up to four enrolments per subject into numbered column blocks, and an information sheet with
' nine module grades and two absence counts per subject for one class and school year. Each public
' method runs its own SubSonic queries, then copies the results into a DataTable with fixed
' columns that a report can bind to. No state is shared between calls, so the methods can be
' called in any order. The two private helpers check whether every line of one enrolment is in a
' given state with origin AverbamentoFaltas.
Imports System.ServiceModel
Imports RecorrenteService.Model
Imports InovarServices.Classes
Imports RecorrenteService.Services.Utils
Imports InovarServices.Classes.Model
Imports InovarRecorrenteDAL.DAL
Imports SubSonic
Imports InovarRecorrenteDAL
Imports InovarServices.Services.Utils
Imports InovarMais.Core.Extensions.Dates
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports RecorrenteService.Services.Classes
Imports InovarServices.Utils
Imports System.Transactions
Imports RecorrenteService.Services.Utils.RelatoriosNew
Imports InovarMais.Core.Extensions.Strings
Imports InovarRecorrenteDAL.ItemsDAL
Imports InovarServices.Services.Classes.DTO
Imports RecorrenteService.Model.Classes
Imports RecorrenteService.Services.Utils.Recorrente
Imports System.Web
Imports RecorrenteService.Services.Output
Imports RecorrenteService.Services.Model
Imports InovarServices.Classes.Reports
Imports InovarServices.Utils.EnumsNS


Namespace Services

Partial Public Class ImpressoesServicesNew

#Region "Módulos"

    ''' <summary>
    ''' Returns True only when every enrolment line of idMatricula is Excluido, has a DataEstado on
    ''' or after DataReferencia (comparing dates only) and has origin AverbamentoFaltas. AndAlso
    ''' short-circuits, so DataEstado and OrigemEstado are read only on lines already in the
    ''' Excluido state. Example: three lines, two matching and one still active gives 2 ≠ 3, so the
    ''' result is False.
    ''' </summary>
    Private Function EExcluidoPorFaltasAverbamento(ByVal idMatricula As Integer, ByVal DataReferencia As DateTime) As Boolean
        Dim Linhas As List(Of LinhaMatricula) = New LinhaMatriculaCollection().Where(LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load().GetList
        Dim linhasExcluidas As List(Of LinhaMatricula) = Linhas.FindAll(Function(f) f.EstadoMatricula = EstadosMatricula.Excluido.ToDescription _
                                                                             AndAlso f.DataEstado.Value.Date >= DataReferencia.Date _
                                                                             AndAlso f.OrigemEstado.Value = OrigemEstado.AverbamentoFaltas.ToDescription)
        ' An enrolment with no lines gives 0 = 0, so the result is True.
        Return Linhas.Count = linhasExcluidas.Count
    End Function

    ''' <summary>
    ''' Same rule as EExcluidoPorFaltasAverbamento but for the Anulado state: True only when all
    ''' lines match, which includes an enrolment with no lines.
    ''' </summary>
    Private Function EAnulacaoAverbamento(ByVal idMatricula As Integer, ByVal DataReferencia As DateTime) As Boolean
        Dim Linhas As List(Of LinhaMatricula) = New LinhaMatriculaCollection().Where(LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load().GetList
        Dim linhasAnuladas As List(Of LinhaMatricula) = Linhas.FindAll(Function(f) f.EstadoMatricula = EstadosMatricula.Anulado.ToDescription _
                                                                               AndAlso f.DataEstado.Value.Date >= DataReferencia.Date _
                                                                               AndAlso f.OrigemEstado.Value = OrigemEstado.AverbamentoFaltas.ToDescription)
        Return Linhas.Count = linhasAnuladas.Count
    End Function

    ''' <summary>
    ''' Returns a one-column table holding the student's image bytes, looked up by Fk_Aluno; at most
    ''' one row is added.
    ''' </summary>
    Public Function ImprimirFotoAluno(IDAluno As Integer) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("Foto", GetType(Byte()))
        dt.AcceptChanges()

        Dim imagem As New DALIMAGENS.Imagem(DALIMAGENS.Imagem.Columns.Fk_Aluno, IDAluno)

        ' When no image record exists for the student, the table is returned with its column and
        ' zero rows, so the report gets an empty source.
        If (Not imagem.IsNew) Then
            dt.Rows.Add(imagem.ImagemX)
            dt.AcceptChanges()
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Builds one row per subject, with four blocks of nine columns suffixed 1 to 4; each block
    ''' describes one enrolment, and block j is that enrolment's position in idsMatriculas. The same
    ''' subject taken in several enrolments fills several blocks of the same row.
    ''' </summary>
    Public Function ImprimeRegistoBiograficoAluno(ByVal idAluno As Integer) As DataTable
        Dim dt As New DataTable

        dt.Columns.Add("Disciplina", GetType(String))

        Dim matriculas As MatriculaCollection

        'Adicionar 4 colunas de anos ao dataTable
        For j As Integer = 1 To 4 Step 1
            ' These column names are rebuilt by string concatenation in the fill loop below, so
            ' renaming one here means renaming it there too.
            dt.Columns.Add("AnoEscolar" & j, GetType(String))
            dt.Columns.Add("Ano" & j, GetType(String))
            dt.Columns.Add("Turma" & j, GetType(String))
            dt.Columns.Add("NumeroOrdem" & j, GetType(String))
            dt.Columns.Add("PrimeiroPeriodo" & j, GetType(String))
            dt.Columns.Add("SegundoPeriodo" & j, GetType(String))
            dt.Columns.Add("TerceiroPeriodo" & j, GetType(String))
            dt.Columns.Add("ResultadoFinal" & j, GetType(String))
            dt.Columns.Add("PK_Matricula" & j, GetType(Integer))
        Next
        dt.AcceptChanges()

        '' Primeiro temos que saber o inicio de matricula do aluno e depois obter para cada ano a matricula em que ele o frequentou.
        matriculas = New MatriculaCollection().Where(Matricula.Columns.Fk_Aluno, idAluno).Load()

        ' As linhas dessas matrículas, com a turma e o ano de cada uma, por ano lectivo
        Dim dtLinhas As DataTable = DB.Select(LinhaMatricula.Columns.Fk_Matricula, LinhaMatricula.Columns.Pk_LinhaMatricula, LinhaMatricula.Columns.ClassificacaoFinal, MatrizCurricular.Columns.Fk_Disciplina, Disciplina.Columns.NomeExtenso, _
                                              Turma.Columns.AnoLectivo, Turma.DesignacaoColumn.As("Turma").QualifiedName, NomeAnoEscolar.DesignacaoColumn.As("Ano").QualifiedName) _
                .From(LinhaMatricula.Schema) _
                .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                .LeftOuterJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
                .Where(LinhaMatricula.Columns.Fk_Matricula).In(matriculas.Select(Function(m) m.Pk_Matricula)) _
                .OrderAsc(Turma.Columns.AnoLectivo, LinhaMatricula.Columns.Fk_Matricula) _
                .ExecuteDataSet().Tables(0)

        ' Notas dos módulos 1 a 3 (os três períodos) de cada linha
        Dim dtModulos As DataTable = DB.Select(LinhaMatriculaModulo.Columns.Fk_LinhaMatricula, LinhaMatriculaModulo.Columns.Fk_Modulo, LinhaMatriculaModulo.Columns.Nota) _
                .From(LinhaMatriculaModulo.Schema) _
                .Where(LinhaMatriculaModulo.Columns.Fk_LinhaMatricula).In(DataTables.Distinct(dtLinhas, LinhaMatricula.Columns.Pk_LinhaMatricula)) _
                .ExecuteDataSet().Tables(0)

        ' Uma linha por disciplina, um bloco por matrícula (no máximo quatro)
        Dim idsMatriculas As List(Of Integer) = DataTables.Distinct(dtLinhas, LinhaMatricula.Columns.Fk_Matricula).Take(4).ToList()
        ' Maps module ids 1, 2 and 3 to the column prefixes of the first, second and third period.
        Dim periodos() As String = {"PrimeiroPeriodo", "SegundoPeriodo", "TerceiroPeriodo"}
        ' Keeps one DataRow per discipline id, so later enrolment lines of the same subject fill
        ' another block of the existing row.
        Dim linhasDisciplina As New Dictionary(Of Integer, DataRow)
        For Each l As DataRow In dtLinhas.Rows
            ' IndexOf returns -1 for an enrolment outside the first four ids, which makes j zero
            ' and skips the line.
            Dim j As Integer = idsMatriculas.IndexOf(l(LinhaMatricula.Columns.Fk_Matricula)) + 1
            If j = 0 Then Continue For
            Dim idDisciplina As Integer = l(MatrizCurricular.Columns.Fk_Disciplina)
            ' Rows.Add returns the new row, which is stored so later lines of this discipline can
            ' find it. If one enrolment has two lines for the same discipline, the later line
            ' overwrites that block.
            If Not linhasDisciplina.ContainsKey(idDisciplina) Then linhasDisciplina.Add(idDisciplina, dt.Rows.Add(l(Disciplina.Columns.NomeExtenso)))
            Dim r As DataRow = linhasDisciplina(idDisciplina)
            ' The school year is shown as a span: an AnoLectivo of 2019 becomes "2019/2020".
            r("AnoEscolar" & j) = String.Concat(l(Turma.Columns.AnoLectivo), "/", l(Turma.Columns.AnoLectivo) + 1)
            ' Ano comes from the left outer join, so it can be DBNull when the class has no year
            ' name.
            r("Ano" & j) = l.Try("Ano")
            r("Turma" & j) = l("Turma")
            ' The id was taken from dtLinhas, whose lines were filtered to the ids in matriculas,
            ' so Find returns a loaded enrolment.
            r("NumeroOrdem" & j) = matriculas.Find(Function(m) m.Pk_Matricula = idsMatriculas(j - 1)).NumeroOrdemTurma
            r("PK_Matricula" & j) = idsMatriculas(j - 1)
            For p As Integer = 1 To 3
                r(periodos(p - 1) & j) = dtModulos.Select(LinhaMatriculaModulo.Columns.Fk_LinhaMatricula & " = " & l(LinhaMatricula.Columns.Pk_LinhaMatricula) & " AND " & LinhaMatriculaModulo.Columns.Fk_Modulo & " = " & p).FirstOrDefault().Try(LinhaMatriculaModulo.Columns.Nota)
            Next
            r("ResultadoFinal" & j) = l.Try(LinhaMatricula.Columns.ClassificacaoFinal)
        Next

        ' Subjects that appear in none of the first four enrolments get no row.
        Return dt
    End Function

#End Region

    ''' <summary>
    ''' Builds the information sheet for one student, school year and class. It adds one row for
    ''' each enrolment line whose subject has an entry in the student's HabilitacoesRecorrente
    ''' record. Each row holds the labels "Mod. 1" to "Mod. 9", the nine grades and the counts of
    ''' absence types 1 and 4 between inicio and fim.
    ''' </summary>
    Public Function FichaInformacao(ByVal idAluno As Integer, ByVal anoLectivo As Integer, ByVal inicio As Date, ByVal fim As Date, ByVal idTurma As Integer) As DataTable

        ' Variavel que representa o Serviço de Utilidades
        Dim util = New UtilService()

        ' Variavel que representa o aluno
        Dim aluno = New DALIDENT.IdentAluno(idAluno)

        ' Rows are added positionally further down, so the order of these columns must stay in
        ' step with the value order of that Rows.Add call.
        Dim dt_fichaInformacao As DataTable = New DataTable()
        dt_fichaInformacao.Columns.Add("Nome", GetType(String))
        dt_fichaInformacao.Columns.Add("NumProcesso", GetType(String))
        dt_fichaInformacao.Columns.Add("Disciplina", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo1", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo2", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo3", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo4", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo5", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo6", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo7", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo8", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo9", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo23", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo24", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo25", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo26", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo27", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo28", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo29", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo30", GetType(String))
        dt_fichaInformacao.Columns.Add("Campo31", GetType(String))
        dt_fichaInformacao.Columns.Add("FaltasInjustificadas", GetType(String))
        dt_fichaInformacao.Columns.Add("FaltasJustificadas", GetType(String))

        dt_fichaInformacao.AcceptChanges()

        ' Returns one row per enrolment line of the student in the given year and class, with its
        ' subject and option group.
        Dim dt_matricula_disciplinas As DataTable = DB.Select(Matricula.Columns.Pk_Matricula, LinhaMatricula.Columns.Pk_LinhaMatricula, MatrizCurricular.Columns.Fk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar) _
                .From(Matricula.Schema) _
                .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                .Where(Matricula.Columns.Fk_Aluno).IsEqualTo(idAluno) _
                .And(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo) _
                .And(Turma.Columns.Pk_Turma).IsEqualTo(idTurma) _
                .ExecuteDataSet().Tables(0)

        ' De forma a sabermos o total de linhas
        Dim DistinctMatriculas As List(Of Integer) = DataTables.Distinct(dt_matricula_disciplinas, Matricula.Columns.Pk_Matricula)

        ' The distinct subject ids are used to load the Disciplina entities whose names fill the
        ' Disciplina column.
        Dim DistinctDisciplinas As List(Of Integer) = DataTables.Distinct(dt_matricula_disciplinas, MatrizCurricular.Columns.Fk_Disciplina)

        ' Obtem as disciplinas
        Dim disciplinas As List(Of Disciplina) = DB.Select() _
                                                     .From(Disciplina.Schema) _
                                                     .Where(Disciplina.Columns.Pk_Disciplina).In(DistinctDisciplinas) _
                                                     .ExecuteAsCollection(Of DisciplinaCollection).GetList

        ' Obtem as matriculas
        Dim matriculas As MatriculaCollection = DB.Select() _
                                                   .From(Matricula.Schema) _
                                                   .Where(Matricula.Columns.Pk_Matricula).In(DistinctMatriculas) _
                                                   .ExecuteAsCollection(Of MatriculaCollection)

        ' CONVERT style 105 reads day-month-year, so the dates are sent as dd-MM-yyyy whatever the
        ' culture. Only the date part of inicio and fim is sent, so a DataFalta on the fim day
        ' counts only if it carries no later time. Only absence types 1 and 4 are counted.
        Dim sqlFaltas As String = DB.Select(LinhaMatricula.Columns.Pk_LinhaMatricula, TempoTipoFaltum.Columns.Fk_TipoFalta, $"COUNT({LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta})") _
            .From(LinhaMatricula.Schema) _
            .InnerJoin(LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
            .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn).BuildSqlStatement() _
         & $" Where {LinhaMatricula.Columns.Fk_Matricula} IN {UtilService.BuildIN(DistinctMatriculas, "")}" _
         & $" AND {LinhaMatriculaFaltum.Columns.DataFalta} >= CONVERT(DATETIME, '{inicio.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture)}', 105) AND {LinhaMatriculaFaltum.Columns.DataFalta} <= CONVERT(DATETIME, '{fim.ToString("dd-MM-yyyy", System.Globalization.CultureInfo.InvariantCulture)}', 105) AND {TempoTipoFaltum.Columns.Fk_TipoFalta} IN (1, 4)" _
         & $" GROUP BY {LinhaMatricula.Columns.Pk_LinhaMatricula}, {TempoTipoFaltum.Columns.Fk_TipoFalta}"

        ' Obtem as faltas da grelha de matricula
        Dim table_faltas_linha_matricula As DataTable = util.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sqlFaltas).Tables(0)

        'Disciplinas da tabela habilitações
        Dim hab = New HabilitacoesRecorrente(HabilitacoesRecorrente.Columns.Fk_Aluno, idAluno)

        '--Obtem as disciplinas da tabela de habilitações
        Dim l_hab_disciplinas As List(Of HabilitacoesRecorrenteDisciplina) = New HabilitacoesRecorrenteDisciplinaCollection() _
                                                                              .Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, hab.Pk_HabilitacoesRecorrente) _
                                                                              .Load().GetList()

        ' Grupos do módulo da tabela de habilitações
        Dim l_hab_disciplinas_modulos = DB.Select() _
                                            .From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
                                            .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(Lists.Distinct(l_hab_disciplinas, HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)) _
                                            .ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList

        ' Para cada uma das disciplinas, obter as respectivas linhas de matricula e obter as notas dos relatórios.
        For Each row As DataRow In dt_matricula_disciplinas.Rows

            Dim idMatricula As Integer = row.Item(Matricula.Columns.Pk_Matricula)
            Dim idLinhaMatricula As Integer = row.Item(LinhaMatricula.Columns.Pk_LinhaMatricula)

            Dim idDisciplina As Integer = row.Item(MatrizCurricular.Columns.Fk_Disciplina)
            Dim idGrupoDisciplinar As Integer = row.Item(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar)

            'Segundo as regras das faltas injustificadas e justificadas.
            Dim o_ft_injust() As DataRow = table_faltas_linha_matricula.Select($"{LinhaMatricula.Columns.Pk_LinhaMatricula} = {idLinhaMatricula} AND {TempoTipoFaltum.Columns.Fk_TipoFalta} = 1")
            ' The absence query groups by line and absence type, so each of these selects returns
            ' at most one row.
            Dim o_ft_just() As DataRow = table_faltas_linha_matricula.Select($"{LinhaMatricula.Columns.Pk_LinhaMatricula} = {idLinhaMatricula} AND {TempoTipoFaltum.Columns.Fk_TipoFalta} = 4")

            ' Variáveis que vão determinar um certo tipo de falta.
            Dim ft_injust As Integer = 0
            Dim ft_just As Integer = 0

            ' Index 2 is the COUNT column, the third column selected. Example: three type-1
            ' absences on this line give ft_injust = 3. A line with no absences of a type keeps 0.
            If (o_ft_injust.Length > 0) Then ft_injust = o_ft_injust(0)(2)
            If (o_ft_just.Length > 0) Then ft_just = o_ft_just(0)(2)

            ' Nota do módulo relevante para a disciplina
            Dim moduloDisciplina As HabilitacoesRecorrenteDisciplina = l_hab_disciplinas.Find(Function(f) _
                                                             f.Fk_Disciplina = idDisciplina _
                                                             AndAlso If(f.Fk_GrupoOpcaoDisciplinar.HasValue, f.Fk_GrupoOpcaoDisciplinar = idGrupoDisciplinar, True))

            'Só é linha de matricula em queé processada que tem disciplinas.
            If (moduloDisciplina Is Nothing) Then
                '--Disciplina não tem resultado
                Continue For
            Else
                ' para obter os resultados do grupo.
                Dim l_hab_d_m = l_hab_disciplinas_modulos.FindAll(Function(f) f.Fk_HabilitacoesRecorrenteDisciplinas = moduloDisciplina.Pk_HabilitacoesRecorrenteDisciplinas)

                ' A habilitações subject matches the line when the subject ids are equal and its
                ' option group is either empty or equal to the line's group. Lines with no match
                ' were skipped above. Each grade below stays "--" when no module name matches.
                Dim notaTeste1 = "--"
                Dim notaTeste2 = "--"
                Dim notaTeste3 = "--"

                Dim notaTeste4 = "--"
                Dim notaTeste5 = "--"
                Dim notaTeste6 = "--"

                Dim notaTeste7 = "--"
                Dim notaTeste8 = "--"
                Dim notaTeste9 = "--"

                ' Like matches any name that contains the text. A name containing "Mod. 10" also
                ' matches this pattern, and Find keeps the first match in list order.
                Dim hab_d_m_mod1 As HabilitacoesRecorrenteDisciplinasModulo = l_hab_d_m.Find(Function(f) f.Nome Like "*Mod. 1*")

                Dim hab_d_m_mod2 As HabilitacoesRecorrenteDisciplinasModulo = l_hab_d_m.Find(Function(f) f.Nome Like "*Mod. 2*")

                Dim hab_d_m_mod3 As HabilitacoesRecorrenteDisciplinasModulo = l_hab_d_m.Find(Function(f) f.Nome Like "*Mod. 3*")

                Dim hab_d_m_mod4 As HabilitacoesRecorrenteDisciplinasModulo = l_hab_d_m.Find(Function(f) f.Nome Like "*Mod. 4*")

                Dim hab_d_m_mod5 As HabilitacoesRecorrenteDisciplinasModulo = l_hab_d_m.Find(Function(f) f.Nome Like "*Mod. 5*")

                Dim hab_d_m_mod6 As HabilitacoesRecorrenteDisciplinasModulo = l_hab_d_m.Find(Function(f) f.Nome Like "*Mod. 6*")

                Dim hab_d_m_mod7 As HabilitacoesRecorrenteDisciplinasModulo = l_hab_d_m.Find(Function(f) f.Nome Like "*Mod. 7*")

                Dim hab_d_m_mod8 As HabilitacoesRecorrenteDisciplinasModulo = l_hab_d_m.Find(Function(f) f.Nome Like "*Mod. 8*")

                Dim hab_d_m_mod9 As HabilitacoesRecorrenteDisciplinasModulo = l_hab_d_m.Find(Function(f) f.Nome Like "*Mod. 9*")

                If (Not hab_d_m_mod1 Is Nothing) Then
                    notaTeste1 = hab_d_m_mod1.Nota
                End If

                If (Not hab_d_m_mod2 Is Nothing) Then
                    notaTeste2 = hab_d_m_mod2.Nota
                End If

                If (Not hab_d_m_mod3 Is Nothing) Then
                    notaTeste3 = hab_d_m_mod3.Nota
                End If

                If (Not hab_d_m_mod4 Is Nothing) Then
                    notaTeste4 = hab_d_m_mod4.Nota
                End If

                If (Not hab_d_m_mod5 Is Nothing) Then
                    notaTeste5 = hab_d_m_mod5.Nota
                End If

                If (Not hab_d_m_mod6 Is Nothing) Then
                    notaTeste6 = hab_d_m_mod6.Nota
                End If

                If (Not hab_d_m_mod7 Is Nothing) Then
                    notaTeste7 = hab_d_m_mod7.Nota
                End If

                If (Not hab_d_m_mod8 Is Nothing) Then
                    notaTeste8 = hab_d_m_mod8.Nota
                End If

                If (Not hab_d_m_mod9 Is Nothing) Then
                    notaTeste9 = hab_d_m_mod9.Nota
                End If

                ' Obtém a disciplina do aluno que interessa neste momento.
                Dim disciplinaAluno As Disciplina = disciplinas.Find(Function(f) f.Pk_Disciplina = idDisciplina)

                ' disciplinas was loaded from the same distinct subject ids as these lines, so
                ' Find returns the line's subject. The integer absence counts are stored in string
                ' columns.
                dt_fichaInformacao.Rows.Add(aluno.Nome, aluno.NumeroProcesso, disciplinaAluno.NomeExtenso, "Mod. 1",
                                            "Mod. 2", "Mod. 3", "Mod. 4", "Mod. 5", "Mod. 6", "Mod. 7",
                                            "Mod. 8", "Mod. 9", notaTeste1, notaTeste2, notaTeste3, notaTeste4,
                                            notaTeste5, notaTeste6, notaTeste7, notaTeste8, notaTeste9,
                                            ft_injust, ft_just)
            End If

        Next

        ' Enrolment lines whose subject had no matching habilitações entry are missing from the
        ' result, so the table can be empty even when the student has enrolment lines.
        Return dt_fichaInformacao

    End Function

End Class

End Namespace
