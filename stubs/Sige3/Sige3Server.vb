' Stand-in for the SIGE3 server: the outside SOAP web service (contract Sige3ws36.SIGE3WebServiceSoap,
' proxy in src/Sige3ws36) that Sige3Service and Sige3Service_36 call. A small SOAP 1.1 server on
' 127.0.0.1 that answers, in the form the WCF client (BasicHttpBinding, XmlSerializer, document/literal,
' namespace http://tempuri.org/) sends and reads, the operations those two services call, plus
' GetAllUtilizador and GetUtilizador to read users back. Years, cycles, regimes, classes, scales,
' groups, establishments and users are kept in memory, so what one call creates the next one reads.
' Any other operation gets a SOAP fault.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Xml

Namespace Global.Sige3StandIn

    ''' <summary>One record of the server: its ID and its other fields as the text of their elements
    ''' (a link to another record, such as a class's Ano or a user's Escalao, holds that record's ID).
    ''' Users also keep their groups and classes.</summary>
    Public Class Registo
        Public Property ID As Long
        Public ReadOnly Property Campos As New Dictionary(Of String, String)
        Public ReadOnly Property Grupos As New List(Of Long)
        Public ReadOnly Property Turmas As New List(Of Long)

        ''' <summary>The field's text; Nothing when it was never sent. Setting Nothing removes it.</summary>
        Default Public Property Item(nome As String) As String
            Get
                Dim v As String = Nothing
                Campos.TryGetValue(nome, v)
                Return v
            End Get
            Set(value As String)
                If value Is Nothing Then Campos.Remove(nome) Else Campos(nome) = value
            End Set
        End Property
    End Class

    Public Class Sige3Server
        Private Const Soap As String = "http://schemas.xmlsoap.org/soap/envelope/"
        Private Shared ReadOnly T As XNamespace = "http://tempuri.org/"

        ''' <summary>The elements of each data type, in the order the proxy declares them; "Name:Type"
        ''' is a link to a record of that type.</summary>
        Private Shared ReadOnly Tipos As New Dictionary(Of String, String()) From {
            {"WSAno", {"ID", "ExternalID", "Nome"}},
            {"WSCiclo", {"ID", "ExternalID", "Nome"}},
            {"WSRegimeEnsino", {"ID", "Nome"}},
            {"WSEscalao", {"ID", "Nome"}},
            {"WSUtilizadorGrupo", {"ID", "Tipo"}},
            {"WSEstablecimento", {"ID", "IDMISI"}},
            {"WSTurma", {"ID", "ExternalID", "Nome", "EstablecimentoID", "Ano:WSAno", "Ciclo:WSCiclo", "Regime:WSRegimeEnsino"}},
            {"WSUtilizador", {"ID", "ExternalID", "Nome", "Processo", "DataNascimento", "NContribuinte", "Sexo", "Morada",
                "SaidaLivre", "SaidaUltimoTempo", "AutorizaSaidaAlmoco", "AutorizaSaidaAlmocoSeg", "AutorizaSaidaAlmocoTer",
                "AutorizaSaidaAlmocoQua", "AutorizaSaidaAlmocoQui", "AutorizaSaidaAlmocoSex", "AutorizaSaidaAlmocoSab",
                "AutorizaSaidaAlmocoDom", "EstablecimentoID", "Escalao:WSEscalao"}}}

        ''' <summary>The GetAllX operations and the type each lists.</summary>
        Private Shared ReadOnly Listas As New Dictionary(Of String, String) From {
            {"GetAllAno", "WSAno"}, {"GetAllCiclo", "WSCiclo"}, {"GetAllRegimeEnsino", "WSRegimeEnsino"},
            {"GetAllEscalao", "WSEscalao"}, {"GetAllGrupo", "WSUtilizadorGrupo"}, {"GetAllEstablecimento", "WSEstablecimento"},
            {"GetAllTurma", "WSTurma"}, {"GetAllUtilizador", "WSUtilizador"}}

        Private ReadOnly _dados As New Dictionary(Of String, List(Of Registo))
        Private ReadOnly _lock As New Object
        Private _listener As HttpListener
        Private _thread As Thread

        ''' <summary>What GetDatabaseVersion answers. Sige3Service.getWs picks Sige3Service (v3.5) when
        ''' it contains ".35.", else Sige3Service_36.</summary>
        Public Property DatabaseVersion As String = "3.36.0.0"

        ''' <summary>The port listened on (the one given to Start, or the free one chosen for 0).</summary>
        Public ReadOnly Property Port As Integer

        ''' <summary>The address to give the services, e.g. http://127.0.0.1:8086/SIGE3WebService.asmx.</summary>
        Public ReadOnly Property Url As String
            Get
                Return "http://127.0.0.1:" & Port & "/SIGE3WebService.asmx"
            End Get
        End Property

        ''' <summary>Starts with cycles 5 "Ensino Secundario" and 6 "Ensino Recorrente", regimes 1 "Regular"
        ''' and 2 "Recorrente", scales 1 "Escalao A", 2 "Escalao B" and 3 "Normal", group 1 of type aluno,
        ''' and no year, class, establishment or user.</summary>
        Public Sub New()
            For Each tipo In Tipos.Keys
                _dados(tipo) = New List(Of Registo)
            Next
            Semeia("WSCiclo", 5, "Nome", "Ensino Secundario")
            Semeia("WSCiclo", 6, "Nome", "Ensino Recorrente")
            Semeia("WSRegimeEnsino", 1, "Nome", "Regular")
            Semeia("WSRegimeEnsino", 2, "Nome", "Recorrente")
            Semeia("WSEscalao", 1, "Nome", "Escalao A")
            Semeia("WSEscalao", 2, "Nome", "Escalao B")
            Semeia("WSEscalao", 3, "Nome", "Normal")
            Semeia("WSUtilizadorGrupo", 1, "Tipo", "aluno")
        End Sub

        Private Sub Semeia(tipo As String, id As Long, campo As String, valor As String)
            Dim r As New Registo With {.ID = id}
            r(campo) = valor
            _dados(tipo).Add(r)
        End Sub

        ''' <summary>The records of a data type ("WSAno", "WSTurma", "WSUtilizador", "WSEstablecimento" ...).
        ''' Tests may read them or add records (lock the list while the server runs).</summary>
        Public Function Registos(tipo As String) As List(Of Registo)
            Return _dados(tipo)
        End Function

        Public ReadOnly Property Anos As List(Of Registo)
            Get
                Return _dados("WSAno")
            End Get
        End Property

        Public ReadOnly Property Turmas As List(Of Registo)
            Get
                Return _dados("WSTurma")
            End Get
        End Property

        Public ReadOnly Property Utilizadores As List(Of Registo)
            Get
                Return _dados("WSUtilizador")
            End Get
        End Property

        ''' <summary>Starts listening on 127.0.0.1:port (0 picks a free port, see Port).</summary>
        Public Sub Start(port As Integer)
            If _listener IsNot Nothing Then Throw New InvalidOperationException("SIGE3 stand-in already started.")
            If port = 0 Then
                Dim probe As New TcpListener(IPAddress.Loopback, 0)
                probe.Start()
                port = CType(probe.LocalEndpoint, IPEndPoint).Port
                probe.Stop()
            End If
            _Port = port
            _listener = New HttpListener()
            _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            _listener.Start()
            _thread = New Thread(AddressOf Escuta) With {.IsBackground = True, .Name = "Sige3StandIn"}
            _thread.Start()
        End Sub

        Public Sub [Stop]()
            Dim l = _listener
            _listener = Nothing
            If l Is Nothing Then Return
            Try
                l.Close()
            Catch
            End Try
        End Sub

        Private Sub Escuta()
            Dim l = _listener
            While l IsNot Nothing AndAlso l.IsListening
                Dim ctx As HttpListenerContext
                Try
                    ctx = l.GetContext()
                Catch
                    Return
                End Try
                Try
                    Atende(ctx)
                Catch
                    Try
                        ctx.Response.Abort()
                    Catch
                    End Try
                End Try
            End While
        End Sub

        Private Sub Atende(ctx As HttpListenerContext)
            Dim estado As Integer = 200
            Dim resposta As XElement
            If ctx.Request.HttpMethod <> "POST" Then
                Escreve(ctx, 200, "text/plain; charset=utf-8", "SIGE3 stand-in: POST SOAP 1.1 requests here." & vbLf)
                Return
            End If
            Try
                Dim doc As XDocument
                Using leitor As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                    doc = XDocument.Parse(leitor.ReadToEnd())
                End Using
                Dim corpo = doc.Root.Element(XName.Get("Body", Soap))
                If corpo Is Nothing Then Throw New InvalidOperationException("Not a SOAP 1.1 envelope: use BasicHttpBinding.")
                Dim pedido = corpo.Elements().First()
                ' The operation is the last part of the SOAPAction header (http://tempuri.org/Op), else
                ' the name of the body's element.
                Dim op = If(ctx.Request.Headers("SOAPAction"), "").Trim(""""c)
                op = If(op = "", pedido.Name.LocalName, op.Substring(op.LastIndexOf("/"c) + 1))
                Dim resultado As XElement
                SyncLock _lock
                    resultado = Responde(op, pedido)
                End SyncLock
                resposta = New XElement(T + (op & "Response"))
                If resultado IsNot Nothing Then
                    resultado.Name = T + (op & "Result")
                    resposta.Add(resultado)
                End If
            Catch ex As Exception
                estado = 500
                resposta = New XElement(XName.Get("Fault", Soap),
                    New XElement("faultcode", "s:Client"),
                    New XElement("faultstring", ex.Message))
            End Try
            Dim env As New XElement(XName.Get("Envelope", Soap), New XAttribute(XNamespace.Xmlns + "s", Soap),
                                    New XElement(XName.Get("Body", Soap), resposta))
            Escreve(ctx, estado, "text/xml; charset=utf-8", env.ToString(SaveOptions.DisableFormatting))
        End Sub

        Private Shared Sub Escreve(ctx As HttpListenerContext, estado As Integer, tipo As String, texto As String)
            Dim bytes = New UTF8Encoding(False).GetBytes(texto)
            ctx.Response.StatusCode = estado
            ctx.Response.ContentType = tipo
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End Sub

        ''' <summary>The result element of an operation (renamed OpResult by the caller), or Nothing for
        ''' a null result.</summary>
        Private Function Responde(op As String, p As XElement) As XElement
            If Listas.ContainsKey(op) Then
                Dim tipo = Listas(op)
                Return New XElement("r", _dados(tipo).Select(Function(r) Elemento(tipo, tipo, r)))
            End If
            Select Case op
                Case "GetDatabaseVersion"
                    Return New XElement("r", DatabaseVersion)
                Case "GetCiclo", "GetTurma", "GetUtilizador"
                    Dim tipo = "WS" & op.Substring(3)
                    Dim r = Procura(tipo, CLng(Arg(p, "id")))
                    Return If(r Is Nothing, Nothing, Elemento("r", tipo, r))
                Case "GetUtilizadorByExternalID"
                    Dim ext = Arg(p, "ExternalID")
                    Dim r = Utilizadores.FirstOrDefault(Function(u) u("ExternalID") = ext AndAlso ext <> "")
                    Return If(r Is Nothing, Nothing, Elemento("r", "WSUtilizador", r))
                Case "SalvarAno", "SalvarTurma"
                    Dim tipo = "WS" & op.Substring(6)
                    Dim e = p.Elements().First()
                    Dim r As Registo = Nothing
                    If Not XmlConvert.ToBoolean(Arg(p, "Novo")) Then r = Procura(tipo, IdDe(e))
                    Return Valor(Guarda(tipo, e, r).ID)
                Case "SalvarUtilzador2"
                    ' The user with the ID sent, else the one with the ExternalID sent, is updated;
                    ' otherwise a new user is created. Groups, scale and classes are kept.
                    Dim e = p.Element(T + "utilizador")
                    Dim r = Procura("WSUtilizador", IdDe(e))
                    Dim ext = e.Element(T + "ExternalID")?.Value
                    If r Is Nothing AndAlso ext <> "" Then r = Utilizadores.FirstOrDefault(Function(u) u("ExternalID") = ext)
                    Return Valor(Guarda("WSUtilizador", e, r).ID)
                Case "ActualizarChaveUtilizador"
                    ' Sets the ExternalID of the user with that process number; False when there is none.
                    Dim processo = Arg(p, "processo")
                    Dim r = Utilizadores.FirstOrDefault(Function(u) u("Processo") = processo)
                    If r IsNot Nothing Then r("ExternalID") = Arg(p, "ExternalID")
                    Return New XElement("r", XmlConvert.ToString(r IsNot Nothing))
                Case "AddGroupToUser", "SetEscalao", "UtilizadorAdicionarTurma"
                    Dim alvoTipo = If(op = "AddGroupToUser", "WSUtilizadorGrupo", If(op = "SetEscalao", "WSEscalao", "WSTurma"))
                    Dim alvoArg = If(op = "AddGroupToUser", "GrupoID", If(op = "SetEscalao", "EscalaoID", "TurmaID"))
                    Dim u = Procura("WSUtilizador", CLng(Arg(p, "UtilizadorID")))
                    Dim alvo = Procura(alvoTipo, CLng(Arg(p, alvoArg)))
                    Dim ok = u IsNot Nothing AndAlso alvo IsNot Nothing
                    If ok Then
                        If op = "SetEscalao" Then
                            u("Escalao") = CStr(alvo.ID)
                        Else
                            Dim lista = If(op = "AddGroupToUser", u.Grupos, u.Turmas)
                            If Not lista.Contains(alvo.ID) Then lista.Add(alvo.ID)
                        End If
                    End If
                    Return New XElement("r", New XElement(T + "Value", XmlConvert.ToString(ok)))
                Case "PassarTodasParaSemTurma"
                    For Each u In Utilizadores
                        u.Turmas.Clear()
                    Next
                    Return New XElement("r", "true")
            End Select
            Throw New NotSupportedException("The SIGE3 stand-in does not answer " & op & ".")
        End Function

        Private Shared Function Arg(p As XElement, nome As String) As String
            Dim e = p.Element(T + nome)
            If e Is Nothing Then Throw New ArgumentException("Missing parameter " & nome & ".")
            Return e.Value
        End Function

        Private Shared Function IdDe(e As XElement) As Long
            Dim id = e?.Element(T + "ID")
            Return If(id Is Nothing OrElse id.Value = "", 0L, XmlConvert.ToInt64(id.Value))
        End Function

        Private Shared Function Valor(id As Long) As XElement
            Return New XElement("r", New XElement(T + "Value", id))
        End Function

        Private Function Procura(tipo As String, id As Long) As Registo
            Return _dados(tipo).FirstOrDefault(Function(r) r.ID = id)
        End Function

        ''' <summary>Copies the fields sent into r (a new record with the next ID when r is Nothing).</summary>
        Private Function Guarda(tipo As String, e As XElement, r As Registo) As Registo
            Dim lista = _dados(tipo)
            If r Is Nothing Then
                r = New Registo With {.ID = If(lista.Count = 0, 1, lista.Max(Function(x) x.ID) + 1)}
                lista.Add(r)
            End If
            For Each campo In Tipos(tipo).Skip(1)
                Dim partes = campo.Split(":"c)
                Dim c = e.Element(T + partes(0))
                If c Is Nothing Then Continue For
                r(partes(0)) = If(partes.Length = 2, CStr(IdDe(c)), c.Value)
            Next
            Return r
        End Function

        ''' <summary>A record as the element nome of data type tipo. Links are always written, as
        ''' ID 0 when the record has none (the services read .Ano.ID, .Escalao.ID ...).</summary>
        Private Function Elemento(nome As String, tipo As String, r As Registo) As XElement
            Dim e As New XElement(If(nome = "r", CType("r", XName), T + nome), New XElement(T + "ID", r.ID))
            For Each campo In Tipos(tipo).Skip(1)
                Dim partes = campo.Split(":"c)
                If partes.Length = 2 Then
                    Dim id = If(r(partes(0)) Is Nothing, 0L, CLng(r(partes(0))))
                    Dim ligado = Procura(partes(1), id)
                    e.Add(If(ligado Is Nothing, New XElement(T + partes(0), New XElement(T + "ID", id)), Elemento(partes(0), partes(1), ligado)))
                ElseIf r(partes(0)) IsNot Nothing Then
                    e.Add(New XElement(T + partes(0), r(partes(0))))
                End If
            Next
            Return e
        End Function
    End Class

    Public Module Program
        ''' <summary>Sige3StandIn.exe PORT [DATABASE_VERSION]: serves until the process is stopped.</summary>
        Public Function Main(args As String()) As Integer
            Dim port As Integer
            If args.Length < 1 OrElse Not Integer.TryParse(args(0), port) Then
                Console.Error.WriteLine("usage: mono Sige3StandIn.exe PORT [DATABASE_VERSION]")
                Return 2
            End If
            Dim server As New Sige3Server()
            If args.Length > 1 Then server.DatabaseVersion = args(1)
            server.Start(port)
            Console.WriteLine("SIGE3 stand-in on " & server.Url & " (database version " & server.DatabaseVersion & ")")
            Thread.Sleep(Timeout.Infinite)
            Return 0
        End Function
    End Module
End Namespace
