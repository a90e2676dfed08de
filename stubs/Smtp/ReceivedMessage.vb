' Part of the stand-in for the SMTP server that EmailService sends through: one message that the
' stand-in received, with its envelope (From, Recipients, the login used) and what its MIME text
' holds (headers, Subject, Body, Attachments). Parse reads a raw message; Load reads back a file
' that the stand-in wrote (its Return-Path / X-Envelope-To lines give the envelope).
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.SmtpStandIn

    Public Class ReceivedAttachment
        Public Property FileName As String
        Public Property ContentType As String
        Public Property Content As Byte()
    End Class

    Public Class ReceivedMessage
        Public Property Id As Integer
        ''' <summary>Envelope sender (MAIL FROM).</summary>
        Public Property From As String
        ''' <summary>Envelope recipients (RCPT TO), in order.</summary>
        Public Property Recipients As New List(Of String)
        ''' <summary>Login given with AUTH, Nothing when the client did not authenticate.</summary>
        Public Property AuthUser As String
        Public Property AuthPassword As String
        Public Property ReceivedOn As DateTime
        ''' <summary>The .eml file written for it, Nothing when the server has no Folder.</summary>
        Public Property FileName As String
        ''' <summary>The message text as received (bytes read as Latin-1).</summary>
        Public Property Raw As String
        ''' <summary>Top-level headers, names case-insensitive, values unfolded and decoded (first of each).</summary>
        Public Property Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Property Subject As String
        ''' <summary>The first text/plain part that is not an attachment (else the first text/html one).</summary>
        Public Property Body As String
        Public Property IsBodyHtml As Boolean
        Public Property Attachments As New List(Of ReceivedAttachment)

        Public Function Header(name As String) As String
            Dim v As String = Nothing
            Return If(Headers.TryGetValue(name, v), v, Nothing)
        End Function

        Public Shared Function Load(path As String) As ReceivedMessage
            Dim m = Parse(File.ReadAllBytes(path))
            m.FileName = path
            Dim rp = m.Header("Return-Path")
            If rp IsNot Nothing Then m.From = rp.Trim().Trim("<"c, ">"c)
            Dim env = m.Header("X-Envelope-To")
            If env IsNot Nothing Then
                m.Recipients = env.Split(","c).Select(Function(r) r.Trim().Trim("<"c, ">"c)).Where(Function(r) r <> "").ToList()
            End If
            Dim id As Integer
            If Integer.TryParse(IO.Path.GetFileNameWithoutExtension(path), id) Then m.Id = id
            m.ReceivedOn = File.GetLastWriteTime(path)
            Return m
        End Function

        Public Shared Function Parse(raw As Byte()) As ReceivedMessage
            Dim m As New ReceivedMessage()
            m.Raw = Latin1.GetString(raw)
            Dim part = MimePart.Read(m.Raw)
            For Each h In part.Headers
                If Not m.Headers.ContainsKey(h.Key) Then m.Headers(h.Key) = DecodeWords(h.Value)
            Next
            m.Subject = m.Header("Subject")
            Dim plain As String = Nothing
            Dim html As String = Nothing
            Collect(part, m, plain, html)
            If plain IsNot Nothing Then
                m.Body = plain
            ElseIf html IsNot Nothing Then
                m.Body = html
                m.IsBodyHtml = True
            End If
            Return m
        End Function

        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

        Private Shared Sub Collect(p As MimePart, m As ReceivedMessage, ByRef plain As String, ByRef html As String)
            Dim ct = p.MediaType
            If ct.StartsWith("multipart/") Then
                For Each c In p.Children
                    Collect(c, m, plain, html)
                Next
                Return
            End If
            Dim disp = p.HeaderValue("Content-Disposition")
            Dim fileName = p.Param("Content-Disposition", "filename")
            If fileName Is Nothing Then fileName = p.Param("Content-Type", "name")
            Dim isAttachment = disp.ToLowerInvariant().StartsWith("attachment") OrElse fileName IsNot Nothing OrElse
                               Not (ct.StartsWith("text/") OrElse ct = "")
            Dim content = p.Decoded()
            If isAttachment Then
                m.Attachments.Add(New ReceivedAttachment With {.FileName = fileName, .ContentType = ct, .Content = content})
            Else
                Dim text = CharsetOf(p).GetString(content)
                If ct = "text/html" Then
                    If html Is Nothing Then html = text
                ElseIf plain Is Nothing Then
                    plain = text
                End If
            End If
        End Sub

        Private Shared Function CharsetOf(p As MimePart) As Encoding
            Dim cs = p.Param("Content-Type", "charset")
            Try
                If Not String.IsNullOrEmpty(cs) Then Return Encoding.GetEncoding(cs)
            Catch ex As ArgumentException
            End Try
            ' A part with no charset parameter, or with one that .NET does not know, is read as
            ' UTF-8 here; MIME (RFC 2045/2046) takes a text/plain part with no charset as
            ' US-ASCII.
            Return Encoding.UTF8
        End Function

        ' RFC 2047 encoded words: =?charset?B?...?= / =?charset?Q?...?=
        Private Shared ReadOnly EncodedWord As New Regex("=\?([^?]+)\?([BbQq])\?([^?]*)\?=(\s+(?==\?))?")

        Friend Shared Function DecodeWords(value As String) As String
            If value Is Nothing OrElse Not value.Contains("=?") Then Return value
            Return EncodedWord.Replace(value,
                Function(mt)
                    Dim enc As Encoding
                    Try
                        enc = Encoding.GetEncoding(mt.Groups(1).Value.Split("*"c)(0))
                    Catch ex As ArgumentException
                        enc = Encoding.UTF8
                    End Try
                    Dim text = mt.Groups(3).Value
                    Dim bytes As Byte()
                    If mt.Groups(2).Value.ToUpperInvariant() = "B" Then
                        Try
                            bytes = Convert.FromBase64String(text)
                        Catch ex As FormatException
                            Return mt.Value
                        End Try
                    Else
                        bytes = QuotedPrintable(text.Replace("_", " "))
                    End If
                    Return enc.GetString(bytes)
                End Function)
        End Function

        Friend Shared Function QuotedPrintable(text As String) As Byte()
            Dim res As New MemoryStream()
            Dim i = 0
            While i < text.Length
                Dim c = text(i)
                If c = "="c Then
                    If i + 2 < text.Length AndAlso IsHex(text(i + 1)) AndAlso IsHex(text(i + 2)) Then
                        res.WriteByte(Convert.ToByte(text.Substring(i + 1, 2), 16))
                        i += 3
                        Continue While
                    End If
                    ' soft line break "=" CR LF
                    Dim j = i + 1
                    While j < text.Length AndAlso (text(j) = " "c OrElse text(j) = vbTab)
                        j += 1
                    End While
                    If j < text.Length AndAlso text(j) = vbCr Then j += 1
                    If j < text.Length AndAlso text(j) = vbLf Then
                        i = j + 1
                        Continue While
                    End If
                    If j >= text.Length Then Exit While
                End If
                res.WriteByte(CByte(AscW(c) And &HFF))
                i += 1
            End While
            Return res.ToArray()
        End Function

        Private Shared Function IsHex(c As Char) As Boolean
            Return Uri.IsHexDigit(c)
        End Function

        ' One MIME entity, read from text whose chars are the message bytes (Latin-1).
        Private Class MimePart
            Public Headers As New List(Of KeyValuePair(Of String, String))
            Public BodyText As String = ""
            Public Children As New List(Of MimePart)

            Public Function HeaderValue(name As String) As String
                For Each h In Headers
                    If String.Equals(h.Key, name, StringComparison.OrdinalIgnoreCase) Then Return h.Value
                Next
                Return ""
            End Function

            Public ReadOnly Property MediaType As String
                Get
                    Dim v = HeaderValue("Content-Type")
                    Dim semi = v.IndexOf(";"c)
                    Return If(semi >= 0, v.Substring(0, semi), v).Trim().ToLowerInvariant()
                End Get
            End Property

            ' A parameter of a header: name="x", name=x, name*=charset''pct, name*0=..., encoded words.
            Public Function Param(headerName As String, name As String) As String
                Dim v = HeaderValue(headerName)
                Dim plain As String = Nothing
                Dim star As String = Nothing
                Dim pieces As New SortedDictionary(Of Integer, String)
                For Each mt As Match In Regex.Matches(v, ";\s*([^=\s;]+)\s*=\s*(""((?:[^""\\]|\\.)*)""|[^;\s]*)")
                    Dim key = mt.Groups(1).Value.ToLowerInvariant()
                    Dim value = If(mt.Groups(3).Success, Regex.Replace(mt.Groups(3).Value, "\\(.)", "$1"), mt.Groups(2).Value)
                    If key = name Then
                        plain = value
                    ElseIf key = name & "*" Then
                        star = value
                    ElseIf key.StartsWith(name & "*") Then
                        Dim n As Integer
                        Dim idx = key.Substring(name.Length + 1).TrimEnd("*"c)
                        If Integer.TryParse(idx, n) Then pieces(n) = value
                    End If
                Next
                ' The numbered pieces are joined before any decoding. RFC 2231 percent-decodes
                ' only the pieces whose name ends in "*" (name*1*=) and takes a piece named
                ' name*1= literally. Here the joined text is percent-decoded as a whole whenever
                ' it splits into charset'language'value. That includes text made only of unstarred
                ' pieces, if it holds two apostrophes.
                If star Is Nothing AndAlso pieces.Count > 0 Then star = String.Concat(pieces.Values)
                If star IsNot Nothing Then
                    Dim parts = star.Split(New Char() {"'"c}, 3)
                    If parts.Length = 3 Then
                        Dim enc As Encoding
                        Try
                            enc = Encoding.GetEncoding(If(parts(0) = "", "us-ascii", parts(0)))
                        Catch ex As ArgumentException
                            enc = Encoding.UTF8
                        End Try
                        Return enc.GetString(PercentBytes(parts(2)))
                    End If
                    Return star
                End If
                ' A plain parameter value still has its RFC 2047 encoded words decoded. RFC 2047
                ' does not allow encoded words inside a quoted string or a MIME parameter, so a
                ' value such as name="=?utf-8?B?...?=" is decoded here, where that standard would
                ' read it as literal text.
                Return DecodeWords(plain)
            End Function

            Public Function Decoded() As Byte()
                Dim cte = HeaderValue("Content-Transfer-Encoding").Trim().ToLowerInvariant()
                Select Case cte
                    Case "base64"
                        Dim clean = Regex.Replace(BodyText, "[^A-Za-z0-9+/=]", "")
                        Try
                            Return Convert.FromBase64String(clean)
                        Catch ex As FormatException
                            Return Latin1.GetBytes(BodyText)
                        End Try
                    Case "quoted-printable"
                        Return QuotedPrintable(BodyText)
                    Case Else
                        Return Latin1.GetBytes(BodyText)
                End Select
            End Function

            Public Shared Function Read(text As String) As MimePart
                Dim p As New MimePart()
                Dim sep = text.IndexOf(vbCrLf & vbCrLf)
                Dim headText As String
                If text.StartsWith(vbCrLf) Then
                    headText = ""
                    p.BodyText = text.Substring(2)
                ElseIf sep >= 0 Then
                    headText = text.Substring(0, sep)
                    p.BodyText = text.Substring(sep + 4)
                Else
                    headText = text
                End If
                Dim unfolded = Regex.Replace(headText, "\r\n(?=[ \t])", "")
                For Each line In unfolded.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim colon = line.IndexOf(":"c)
                    If colon > 0 Then p.Headers.Add(New KeyValuePair(Of String, String)(line.Substring(0, colon).Trim(), line.Substring(colon + 1).Trim()))
                Next
                If p.MediaType.StartsWith("multipart/") Then
                    Dim boundary = p.Param("Content-Type", "boundary")
                    If Not String.IsNullOrEmpty(boundary) Then
                        Dim delim = "--" & boundary
                        Dim body = vbCrLf & p.BodyText
                        Dim pos = body.IndexOf(vbCrLf & delim)
                        While pos >= 0
                            Dim afterDelim = pos + 2 + delim.Length
                            If body.Length >= afterDelim + 2 AndAlso body.Substring(afterDelim, 2) = "--" Then Exit While
                            Dim lineEnd = body.IndexOf(vbCrLf, afterDelim)
                            If lineEnd < 0 Then Exit While
                            Dim nextPos = body.IndexOf(vbCrLf & delim, lineEnd)
                            Dim partText = If(nextPos >= 0, body.Substring(lineEnd + 2, nextPos - lineEnd - 2), body.Substring(lineEnd + 2))
                            p.Children.Add(Read(partText))
                            pos = nextPos
                        End While
                    End If
                End If
                Return p
            End Function

            Private Shared Function PercentBytes(s As String) As Byte()
                Dim res As New MemoryStream()
                Dim i = 0
                While i < s.Length
                    If s(i) = "%"c AndAlso i + 2 < s.Length AndAlso Uri.IsHexDigit(s(i + 1)) AndAlso Uri.IsHexDigit(s(i + 2)) Then
                        res.WriteByte(Convert.ToByte(s.Substring(i + 1, 2), 16))
                        i += 3
                    Else
                        res.WriteByte(CByte(AscW(s(i)) And &HFF))
                        i += 1
                    End If
                End While
                Return res.ToArray()
            End Function
        End Class
    End Class

End Namespace
