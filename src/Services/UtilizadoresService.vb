Option Infer On

Imports InovarMais.Core.Interfaces.Services
Imports InovarMais.Core.Structs
Imports RecorrenteService.DALDTOs
Imports SubSonic
Imports InovarRecorrenteDAL.DAL

Namespace Services
''' <summary>
''' Each method builds a SubSonic query over the user, profile, teacher and access-log tables, then
''' maps the rows of the first DataTable into DTOs or plain lists, or saves and deletes records
''' through the DAL's record classes.
''' </summary>
Public Class UtilizadoresService

    ''' <summary>
    ''' Returns a school's users sorted by name. PKUtilizador 0 returns every user of the school,
    ''' and any other value narrows the result to that one user, still within IDEscola, so a user
    ''' from another school yields an empty list. Each row costs one more query, to
    ''' DaListaTipoPerfisUtilizador, for its profile names.
    ''' </summary>
    Public Function DaListaUtilizadores(ByVal IDEscola As Integer, ByVal PKUtilizador As Integer) As List(Of DTOUtilizadores)

        Dim listaResult As New List(Of DTOUtilizadores)()
        Dim objDados As New DataSet()
        ' Zero is the "no user filter" value, so a real user key of 0 could not be requested on
        ' its own.
        If PKUtilizador = 0 Then
            objDados = DB.Select(Utilizador.Columns.Pk_Utilizador,
                                 Utilizador.Columns.Fk_Professor,
                                 Utilizador.Columns.NomeUtilizador,
                                 Utilizador.Columns.Login,
                                 Utilizador.Columns.Password,
                                 Utilizador.Columns.Email).From(Utilizador.Schema).Where(Utilizador.Columns.Escola).IsEqualTo(IDEscola).OrderAsc(Utilizador.Columns.NomeUtilizador).ExecuteDataSet
        Else
            objDados = DB.Select(Utilizador.Columns.Pk_Utilizador,
                                 Utilizador.Columns.Fk_Professor,
                                 Utilizador.Columns.NomeUtilizador,
                                 Utilizador.Columns.Login,
                                 Utilizador.Columns.Password,
                                 Utilizador.Columns.Email).From(Utilizador.Schema).Where(Utilizador.Columns.Escola).IsEqualTo(IDEscola).And(Utilizador.Columns.Pk_Utilizador).IsEqualTo(PKUtilizador).OrderAsc(Utilizador.Columns.NomeUtilizador).ExecuteDataSet
        End If

        For Each objRow As DataRow In objDados.Tables(0).Rows
            Dim nomePerfil As String = ""

            Dim tempDado As New List(Of String)
            ' Profile names arrive sorted by designation and are joined with CRLF; for example
            ' "Admin" and "Professor" become "Admin" CRLF "Professor", and a user with no profiles
            ' gets "".
            tempDado = DaListaTipoPerfisUtilizador(objRow("PK_Utilizador"))
            For i = 0 To tempDado.Count - 1
                ' The Trim test means a leading blank designation is replaced by the next name
                ' rather than joined in front of it.
                If Trim(nomePerfil) = "" Then
                    nomePerfil = tempDado(i)
                Else
                    nomePerfil = nomePerfil & vbCrLf & tempDado(i)
                End If
            Next

            ' The query reads Password, but it is not passed on; the DTO receives the joined
            ' profile text as its last argument. DataRow column lookup ignores case, so
            ' "PK_Utilizador" finds the Pk_Utilizador column.
            listaResult.Add(New DTOUtilizadores(objRow("PK_Utilizador"), objRow("FK_Professor"), objRow("NomeUtilizador"), objRow("Login"), objRow("Email"), nomePerfil))

        Next
        Return listaResult
    End Function

    ''' <summary>
    ''' Lists every profile ordered by designation, with no filter.
    ''' </summary>
    Public Function DaListaTiposUtilizadores() As List(Of DTOTipoUtilizador)

        Dim listaResult As New List(Of DTOTipoUtilizador)()
        Dim objDados As New DataSet()
        objDados = DB.Select().From(Perfil.Schema).OrderAsc(Perfil.Columns.Designacao).ExecuteDataSet

        'DTOTipoUtilizador
        For Each objRow As DataRow In objDados.Tables(0).Rows
            ' Pk_Perfil is passed as both the first and the second constructor argument.
            listaResult.Add(New DTOTipoUtilizador(objRow(Perfil.Columns.Pk_Perfil), objRow(Perfil.Columns.Pk_Perfil), objRow(Perfil.Columns.Designacao)))
        Next
        Return listaResult
    End Function

    ''' <summary>
    ''' Returns True when the login may be stored for PKUtilizador, meaning no other user of any
    ''' school already has the same Login. The second query only runs when the first found nothing.
    ''' It adds a password condition to that same login filter, so it can only match rows the first
    ''' query would also have matched.
    ''' </summary>
    Public Function VerificaPodeGravarLoginPassw(ByVal IDEscola As Integer, ByVal PKUtilizador As Integer, ByVal Login As String, ByVal Password As String) As Boolean
        Dim objDados As New DataSet()
        ' Excluding PKUtilizador lets a user keep their own login. A new user passed as 0 excludes
        ' no existing row, unless a row has key 0.
        objDados = DB.Select(Utilizador.Columns.Pk_Utilizador).From(Utilizador.Schema).Where(Utilizador.Columns.Pk_Utilizador).IsNotEqualTo(PKUtilizador).And(Utilizador.Columns.Login).IsEqualTo(Login).ExecuteDataSet
        If objDados.Tables(0).Rows.Count = 0 Then
            objDados = DB.Select(Utilizador.Columns.Pk_Utilizador).From(Utilizador.Schema).Where(Utilizador.Columns.Pk_Utilizador).IsNotEqualTo(PKUtilizador).And(Utilizador.Columns.Login).IsEqualTo(Login).And(Utilizador.Columns.Password).IsEqualTo(Password).ExecuteDataSet
            If objDados.Tables(0).Rows.Count = 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    Public Function VerificaNomeUtilizadorJaExiste(ByVal IDEscola As Integer, ByVal PKUtilizador As Integer, ByVal Nome As String) As Boolean
        Dim objDados As New DataSet()
        ' LIKE is applied to Nome as given, so any % or _ inside the name act as SQL wildcards. No
        ' school filter is applied, and the user being edited is excluded.
        objDados = DB.Select(Utilizador.Columns.Pk_Utilizador).From(Utilizador.Schema).Where(Utilizador.Columns.Pk_Utilizador).IsNotEqualTo(PKUtilizador).And(Utilizador.Columns.NomeUtilizador).Like(Nome).ExecuteDataSet
        ' No other matching user means the name is free, so the method returns False.
        If objDados.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If


    End Function

    ''' <summary>
    ''' Returns the keys of the profiles linked to a user through UtilizadorEmPerfil. They are
    ''' ordered by designation, the same order DaListaTipoPerfisUtilizador uses for its names, so
    ''' both lists line up position by position.
    ''' </summary>
    Public Function DaListaPKPerfisUtilizador(ByVal PKUtilizador As Integer) As List(Of Integer)

        Dim listaResult As New List(Of Integer)()
        Dim objDados As New DataSet()
        objDados = DB.Select(Perfil.Columns.Pk_Perfil).From(Perfil.Schema).InnerJoin(UtilizadorEmPerfil.Fk_PerfilColumn,
                                                                                   Perfil.Pk_PerfilColumn) _
        .Where(UtilizadorEmPerfil.Columns.Fk_Utilizador).IsEqualTo(PKUtilizador).OrderAsc(Perfil.Columns.Designacao).ExecuteDataSet

        For Each objRow As DataRow In objDados.Tables(0).Rows
            listaResult.Add(objRow("PK_Perfil"))
        Next

        Return listaResult
    End Function

    ''' <summary>
    ''' Returns the designations of a user's profiles, alphabetically; DaListaUtilizadores joins
    ''' these into one display string.
    ''' </summary>
    Public Function DaListaTipoPerfisUtilizador(ByVal PKUtilizador As Integer) As List(Of String)

        Dim listaResult As New List(Of String)()
        Dim objDados As New DataSet()
        objDados = DB.Select(Perfil.Columns.Designacao).From(Perfil.Schema).InnerJoin(UtilizadorEmPerfil.Fk_PerfilColumn, Perfil.Pk_PerfilColumn).Where(UtilizadorEmPerfil.Columns.Fk_Utilizador).IsEqualTo(PKUtilizador).OrderAsc(Perfil.Columns.Designacao).ExecuteDataSet

        For Each objRow As DataRow In objDados.Tables(0).Rows
            listaResult.Add(objRow("Designacao"))
        Next

        Return listaResult
    End Function

    ''' <summary>
    ''' Creates a user account for each non-deleted teacher of the school who has no user row there
    ''' yet, and returns how many were created. ProfsAdicionados starts at the Integer default of 0.
    ''' </summary>
    Public Function RegistaProfessoresUtilizadores(ByVal IDEscola As Integer, ByVal TemGestRec As Boolean) As Integer
        Dim ProfsAdicionados As Integer


        Dim objDadosLog1 As New DataSet()



        Dim item1 As InovarRecorrenteDAL.DAL.UtilizadorEmPerfil
        Dim item2 As InovarRecorrenteDAL.DAL.Utilizador
        Dim objDados As New DataSet()

        Dim loginCorrente As String = ""
        Dim passCorrente As String = ""


        ' The NotIn subquery already leaves out teachers linked to a user of this school, so the
        ' loop normally sees only teachers without accounts.
        objDados = DB.Select(Professor.Columns.Nome, Professor.Columns.NomeReduzido, Professor.Columns.NumeroContribuinte,
                             Professor.Columns.Email, Professor.Columns.Fk_Escola, Professor.Columns.Pk_Professor, Professor.Columns.Telefone, Professor.Columns.NumBI).From(Professor.Schema).Where(Professor.Columns.Fk_Escola).IsEqualTo(IDEscola).And(Professor.Columns.Apagado).IsEqualTo(False).And(Professor.Columns.Pk_Professor).NotIn(DB.Select(Utilizador.Columns.Fk_Professor).From(Utilizador.Schema).Where(Utilizador.Columns.Escola).IsEqualTo(IDEscola)).OrderAsc(Professor.Columns.Nome).ExecuteDataSet()


        For Each objRow As DataRow In objDados.Tables(0).Rows

            loginCorrente = ""
            passCorrente = ""

            ' Login and password both start as the teacher's NumBI; for example NumBI "12345678"
            ' gives login "12345678" and password "12345678".
            loginCorrente = objRow("NumBI")
            passCorrente = objRow("NumBI")

            ' Re-checks each teacher just before inserting, so a teacher linked to a user after
            ' the main query ran is skipped rather than duplicated.
            objDadosLog1 = DB.Select(Utilizador.Columns.Pk_Utilizador).From(Utilizador.Schema).Where(Utilizador.Columns.Escola).IsEqualTo(IDEscola).And(Utilizador.Columns.Fk_Professor).IsEqualTo(objRow("Pk_Professor")).ExecuteDataSet

            If objDadosLog1.Tables(0).Rows.Count = 0 Then

                ' Key 0 builds a new record; Save inserts it and fills Pk_Utilizador, which the
                ' profile link below needs.
                item2 = New InovarRecorrenteDAL.DAL.Utilizador(0)
                item2.Escola = IDEscola

                item2.NomeUtilizador = objRow("Nome")
                item2.Fk_Professor = objRow("Pk_Professor")
                item2.Login = loginCorrente
                item2.Password = passCorrente
                item2.Email = objRow("Email")
                item2.Save()

                ' Clears any profile links under the new key before adding the single default one.
                ' It must come after Save, because only then does Pk_Utilizador hold the real key.
                InovarRecorrenteDAL.DAL.UtilizadorEmPerfil.Delete(InovarRecorrenteDAL.DAL.UtilizadorEmPerfil.Columns.Fk_Utilizador, item2.Pk_Utilizador)

                item1 = New InovarRecorrenteDAL.DAL.UtilizadorEmPerfil(0)
                item1.Fk_Utilizador = item2.Pk_Utilizador
                ' Every account created here gets profile key 2 and no other.
                item1.Fk_Perfil = 2
                item1.Save()

                ProfsAdicionados = ProfsAdicionados + 1

            End If
        Next

        Return ProfsAdicionados
    End Function

    ''' <summary>
    ''' Archives a user into UtilizadoresApagado, then removes the user. The user's fields and
    ''' profile keys are read first, because both deletes at the end destroy them.
    ''' </summary>
    Public Sub ApagaUtilizador(ByVal IDUtilizador As Integer, ByVal IDEscola As Integer)
        Dim itemAux As New InovarRecorrenteDAL.DAL.Utilizador(IDUtilizador)

        Dim intCodProfessor As Integer = itemAux.Fk_Professor
        Dim strNome As String = itemAux.NomeUtilizador
        Dim strLogin As String = itemAux.Login
        Dim strPass As String = itemAux.Password
        Dim objDados As New DataSet()

        Dim strPerfis As String = ""

        objDados = DB.Select().From(UtilizadorEmPerfil.Schema).Where(UtilizadorEmPerfil.Columns.Fk_Utilizador).IsEqualTo(IDUtilizador).ExecuteDataSet()
        For Each objRow As DataRow In objDados.Tables(0).Rows
            ' Profile keys are stored as text, each followed by " # ". For example, profiles 2 and
            ' 5 give "2 # 5 # ", and a user with no profiles gives "".
            strPerfis = strPerfis & objRow("FK_Perfil") & " # "
        Next

        Dim item1 As New InovarRecorrenteDAL.DAL.UtilizadoresApagado(0)
        item1.Fk_Escola = IDEscola
        item1.Fk_Utilizador = IDUtilizador
        item1.Fk_Professor = intCodProfessor
        item1.Perfis = strPerfis
        item1.NomeUtilizador = strNome
        item1.Login = strLogin
        item1.Password = strPass

        item1.Save()

        ' Profile links go before the user row, so no UtilizadorEmPerfil row is left pointing at a
        ' deleted user.
        InovarRecorrenteDAL.DAL.UtilizadorEmPerfil.Delete(InovarRecorrenteDAL.DAL.UtilizadorEmPerfil.Columns.Fk_Utilizador, IDUtilizador)
        InovarRecorrenteDAL.DAL.Utilizador.Delete(IDUtilizador)
    End Sub

    ''' <summary>
    ''' Returns, by key, every user with at least one access record, ordered by name. Grouping on
    ''' both the key and the name collapses a user's many ControloAcesso rows into one row.
    ''' </summary>
    Public Function DaListaUtilizadoresUsaramPrograma() As Dictionary(Of Integer, String)

        Dim dictResult As New Dictionary(Of Integer, String)()


        Dim objDados As New DataSet()
        objDados = DB.Select(New Aggregate(Utilizador.Pk_UtilizadorColumn, "IDUtilizador", AggregateFunction.GroupBy) _
                     , New Aggregate(Utilizador.NomeUtilizadorColumn, "NomeUtilizador", AggregateFunction.GroupBy) _
                     ).From(ControloAcesso.Schema) _
        .InnerJoin(Utilizador.Pk_UtilizadorColumn, ControloAcesso.Fk_UtilizadorColumn) _
                .OrderAsc(Utilizador.Columns.NomeUtilizador) _
                .ExecuteDataSet()


        For Each objRow As DataRow In objDados.Tables(0).Rows
            ' ContainsKey keeps Add from throwing if a key ever appears twice. "IDUTilizador"
            ' still resolves, because DataRow column lookup ignores case.
            If Not dictResult.ContainsKey(objRow("IDUtilizador")) Then
                dictResult.Add(objRow("IDUTilizador"), objRow("NomeUtilizador"))
            End If
        Next

        Return dictResult
    End Function

    ''' <summary>
    ''' Returns a user's access records, newest entry first. Null dates become "--", and a null type
    ''' or IP becomes "".
    ''' </summary>
    Public Function DaListaAcessosUtilizador(ByVal IDUtilizador As Integer) As List(Of DTOControloAcesso)

        Dim listaResult As New List(Of DTOControloAcesso)()

        Dim objDados As New DataSet()

        objDados = DB.Select().From(ControloAcesso.Schema) _
                        .Where(ControloAcesso.Columns.Fk_Utilizador).IsEqualTo(IDUtilizador) _
                        .OrderDesc(ControloAcesso.Columns.DataEntrada).ExecuteDataSet()

        For Each objRow As DataRow In objDados.Tables(0).Rows
            Dim dataEntrada As String = "--"
            Dim dataSaida As String = "--"
            Dim tipoUtilizador As String = ""
            Dim ipUtilizador As String = ""

            If objRow("DataEntrada") IsNot DBNull.Value Then
                ' The DateTime is converted implicitly to a String using the current culture's
                ' format.
                dataEntrada = objRow("DataEntrada")
            End If
            If objRow("DataSaida") IsNot DBNull.Value Then
                dataSaida = objRow("DataSaida")
            End If
            If objRow("TipoUtilizador") IsNot DBNull.Value Then
                tipoUtilizador = objRow("TipoUtilizador")
            End If
            If objRow("EnderecoIP") IsNot DBNull.Value Then
                ipUtilizador = objRow("EnderecoIP")
            End If


            ' The fourth DTO argument is always an empty string here.
            listaResult.Add(New DTOControloAcesso(objRow("PK_ControloAcesso"), IDUtilizador, tipoUtilizador, "", ipUtilizador, dataEntrada, dataSaida))
        Next


        Return listaResult
    End Function

    ''' <summary>
    ''' Opens an access record stamped with the server's local time and returns its new key. The
    ''' caller passes that key to GravaRegistoSaidaUtilizador when the session ends.
    ''' </summary>
    Public Function GravaRegistoEntradaUtilizador(ByVal IDUtilizador As Integer, ByVal TipoUtilizador As String, ByVal EnderecoIP As String) As Integer
        Dim Item As New InovarRecorrenteDAL.DAL.ControloAcesso(0)
        Item.Fk_Utilizador = IDUtilizador
        Item.TipoUtilizador = TipoUtilizador
        Item.EnderecoIP = EnderecoIP
        Item.DataEntrada = DateTime.Now()
        Item.Save()

        Return Item.Pk_ControloAcesso
    End Function

    Public Sub GravaRegistoSaidaUtilizador(ByVal IDControloAcesso As Integer)
        ' Loads the record opened by GravaRegistoEntradaUtilizador by its key and stamps the exit
        ' time on it.
        Dim Item As New InovarRecorrenteDAL.DAL.ControloAcesso(IDControloAcesso)
        Item.DataSaida = DateTime.Now()
        Item.Save()
    End Sub

    Public Function checkUtilizadorInovar(ByVal Login As String, ByVal Passw As String) As Boolean
        ' The support account's password is the setting PasswordSuporteInovar, compared as typed; with no setting, no password matches.
        Dim passSuporte As String = System.Configuration.ConfigurationManager.AppSettings("PasswordSuporteInovar")
        ' The login is compared case-insensitively through UCase, so "inovar" also matches, while
        ' the password must match exactly. VB's And does not short-circuit, so all three
        ' conditions are evaluated, and no database lookup is involved.
        If (UCase(Login) = "INOVAR" And Not String.IsNullOrEmpty(passSuporte) And Passw = passSuporte) Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
End Namespace
