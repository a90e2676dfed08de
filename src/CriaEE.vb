Imports RecorrenteService.Services


Public Class CriaEE

    ''' <summary>
    ''' Student service used only by CriaEEProprio to read the identity record that seeds a guardian
    ''' who is the student themself.
    ''' </summary>
    Private ServicoAluno As New AlunoService

    ''' <summary>
    ''' Chooses whose data becomes the guardian: the father, the mother, or the student themself.
    ''' </summary>
    Public Enum TipoEE
        pai = 0
        mae = 1
        proprio = 2
    End Enum


    ''' <summary>
    ''' Creates a guardian for each enrolment of the given school year whose guardian is 0 or NULL,
    ''' copying data as tipo selects. Enrolments that get a guardian are excluded by the query on a
    ''' later run, so repeating a run only touches those still without one.
    ''' </summary>
    Public Sub Run(ByVal anoLetivo As Integer, ByVal tipo As TipoEE)

        Dim sql As String = "SELECT M_Matricula.PK_Matricula, M_Matricula.FK_Aluno "
        sql &= "FROM M_LinhaMatricula INNER JOIN "
        sql &= "M_OfertaTurno ON M_LinhaMatricula.FK_OfertaTurno = M_OfertaTurno.PK_OfertaTurno INNER JOIN "
        sql &= "M_OfertaCurricular ON M_OfertaTurno.FK_OfertaCurricular = M_OfertaCurricular.PK_OfertaCurricular INNER JOIN "
        sql &= "M_Turma ON M_OfertaCurricular.FK_Turma = M_Turma.PK_Turma INNER JOIN "
        sql &= "M_Matricula ON M_LinhaMatricula.FK_Matricula = M_Matricula.PK_Matricula "
        sql &= "WHERE (M_Turma.AnoLectivo = " & anoLetivo & ") AND ((M_Matricula.EncarregadoEducacao = 0) OR (M_Matricula.EncarregadoEducacao IS NULL)) "
        ' An enrolment joins to many enrolment lines, so grouping returns each enrolment and
        ' student pair once and keeps a second guardian from being created for the same enrolment
        ' in one run.
        sql &= "GROUP BY M_Matricula.PK_Matricula, M_Matricula.FK_Aluno"

        Dim t As DataTable = InovarMais.Core.SQL.Q(InovarMais.Core.Shared.BdItem.GALMELIO_MAIS, sql)
        Dim x As Integer = 0

        For Each Linha As DataRow In t.Rows

            ' Zero stands for a missing key, so a NULL enrolment or student key leads to the skip
            ' below.
            Dim IDMatricula As Integer = 0
            Dim IDAluno As Integer = 0

            If Linha("PK_Matricula") IsNot DBNull.Value Then
                IDMatricula = CInt(Linha("PK_Matricula"))
            End If
            If Linha("FK_Aluno") IsNot DBNull.Value Then
                IDAluno = CInt(Linha("FK_Aluno"))
            End If

            ' Or evaluates both sides; if either key is zero the row is skipped without creating
            ' anything.
            If IDAluno = 0 Or IDMatricula = 0 Then
                Continue For
            End If

            x += 1

            ' The three tests are exclusive, so each declared value of TipoEE runs exactly one
            ' creator per enrolment.
            If tipo = TipoEE.mae Then
                CriaEEProgenitor(IDMatricula, IDAluno, True)

            End If

            If tipo = TipoEE.pai Then
                CriaEEProgenitor(IDMatricula, IDAluno, False)

            End If


            If tipo = TipoEE.proprio Then
                CriaEEProprio(IDMatricula, IDAluno)
            End If


        Next

    End Sub

    ''' <summary>
    ''' Builds a guardian from the student's own identity record, saves it, then points the
    ''' enrolment at it.
    ''' </summary>
    Private Sub CriaEEProprio(ByVal IDMatricula As Integer, ByVal IDAluno As Integer)

        Dim Ident As InovarRecorrenteDAL.DALIDENT.IdentAluno = ServicoAluno.LerIdentificacao(IDAluno)
        ' A student with no stored identity gets no guardian, and the enrolment stays unassigned,
        ' so a later run tries it again.
        If Ident.IsNew Then Exit Sub
        Dim NovoEE As New InovarRecorrenteDAL.DAL.EncarregadoEducacao
        ' Tipo 9 tags this kind of guardian, beside the 1 and 2 that CriaEEProgenitor writes for
        ' father and mother.
        NovoEE.Tipo = 9
        NovoEE.Nome = Ident.Nome
        NovoEE.Residencia = Ident.Residencia
        NovoEE.Fk_CodigoPostal = Ident.Id_Codigo_Postal
        NovoEE.Telefone = Ident.TELEFONE1
        NovoEE.Telemovel = Ident.Telemovel
        NovoEE.Email = Ident.Email
        NovoEE.Nif = Ident.NFiscal


        ' Nationality and birthplace are set only when the student has them; otherwise NovoEE
        ' keeps the values it starts with.
        If Ident.Id_NacionalidadeHasValue Then
            NovoEE.Fk_Nacionalidade = Ident.Id_Nacionalidade
        End If

        If Ident.Id_NaturalidadePaisHasValue Then
            NovoEE.Fk_Naturalidade = Ident.Id_NaturalidadePais
        End If

        NovoEE.Fk_Freguesia = Ident.Id_Freguesia_Residencia
        ' Profession and employment situation are fixed here rather than read from the student.
        NovoEE.Fk_Profissao = 9999
        NovoEE.Fk_SituacaoEmprego = 5
        ' The guardian is saved before the enrolment is loaded because the enrolment is then given
        ' NovoEE's key.
        NovoEE.Save()

        Dim Matricula As New InovarRecorrenteDAL.DAL.Matricula(IDMatricula)
        Matricula.EncarregadoEducacao = NovoEE.Pk_EncarregadoEducacao
        Matricula.Save()

    End Sub

    ''' <summary>
    ''' Reads the mother's columns (EEMae True) or the father's (False) from the student identity
    ''' row, fills defaults for anything missing, inserts the guardian with plain SQL and links it
    ''' to the enrolment.
    ''' </summary>
    Private Sub CriaEEProgenitor(ByVal IDMatricula As Integer, ByVal IDAluno As Integer, ByVal EEMae As Boolean)
        Dim sql As String = ""

        sql = "SELECT PAI, MAE, RESIDENCIA, Codigo_Socio_Pai, Codigo_Socio_Mae, NFiscalPAI, NFiscalMAE, ID_Nacionalidade_Pai, ID_Nacionalidade_Mae, ID_SituacaoEmp_Pai, "
        sql &= "ID_SituacaoEmp_Mae, ID_Naturalidade_Mae, ID_Naturalidade_Pai, EMAIL_Pai, EMAIL_Mae, Telemovel_Pai, Telemovel_Mae, ID_Freguesia_Residencia, ID_Codigo_Postal "
        sql &= "FROM I_IdentAluno "
        sql &= "WHERE (PK_IdentAluno = " & IDAluno & ")"

        Dim t As DataTable = InovarMais.Core.SQL.Q(InovarMais.Core.Shared.BdItem.GALMELIO_RECORRENTE, sql)
        ' With no identity row there is no parent to copy: the enrolment keeps no guardian.
        If t.Rows.Count = 0 Then Exit Sub
        ' These defaults stand whenever a column is NULL or zero; Parentesco starts at 2 for the
        ' mother, and the father branch changes it to 1.
        Dim Parentesco As Integer = 2
        Dim Nome As String = ""
        Dim Residencia As String = ""
        Dim id_residencia As Integer = 0
        Dim EMAIL As String = ""
        Dim Telemovel As String = ""
        Dim Telefone As String = ""
        Dim Fax As String = ""
        Dim CC As Integer = 0
        Dim ID_Nacionalidade As Integer = 620
        Dim ID_Naturalidade As Integer = 620
        Dim ID_Freguesia As Integer = 0
        Dim ID_Distrito As Integer = 0
        Dim ID_Concelho As Integer = 0
        Dim ID_FormacaoProfissional As Integer = 13 '13 é ND
        Dim ID_Profissao As Integer = 9998 '9998 é ND
        Dim ID_SituacaoProfissional As Integer = 8


        ' Each column replaces its default only when non-NULL (and, for the code columns,
        ' non-zero), so a partial row keeps the defaults for the rest.
        For Each Linha As DataRow In t.Rows

            If Linha("RESIDENCIA") IsNot DBNull.Value Then
                ' Apostrophes in the address become spaces because Residencia is later placed
                ' between single quotes in the INSERT with no further escaping.
                Residencia = Replace(Linha("RESIDENCIA"), "'", " ")
            End If

            If Linha("ID_Codigo_Postal") IsNot DBNull.Value Then
                id_residencia = CInt(Linha("ID_Codigo_Postal"))
            End If

            If Linha("ID_Freguesia_Residencia") IsNot DBNull.Value Then
                ID_Freguesia = CInt(Linha("ID_Freguesia_Residencia"))
                ' The parish code's leading characters name the larger divisions: for a code
                ' "131204" the council is looked up with "1312" and the district with "13".
                Dim CodigoLocalidade As String = DaCodigoFreguesia(ID_Freguesia)
                ID_Concelho = DAIDConcelho(Mid(CodigoLocalidade, 1, 4))
                ID_Distrito = DAIDDistrito(Mid(CodigoLocalidade, 1, 2))
            End If

            If EEMae = True Then

                If Linha("MAE") IsNot DBNull.Value Then
                    Nome = CStr(Linha("Mae"))
                End If

                If Linha("Codigo_Socio_Mae") IsNot DBNull.Value Then
                    ' A zero code counts as absent, leaving the default profession in place.
                    If CInt(Linha("Codigo_Socio_Mae")) <> 0 Then
                        ID_Profissao = CInt(Linha("Codigo_Socio_Mae"))
                    End If
                End If

                If Linha("NFiscalMAE") IsNot DBNull.Value Then
                    CC = CInt(Linha("NFiscalMAE"))
                End If

                If Linha("ID_Nacionalidade_Mae") IsNot DBNull.Value Then
                    If CInt(Linha("ID_Nacionalidade_Mae")) <> 0 Then
                        ID_Nacionalidade = CInt(Linha("ID_Nacionalidade_Mae"))
                    End If
                End If
                'ID_SituacaoEmp_Pai
                'ID_SituacaoEmp_Mae

                If Linha("ID_SituacaoEmp_Mae") IsNot DBNull.Value Then
                    If CInt(Linha("ID_SituacaoEmp_Mae")) <> 0 Then
                        ID_SituacaoProfissional = CInt(Linha("ID_SituacaoEmp_Mae"))
                    End If
                End If

                If Linha("ID_Naturalidade_Mae") IsNot DBNull.Value Then
                    If CInt(Linha("ID_Naturalidade_Mae")) <> 0 Then
                        ID_Naturalidade = CInt(Linha("ID_Naturalidade_Mae"))
                    End If
                End If

                If Linha("EMAIL_Mae") IsNot DBNull.Value Then
                    EMAIL = CStr(Linha("EMAIL_Mae"))
                End If

                If Linha("Telemovel_Mae") IsNot DBNull.Value Then
                    Telemovel = CStr(Linha("Telemovel_Mae"))
                End If

            Else
                ' The father's relationship code replaces the mother's default of 2.
                Parentesco = 1
                If Linha("PAI") IsNot DBNull.Value Then
                    Nome = CStr(Linha("PAI"))
                End If

                If Linha("Codigo_Socio_Pai") IsNot DBNull.Value Then
                    If CInt(Linha("Codigo_Socio_Pai")) <> 0 Then
                        ID_Profissao = CInt(Linha("Codigo_Socio_Pai"))
                    End If
                End If

                If Linha("NFiscalPai") IsNot DBNull.Value Then
                    CC = CInt(Linha("NFiscalPai"))
                End If

                If Linha("ID_Nacionalidade_Pai") IsNot DBNull.Value Then
                    If CInt(Linha("ID_Nacionalidade_Pai")) <> 0 Then
                        ID_Nacionalidade = CInt(Linha("ID_Nacionalidade_Pai"))
                    End If
                End If
                'ID_SituacaoEmp_Pai
                'ID_SituacaoEmp_Mae

                If Linha("ID_SituacaoEmp_Pai") IsNot DBNull.Value Then
                    If CInt(Linha("ID_SituacaoEmp_Pai")) <> 0 Then
                        ID_SituacaoProfissional = CInt(Linha("ID_SituacaoEmp_Pai"))
                    End If
                End If

                If Linha("ID_Naturalidade_Pai") IsNot DBNull.Value Then
                    If CInt(Linha("ID_Naturalidade_Pai")) <> 0 Then
                        ID_Naturalidade = CInt(Linha("ID_Naturalidade_Pai"))
                    End If
                End If


                If Linha("EMAIL_Pai") IsNot DBNull.Value Then
                    EMAIL = CStr(Linha("EMAIL_Pai"))
                End If

                If Linha("Telemovel_Pai") IsNot DBNull.Value Then
                    Telemovel = CStr(Linha("Telemovel_Pai"))
                End If


            End If


        Next

        ' Telefone and Fax are never filled, so they are stored as empty strings; numbers go in as
        ' literals and text between quotes.
        sql = "INSERT INTO D_EncarregadoEducacao (Tipo, Nome, Residencia, FK_CodigoPostal, Telefone, Telemovel, Fax, Email, NIF, FK_Nacionalidade, FK_Naturalidade, FK_Distrito, FK_Concelho, FK_Freguesia, FK_FormacaoProfissional, FK_Profissao, FK_SituacaoEmprego) "
        ' Apostrophes in Nome become spaces, while in Telemovel and EMAIL they are doubled so the
        ' text is stored as typed.
        sql &= "VALUES (" & Parentesco & ", '" & Replace(Nome, "'", " ") & "', '" & Residencia & "', " & id_residencia & ", '" & Telefone & "', '" & Replace(Telemovel, "'", "''") & "', '" & Fax & "', '" & Replace(EMAIL, "'", "''") & "', " & CC & ", " & ID_Nacionalidade & ", " & ID_Naturalidade & ", " & ID_Distrito & " "
        sql &= ", " & ID_Concelho & ", " & ID_Freguesia & ", " & ID_FormacaoProfissional & ", " & ID_Profissao & ", " & ID_SituacaoProfissional & ")"

        ' The new key is read in the insert's own batch, so another session's insert can't be taken for it.
        sql &= "; SELECT SCOPE_IDENTITY() AS Ultimo"

        ' The insert and key fetch go to GALMELIO_MAIS, while the identity row was read from
        ' GALMELIO_RECORRENTE.
        Dim TabelaUltimo As DataTable = InovarMais.Core.SQL.Q(InovarMais.Core.Shared.BdItem.GALMELIO_MAIS, sql)

        ' When no key comes back the enrolment is left unchanged, so it stays without a guardian
        ' and a later run would insert another one for it.
        If TabelaUltimo.Rows.Count <> 0 Then

            If TabelaUltimo.Rows(0)(0) IsNot DBNull.Value Then


                ' CStr turns the returned key into its digits, for example 1534, which become the
                ' integer literal in the UPDATE.
                sql = "UPDATE M_Matricula SET EncarregadoEducacao = " & CStr(TabelaUltimo.Rows(0)(0)) & " WHERE (PK_Matricula = " & IDMatricula & ")"
                InovarMais.Core.SQL.Q(InovarMais.Core.Shared.BdItem.GALMELIO_MAIS, sql)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps a parish key to its code string in the MISI tables, returning an empty string when no
    ''' row or a NULL code is found; grouping collapses repeated codes and the first row is used.
    ''' </summary>
    Private Function DaCodigoFreguesia(ByVal IDFreguesia As Integer) As String
        Dim sql As String = ""

        sql = "SELECT CodFreg FROM Freguesias_MISI WHERE (PK_FreguesiasMISI = " & IDFreguesia & ") GROUP BY CodFreg"

        Dim t As DataTable = InovarMais.Core.SQL.Q(InovarMais.Core.Shared.BdItem.MISI, sql)

        If t.Rows.Count <> 0 Then
            If t.Rows(0)(0) IsNot DBNull.Value Then
                Return CStr(t.Rows(0)(0))
            End If
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Returns the council key whose code equals the given prefix, or 0 when none matches; doubling
    ''' apostrophes keeps the value inside its SQL literal.
    ''' </summary>
    Private Function DAIDConcelho(ByVal CodFreg As String) As Integer
        Dim sql As String = ""

        sql = "SELECT PK_ConcelhosMISI FROM Concelhos_MISI WHERE (CodConc = '" & Replace(CodFreg, "'", "''") & "') GROUP BY PK_ConcelhosMISI"

        Dim t As DataTable = InovarMais.Core.SQL.Q(InovarMais.Core.Shared.BdItem.MISI, sql)

        If t.Rows.Count <> 0 Then
            If t.Rows(0)(0) IsNot DBNull.Value Then
                Return CInt(t.Rows(0)(0))
            End If
        End If

        Return 0

    End Function
    ''' <summary>
    ''' Returns the district key for the two-character prefix, or 0 when no district row or a NULL
    ''' key is found.
    ''' </summary>
    Private Function DAIDDistrito(ByVal CodFreg As String) As Integer
        Dim sql As String = ""

        sql = "SELECT  PK_DistritosMISI FROM Distritos_MISI WHERE (CodDist = '" & Replace(CodFreg, "'", "''") & "') GROUP BY PK_DistritosMISI"

        Dim t As DataTable = InovarMais.Core.SQL.Q(InovarMais.Core.Shared.BdItem.MISI, sql)

        If t.Rows.Count <> 0 Then
            If t.Rows(0)(0) IsNot DBNull.Value Then
                Return CInt(t.Rows(0)(0))
            End If
        End If

        Return 0

    End Function

End Class
