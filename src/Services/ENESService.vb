' Exports upper-secondary students as fixed-width text records, working with ServiceStack,
' SubSonic and this program's data layer. The caller first gets the student list from
' DaListaAlunosExportarEnes for a school and academic year, then passes that list to ExpAlunos for
' the identity and course record, or to ExpAlunosMora for the parents and address record. Each
' export reads every student's row from I_IdentAluno in the SMid database by primary key, looks up
' codes in the Sqldw database, and cuts or pads each field to a set width. Students with no
' identity row are skipped, so an output list can be shorter than the input list.
Imports System.ServiceModel
Imports ServiceStack.Text
Imports InovarMais.Core
Imports InovarMais.Core.Shared
Imports InovarMais.Core.Extensions.Data
Imports System.Web
Imports SubSonic
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL

Namespace Services
''' <summary>
''' Keeps no fields; every method creates its own helper services and runs its own queries.
''' </summary>
Public Class ENESService

    ''' <summary>
    ''' Returns one DTO per row of the grouped query, so the caller's list carries the class name
    ''' and class id that both export methods need later.
    ''' </summary>
    Public Function DaListaAlunosExportarEnes(ByVal AnoLectivo As Integer, ByVal IDEscola As Integer) As List(Of DTOProcuraAlunos)
        Dim lstAlunos As New List(Of DTOProcuraAlunos)
        Dim utils As New UtilService

        ' Grouping on every selected column makes the result distinct, so a student enrolled in
        ' several shifts of the same class gives one row. The filters keep classes of the given
        ' academic year with Fk_Ano 16 and course system 2, and limit them to classes that have a
        ' curricular offer in the given school through the subquery.
        Dim tblAluno As DataTable = DAL.DB.Select(New Aggregate(DAL.Matricula.Fk_AlunoColumn, "FK_Aluno", AggregateFunction.GroupBy),
                                                  New Aggregate(DAL.Turma.DesignacaoColumn, "Turma", AggregateFunction.GroupBy),
                                                  New Aggregate(DAL.NomeAnoEscolar.DesignacaoColumn, "Ano", AggregateFunction.GroupBy),
                                                  New Aggregate(DAL.Turma.AnoLectivoColumn, AggregateFunction.GroupBy),
                                                  New Aggregate(DAL.OfertaCurricular.Fk_TurmaColumn, "IDTurma", AggregateFunction.GroupBy),
                                                  New Aggregate(DAL.Curso.Fk_SistemaEnsinoColumn, AggregateFunction.GroupBy),
                                                  New Aggregate(DAL.Turma.Fk_AnoColumn, AggregateFunction.GroupBy)) _
                            .From(DAL.Matricula.Schema) _
                            .InnerJoin(DAL.LinhaMatricula.Fk_MatriculaColumn, DAL.Matricula.Pk_MatriculaColumn) _
                            .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
                            .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                            .InnerJoin(DAL.Turma.Pk_TurmaColumn, DAL.OfertaCurricular.Fk_TurmaColumn) _
                            .InnerJoin(DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn) _
                            .InnerJoin(DAL.Curso.Pk_CursoColumn, DAL.MatrizCurricular.Fk_CursoColumn) _
                            .InnerJoin(DAL.NomeAnoEscolar.Pk_NomeAnoEscolarColumn, DAL.Turma.Fk_AnoColumn) _
                            .Where(DAL.Turma.Columns.AnoLectivo).IsEqualTo(AnoLectivo) _
                            .And(DAL.Turma.Columns.Fk_Ano).IsEqualTo(16) _
                            .And(DAL.OfertaCurricular.Columns.Fk_Turma) _
                            .In(DAL.DB.Select(DAL.OfertaCurricular.Columns.Fk_Turma).From(DAL.OfertaCurricular.Schema) _
                            .Where(DAL.OfertaCurricular.Columns.Fk_Escola).IsEqualTo(IDEscola)) _
                            .And(DAL.Curso.Columns.Fk_SistemaEnsino).IsEqualTo(2) _
                            .ExecuteDataSet().Tables(0)

        For Each linha As DataRow In tblAluno.Rows


            Dim i As Integer = 0
            Dim tipoDocIdent As String = ""

            Dim AluEnt As New Entidade
            ' Loads the full student from the grouped FK_Aluno, giving the primary key, process
            ' number and name the DTO needs.
            AluEnt.LoadAluno(linha("FK_Aluno"))

            ' The student fields come from the loaded entity, but class name and class id come
            ' from the query row. A student in two matching classes therefore appears twice, once
            ' per class.
            lstAlunos.Add(New DTOProcuraAlunos(AluEnt.PK_Alunos, AluEnt.Processo, "", AluEnt.Nome, "", linha("Turma"), linha("IDTurma")))
        Next

        Return lstAlunos
    End Function

    ''' <summary>
    ''' Builds one 136-character line per student by joining fixed-width fields: document 9,
    ''' document suffix 4, document type 1, name 60, birth date 8, sex 1, teaching type 3, year 4,
    ''' course 6, blanks 20, process number 10, blanks 9 and scale letter 1.
    ''' </summary>
    Public Function ExpAlunos(ByVal lista As List(Of DTOProcuraAlunos), ByVal anoLectivo As Integer) As List(Of String)
        Dim utils As New UtilService
        Dim csv As New List(Of String)
        Dim cabeca As New List(Of String)

        For Each linha As DTOProcuraAlunos In lista
            Dim query As String = "SELECT NOME, SEXO, NASCIMENTO, BI, NumeroProcesso, OutroDocIdent, Cedula, Passaporte, ID_TipoDocIdent FROM I_IdentAluno " &
                                  "WHERE Pk_IdentAluno = " & linha.PK_Aluno
            Dim dsAluno As DataTable = SQL.Q(BdItem.SMid, query)

            ' A student with no identity row is left out of the output, not written as a blank
            ' line.
            If dsAluno.Rows.Count = 0 Then
                Continue For
            End If

            Dim nAluno As Integer

            ' Defaults are all blanks except the one-character document type, which starts as "1"
            ' and is changed below according to ID_TipoDocIdent.
            Dim outDocIdent As String = Left("", 9).PadLeft(9, " ")
            Dim outTipoDocIdent As String = Left("", 4).PadRight(4, " ")
            Dim tipoDocIdent As String = Left("1", 1).PadRight(1, " ")
            ' A missing ID_TipoDocIdent reads as 0, falls to Case Else and leaves the document
            ' type as a blank.
            Select Case dsAluno.Rows(0).Try("ID_TipoDocIdent", 0)
                Case 1 'BI
                    If dsAluno.Rows(0).Try("OutroDocIdent") <> "" Then
                        ' Takes at most 8 characters and pads on the left to 9, so the number is
                        ' right-aligned with at least one leading space; for example "1234567"
                        ' becomes two spaces plus "1234567".
                        outDocIdent = Left(dsAluno.Rows(0).Try("OutroDocIdent"), 8).PadLeft(9, " ")
                    End If
                Case 2 'Cedula
                    outDocIdent = Left("", 8).PadLeft(9, " ")
                    tipoDocIdent = " "
                Case 3 'Passaporte
                    outDocIdent = Left("", 8).PadLeft(9, " ")
                    tipoDocIdent = " "
                Case 5 'Cedula
                    If dsAluno.Rows(0).Try("OutroDocIdent") <> "" Then
                        outDocIdent = Left(dsAluno.Rows(0).Try("OutroDocIdent"), 8).PadLeft(9, " ")
                        ' A value longer than 8 characters is split: the first 8 go to the
                        ' document field and the last 4 to the suffix. For example "123456789AB1"
                        ' gives " 12345678" and "9AB1". For lengths 9 to 11 the two parts share
                        ' characters.
                        If dsAluno.Rows(0).Try("OutroDocIdent").Length > 8 Then
                            outTipoDocIdent = Right(dsAluno.Rows(0).Try("OutroDocIdent"), 4).PadRight(4, " ")
                        End If
                    End If
                Case 9 'Doc ident fora do pais
                    ' Only this case writes "9" as the document type. Cases 2, 3 and unknown types
                    ' write a blank, and cases 1 and 5 keep the default "1".
                    tipoDocIdent = Left("9", 1).PadRight(1, " ")
                    If dsAluno.Rows(0).Try("OutroDocIdent") <> "" Then
                        outDocIdent = Left(dsAluno.Rows(0).Try("OutroDocIdent"), 8).PadLeft(9, " ")
                    End If
                Case Else
                    tipoDocIdent = " "
            End Select

            Dim nomeCompleto As String = dsAluno.Rows(0).Try("NOME")
            Dim separador As Char() = {" "c}
            ' Splitting on single spaces and skipping empty pieces collapses runs of spaces, so "
            ' Ana   Silva " becomes "Ana Silva" before padding to 60.
            Dim palavras As String() = nomeCompleto.Split(separador)
            Dim nomeSpace As String = ""
            For i As Integer = 0 To palavras.Length - 1
                If Trim(palavras(i)) = "" Then
                    Continue For
                End If
                nomeSpace = nomeSpace & Trim(palavras(i)) & " "
            Next
            nomeCompleto = Left(Trim(nomeSpace), 60).PadRight(60, " ")

            'nascimento
            Dim data As New Date
            ' A missing or unparseable birth date becomes 1 January 1900, which the next line
            ' treats as "no date".
            data = If(Not IsDate(dsAluno.Rows(0)("NASCIMENTO")), New Date(1900, 1, 1), CDate(dsAluno.Rows(0)("NASCIMENTO")))
            ' Builds yyyyMMdd with zero-padded month and day, so 7 March 2005 gives "20050307".
            ' The 1900 sentinel gives an empty string, which becomes 8 blanks.
            Dim NascimentoExportar As String = If(data = New Date(1900, 1, 1), "", data.Year.ToString() & data.Month.ToString().PadLeft(2, "0") &
                                                  data.Day.ToString.PadLeft(2, "0"))

            Dim dT_Nasc As String = Left(Trim(NascimentoExportar), 8).PadRight(8, " ")

            Dim sexo As String = Left(dsAluno.Rows(0).Try("Sexo"), 1).PadRight(1, " ")

            ' The course is found from the class in the DTO, not from the student, and only the
            ' first 6 characters of its name are written.
            Dim IDCurso As Integer = New CursoService().DaIDCursoPelaTurma(linha.FK_Turma)
            Dim Curso As New InovarRecorrenteDAL.DAL.Curso(IDCurso)
            Dim curso1 As String = Left(Curso.Nome, 6).PadRight(6, " ")

            Dim TipoEns As String = ""
            ' Maps the course's internal code to a three-character teaching type; any unlisted
            ' code writes three blanks.
            Select Case Curso.CodigoInterno
                Case "1" 'Curso Cientifico Humanístico
                    TipoEns = Left("C80", 3).PadRight(3, " ")
                Case "2" 'Curso de Línguas e Literaturas
                    TipoEns = Left("C81", 3).PadRight(3, " ")
                Case "20" 'Ensino Básico Instrumental
                    TipoEns = Left("C82", 3).PadRight(3, " ")
                Case "5" 'Ensino Recorrente
                    TipoEns = Left("C84", 3).PadRight(3, " ")
                Case Else
                    TipoEns = Left("", 3).PadRight(3, " ")
            End Select

            'Ano letivo
            Dim anoLectivoExp As String = Left(Trim(anoLectivo.ToString), 4).PadRight(4, " ")

            ' The 20-character course id is always blank in this record.
            Dim idCorso = Left("", 20).PadRight(20, " ")

            Dim NumProcesso As String = Left(Trim(dsAluno.Rows(0).Try("NumeroProcesso")), 10).PadRight(10, " ")

            Dim filler As String = Left("", 9).PadRight(9, " ")

            ' Finds the student's enrollment in that class to read its scale value.
            Dim IDMatricula As Integer = New MatriculaService().DaIDMatriculaAluno(linha.PK_Aluno, linha.FK_Turma)
            Dim Matricula As New InovarRecorrenteDAL.DAL.Matricula(IDMatricula)

            Dim escalaoAse As String = Matricula.EscalaoAse
            Dim letraEscalao As String = "N"
            ' Only the listed spellings give "A" or "B"; the check is case-sensitive, and anything
            ' else, including null, gives "N".
            If {"A", "POPHA", "POPH A"}.Contains(escalaoAse) Then letraEscalao = "A"
            If {"B", "POPHB", "POPH B"}.Contains(escalaoAse) Then letraEscalao = "B"

            Dim escalao As String = Left(letraEscalao, 1).PadRight(1, " ")

            'Gerar o Registo!
            csv.Add(outDocIdent & outTipoDocIdent & tipoDocIdent & nomeCompleto & dT_Nasc & sexo &
                    TipoEns & anoLectivoExp & curso1 & idCorso & NumProcesso & filler & escalao)

        Next

        Return csv
    End Function

    ''' <summary>
    ''' Builds one 379-character line per student with document 9, document type 1, document date 8,
    ''' archive text 20, father 60, mother 60, parish code 4, parish name 40, address 40, blank
    ''' address 40, postal code 4 and 3, locality 40, blanks 10 and phone 40.
    ''' </summary>
    Public Function ExpAlunosMora(ByVal lista As List(Of DTOProcuraAlunos), ByVal anoLectivo As Integer) As List(Of String)
        Dim utils As New UtilService
        Dim csv As New List(Of String)

        For Each linha As DTOProcuraAlunos In lista
            Dim query As String = "SELECT BI, DATA_BI, ID_Arquivo, PAI, MAE, ID_Freguesia_Residencia, ID_Codigo_Postal, RESIDENCIA, TELEFONE1, OutroDocIdent, ID_TipoDocIdent, Passaporte FROM I_IdentAluno " &
                                  "WHERE Pk_IdentAluno = " & linha.PK_Aluno
            Dim dsAluno As DataTable = SQL.Q(BdItem.SMid, query)

            If dsAluno.Rows.Count = 0 Then
                Continue For
            End If

            Dim nAluno As Integer

            ' The document fields follow the same rules as in ExpAlunos. The document number is
            ' right-aligned to 9 characters whenever it is filled.
            Dim outDocIdent As String = Left("", 9).PadRight(9, " ")
            Dim outTipoDocIdent As String = Left("", 4).PadRight(4, " ")
            Dim tipoDocIdent As String = Left("1", 1).PadRight(1, " ")
            Select Case dsAluno.Rows(0).Try("ID_TipoDocIdent", 0)
                Case 1 'BI
                    If dsAluno.Rows(0).Try("OutroDocIdent") <> "" Then
                        outDocIdent = Left(dsAluno.Rows(0).Try("OutroDocIdent"), 8).PadLeft(9, " ")
                    End If
                Case 2 'Cedula
                    outDocIdent = Left("", 8).PadLeft(9, " ")
                    tipoDocIdent = " "
                Case 3 'Passaporte
                    outDocIdent = Left("", 8).PadLeft(9, " ")
                    tipoDocIdent = " "
                Case 5 'Cedula
                    If dsAluno.Rows(0).Try("OutroDocIdent") <> "" Then
                        outDocIdent = Left(dsAluno.Rows(0).Try("OutroDocIdent"), 8).PadLeft(9, " ")
                        If CStr(dsAluno.Rows(0)("OutroDocIdent")).Length > 8 Then
                            outTipoDocIdent = Right(dsAluno.Rows(0).Try("OutroDocIdent"), 4).PadRight(4, " ")
                        End If
                    End If
                Case 9 'Doc ident fora do pais
                    tipoDocIdent = Left("9", 1).PadRight(1, " ")
                    If dsAluno.Rows(0).Try("OutroDocIdent") <> "" Then
                        outDocIdent = Left(dsAluno.Rows(0).Try("OutroDocIdent"), 8).PadLeft(9, " ")
                    End If
                Case Else
                    tipoDocIdent = " "
            End Select

            Dim data As New Date
            ' DATA_BI uses the same 1900 sentinel and yyyyMMdd format as the birth date in
            ' ExpAlunos.
            data = If(Not IsDate(dsAluno.Rows(0)("DATA_BI")), New Date(1900, 1, 1), CDate(dsAluno.Rows(0)("DATA_BI")))
            Dim dtBI As String = If(data = New Date(1900, 1, 1), "", data.Year.ToString() & data.Month.ToString().PadLeft(2, "0") &
                                                  data.Day.ToString.PadLeft(2, "0"))
            Dim DataBI As String = Left(Trim(dtBI), 8).PadRight(8, " ")

            ' The archive id selects a description from D_ArquivoIdentificacao in the Sqldw
            ' database; a missing or unreadable id becomes 0.
            Dim tipoArquivo As Integer = utils.TryGetValue(Of Integer)(dsAluno.Rows(0)("ID_Arquivo"), 0)
            query = "SELECT Descr FROM D_ArquivoIdentificacao " &
                    "WHERE PK_ArquivoIdentificacao = " & tipoArquivo
            Dim dsTipoArquivo As DataTable = SQL.Q(BdItem.Sqldw, query)
            Dim filler As String = Left("", 20).PadRight(20, " ")
            ' The description fills the 20-character field only when a row is found and the id is
            ' not 0; otherwise the field stays blank.
            If dsTipoArquivo.Rows.Count > 0 Then
                If tipoArquivo <> 0 Then
                    filler = Left(utils.TryGetValue(Of String)(dsTipoArquivo.Rows(0)("Descr"), ""), 20).PadRight(20, " ")
                End If
            End If

            ' Parent names are cut to 60 characters each, with null giving 60 blanks.
            Dim nomePai As String = Left(utils.TryGetValue(Of String)(dsAluno.Rows(0)("PAI"), ""), 60).PadRight(60, " ")
            Dim nomeMae As String = Left(utils.TryGetValue(Of String)(dsAluno.Rows(0)("MAE"), ""), 60).PadRight(60, " ")

            Dim nacional As String = Left("", 40).PadRight(40, " ")
            Dim paisNaturalidade As String = Left("", 4).PadRight(4, " ")

            ' The residence parish supplies two fields: the first 4 characters of CodFreg as the
            ' country code and the parish name cut to 40. With no parish id or no matching row,
            ' both stay blank.
            Dim IDFreguesia As Integer = utils.TryGetValue(Of Integer)(dsAluno.Rows(0)("ID_Freguesia_Residencia"), 0)
            If IDFreguesia <> 0 Then
                query = "SELECT CodFreg, Freguesia FROM D_FreguesiasMISI " &
                        "WHERE Pk_FreguesiasMISI = " & IDFreguesia
                Dim dsFreguesiaMISI As DataTable = SQL.Q(BdItem.Sqldw, query)
                If dsFreguesiaMISI.Rows.Count > 0 Then
                    ' Reads CodFreg by position, so it depends on CodFreg being the first column
                    ' in the SELECT above.
                    Dim tmpCodFreg As String = dsFreguesiaMISI.Rows(0)(0)
                    paisNaturalidade = Left(Mid(tmpCodFreg, 1, 4), 4).PadRight(4, " ")
                    nacional = Left(Trim(dsFreguesiaMISI.Rows(0).Try("Freguesia")), 40).PadRight(40, " ")
                End If
            End If

            ' The code "9901" is written out as "9999"; every other code passes through unchanged.
            If paisNaturalidade = "9901" Then paisNaturalidade = "9999"

            ' The address is cut to 40 before line breaks are replaced. Each two-character
            ' vbNewLine becomes two spaces, so the field keeps its width of 40.
            Dim morada As String = Left(utils.TryGetValue(Of String)(dsAluno.Rows(0)("RESIDENCIA"), ""), 40).PadRight(40, " ").Replace(vbNewLine, "  ")
            Dim morada2 As String = Left("", 40).PadRight(40, " ")
            Dim IDCodPostal As Integer = utils.TryGetValue(Of Integer)(dsAluno.Rows(0)("ID_Codigo_Postal"), 0)
            Dim codPostal4 As String = Left("", 4).PadRight(4, " ")
            Dim codPostal3 As String = Left("", 3).PadRight(3, " ")
            Dim CodPosLocal As String = Left("", 40).PadRight(40, " ")
            ' Postal code parts come from T_CODIGOS_POSTAIS: Codigo cut to 4, CP3 to 3 and
            ' Localidade to 40. With no id or no matching row they stay blank.
            If IDCodPostal <> 0 Then
                query = "SELECT * FROM T_CODIGOS_POSTAIS" &
                        " WHERE ID = " & IDCodPostal
                Dim dsCodPostais As DataTable = SQL.Q(BdItem.Sqldw, query)
                If dsCodPostais.Rows.Count > 0 Then
                    codPostal4 = Left(dsCodPostais.Rows(0)("Codigo"), 4).PadRight(4, " ")
                    codPostal3 = Left(utils.TryGetValue(Of String)(dsCodPostais.Rows(0)("CP3"), ""), 3).PadRight(3, " ")
                    CodPosLocal = Left(utils.TryGetValue(Of String)(dsCodPostais.Rows(0)("Localidade"), ""), 40).PadRight(40, " ")
                End If
            End If

            Dim espacos As String = Left("", 10).PadRight(10, " ")
            ' Only TELEFONE1 is exported, cut or padded to 40 characters, as the last field of the
            ' record.
            Dim contacto As String = Left(utils.TryGetValue(Of String)(dsAluno.Rows(0)("TELEFONE1"), ""), 40).PadRight(40, " ")

            'Gerar o Registo!
            csv.Add(outDocIdent & tipoDocIdent & DataBI & filler & nomePai & nomeMae & paisNaturalidade & nacional & morada & morada2 _
                    & codPostal4 & codPostal3 & CodPosLocal & espacos & contacto)

        Next

        ' The lines are in the input order, minus any students without an identity row. Fields are
        ' not delimited; each field is found by its fixed position in the line.
        Return csv
    End Function

End Class
End Namespace
