' Reads and stores binary content through the DALIMAGENS data layer: student photos, documents
' attached to a summary, per-school report logos and teacher-notification attachments. Save
' methods build a record from the key they are given, overwrite its fields and call Save, and
' those that return a value return the key read back after Save. List and detail methods use the
' fluent DB.Select builder and map rows into DTOs. Methods returning IDataReader hand over an open
' reader with a Content column and an empty ContentType, and closing it is left to the caller. The
' only shared state is the UtilService instance, used to turn logo bytes into images.
Imports System.Data.SqlClient
Imports InovarRecorrenteDAL
Imports RecorrenteService.DALDTOs

Namespace Services
    Public Class ImagensService
        ''' <summary>
        ''' Created once per service instance and used only by DaLogotiposRelatorios to turn stored
        ''' byte arrays into image objects.
        ''' </summary>
        Private ServicoUtil As UtilService

        Public Sub New()
            ServicoUtil = New UtilService()
        End Sub

        ''' <summary>
        ''' Loads the image record for IDImagem, replaces its student link and bytes, and saves. The
        ''' returned key is read after Save, so it reflects the record as stored. Passing the id of
        ''' an existing image overwrites that image and moves it to IDAluno.
        ''' </summary>
        Public Function GravaFotoAluno(ByVal IDImagem As Integer, ByVal IDAluno As Integer, ByVal Foto As Byte()) As Integer
            Dim objFoto As New DALIMAGENS.Imagem(IDImagem)
            objFoto.Fk_Aluno = IDAluno
            objFoto.ImagemX = Foto
            objFoto.Save()
            Return objFoto.Pk_Imagem
        End Function

        Public Function DaListaDocumentosSumario(ByVal IDSumario As Integer) As List(Of DTODocumentosSumario)
            Dim ds As DataSet

            ' Selects every document whose summary key is IDSumario, sorted by file name
            ' ascending, so callers get an alphabetical order. A summary with no documents gives
            ' an empty list.
            ds = DALIMAGENS.DB.Select() _
            .From(DALIMAGENS.DocumentosSumariosRecorrente.Schema) _
            .Where(DALIMAGENS.DocumentosSumariosRecorrente.Columns.Fk_Sumario).IsEqualTo(IDSumario) _
                        .OrderAsc(DALIMAGENS.DocumentosSumariosRecorrente.Columns.NomeFicheiro).ExecuteDataSet()

            Dim documentos As New List(Of DTODocumentosSumario)

            For Each row As DataRow In ds.Tables(0).Rows
                ' Columns are read by name and converted directly. CStr and the Byte() cast throw
                ' on DBNull, so a NULL description or file content makes the whole call fail.
                documentos.Add(New DTODocumentosSumario(CInt(row("Pk_DocumentoSumarioProfissional")), _
                                              CInt(row("FK_Sumario")), _
                                              CStr(row("NomeFicheiro")), _
                                              CStr(row("Descricao")), _
                                              CType(row("Documento"), Byte())))
            Next

            Return documentos
        End Function

        Public Function DaDadosDocumentoSumario(ByVal IDDocumentoSumario As Integer) As DTODocumentosSumario
            Dim ds As DataSet
            Dim documento As DTODocumentosSumario = Nothing

            ' Filters on the primary key, so at most one row is expected.
            ds = DALIMAGENS.DB.Select() _
            .From(DALIMAGENS.DocumentosSumariosRecorrente.Schema) _
            .Where(DALIMAGENS.DocumentosSumariosRecorrente.Columns.Pk_DocumentoSumarioProfissional).IsEqualTo(IDDocumentoSumario) _
            .ExecuteDataSet()

            ' If several rows came back the last one would win. With no row, documento stays
            ' Nothing and Nothing is returned, which callers must check.
            For Each row As DataRow In ds.Tables(0).Rows
                documento = New DTODocumentosSumario(CInt(row("Pk_DocumentoSumarioProfissional")), _
                                              CInt(row("FK_Sumario")), _
                                              CStr(row("NomeFicheiro")), _
                                              CStr(row("Descricao")), _
                                              CType(row("Documento"), Byte()))
            Next

            Return documento
        End Function

        Public Function GravaDocumentoSumario(ByVal IDDocumentoSumario As Integer, ByVal IDSumario As Integer, ByVal NomeFicheiro As String, ByVal Descricao As String, ByVal Documento As Byte()) As Integer
            ' Uses the same load-by-key, overwrite, Save pattern as GravaFotoAluno. All four
            ' content fields are replaced, unlike GravaDescricaoSumario, which changes only the
            ' description.
            Dim objDocumentoSumario As New DALIMAGENS.DocumentosSumariosRecorrente(IDDocumentoSumario)

            objDocumentoSumario.Fk_Sumario = IDSumario
            objDocumentoSumario.NomeFicheiro = NomeFicheiro
            objDocumentoSumario.Descricao = Descricao
            objDocumentoSumario.Documento = Documento

            objDocumentoSumario.Save()
            Return objDocumentoSumario.Pk_DocumentoSumarioProfissional

        End Function

        Public Function DaFotoAluno(ByVal IDAluno As Integer) As IDataReader
            Dim Dr As IDataReader

            ' Returns an open reader rather than bytes. The image column is aliased Content next
            ' to an empty ContentType, so every reader in this class has the same shape, and the
            ' caller must read and close it. A student with several image rows yields several
            ' rows.
            Dr = DALIMAGENS.DB.Select(DALIMAGENS.Imagem.Columns.ImagemX & " AS [Content], '' AS ContentType") _
                        .From(DALIMAGENS.Imagem.Schema) _
                        .Where(DALIMAGENS.Imagem.Columns.Fk_Aluno).IsEqualTo(IDAluno).ExecuteReader()

            Return Dr

        End Function


        Public Sub ApagaDocumentoSumario(ByVal IDDocumentoSumario As Integer)
            DALIMAGENS.DocumentosSumariosRecorrente.Delete(IDDocumentoSumario)
        End Sub

        Public Sub GravaDescricaoSumario(ByVal IDDocumentoSumario As Integer, ByVal Descricao As String)
            ' Loaded by key so the other fields keep their stored values; only Descricao changes
            ' before Save.
            Dim objDocumentoSumario As New DALIMAGENS.DocumentosSumariosRecorrente(IDDocumentoSumario)
            objDocumentoSumario.Descricao = Descricao
            objDocumentoSumario.Save()
        End Sub

        Public Function DaLogotiposRelatorios(ByVal IDEscola As Integer) As DTOLogotiposRelatorios
            ' The four logos start as Nothing and the right-side flag starts as True. Each is
            ' overwritten only when the school's row holds a value, so a school with no logos gets
            ' this default object back.
            Dim log As New DTOLogotiposRelatorios(Nothing, Nothing, Nothing, Nothing, True)
            ' Loads the logo row by its Fk_Escola column rather than by primary key.
            Dim objLogotipos As New DALIMAGENS.LogotiposRelatoriosRecorrente(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.Fk_Escola, IDEscola)

            If (objLogotipos.LogotipoEscola IsNot DBNull.Value) Then
                ' Conversion to an image goes through the shared UtilService. The byte variant
                ' below skips this step.
                log.Logotipo_Escola = ServicoUtil.ConvertByteArrayToImage(objLogotipos.LogotipoEscola)
            End If

            If (objLogotipos.LogotipoMinisterio IsNot DBNull.Value) Then
                log.Logotipo_ME = ServicoUtil.ConvertByteArrayToImage(objLogotipos.LogotipoMinisterio)
            End If

            If (objLogotipos.LogotipoMinisterioTrabalho IsNot DBNull.Value) Then
                log.Logotipo_MT = ServicoUtil.ConvertByteArrayToImage(objLogotipos.LogotipoMinisterioTrabalho)
            End If

            If (objLogotipos.LogotipoFundoSocialEuropeu IsNot DBNull.Value) Then
                log.Logotipo_FSE = ServicoUtil.ConvertByteArrayToImage(objLogotipos.LogotipoFundoSocialEuropeu)
            End If

            ' The alignment flag is copied only when the stored value is set; otherwise the True
            ' from the constructor stays.
            If (objLogotipos.LogotipoEscolaDireitaHasValue) Then
                log.LogotipoEscola_Direita = objLogotipos.LogotipoEscolaDireita
            End If

            Return log
        End Function

        Public Function DaLogotiposRelatoriosByte(ByVal IDEscola As Integer) As DTOLogotiposRelatoriosByte
            ' Mirrors DaLogotiposRelatorios field for field but keeps the bytes as stored, for
            ' callers that need raw data.
            Dim log As New DTOLogotiposRelatoriosByte(Nothing, Nothing, Nothing, Nothing, True)
            Dim objLogotipos As New DALIMAGENS.LogotiposRelatoriosRecorrente(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.Fk_Escola, IDEscola)

            If (objLogotipos.LogotipoEscola IsNot DBNull.Value) Then
                log.Logotipo_Escola = objLogotipos.LogotipoEscola
            End If

            If (objLogotipos.LogotipoMinisterio IsNot DBNull.Value) Then
                log.Logotipo_ME = objLogotipos.LogotipoMinisterio
            End If

            If (objLogotipos.LogotipoMinisterioTrabalho IsNot DBNull.Value) Then
                log.Logotipo_MT = objLogotipos.LogotipoMinisterioTrabalho
            End If

            If (objLogotipos.LogotipoFundoSocialEuropeu IsNot DBNull.Value) Then
                log.Logotipo_FSE = objLogotipos.LogotipoFundoSocialEuropeu
            End If

            If (objLogotipos.LogotipoEscolaDireitaHasValue) Then
                log.LogotipoEscola_Direita = objLogotipos.LogotipoEscolaDireita
            End If

            Return log
        End Function

        Public Function DaFotoLogotipoEscola(ByVal IDEscola As Integer) As IDataReader
            Dim Dr As IDataReader

            ' Uses the same reader contract as DaFotoAluno: one Content column, an empty
            ' ContentType, and the caller closes the reader. The three methods below differ only
            ' in which logo column they select.
            Dr = DALIMAGENS.DB.Select(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.LogotipoEscola & " AS [Content], '' AS ContentType") _
                        .From(DALIMAGENS.LogotiposRelatoriosRecorrente.Schema) _
                        .Where(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.Fk_Escola).IsEqualTo(IDEscola).ExecuteReader()

            Return Dr

        End Function

        Public Function DaFotoLogotipoMinisterioEducacao(ByVal IDEscola As Integer) As IDataReader
            Dim Dr As IDataReader

            Dr = DALIMAGENS.DB.Select(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.LogotipoMinisterio & " AS [Content], '' AS ContentType") _
                        .From(DALIMAGENS.LogotiposRelatoriosRecorrente.Schema) _
                        .Where(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.Fk_Escola).IsEqualTo(IDEscola).ExecuteReader()

            Return Dr

        End Function

        Public Function DaFotoLogotipoMinisterioTrabalho(ByVal IDEscola As Integer) As IDataReader
            Dim Dr As IDataReader

            Dr = DALIMAGENS.DB.Select(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.LogotipoMinisterioTrabalho & " AS [Content], '' AS ContentType") _
                        .From(DALIMAGENS.LogotiposRelatoriosRecorrente.Schema) _
                        .Where(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.Fk_Escola).IsEqualTo(IDEscola).ExecuteReader()

            Return Dr
        End Function

        Public Function DaFotoLogotipoFundoSocialEuropeu(ByVal IDEscola As Integer) As IDataReader
            Dim Dr As IDataReader

            Dr = DALIMAGENS.DB.Select(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.LogotipoFundoSocialEuropeu & " AS [Content], '' AS ContentType") _
                        .From(DALIMAGENS.LogotiposRelatoriosRecorrente.Schema) _
                        .Where(DALIMAGENS.LogotiposRelatoriosRecorrente.Columns.Fk_Escola).IsEqualTo(IDEscola).ExecuteReader()

            Return Dr
        End Function

        Public Sub GravaDocumentosNotificacoes(ByVal fkNotificacao As Integer, ByVal nomeFicheiro As String, ByVal doc As Byte())
            ' Key 0 is passed instead of a caller-supplied id, so this method never targets a
            ' specific existing attachment.
            Dim objDoc As New DALIMAGENS.AnexosNotificacoesProfessore(0)

            objDoc.Fk_NotificacaoProfessor = fkNotificacao
            objDoc.NomeAnexo = nomeFicheiro
            objDoc.FicheiroAnexo = doc
            objDoc.Save()
        End Sub

        Public Function DaListaDocumentosNotificacoes(ByVal fkNotificacao As Integer) As DALIMAGENS.AnexosNotificacoesProfessoreCollection
            Dim col As New DALIMAGENS.AnexosNotificacoesProfessoreCollection()

            ' The filter only configures the collection and Load runs the query, so the returned
            ' collection is already filled.
            col.Where(DALIMAGENS.AnexosNotificacoesProfessore.Columns.Fk_NotificacaoProfessor, fkNotificacao)
            col.Load()

            Return col
        End Function

    End Class
End Namespace
