' Stand-in for the SMTP server that EmailService (src/EMAIL/EmailService.vb) sends through with
' System.Net.Mail.SmtpClient. A small SMTP server on 127.0.0.1: it answers EHLO/HELO, AUTH LOGIN
' and AUTH PLAIN (any login is accepted and remembered), MAIL FROM, RCPT TO, DATA, RSET, NOOP and
' QUIT, offers no TLS, and keeps each message in memory (Messages) and, when Folder is set, writes
' it there as NNNNNN.eml (the raw message as received, after a Return-Path and an X-Envelope-To
' line with the envelope sender and recipients).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace Global.SmtpStandIn

    Public Class SmtpServer
        Implements IDisposable

        Private _listener As TcpListener
        Private _acceptThread As Thread
        Private ReadOnly _messages As New List(Of ReceivedMessage)
        Private ReadOnly _clients As New List(Of TcpClient)
        Private ReadOnly _lock As New Object
        Private _nextId As Integer

        ''' <summary>Folder where each message is written as NNNNNN.eml; Nothing writes none.</summary>
        Public Property Folder As String

        ''' <summary>The port listened on (the one given to Start, or the free one chosen for 0).</summary>
        Public ReadOnly Property Port As Integer

        Public Sub New()
        End Sub

        Public Sub New(folder As String)
            Me.Folder = folder
        End Sub

        ''' <summary>Starts listening on 127.0.0.1:port (0 picks a free port, see Port).</summary>
        Public Sub Start(port As Integer)
            If _listener IsNot Nothing Then Throw New InvalidOperationException("SMTP stand-in already started.")
            If Not String.IsNullOrEmpty(Folder) Then Directory.CreateDirectory(Folder)
            _listener = New TcpListener(IPAddress.Loopback, port)
            _listener.Start()
            _Port = CType(_listener.LocalEndpoint, IPEndPoint).Port
            _acceptThread = New Thread(AddressOf AcceptLoop) With {.IsBackground = True, .Name = "SmtpStandIn accept"}
            _acceptThread.Start()
        End Sub

        Public Sub [Stop]()
            Dim l = _listener
            _listener = Nothing
            If l Is Nothing Then Return
            l.Stop()
            SyncLock _lock
                For Each c In _clients
                    Try
                        c.Close()
                    Catch
                    End Try
                Next
                _clients.Clear()
            End SyncLock
            If _acceptThread IsNot Nothing Then _acceptThread.Join(2000)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub

        ''' <summary>A copy of the messages received so far, oldest first.</summary>
        Public ReadOnly Property Messages As List(Of ReceivedMessage)
            Get
                SyncLock _lock
                    Return New List(Of ReceivedMessage)(_messages)
                End SyncLock
            End Get
        End Property

        Public Sub Clear()
            SyncLock _lock
                _messages.Clear()
            End SyncLock
        End Sub

        Private Sub AcceptLoop()
            Dim l = _listener
            Do
                Dim client As TcpClient
                Try
                    client = l.AcceptTcpClient()
                Catch
                    Return
                End Try
                SyncLock _lock
                    _clients.Add(client)
                End SyncLock
                Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True, .Name = "SmtpStandIn session"}
                t.Start()
            Loop
        End Sub

        Private Sub Serve(client As TcpClient)
            Try
                Using client
                    Dim stream = client.GetStream()
                    Dim reader As New BufferedStream(stream)
                    Dim reply = Sub(text As String)
                                    Dim b = Encoding.ASCII.GetBytes(text & vbCrLf)
                                    stream.Write(b, 0, b.Length)
                                    stream.Flush()
                                End Sub
                    Dim mailFrom As String = Nothing
                    Dim rcpts As New List(Of String)
                    Dim authUser As String = Nothing
                    Dim authPassword As String = Nothing

                    reply("220 localhost SMTP stand-in ready")
                    Do
                        Dim line = ReadLine(reader)
                        If line Is Nothing Then Exit Do
                        Dim verb = line
                        Dim arg = ""
                        Dim sp = line.IndexOf(" "c)
                        If sp >= 0 Then
                            verb = line.Substring(0, sp)
                            arg = line.Substring(sp + 1).Trim()
                        End If
                        Select Case verb.ToUpperInvariant()
                            Case "EHLO"
                                reply("250-localhost")
                                reply("250-AUTH LOGIN PLAIN")
                                reply("250 HELP")
                            Case "HELO"
                                reply("250 localhost")
                            ' Both LOGIN and PLAIN accept any username and password and keep them
                            ' for the message, whereas a real server checks the credentials and
                            ' answers 535 when they are wrong.
                            Case "AUTH"
                                Dim parts = arg.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                                Dim mech = If(parts.Length > 0, parts(0).ToUpperInvariant(), "")
                                Dim initial = If(parts.Length > 1, parts(1), Nothing)
                                If mech = "LOGIN" Then
                                    Dim u = initial
                                    If u Is Nothing Then
                                        reply("334 VXNlcm5hbWU6")
                                        u = ReadLine(reader)
                                    End If
                                    If u Is Nothing Then Exit Do
                                    If u = "*" Then reply("501 Authentication cancelled") : Continue Do
                                    reply("334 UGFzc3dvcmQ6")
                                    Dim p = ReadLine(reader)
                                    If p Is Nothing Then Exit Do
                                    If p = "*" Then reply("501 Authentication cancelled") : Continue Do
                                    authUser = FromBase64(u)
                                    authPassword = FromBase64(p)
                                    reply("235 2.7.0 Authentication successful")
                                ElseIf mech = "PLAIN" Then
                                    Dim data = initial
                                    If data Is Nothing Then
                                        reply("334 ")
                                        data = ReadLine(reader)
                                    End If
                                    If data Is Nothing Then Exit Do
                                    If data = "*" Then reply("501 Authentication cancelled") : Continue Do
                                    Dim fields = FromBase64(data).Split(ChrW(0))
                                    authUser = If(fields.Length > 1, fields(1), "")
                                    authPassword = If(fields.Length > 2, fields(2), "")
                                    reply("235 2.7.0 Authentication successful")
                                Else
                                    reply("504 5.5.4 Unrecognized authentication type")
                                End If
                            Case "MAIL"
                                mailFrom = PathOf(arg)
                                rcpts.Clear()
                                reply("250 2.1.0 OK")
                            Case "RCPT"
                                If mailFrom Is Nothing Then
                                    reply("503 5.5.1 MAIL first")
                                Else
                                    rcpts.Add(PathOf(arg))
                                    reply("250 2.1.5 OK")
                                End If
                            Case "DATA"
                                If mailFrom Is Nothing OrElse rcpts.Count = 0 Then
                                    reply("503 5.5.1 MAIL and RCPT first")
                                    Continue Do
                                End If
                                reply("354 End data with <CR><LF>.<CR><LF>")
                                Dim raw As New MemoryStream()
                                Do
                                    Dim bytes = ReadLineBytes(reader)
                                    If bytes Is Nothing Then Return
                                    If bytes.Length = 1 AndAlso bytes(0) = AscW("."c) Then Exit Do
                                    Dim start = If(bytes.Length > 0 AndAlso bytes(0) = AscW("."c), 1, 0)
                                    raw.Write(bytes, start, bytes.Length - start)
                                    raw.WriteByte(13) : raw.WriteByte(10)
                                Loop
                                Dim msg = ReceivedMessage.Parse(raw.ToArray())
                                msg.From = mailFrom
                                msg.Recipients = New List(Of String)(rcpts)
                                msg.AuthUser = authUser
                                msg.AuthPassword = authPassword
                                msg.ReceivedOn = DateTime.Now
                                Keep(msg, raw.ToArray())
                                mailFrom = Nothing
                                rcpts.Clear()
                                reply("250 2.0.0 OK queued as " & msg.Id)
                            Case "RSET"
                                mailFrom = Nothing
                                rcpts.Clear()
                                reply("250 2.0.0 OK")
                            Case "NOOP"
                                reply("250 2.0.0 OK")
                            Case "VRFY"
                                reply("252 2.0.0 Cannot verify")
                            Case "QUIT"
                                reply("221 2.0.0 Bye")
                                Exit Do
                            Case "STARTTLS"
                                reply("454 4.7.0 TLS not available")
                            Case Else
                                reply("500 5.5.2 Command not recognized")
                        End Select
                    Loop
                End Using
            Catch ex As IOException
            Catch ex As SocketException
            Catch ex As ObjectDisposedException
            Finally
                SyncLock _lock
                    _clients.Remove(client)
                End SyncLock
            End Try
        End Sub

        Private Sub Keep(msg As ReceivedMessage, raw As Byte())
            SyncLock _lock
                _nextId += 1
                msg.Id = _nextId
                If Not String.IsNullOrEmpty(Folder) Then
                    Dim path = IO.Path.Combine(Folder, msg.Id.ToString("000000") & ".eml")
                    Dim envelope = "Return-Path: <" & msg.From & ">" & vbCrLf &
                                   "X-Envelope-To: " & String.Join(", ", msg.Recipients.Select(Function(r) "<" & r & ">")) & vbCrLf
                    Using f As New FileStream(path, FileMode.Create, FileAccess.Write)
                        Dim head = Encoding.ASCII.GetBytes(envelope)
                        f.Write(head, 0, head.Length)
                        f.Write(raw, 0, raw.Length)
                    End Using
                    msg.FileName = path
                End If
                _messages.Add(msg)
            End SyncLock
        End Sub

        ' "FROM:<a@b> SIZE=10" -> "a@b"
        Private Shared Function PathOf(arg As String) As String
            Dim lt = arg.IndexOf("<"c)
            Dim gt = arg.IndexOf(">"c, Math.Max(lt, 0))
            If lt >= 0 AndAlso gt > lt Then Return arg.Substring(lt + 1, gt - lt - 1)
            Dim colon = arg.IndexOf(":"c)
            Dim rest = If(colon >= 0, arg.Substring(colon + 1), arg).Trim()
            Dim sp = rest.IndexOf(" "c)
            Return If(sp >= 0, rest.Substring(0, sp), rest)
        End Function

        Private Shared Function FromBase64(s As String) As String
            Try
                Return Encoding.UTF8.GetString(Convert.FromBase64String(s.Trim()))
            Catch ex As FormatException
                Return s
            End Try
        End Function

        Private Shared Function ReadLine(s As Stream) As String
            Dim b = ReadLineBytes(s)
            If b Is Nothing Then Return Nothing
            Return Encoding.UTF8.GetString(b)
        End Function

        ' One line without its CR LF; Nothing at end of stream.
        Private Shared Function ReadLineBytes(s As Stream) As Byte()
            Dim buf As New MemoryStream()
            Do
                Dim c = s.ReadByte()
                If c < 0 Then
                    If buf.Length = 0 Then Return Nothing
                    Exit Do
                End If
                If c = 10 Then Exit Do
                buf.WriteByte(CByte(c))
            Loop
            Dim bytes = buf.ToArray()
            If bytes.Length > 0 AndAlso bytes(bytes.Length - 1) = 13 Then ReDim Preserve bytes(bytes.Length - 2)
            Return bytes
        End Function
    End Class

End Namespace
