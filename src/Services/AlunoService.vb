' Builds and saves student data for a school. It searches students by number or text and reports
' their year and class, checks for duplicate names and process numbers, and reads and saves the
' student record, vaccines and documents. It also reads father/mother data as fixed-position
' string lists, lists photos, assembles the school history from several databases and reads the
' last transfer. Queries run either as SubSonic builders on the DAL, DALIDENT and DALIMAGENS
' providers or as raw SQL text through UtilService.GetDataSet. The search method calls the batched
' DaAnoTurmaAluno, and the history method merges two helper lists before sorting. The only shared
' state is a UtilService helper and a lock object.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.DALIDENT
Imports InovarRecorrenteDAL.SubSonicHelper

Imports RecorrenteService.DALDTOs
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data

Namespace Services
    ''' <summary>
    ''' Service without persistent data beyond a helper instance and a lock, so each public method
    ''' reads or writes the database independently and can be called in any order.
    ''' </summary>
    Public Class AlunoService

#Region "Atributos"

        ''' <summary>
        ''' Helper used for raw SQL execution (GetDataSet), freguesia code lookup, age and image
        ''' conversion; one instance is shared by all methods of this service object.
        ''' </summary>
        Private ServicoUtil As New UtilService

#End Region


#Region "Procuras Alunos"

        ''' <summary>
        ''' Instance-level lock used by GravaAluno; because it is not Shared, it only orders calls
        ''' made through the same AlunoService object.
        ''' </summary>
        Private lockObj As New Object


        ''' <summary>
        ''' Returns one search result per row of the lookup. The display text is the student's name
        ''' plus the identifying field that matched the search, and the year and class labels are
        ''' joined with " / " when the student has several classes in AnoLectivo. When
        ''' ValorPesquisaNumero is True, TextoProcura must be numeric text, because CInt throws on
        ''' anything else.
        ''' </summary>
        Public Function DaListaAlunosProcura(ByVal IDEscola As Integer, ByVal TodosNiveisEnsino As Boolean, ByVal ValorPesquisaNumero As Boolean, ByVal TextoProcura As String, ByVal AnoLectivo As Integer) As List(Of DALDTOs.DTOProcuraAlunos)
            Dim Lista As New List(Of DALDTOs.DTOProcuraAlunos)
            Dim _DS As New DataSet
            Dim Ent As New Entidade
            Dim Query As String
            Dim Texto As String
            Dim TextoProcura2 As String
            Dim PKAluno As Integer

            ' Both branches must produce a DataSet whose first table has an FK_Aluno column, since
            ' the class lookup and the loop below read that column. Only the non-"all levels" path
            ' builds query text and runs it on the Ident connection.
            If TodosNiveisEnsino = True Then
                If ValorPesquisaNumero = True Then
                    _DS = Ent.DaDataSetListaPK_AlunosFiltroNumero(CInt(TextoProcura), IDEscola)
                Else
                    _DS = Ent.DaDataSetListaPK_AlunosFiltroTexto(TextoProcura, IDEscola)
                End If
            Else
                Query = ""
                If ValorPesquisaNumero = True Then
                    Query = Ent.DaQueryListaPK_AlunosFiltroNumero(CInt(TextoProcura), IDEscola)
                Else
                    Query = Ent.DaQueryListaPK_AlunosFiltroTexto(TextoProcura, IDEscola)
                End If
                _DS = ServicoUtil.GetDataSet(ConnString.SubsonicProviderHelpers.Ident, Query)
            End If

            'descobrir as turmas
            Dim Lturmas As Dictionary(Of Integer, List(Of String)) = DaAnoTurmaAluno(_DS.Tables(0).Distinct("FK_Aluno"), AnoLectivo)

            For Each row As DataRow In _DS.Tables(0).Rows
                Dim Turmas As String = ""
                Dim Anos As String = ""
                Dim IDTurma As Integer = 0
                PKAluno = CInt(row("FK_Aluno"))
                ' The single Entidade is reused; its properties describe the current row's student
                ' only after this reload, so every read of Ent below depends on this call coming
                ' first.
                Ent.LoadAluno(PKAluno)

                Dim Lt As New List(Of String)
                ' The empty list passed as fallback means a student with no class in AnoLectivo
                ' gets empty Turmas and Anos and an IDTurma of 0.
                Lt = Lturmas.Try(Ent.PK_Alunos, New List(Of String))
                For i As Integer = 0 To Lt.Count - 1
                    ' Each entry is split on "#" into three fields in DaAnoTurmaAluno's order.
                    ' Field 0 is the year designation and goes into Turmas, field 1 is the class
                    ' designation and goes into Anos, and field 2 is the class key. For example
                    ' "10#A#57" adds "10" to Turmas and "A" to Anos and sets IDTurma to 57.
                    Dim Lt2 As String() = Split(Lt.Item(i), "#")
                    If Trim(Turmas) = "" Then
                        Turmas = Lt2(0)
                    Else
                        Turmas = Turmas & " / " & Lt2(0)
                    End If
                    If Trim(Anos) = "" Then
                        Anos = Lt2(1)
                    Else
                        Anos = Anos & " / " & Lt2(1)
                    End If
                    ' IDTurma is overwritten on every pass, so with several entries the last one
                    ' in the list wins.
                    IDTurma = CInt(Lt2(2))
                Next


                Texto = Ent.Nome


                If ValorPesquisaNumero = True Then
                    ' ElseIf chain: only the first identifier equal to the searched number is
                    ' shown, checked in the order BI, tax number, father's tax number, mother's
                    ' tax number. If none matches, only the name is shown.
                    If True = (Ent.BI = CInt(TextoProcura)) Then
                        Texto = Texto & vbNewLine & "     BI: " & Ent.BI
                    ElseIf True = (Ent.NFiscal = CInt(TextoProcura)) Then
                        Texto = Texto & vbNewLine & "     Nº Contrib.: " & Ent.NFiscal
                    ElseIf True = (Ent.NFiscalPai = CInt(TextoProcura)) Then
                        Texto = Texto & vbNewLine & "     Nº Contrib. (Pai): " & Ent.NFiscalPai
                    ElseIf True = (Ent.NFiscalMae = CInt(TextoProcura)) Then
                        Texto = Texto & vbNewLine & "     Nº Contrib. (Mãe): " & Ent.NFiscalMae
                    End If
                Else
                    ' In text mode each field is tested independently, so several matching lines
                    ' can be appended. CompareMethod.Text makes the containment test
                    ' case-insensitive. InStr returns 0 when not found and 1 for an empty search
                    ' string, so an empty TextoProcura appends every non-empty field.
                    If Not InStr(Ent.Pai, TextoProcura, CompareMethod.Text) = 0 Then
                        Texto = Texto & vbNewLine & "     Pai: " & Ent.Pai
                    End If
                    If Not InStr(Ent.Mae, TextoProcura, CompareMethod.Text) = 0 Then
                        Texto = Texto & vbNewLine & "     Mãe: " & Ent.Mae
                    End If
                    If Not InStr(Ent.N_Benef, TextoProcura, CompareMethod.Text) = 0 Then
                        Texto = Texto & vbNewLine & "     Nº Benef.: " & Ent.N_Benef
                    End If
                    If Not InStr(Ent.Cedula, TextoProcura, CompareMethod.Text) = 0 Then
                        Texto = Texto & vbNewLine & "     Cédula: " & Ent.Cedula
                    End If
                    If Not InStr(Ent.Passaporte, TextoProcura, CompareMethod.Text) = 0 Then
                        Texto = Texto & vbNewLine & "     Passaporte: " & Ent.Passaporte
                    End If
                    If Not InStr(Ent.NIB, TextoProcura, CompareMethod.Text) = 0 Then
                        Texto = Texto & vbNewLine & "     NIB: " & Ent.NIB
                    End If

                End If

                ' The fifth argument receives the year labels and the sixth the class labels, the
                ' same order DaListagemGeralAlunosRecorrente uses.
                Lista.Add(New DALDTOs.DTOProcuraAlunos(Ent.PK_Alunos, Ent.Processo, Texto, Ent.Nome, Turmas, Anos, IDTurma))

            Next


            Return Lista
        End Function

        ''' <summary>
        ''' Single-student form of DaAnoTurmaAluno. Every selected column is a GROUP BY aggregate,
        ''' so each distinct year/class/student/lectivo-year/class-key combination appears once. The
        ''' inner joins keep only classes reachable from a matricula line through a curricular offer
        ''' and shift whose matrix has a course, and only a year name row.
        ''' </summary>
        Public Function DaAnoTurmaAluno(PKAluno As Integer, AnoLectivo As Integer) As List(Of String)
            Dim Lt As New List(Of String)

            ''descobrir as turmas
            Dim Consulta = DAL.DB.Select(New SubSonic.Aggregate(NomeAnoEscolar.DesignacaoColumn, "Ano", SubSonic.AggregateFunction.GroupBy), _
                                                     New SubSonic.Aggregate(Turma.DesignacaoColumn, "Turma", SubSonic.AggregateFunction.GroupBy), _
                                                     New SubSonic.Aggregate(Matricula.Fk_AlunoColumn, SubSonic.AggregateFunction.GroupBy), _
                                                     New SubSonic.Aggregate(Turma.AnoLectivoColumn, SubSonic.AggregateFunction.GroupBy), _
                                                     New SubSonic.Aggregate(Turma.Pk_TurmaColumn, "IDTurma", SubSonic.AggregateFunction.GroupBy)).From(Turma.Schema) _
                                            .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                            .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                            .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                                            .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                            .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                            .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
                                            .Where(Matricula.Columns.Fk_Aluno).IsEqualTo(PKAluno) _
                                            .And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo)

            ' Each returned row becomes "Ano#Turma#IDTurma", the same format the batched overload
            ' stores, so callers can split either on "#".
            Dim _DS As DataSet = Consulta.ExecuteDataSet

            ''descobrir as turmas
            For Each row4 As DataRow In _DS.Tables(0).Rows
                Lt.Add(CStr(row4("Ano")) & "#" & CStr(row4("Turma")) & "#" & CStr(row4("IDTurma")))
            Next

            Return Lt
        End Function

        ''' <summary>
        ''' Batched form for many students in one IN query. Fk_Aluno is aliased "FK_Aluno" here,
        ''' unlike the single overload, because the loop below reads that column to group rows per
        ''' student.
        ''' </summary>
        Public Function DaAnoTurmaAluno(listaPKAluno As List(Of Integer), AnoLectivo As Integer) As Dictionary(Of Integer, List(Of String))

            ''descobrir as turmas
            Dim Consulta = DAL.DB.Select(New SubSonic.Aggregate(NomeAnoEscolar.DesignacaoColumn, "Ano", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(Turma.DesignacaoColumn, "Turma", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(Matricula.Fk_AlunoColumn, "FK_Aluno", SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(Turma.AnoLectivoColumn, SubSonic.AggregateFunction.GroupBy), _
                                         New SubSonic.Aggregate(Turma.Pk_TurmaColumn, "IDTurma", SubSonic.AggregateFunction.GroupBy)).From(Turma.Schema) _
                                .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                                .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                                .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                                .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
                                .Where(Matricula.Columns.Fk_Aluno).In(listaPKAluno) _
                                             .And(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo)

            Dim _DS As DataSet = Consulta.ExecuteDataSet

            ''descobrir as turmas
            Dim Lt As New Dictionary(Of Integer, List(Of String))
            For Each row4 As DataRow In _DS.Tables(0).Rows
                ' Rows whose FK_Aluno cannot be read fall back to key 0 through the extension's
                ' default argument.
                Dim idAluno As Integer = row4.Try("FK_Aluno", 0)
                ' First row for a student creates its list; later rows append, so a student
                ' enrolled in two classes that year ends up with two entries.
                If Lt.ContainsKey(idAluno) Then
                    Lt(idAluno).Add(CStr(row4("Ano")) & "#" & CStr(row4("Turma")) & "#" & CStr(row4("IDTurma")))
                Else
                    Lt(idAluno) = New String() {CStr(row4("Ano")) & "#" & CStr(row4("Turma")) & "#" & CStr(row4("IDTurma"))}.ToList
                End If

            Next

            Return Lt
        End Function

        ''' <summary>
        ''' Returns the process number of a student in the school whose name matches Nome through
        ''' SQL LIKE, or 0 when there is none. Processo 0 means the name is checked against everyone
        ''' in the school. Otherwise the student's own process number is excluded so an existing
        ''' student is not reported as a duplicate of itself. With several matches only the first
        ''' row is used.
        ''' </summary>
        Public Function VerificaAlunoJaExiste(ByVal Processo As Integer, Nome As String, IDEscola As Integer) As Integer
            Dim _DS As New DataSet

            If Processo = 0 Then
                _DS = DALIDENT.DB.Select(IdentAluno.Columns.NumeroProcesso).From(IdentAluno.Schema) _
                      .Where(IdentAluno.Columns.Nome).Like(Nome) _
                      .And(IdentAluno.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                      .ExecuteDataSet()
            Else
                _DS = DALIDENT.DB.Select(IdentAluno.Columns.NumeroProcesso).From(IdentAluno.Schema) _
                      .Where(IdentAluno.Columns.Nome).Like(Nome) _
                      .And(IdentAluno.Columns.NumeroProcesso).IsNotEqualTo(Processo) _
                      .And(IdentAluno.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                      .ExecuteDataSet()
            End If


            If _DS.Tables(0).Rows.Count = 0 Then
                Return 0
            Else
                Return CInt(_DS.Tables(0).Rows(0)(0))
            End If
        End Function

        ''' <summary>
        ''' True when a different student (other PK) in the same school already uses Processo. A
        ''' null first column is treated as no conflict.
        ''' </summary>
        Public Function VerificaJaExisteProcesso(ByVal IDAluno As Integer, ByVal Processo As Integer, IDEscola As Integer) As Boolean
            Dim _DS As DataSet
            _DS = DALIDENT.DB.Select(IdentAluno.Columns.NumeroProcesso).From(IdentAluno.Schema) _
                      .Where(IdentAluno.Columns.NumeroProcesso).IsEqualTo(Processo) _
                      .And(IdentAluno.Columns.Pk_IdentAluno).IsNotEqualTo(IDAluno) _
                      .And(IdentAluno.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                      .ExecuteDataSet()

            If _DS.Tables(0).Rows.Count = 0 Then
                Return False
            Else
                If _DS.Tables(0).Rows(0)(0) Is DBNull.Value Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

#End Region

#Region "Aluno Ficha Socio-Economica"

        ''' <summary>
        ''' The keyed constructor loads the IdentAluno row with that PK; the object is returned as
        ''' loaded, without further checks.
        ''' </summary>
        Public Function LerIdentificacao(PKAluno As Integer) As IdentAluno
            Dim Ident As New IdentAluno(PKAluno)
            Return Ident
        End Function

#End Region

#Region "Aluno Vacinas"

        ''' <summary>
        ''' Lists the vaccine records of one student. Each dose date is cut to its first 10
        ''' characters, which keeps the date part of a "dd/MM/yyyy hh:mm:ss" style string and drops
        ''' the time. Null dates stay as empty strings.
        ''' </summary>
        Public Function LoadVacinasAluno(ByVal PK_Aluno As Integer) As List(Of DTOAlunoVacinas)

            Dim _DS As DataSet = DALIDENT.DB.Select().From(BoletimVacina.Schema) _
                                 .Where(BoletimVacina.Columns.Id_Aluno).IsEqualTo(PK_Aluno) _
                                 .ExecuteDataSet()

            Dim Lista As New List(Of DTOAlunoVacinas)
            For Each Dr As DataRow In _DS.Tables(0).Rows
                Dim DataUltima As String = ""
                Dim DataProxima As String = ""
                If Not Dr(BoletimVacina.Columns.Ultima_Dose) Is System.DBNull.Value Then
                    DataUltima = Mid(CStr(Dr(BoletimVacina.Columns.Ultima_Dose)), 1, 10)
                End If
                If Not Dr(BoletimVacina.Columns.Proxima_Dose) Is System.DBNull.Value Then
                    DataProxima = Mid(CStr(Dr(BoletimVacina.Columns.Proxima_Dose)), 1, 10)
                End If
                ' The vaccine type is loaded per record to supply its name and the mandatory flag,
                ' so this costs one extra lookup per row.
                Dim Ent2 As New TipoVacina(Dr(BoletimVacina.Columns.Id_Vacina))
                Lista.Add(New DTOAlunoVacinas(CInt(Dr(BoletimVacina.Columns.Pk_BoletimVacina)), CInt(Dr(BoletimVacina.Columns.Id_Vacina)), Ent2.Vacina, DataUltima, DataProxima, Ent2.Obrigatoria))

            Next

            Return Lista

        End Function

#End Region

#Region "Vacinas"

        ''' <summary>
        ''' Deletes the record by PK and returns True whenever Delete does not throw.
        ''' </summary>
        Public Function ApagaVacina(ByVal PKBoletimVacinas As Integer) As Boolean
            BoletimVacina.Delete(PKBoletimVacinas)
            Return True
        End Function

        ''' <summary>
        ''' Saves every vaccine in Lista for PKAluno. Each record is loaded by its own PK so
        ''' existing rows are updated, and a key with no row leaves a new object that Save inserts.
        ''' The student key from the parameter overrides whatever the DTO carried.
        ''' </summary>
        Public Sub GravaVacinas(ByVal Lista As List(Of DTOAlunoVacinas), ByVal PKAluno As Integer)
            For Each vacina As DTOAlunoVacinas In Lista
                Dim boletim As New BoletimVacina(vacina.PK_BoletimVacinas)
                boletim.Id_Aluno = PKAluno
                boletim.Id_Vacina = vacina.FK_Vacina
                ' Text equal to "  -  -" or blank clears the stored date through HasValue False;
                ' any other text is converted with CDateMinha.
                If vacina.DataTexto = "  -  -" Or Trim(vacina.DataTexto) = "" Then
                    boletim.Ultima_DoseHasValue = False
                Else
                    boletim.Ultima_Dose = UtilService.CDateMinha(vacina.DataTexto)
                End If
                If vacina.ProximaDoseTexto = "  -  -" Or Trim(vacina.ProximaDoseTexto) = "" Then
                    boletim.Proxima_DoseHasValue = False
                Else
                    boletim.Proxima_Dose = UtilService.CDateMinha(vacina.ProximaDoseTexto)
                End If

                boletim.Save()
            Next
        End Sub
#End Region

#Region "Aluno"

        ''' <summary>
        ''' Next free process number for the school, computed as MAX(NumeroProcesso) + 1. The CASE
        ''' turns an empty school's NULL maximum into 0, so the first student gets 1. For example, a
        ''' highest number of 245 gives 246.
        ''' </summary>
        Public Function DaUltimoNumeroProcesso(ByVal IDEscola As Integer) As Integer
            Dim Query As String = ""
            Query = "SELECT CASE WHEN (MAX(" & IdentAluno.Columns.NumeroProcesso & ") IS NULL) THEN 0 " & _
                    "ELSE MAX(" & IdentAluno.Columns.NumeroProcesso & ") END AS Ultimo "

            Query = Query & "FROM " & DALIDENT.Tables.IdentAluno & " "

            Query = Query & "WHERE (" & IdentAluno.Columns.Fk_Escola & " = " & CStr(IDEscola) & ")"


            Dim _DS As DataSet = ServicoUtil.GetDataSet(ConnString.SubsonicProviderHelpers.Ident, Query)
            ' An aggregate query without GROUP BY yields one row, so the 1 here only applies if no
            ' row comes back at all.
            If _DS.Tables(0).Rows.Count = 0 Then
                Return 1
            Else
                Return CType(_DS.Tables(0).Rows(0)(0), Integer) + 1
            End If

        End Function

#End Region

#Region "Alunos Pai"

        ''' <summary>
        ''' Returns the father's data as 12 strings whose positions callers rely on. Slots 0–2 hold
        ''' name, mobile and email, defaulting to "". Slots 3–11 default to "0" and hold the tax
        ''' number, nationality, birthplace, the three residence codes, level, socio-economic code
        ''' and employment situation. A missing student or null columns keep the defaults.
        ''' </summary>
        Public Function DaDadosPaiAluno(PKAluno As Integer) As List(Of String)
            Dim Lista As New List(Of String)
            Lista.Add("")
            Lista.Add("")
            Lista.Add("")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")

            Dim _DS As DataSet = DALIDENT.DB.Select(IdentAluno.Columns.Pai, _
                                IdentAluno.Columns.Telemovel_Pai, _
                                IdentAluno.Columns.Email_Pai, _
                                IdentAluno.Columns.NFiscalPAI, _
                                IdentAluno.Columns.Id_Nacionalidade_Pai, _
                                IdentAluno.Columns.Id_Naturalidade_Pai, _
                                IdentAluno.Columns.Id_Freguesia_Residencia, _
                                IdentAluno.Columns.Codigo_Nivel_Pai, _
                                IdentAluno.Columns.Codigo_Socio_Pai, _
                                IdentAluno.Columns.Id_SituacaoEmp_Pai).From(IdentAluno.Schema) _
                            .Where(IdentAluno.Columns.Pk_IdentAluno).IsEqualTo(PKAluno) _
                        .ExecuteDataSet()

            If Not _DS.Tables(0).Rows.Count = 0 Then
                If Not _DS.Tables(0).Rows(0)(0) Is System.DBNull.Value Then
                    Lista(0) = CStr(_DS.Tables(0).Rows(0)(0))
                End If
                If Not _DS.Tables(0).Rows(0)(1) Is System.DBNull.Value Then
                    Lista(1) = CStr(_DS.Tables(0).Rows(0)(1))
                End If
                If Not _DS.Tables(0).Rows(0)(2) Is System.DBNull.Value Then
                    Lista(2) = CStr(_DS.Tables(0).Rows(0)(2))
                End If
                If Not _DS.Tables(0).Rows(0)(3) Is System.DBNull.Value Then
                    Lista(3) = CStr(_DS.Tables(0).Rows(0)(3))
                End If
                If Not _DS.Tables(0).Rows(0)(4) Is System.DBNull.Value Then
                    Lista(4) = CStr(_DS.Tables(0).Rows(0)(4))
                End If
                If Not _DS.Tables(0).Rows(0)(5) Is System.DBNull.Value Then
                    Lista(5) = CStr(_DS.Tables(0).Rows(0)(5))
                End If
                ' The residence freguesia id is turned into a code string by DaCodFreguesia. Its
                ' first 2 characters go to slot 6, its first 4 to slot 7 and the whole code to
                ' slot 8. For example "010203" gives "01", "0102" and "010203". This column is the
                ' student's residence, the same one DaDadosMaeAluno reads.
                If Not _DS.Tables(0).Rows(0)(6) Is System.DBNull.Value Then
                    Dim RegEncontrado As String = "0"
                    Dim CodFreguesia2 As String = "0"
                    Dim CodConcelho2 As String = "0"
                    RegEncontrado = ServicoUtil.DaCodFreguesia(CLng(_DS.Tables(0).Rows(0)(6)))
                    CodFreguesia2 = Mid(RegEncontrado, 1, 4)
                    CodConcelho2 = Mid(RegEncontrado, 1, 2)
                    Lista(6) = CodConcelho2
                    Lista(7) = CodFreguesia2
                    Lista(8) = RegEncontrado
                End If
                ' Query columns 7–9 map to slots 9–11 because column 6 filled three slots.
                If Not _DS.Tables(0).Rows(0)(7) Is System.DBNull.Value Then
                    Lista(9) = CStr(_DS.Tables(0).Rows(0)(7))
                End If
                If Not _DS.Tables(0).Rows(0)(8) Is System.DBNull.Value Then
                    Lista(10) = CStr(_DS.Tables(0).Rows(0)(8))
                End If
                If Not _DS.Tables(0).Rows(0)(9) Is System.DBNull.Value Then
                    Lista(11) = CStr(_DS.Tables(0).Rows(0)(9))
                End If

            End If
            Return Lista
        End Function

#End Region


#Region "Alunos Mae"

        ''' <summary>
        ''' Same 12-slot layout and defaults as DaDadosPaiAluno, filled from the mother's columns.
        ''' Slots 6–8 come from the same student residence column, so they always equal the father's
        ''' result for the same student.
        ''' </summary>
        Public Function DaDadosMaeAluno(PKAluno As Integer) As List(Of String)
            Dim Lista As New List(Of String)
            Lista.Add("")
            Lista.Add("")
            Lista.Add("")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")
            Lista.Add("0")

            Dim _DS As DataSet = DALIDENT.DB.Select(IdentAluno.Columns.Mae, _
                                IdentAluno.Columns.Telemovel_Mae, _
                                IdentAluno.Columns.Email_Mae, _
                                IdentAluno.Columns.NFiscalMAE, _
                                IdentAluno.Columns.Id_Nacionalidade_Mae, _
                                IdentAluno.Columns.Id_Naturalidade_Mae, _
                                IdentAluno.Columns.Id_Freguesia_Residencia, _
                                IdentAluno.Columns.Codigo_Nivel_Mae, _
                                IdentAluno.Columns.Codigo_Socio_Mae, _
                                IdentAluno.Columns.Id_SituacaoEmp_Mae).From(IdentAluno.Schema) _
                            .Where(IdentAluno.Columns.Pk_IdentAluno).IsEqualTo(PKAluno) _
                        .ExecuteDataSet()

            If Not _DS.Tables(0).Rows.Count = 0 Then
                If Not _DS.Tables(0).Rows(0)(0) Is System.DBNull.Value Then
                    Lista(0) = CStr(_DS.Tables(0).Rows(0)(0))
                End If
                If Not _DS.Tables(0).Rows(0)(1) Is System.DBNull.Value Then
                    Lista(1) = CStr(_DS.Tables(0).Rows(0)(1))
                End If
                If Not _DS.Tables(0).Rows(0)(2) Is System.DBNull.Value Then
                    Lista(2) = CStr(_DS.Tables(0).Rows(0)(2))
                End If
                If Not _DS.Tables(0).Rows(0)(3) Is System.DBNull.Value Then
                    Lista(3) = CStr(_DS.Tables(0).Rows(0)(3))
                End If
                If Not _DS.Tables(0).Rows(0)(4) Is System.DBNull.Value Then
                    Lista(4) = CStr(_DS.Tables(0).Rows(0)(4))
                End If
                If Not _DS.Tables(0).Rows(0)(5) Is System.DBNull.Value Then
                    Lista(5) = CStr(_DS.Tables(0).Rows(0)(5))
                End If
                If Not _DS.Tables(0).Rows(0)(6) Is System.DBNull.Value Then
                    Dim RegEncontrado As String = "0"
                    Dim CodFreguesia2 As String = "0"
                    Dim CodConcelho2 As String = "0"
                    RegEncontrado = ServicoUtil.DaCodFreguesia(CLng(_DS.Tables(0).Rows(0)(6)))
                    CodFreguesia2 = Mid(RegEncontrado, 1, 4)
                    CodConcelho2 = Mid(RegEncontrado, 1, 2)
                    Lista(6) = CodConcelho2
                    Lista(7) = CodFreguesia2
                    Lista(8) = RegEncontrado
                End If
                If Not _DS.Tables(0).Rows(0)(7) Is System.DBNull.Value Then
                    Lista(9) = CStr(_DS.Tables(0).Rows(0)(7))
                End If
                If Not _DS.Tables(0).Rows(0)(8) Is System.DBNull.Value Then
                    Lista(10) = CStr(_DS.Tables(0).Rows(0)(8))
                End If
                If Not _DS.Tables(0).Rows(0)(9) Is System.DBNull.Value Then
                    Lista(11) = CStr(_DS.Tables(0).Rows(0)(9))
                End If
            End If
            Return Lista
        End Function

#End Region

#Region "Alunos Foto"

        ''' <summary>
        ''' Nonzero Processo selects the student with exactly that process number in the school.
        ''' Otherwise Letra is passed straight to SQL LIKE on the name, so any wildcard must be part
        ''' of it. Results are ordered by name.
        ''' </summary>
        Public Function DaListaAlunosFotos(ByVal Processo As Integer, ByVal Letra As String, ByVal IDEscola As Integer) As List(Of DALDTOs.DTOFotosAlunos)

            Dim _DS As New DataSet
            If Not Processo = 0 Then
                _DS = DALIDENT.DB.Select(IdentAluno.Columns.Pk_IdentAluno, IdentAluno.Columns.NumeroProcesso, IdentAluno.Columns.Nome).From(IdentAluno.Schema) _
                   .Where(IdentAluno.Columns.NumeroProcesso).IsEqualTo(Processo) _
                   .And(IdentAluno.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                   .OrderAsc(IdentAluno.Columns.Nome) _
                   .ExecuteDataSet()
            Else
                _DS = DALIDENT.DB.Select(IdentAluno.Columns.Pk_IdentAluno, IdentAluno.Columns.NumeroProcesso, IdentAluno.Columns.Nome).From(IdentAluno.Schema) _
                                  .Where(IdentAluno.Columns.Nome).Like(Letra) _
                      .And(IdentAluno.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                      .OrderAsc(IdentAluno.Columns.Nome) _
                      .ExecuteDataSet()
            End If



            Dim Lista As New List(Of DTOFotosAlunos)

            For Each Dr As DataRow In _DS.Tables(0).Rows
                ' The image record is looked up per student by its Fk_Aluno column; when none
                ' exists the object is new, and its key is what DaListaAlunosFotosDataTable tests
                ' to tell "Sem Foto" from "Com Foto".
                Dim Fotos As New InovarRecorrenteDAL.DALIMAGENS.Imagem(DALIMAGENS.Imagem.Fk_AlunoColumn.ColumnName, Dr("PK_IdentAluno"))
                ' The name is passed twice, filling both the Nome and NomeAluno members of the
                ' DTO.
                Lista.Add(New DTOFotosAlunos(CInt(Dr("PK_IdentAluno")), _
                                             CInt(Dr("NumeroProcesso")), _
                                             CStr(Dr("Nome")), _
                                             CStr(Dr("Nome")), _
                                             ServicoUtil.ConvertByteArrayToImage(Fotos.ImagemX), _
                                             Fotos.Pk_Imagem))
            Next
            Return Lista
        End Function

        ''' <summary>
        ''' Same selection as DaListaAlunosFotos reshaped into a DataTable for binding. The columns
        ''' are added in the exact order Rows.Add uses below, so reordering one requires reordering
        ''' the other.
        ''' </summary>
        Public Function DaListaAlunosFotosDataTable(ByVal Processo As Integer, ByVal Letra As String, ByVal IDEscola As Integer) As DataTable

            Dim Tabela As New DataTable
            Tabela.Columns.Add("PK_Aluno", GetType(Integer))
            Tabela.Columns.Add("Processo", GetType(Integer))
            Tabela.Columns.Add("Nome", GetType(String))
            Tabela.Columns.Add("NomeAluno", GetType(String))
            Tabela.Columns.Add("Foto", GetType(Drawing.Image))
            Tabela.Columns.Add("PK_Imagem", GetType(Integer))
            Tabela.Columns.Add("TemFoto", GetType(String))
            Tabela.AcceptChanges()

            Dim Lista As List(Of DTOFotosAlunos) = DaListaAlunosFotos(Processo, Letra, IDEscola)

            For Each Ent2 As DTOFotosAlunos In Lista
                Dim TemFoto As String = "Sem Foto"
                ' An image key of 0 means no image record was found for the student.
                If Ent2.PK_Imagem <> 0 Then
                    TemFoto = "Com Foto"
                End If

                Tabela.Rows.Add(Ent2.PK_Aluno, Ent2.Processo, Ent2.Nome, Ent2.NomeAluno, Ent2.Foto, Ent2.PK_Imagem, TemFoto)
            Next

            Return Tabela
        End Function

        Public Function VerificaAlunoTemFoto(ByVal IDAluno As Integer) As Boolean
            ' Looks up the student's image by the Fk_Aluno column; IsNew stays True when no row
            ' was found, which is read as "no photo".
            Dim Foto As New InovarRecorrenteDAL.DALIMAGENS.Imagem(DALIMAGENS.Imagem.Columns.Fk_Aluno, IDAluno)
            If Foto.IsNew = True Then
                Return False
            Else
                Return True
            End If
        End Function

#End Region

        ''' <summary>
        ''' Saves the student record. For a new student it first assigns the next process number of
        ''' the school, and the updated object is returned. Reading MAX + 1 and saving happen inside
        ''' the lock, so two new students saved through this object cannot both read the same
        ''' maximum before either is stored.
        ''' </summary>
        Public Function GravaAluno(ByVal AlunoIdent As IdentAluno, ByVal IDEscola As Integer, NovoAluno As Boolean) As IdentAluno

            SyncLock lockObj

                If NovoAluno = True Then
                    AlunoIdent.NumeroProcesso = DaUltimoNumeroProcesso(IDEscola)
                End If
                AlunoIdent.Save()

                Return AlunoIdent

            End SyncLock

        End Function

        Public Function DaListagemGeralAlunosRecorrente(AnoLectivo As Integer, IDEscola As Integer) As List(Of RecorrenteService.DALDTOs.DTOProcuraAlunos)
            Dim lSaida As New List(Of DALDTOs.DTOProcuraAlunos)

            ' Lists students enrolled in AnoLectivo in classes that appear in a curricular offer
            ' of IDEscola and whose course has Fk_SistemaEnsino 2. Every column is grouped, so a
            ' student appears once per distinct class/year combination. The subquery restricts
            ' classes by school without joining the school.
            Dim consulta = DAL.DB.Select(New SubSonic.Aggregate(Matricula.Fk_AlunoColumn, "FK_Aluno", SubSonic.AggregateFunction.GroupBy),
                                                  New SubSonic.Aggregate(Turma.DesignacaoColumn, "Turma", SubSonic.AggregateFunction.GroupBy),
                                                  New SubSonic.Aggregate(NomeAnoEscolar.DesignacaoColumn, "Ano", SubSonic.AggregateFunction.GroupBy),
                                                  New SubSonic.Aggregate(Turma.AnoLectivoColumn, SubSonic.AggregateFunction.GroupBy),
                                                  New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, "IDTurma", SubSonic.AggregateFunction.GroupBy),
                                                 New SubSonic.Aggregate(Curso.Fk_SistemaEnsinoColumn, SubSonic.AggregateFunction.GroupBy)).From(Matricula.Schema) _
                                                  .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                                                  .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                                  .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                                  .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                                                  .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                                  .InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn) _
                                                  .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
                                                  .Where(Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo) _
                                                  .And(OfertaCurricular.Columns.Fk_Turma).In(DAL.DB.Select(OfertaCurricular.Columns.Fk_Turma).From(OfertaCurricular.Schema) _
                                                                                             .Where(OfertaCurricular.Columns.Fk_Escola).IsEqualTo(IDEscola)) _
                                                  .And(Curso.Columns.Fk_SistemaEnsino).IsEqualTo(2)

            Dim _DS = consulta.ExecuteDataSet


            For Each row1 As DataRow In _DS.Tables(0).Rows

                Dim Idade As Integer = 0
                Dim AnoTextoAux As String = ""
                Dim ent As New Entidade
                ' Student data (process number, name, birth date) comes from Entidade, not from
                ' the grouped query, costing one load per row.
                ent.LoadAluno(CInt(row1("FK_Aluno")))
                If Not ent.DataNascimento Is System.DBNull.Value Then
                    If Not ent.DataNascimento = "" Then
                        Idade = ServicoUtil.CalculaIdade(UtilService.CDateMinha(ent.DataNascimento), Date.Now)
                    End If
                End If
                ' Year designations "10", "11" and "12" get a suffixed label; any other
                ' designation leaves the year text empty.
                Select Case CStr(row1("Ano"))
                    Case "10"
                        AnoTextoAux = "10(1)"
                    Case "11"
                        AnoTextoAux = "11(2)"
                    Case "12"
                        AnoTextoAux = "12(3)"
                End Select

                lSaida.Add(New RecorrenteService.DALDTOs.DTOProcuraAlunos(CInt(row1("FK_Aluno")), ent.Processo, ent.Nome, ent.Nome, AnoTextoAux, CStr(row1("Turma")), CInt(row1("IDTurma"))))
            Next

            Return lSaida
        End Function

#Region "Documentos Aluno"

        ''' <summary>
        ''' Lists one student's documents ordered by document date. The date is re-parsed from its
        ''' string form and shown in the machine's short date format. A null Documento column gives
        ''' a Nothing byte array, so callers must handle missing file content.
        ''' </summary>
        Public Function DaListaDocumentosAluno(IDAluno As Integer) As List(Of DTODocumentoAluno)
            Dim lSaida As New List(Of DTODocumentoAluno)

            Dim consulta = DALIMAGENS.DB.Select().From(DALIMAGENS.DocumentosAluno.Schema) _
                                                        .Where(DALIMAGENS.DocumentosAluno.Columns.Fk_Aluno).IsEqualTo(IDAluno) _
                                                        .OrderAsc(DALIMAGENS.DocumentosAluno.Columns.DataDocumento)

            Dim _DS As DataSet = consulta.ExecuteDataSet()

            For Each row1 As DataRow In _DS.Tables(0).Rows
                Dim DataDc As String = UtilService.CDateMinha(CStr(row1("DataDocumento"))).ToShortDateString
                Dim Imagem As Byte() = Nothing
                If Not row1("Documento") Is DBNull.Value Then
                    Imagem = CType(row1("Documento"), Byte())
                End If
                lSaida.Add(New RecorrenteService.DALDTOs.DTODocumentoAluno(CInt(row1("PK_DocumentoAluno")), CInt(row1("FK_Aluno")), DataDc, CStr(row1("Entidade")), CStr(row1("Assunto")), CStr(row1("NomeFicheiro")), Imagem))
            Next

            Return lSaida
        End Function

        Public Sub ApagaDocumentoAluno(ByVal IDDocumento As Integer)
            DALIMAGENS.DocumentosAluno.Delete(IDDocumento)
        End Sub

        ''' <summary>
        ''' Inserts or updates a document and returns its key; for a new row the key is the one
        ''' assigned on Save. When Documento is Nothing the stored bytes are left untouched, so a
        ''' metadata-only edit keeps the existing file.
        ''' </summary>
        Public Function GravaDocumentoAluno(ByVal IDDocumento As Integer, ByVal IDAluno As Integer, ByVal Data As Date, ByVal Entidade As String, ByVal Assunto As String, NomeFicheiro As String, ByVal Documento As Byte()) As Integer

            Dim Doc As New DALIMAGENS.DocumentosAluno(IDDocumento)
            Doc.Fk_Aluno = IDAluno
            Doc.DataDocumento = Data
            Doc.Entidade = Entidade
            Doc.Assunto = Assunto
            Doc.NomeFicheiro = NomeFicheiro
            If Not Documento Is Nothing Then
                Doc.Documento = Documento
            End If
            Doc.Save()

            Return Doc.Pk_DocumentoAluno

        End Function

#End Region

#Region "Percursos Escolares"


        ''' <summary>
        ''' Merges the history from recorded and enrolment data with the professional-course
        ''' enrolments into one list and sorts it with ComparadorDTOPercursoEscolarAluno. Both
        ''' helpers append to the list passed in, so the sort must come after both calls.
        ''' </summary>
        Public Function DaListaPercursoEscolarAluno(ByVal pkAluno As Integer, ByVal NomeEscola As String) As List(Of DTOPercursoEscolarAluno)
            Dim LP As New List(Of DTOPercursoEscolarAluno)

            DaListaPercursoEscolarAluno_InovarAlunos(pkAluno, LP)
            DaListaPercursoEscolarAluno_Profissional(pkAluno, NomeEscola, LP)

            LP.Sort(New ComparadorDTOPercursoEscolarAluno)

            Return LP
        End Function

        ''' <summary>
        ''' Appends two kinds of history entries to lPercurso and also returns it. The first kind
        ''' are manual history records from the Ident database for lectivo years with no enrolment,
        ''' flagged True. The second kind are enrolments from the Basico database, one per
        ''' matricula, flagged False and carrying class and matricula keys. Level names come from
        ''' the Misi database, and school and year names from Ident tables.
        ''' </summary>
        Public Function DaListaPercursoEscolarAluno_InovarAlunos(ByVal pkAluno As Integer, ByVal lPercurso As List(Of DTOPercursoEscolarAluno)) As List(Of DTOPercursoEscolarAluno)
            'Percurso
            Dim Txt As String = "SELECT M_Turma.PK_Turma, M_Turma.AnoLectivo, M_Turma.FK_Escola, M_Matricula.FK_Nivel, M_Matricula.FK_AnoNaTurma, M_Matricula.PK_Matricula, M_LinhaMatricula.TransitaAno "
            Txt = Txt & "FROM M_Turma INNER JOIN M_Matricula ON M_Turma.PK_Turma = M_Matricula.FK_Turma INNER JOIN M_LinhaMatricula ON M_Matricula.PK_Matricula = M_LinhaMatricula.FK_Matricula "
            Txt = Txt & "WHERE (M_Matricula.FK_Aluno = " & CStr(pkAluno) & ") "
            Txt = Txt & "GROUP BY M_Turma.PK_Turma, M_Turma.AnoLectivo, M_Turma.FK_Escola, M_Matricula.FK_Nivel, M_Matricula.FK_AnoNaTurma, M_Matricula.PK_Matricula, M_LinhaMatricula.TransitaAno "
            Txt = Txt & "ORDER BY M_Turma.AnoLectivo, M_LinhaMatricula.TransitaAno DESC"
            Dim ds As DataTable = ServicoUtil.GetDataSet(ConnString.SubsonicProviderHelpers.Basico, Txt).Tables(0)
            ' The distinct lectivo years of the enrolments form the IN list, so the next query
            ' drops manual records for years already covered by an enrolment and no year is listed
            ' twice.
            Dim stringIn As String = UtilService.BuildIN(ds.Distinct("AnoLectivo"), "")
            Txt = "SELECT D_PercursoEscolarAluno.PK_PercursoEscolarAluno, D_PercursoEscolarAluno.AnoLectivo, D_PercursoEscolarAluno.AnoLectivoTexto, D_PercursoEscolarAluno.NomeEscola, D_PercursoEscolarAluno.FK_AnoEscolar, D_PercursoEscolarAluno.NomeAnoEscolar, D_PercursoEscolarAluno.FK_NivelEscolar, I_IdentAluno.NOME "
            Txt = Txt & "FROM D_PercursoEscolarAluno INNER JOIN I_IdentAluno ON D_PercursoEscolarAluno.FK_Aluno = I_IdentAluno.PK_IdentAluno "
            Txt = Txt & "WHERE (I_IdentAluno.PK_IdentAluno = " & CStr(pkAluno) & ") AND (NOT (D_PercursoEscolarAluno.AnoLectivo IN " & stringIn & ")) "
            Txt = Txt & "ORDER BY D_PercursoEscolarAluno.AnoLectivo"
            Dim dp As DataTable = ServicoUtil.GetDataSet(ConnString.SubsonicProviderHelpers.Ident, Txt).Tables(0)
            Dim lNiveisEnsino As New Dictionary(Of Integer, String)
            Txt = "SELECT PK_NivelEnsino, Designacao FROM NivelEnsino"
            For Each dr As DataRow In ServicoUtil.GetDataSet(ConnString.SubsonicProviderHelpers.Misi, Txt).Tables(0).Rows
                If Not lNiveisEnsino.ContainsKey(CInt(dr("PK_NivelEnsino"))) Then
                    lNiveisEnsino.Add(CInt(dr("PK_NivelEnsino")), CStr(dr("Designacao")))
                End If
            Next

            Txt = "SELECT M_LinhaMatricula.TransitaAno, M_Matricula.FK_AnoNaTurma "
            Txt = Txt & "FROM M_LinhaMatricula INNER JOIN M_Matricula ON M_LinhaMatricula.FK_Matricula = M_Matricula.PK_Matricula "
            Txt = Txt & "WHERE (M_Matricula.FK_Aluno = " & CStr(pkAluno) & ") "
            Txt = Txt & "GROUP BY M_Matricula.FK_AnoNaTurma, M_LinhaMatricula.TransitaAno "
            Txt = Txt & "ORDER BY M_LinhaMatricula.TransitaAno DESC"
            ' Pass/fail flags per enrolment year, ordered with TransitaAno descending so a passing
            ' row comes before a failing one for the same year.
            Dim dtTransitos As DataTable = ServicoUtil.GetDataSet(ConnString.SubsonicProviderHelpers.Basico, Txt).Tables(0)

            For Each dr As DataRow In dp.Rows
                Dim pkNivelEnsino As Integer = ServicoUtil.TryGetValue(Of Integer)(dr("FK_NivelEscolar"), 0)
                Dim designacaoNivelEnsino As String = ""
                Dim fkAnoEscolar As Integer = ServicoUtil.TryGetValue(Of Integer)(dr("FK_AnoEscolar"), 0)
                Dim transita As Boolean = False
                If lNiveisEnsino.ContainsKey(pkNivelEnsino) Then
                    designacaoNivelEnsino = lNiveisEnsino.Item(pkNivelEnsino)
                End If
                ' Manual records take the flag of the first enrolment row whose year-in-class
                ' equals the record's year. Because of the descending order, a year with both
                ' values yields True, and a year with no enrolment leaves False.
                Dim lt = dtTransitos.Select("Fk_AnoNaTurma = " & fkAnoEscolar)
                For Each rt As DataRow In lt
                    transita = ServicoUtil.TryGetValue(Of Boolean)(rt("TransitaAno"), False)
                    Exit For
                Next
                lPercurso.Add(New DTOPercursoEscolarAluno(CInt(dr("PK_PercursoEscolarAluno")), _
                                                          pkAluno, _
                                                          pkNivelEnsino, _
                                                          designacaoNivelEnsino, _
                                                          fkAnoEscolar, _
                                                          ServicoUtil.TryGetValue(Of String)(dr("NomeAnoEscolar"), ""), _
                                                          ServicoUtil.TryGetValue(Of Integer)(dr("AnoLectivo"), 0), _
                                                          ServicoUtil.TryGetValue(Of String)(dr("AnoLectivoTexto"), ""), _
                                                          ServicoUtil.TryGetValue(Of String)(dr("NomeEscola"), ""), True, 0, 0, _
                                                          transita))
            Next

            'Inicio dos anos e turmas
            Dim desgProfissionais As New Dictionary(Of Integer, List(Of String))
            ' Map from year-name key to [level key, designation], used both for the enrolment's
            ' year label and to reach its level name.
            For Each dr As DataRow In ServicoUtil.GetDataSet(ConnString.SubsonicProviderHelpers.Ident, "SELECT * FROM D_NomeAnoEscolar").Tables(0).Rows
                Dim lpi As New List(Of String)
                lpi.Add(CStr(dr("FK_NivelEnsino")))
                lpi.Add(CStr(dr("Designacao")))
                If Not desgProfissionais.ContainsKey(CInt(dr("PK_NomeAnoEscolar"))) Then
                    desgProfissionais.Add(CInt(dr("PK_NomeAnoEscolar")), lpi)
                End If
            Next


            Dim lEscola As New Dictionary(Of Integer, String)
            For Each dr As DataRow In ServicoUtil.GetDataSet(ConnString.SubsonicProviderHelpers.Ident, "SELECT * FROM D_EscolasAgrupamento").Tables(0).Rows
                If Not lEscola.ContainsKey(CInt(dr("PK_EscolaAgrupamento"))) Then
                    lEscola.Add(CInt(dr("PK_EscolaAgrupamento")), CStr(dr("NomeEscola")))
                End If
            Next

            Dim lIdsMatriculas As New List(Of Integer)
            ' The first query also groups by TransitaAno, so one matricula can come back once per
            ' distinct flag. Only the first row per matricula is kept, and with the descending
            ' sort a passing flag wins over a failing one.
            For Each dr As DataRow In ds.Rows
                Dim pkMatricula As Integer = CInt(dr("Pk_Matricula"))
                If lIdsMatriculas.Contains(pkMatricula) = True Then
                    Continue For
                Else
                    lIdsMatriculas.Add(pkMatricula)
                End If


                Dim fkAno As Integer = CInt(dr("Fk_AnoNaTurma"))
                Dim idAnoLectivo As Integer = CInt(dr("AnoLectivo"))
                Dim idTurma As Integer = CInt(dr("Pk_Turma"))
                Dim idEscola As Integer = CInt(dr("Fk_Escola"))
                ' Lectivo year text is the start year, "/" and the last two digits of the next
                ' year; for example 2015 gives "2015/16".
                Dim anoLectivotexto As String = CStr(idAnoLectivo) & "/" & Mid(CStr(idAnoLectivo + 1), 3, 2)
                Dim designacaoAno As String = ""
                Dim nomeEscola As String = ""
                Dim designacaoNivelEnsino As String = ""
                ' The level key comes from the matricula, while the level name is looked up
                ' through the year's own level key, so the two come from different sources.
                Dim pkNivelEnsino As Integer = ServicoUtil.TryGetValue(Of Integer)(dr("FK_Nivel"), 0)
                If desgProfissionais.ContainsKey(fkAno) Then
                    designacaoAno = desgProfissionais(fkAno)(1)
                End If
                If lEscola.ContainsKey(idEscola) Then
                    nomeEscola = lEscola(idEscola)
                End If
                If desgProfissionais.ContainsKey(fkAno) Then
                    If lNiveisEnsino.ContainsKey(CInt(desgProfissionais(fkAno)(0))) Then
                        designacaoNivelEnsino = lNiveisEnsino(CInt(desgProfissionais(fkAno)(0)))
                    End If
                End If

                lPercurso.Add(New DTOPercursoEscolarAluno(0, _
                                                           pkAluno, _
                                                           pkNivelEnsino, _
                                                           designacaoNivelEnsino, _
                                                           fkAno, _
                                                           designacaoAno, _
                                                           idAnoLectivo, _
                                                           anoLectivotexto, _
                                                           nomeEscola, False, idTurma, pkMatricula, _
                                                         ServicoUtil.TryGetValue(Of Boolean)(dr("TransitaAno"), False)))
            Next


            Return lPercurso
        End Function

        ''' <summary>
        ''' Appends one entry per active matricula (MatriculaActiva not 0) of the student, across
        ''' all lectivo years, and returns the same list. Each entry gets level key 0, the fixed
        ''' secondary-professional level text, the given NomeEscola, flag False and a pass flag of
        ''' True.
        ''' </summary>
        Public Function DaListaPercursoEscolarAluno_Profissional(ByVal IDAluno As Integer, ByVal NomeEscola As String, ByVal LP As List(Of DTOPercursoEscolarAluno)) As List(Of DTOPercursoEscolarAluno)

            Dim _DS = DAL.DB.Select(New SubSonic.Aggregate(Turma.Pk_TurmaColumn, "IDTurma", SubSonic.AggregateFunction.GroupBy), _
                                New SubSonic.Aggregate(Turma.Fk_AnoColumn, "IDAno", SubSonic.AggregateFunction.GroupBy), _
                                New SubSonic.Aggregate(Turma.AnoLectivoColumn, "AnoLectivo", SubSonic.AggregateFunction.GroupBy), _
                                     New SubSonic.Aggregate(Matricula.Pk_MatriculaColumn, "IDMatricula", SubSonic.AggregateFunction.GroupBy)).From(Turma.Schema) _
                      .InnerJoin(OfertaCurricular.Fk_TurmaColumn, Turma.Pk_TurmaColumn) _
                      .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                      .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                      .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                      .Where(Matricula.Columns.Fk_Aluno).IsEqualTo(IDAluno) _
                      .And(Matricula.Columns.MatriculaActiva).IsNotEqualTo(0) _
                      .ExecuteDataSet()

            For Each Dr As DataRow In _DS.Tables(0).Rows
                Dim AnoDesig As String = ""
                ' Year keys 14, 15 and 16 get their display labels; any other key leaves the year
                ' label empty.
                Select Case CInt(Dr("IDAno"))
                    Case 14
                        AnoDesig = "1 (10)"
                    Case 15
                        AnoDesig = "2 (11)"
                    Case 16
                        AnoDesig = "3 (12)"
                End Select

                Dim AnoLectivotexto As String = CStr(Dr("AnoLectivo")) & "/" & Mid(CStr(CInt(Dr("AnoLectivo")) + 1), 3, 2)
                LP.Add(New DTOPercursoEscolarAluno(0, _
                                                      IDAluno, _
                                             0, _
                                             "Ensino Secundário - Profissional", _
                                             CInt(Dr("IDAno")), _
                                             AnoDesig, _
                                             CInt(Dr("AnoLectivo")), _
                                             AnoLectivotexto, _
                                             NomeEscola, False, CInt(Dr("IDTurma")), CInt(Dr("IDMatricula")), True))
            Next
            Return LP
        End Function


#End Region

#Region "Transferencia (Integracao Inovar-Mais)"

        ''' <summary>
        ''' Returns "date#school" for the student's most recent transferred matricula, the one with
        ''' the highest Pk_Matricula, or just "#" when there is no transfer, no school name, no
        ''' matricula line or no situation date. Splitting on "#" therefore always yields two parts,
        ''' both empty in the default case.
        ''' </summary>
        Public Function DaSituacaoAlunoSeTransferido(IDAluno As Integer) As String
            Dim Texto As String = "#"
            Dim _DS As DataSet = DAL.DB.Select(New SubSonic.Aggregate(MatriculaTransferida.NomeEscolaColumn, "NomeEscola", SubSonic.AggregateFunction.GroupBy), _
                                                            New SubSonic.Aggregate(Matricula.Pk_MatriculaColumn, "IDMatricula", SubSonic.AggregateFunction.GroupBy)).From(Matricula.Schema) _
                      .InnerJoin(MatriculaTransferida.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                      .Where(Matricula.Columns.Fk_Aluno).IsEqualTo(IDAluno) _
                      .OrderDesc(Matricula.Columns.Pk_Matricula) _
                      .ExecuteDataSet


            If _DS.Tables(0).Rows.Count <> 0 Then
                Dim DtSitu As Date
                If Not _DS.Tables(0).Rows(0)(0) Is DBNull.Value Then
                    If Not _DS.Tables(0).Rows(0)(1) Is DBNull.Value Then

                        ' The situation date is read from the matricula line loaded by
                        ' Fk_Matricula; when no line exists IsNew stays True and the result
                        ' remains "#".
                        Dim Ent As New LinhaMatricula(LinhaMatricula.Columns.Fk_Matricula, CInt(_DS.Tables(0).Rows(0)(1)))
                        If Ent.IsNew = False Then
                            If Ent.DataSituacaoHasValue = True Then
                                DtSitu = Ent.DataSituacao
                                Texto = DtSitu.ToShortDateString & "#" & CStr(_DS.Tables(0).Rows(0)(0))
                            End If
                        End If

                    End If
                End If
            End If

            Return Texto
        End Function

#End Region


    End Class


End Namespace
