' Stand-in for Microsoft SQL Server's server side: answers SQL Server's protocol (TDS 7.4, as Mono's
' System.Data.SqlClient speaks it) on 127.0.0.1 and runs each SQL batch on MariaDB through Db.Rewrite.
' Only what SqlClient sends for plain-text commands: PRELOGIN (encryption not supported), LOGIN7 (the login
' is accepted; its database becomes the session's), SQL batches, ATTENTION; result sets, row counts and errors.
'   mono TdsStandIn.exe PORT "MariaDB connection string without Database"
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Threading
Imports MySqlConnector

Namespace Global.SqlServerStandIn

    Public Module TdsServer

        Public Sub Main(args As String())
            Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
            listener.Start()
            Console.WriteLine("SQL Server stand-in (TDS) on 127.0.0.1:" & args(0))
            Do
                Dim client = listener.AcceptTcpClient()
                Dim session As New TdsSession(client, args(1))
                Dim t As New Thread(AddressOf session.Run)
                t.IsBackground = True
                t.Start()
            Loop
        End Sub

    End Module

    ''' <summary>One client connection and its MariaDB connection.</summary>
    Friend Class TdsSession
        Private Const PreLogin As Byte = &H12, Login7 As Byte = &H10, SqlBatch As Byte = &H1, Attention As Byte = &H6, Reply As Byte = &H4
        Private Const DoneMore As Short = &H1, DoneError As Short = &H2, DoneCount As Short = &H10, DoneAttn As Short = &H20
        Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
        Private Shared _nextSpid As Integer = 50

        Private ReadOnly _client As TcpClient
        Private ReadOnly _stream As NetworkStream
        Private ReadOnly _mariaDb As String
        Private ReadOnly _spid As Integer = Interlocked.Increment(_nextSpid)
        Private _conn As MySqlConnection
        Private _database As String

        Public Sub New(client As TcpClient, mariaDb As String)
            _client = client
            _stream = client.GetStream()
            _mariaDb = mariaDb
        End Sub

        Public Sub Run()
            Try
                Dim type As Byte, status As Byte
                Do
                    Dim payload = ReadMessage(type, status)
                    If payload Is Nothing Then Exit Do
                    Select Case type
                        Case PreLogin : AnswerPreLogin()
                        Case Login7 : If Not AnswerLogin(payload) Then Exit Do
                        Case SqlBatch : RunBatch(payload, (status And &H18) <> 0)
                        ' The attention is read only after the running batch has been answered,
                        ' because one thread reads and runs in turn. The batch is never cancelled,
                        ' unlike SQL Server, which stops the running batch on an attention.
                        Case Attention
                            Dim w As New MemoryStream()
                            WriteDone(w, DoneAttn, 0, 0)
                            Send(w)
                        Case Else
                            Dim w As New MemoryStream()
                            WriteError(w, 4060, "The SQL Server stand-in answers SQL batches only (TDS message type " & type & ").")
                            WriteDone(w, DoneError, 0, 0)
                            Send(w)
                    End Select
                Loop
            Catch ex As IOException
            Catch ex As SocketException
            Finally
                If _conn IsNot Nothing Then _conn.Dispose()
                _client.Close()
            End Try
        End Sub

        ''' <summary>One message: the payload of its packets up to the one marked end-of-message; Nothing at end of stream.</summary>
        Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
            Dim payload As New MemoryStream()
            Dim header(7) As Byte
            Do
                If Not ReadExactly(header) Then Return Nothing
                type = header(0)
                status = header(1)
                Dim body((header(2) * 256 + header(3)) - 9) As Byte
                If Not ReadExactly(body) Then Return Nothing
                payload.Write(body, 0, body.Length)
            Loop Until (status And 1) = 1
            Return payload.ToArray()
        End Function

        Private Function ReadExactly(buffer As Byte()) As Boolean
            Dim done = 0
            While done < buffer.Length
                Dim n = _stream.Read(buffer, done, buffer.Length - done)
                If n = 0 Then Return False
                done += n
            End While
            Return True
        End Function

        ''' <summary>Sends the reply in packets of at most 4096 bytes, the last marked end-of-message.</summary>
        Private Sub Send(w As MemoryStream)
            Dim data = w.ToArray()
            Dim offset = 0, packetId = 1
            Do
                ' Packets are capped at 4096 bytes whatever packet size LOGIN7 requested, unlike
                ' SQL Server, which uses the negotiated size and announces it with a packet-size
                ' ENVCHANGE.
                Dim size = Math.Min(4088, data.Length - offset)
                Dim last = offset + size >= data.Length
                Dim length = size + 8
                Dim header As Byte() = {Reply, CByte(If(last, 1, 0)), CByte(length >> 8), CByte(length And &HFF), CByte(_spid >> 8), CByte(_spid And &HFF), CByte(packetId And &HFF), 0}
                _stream.Write(header, 0, 8)
                _stream.Write(data, offset, size)
                offset += size
                packetId += 1
            Loop Until offset >= data.Length
            _stream.Flush()
        End Sub

        Private Sub AnswerPreLogin()
            ' Options VERSION, ENCRYPTION (2: not supported), INSTOPT, THREADID, MARS; then their data.
            Dim options As Byte()() = {New Byte() {15, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, BitConverter.GetBytes(_spid), New Byte() {0}}
            Dim w As New MemoryStream()
            Dim offset = options.Length * 5 + 1
            For i = 0 To options.Length - 1
                w.Write({CByte(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length)}, 0, 5)
                offset += options(i).Length
            Next
            w.WriteByte(&HFF)
            For Each o In options
                w.Write(o, 0, o.Length)
            Next
            Send(w)
        End Sub

        ''' <summary>Accepts the login: opens MariaDB on the database that it names.</summary>
        Private Function AnswerLogin(p As Byte()) As Boolean
            Dim w As New MemoryStream()
            Dim database = Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, 68), BitConverter.ToUInt16(p, 70) * 2)
            Try
                ' The user name and password in LOGIN7 are never read: any login is accepted if
                ' MariaDB opens, unlike SQL Server, which rejects bad credentials with error
                ' 18456.
                Dim b As New MySqlConnectionStringBuilder(_mariaDb)
                If database <> "" Then b.Database = database
                _conn = CType(Db.Open(b.ConnectionString), MySqlConnection)
                _database = _conn.Database
            Catch ex As Exception
                WriteError(w, 18456, ex.Message)
                WriteDone(w, DoneError, 0, 0)
                Send(w)
                Return False
            End Try
            WriteEnvChange(w, 1, _database)
            WriteToken(w, &HE3, Sub(t)
                                    t.WriteByte(7)
                                    t.WriteByte(CByte(Collation.Length))
                                    t.Write(Collation, 0, Collation.Length)
                                    t.WriteByte(0)
                                End Sub)
            WriteToken(w, &HAD, Sub(t)
                                    t.WriteByte(1)
                                    t.Write({&H74, 0, 0, 4}, 0, 4)
                                    WriteBVarChar(t, "SQL Server stand-in")
                                    t.Write({15, 0, 0, 0}, 0, 4)
                                End Sub)
            WriteDone(w, 0, 0, 0)
            Send(w)
            Return True
        End Function

        ''' <summary>Runs the batch's text (after its ALL_HEADERS) on MariaDB: each result set, then the rows affected.</summary>
        Private Sub RunBatch(p As Byte(), reset As Boolean)
            Dim headers = BitConverter.ToInt32(p, 0)
            Dim sql = Encoding.Unicode.GetString(p, headers, p.Length - headers)
            Dim w As New MemoryStream()
            Try
                ' A reset-connection request only switches back to the login's database, unlike
                ' SQL Server, which also drops temporary tables and restores session options.
                If reset AndAlso _conn.Database <> _database Then _conn.ChangeDatabase(_database)
                Using cmd = Db.CreateCommand(_conn, sql)
                    cmd.CommandTimeout = 0
                    Using r = CType(cmd.ExecuteReader(), MySqlDataReader)
                        Do
                            If r.FieldCount > 0 Then WriteResultSet(w, r)
                        Loop While r.NextResult()
                        Dim affected = r.RecordsAffected
                        WriteDone(w, If(affected >= 0, DoneCount, 0S), 0, Math.Max(affected, 0))
                    End Using
                End Using
            Catch ex As MySqlException
                ' The number sent is MariaDB's own error code, so client code that tests
                ' SqlException.Number for SQL Server codes (such as 2627 for a duplicate key)
                ' finds no match.
                WriteError(w, ex.Number, ex.Message)
                WriteDone(w, DoneError, 0, 0)
            End Try
            Send(w)
        End Sub

        Private Enum Kind
            Bit
            Int4
            Int8
            Dec
            Float
            DateTime2
            Time
            Binary
            Text
        End Enum

        Private Sub WriteResultSet(w As MemoryStream, r As MySqlDataReader)
            Dim n = r.FieldCount
            Dim kinds(n - 1) As Kind, scales(n - 1) As Integer
            Dim schema = r.GetColumnSchema()
            w.WriteByte(&H81)
            WriteUInt16(w, n)
            For i = 0 To n - 1
                kinds(i) = KindOf(r.GetFieldType(i), r.GetDataTypeName(i))
                ' Every column is flagged nullable, unlike SQL Server, which reports each column's
                ' real nullability.
                w.Write({0, 0, 0, 0, 1, 0}, 0, 6)  ' user type, flags: nullable
                ' The wire type comes from the .NET type alone. Text always goes as NVARCHAR(MAX),
                ' decimals with precision 38, and dates as datetime2(7), whatever the MariaDB
                ' column declares. SQL Server sends each column's declared type, length and
                ' precision.
                Select Case kinds(i)
                    Case Kind.Bit : w.Write({&H68, 1}, 0, 2)
                    Case Kind.Int4 : w.Write({&H26, 4}, 0, 2)
                    Case Kind.Int8 : w.Write({&H26, 8}, 0, 2)
                    Case Kind.Float : w.Write({&H6D, 8}, 0, 2)
                    Case Kind.DateTime2 : w.Write({&H2A, 7}, 0, 2)
                    Case Kind.Time : w.Write({&H29, 7}, 0, 2)
                    Case Kind.Dec
                        scales(i) = Math.Min(If(schema(i).NumericScale, 0), 28)
                        w.Write({&H6A, 17, 38, CByte(scales(i))}, 0, 4)
                    Case Kind.Binary : w.Write({&HA5, &HFF, &HFF}, 0, 3)
                    Case Else
                        w.Write({&HE7, &HFF, &HFF}, 0, 3)
                        w.Write(Collation, 0, Collation.Length)
                End Select
                WriteBVarChar(w, r.GetName(i))
            Next
            Dim count = 0L
            While r.Read()
                w.WriteByte(&HD1)
                For i = 0 To n - 1
                    WriteValue(w, kinds(i), scales(i), r.GetValue(i))
                Next
                count += 1
            End While
            WriteDone(w, DoneMore Or DoneCount, &HC1, count)
        End Sub

        Private Shared Function KindOf(t As Type, typeName As String) As Kind
            If t Is GetType(Boolean) OrElse String.Equals(typeName, "BIT", StringComparison.OrdinalIgnoreCase) Then Return Kind.Bit
            If {GetType(SByte), GetType(Byte), GetType(Short), GetType(UShort), GetType(Integer)}.Contains(t) Then Return Kind.Int4
            If {GetType(UInteger), GetType(Long), GetType(ULong)}.Contains(t) Then Return Kind.Int8
            If t Is GetType(Decimal) Then Return Kind.Dec
            If t Is GetType(Double) OrElse t Is GetType(Single) Then Return Kind.Float
            If t Is GetType(DateTime) Then Return Kind.DateTime2
            If t Is GetType(TimeSpan) Then Return Kind.Time
            If t Is GetType(Byte()) Then Return Kind.Binary
            Return Kind.Text
        End Function

        Private Shared Sub WriteValue(w As MemoryStream, k As Kind, scale As Integer, v As Object)
            If IsDBNull(v) OrElse v Is Nothing Then
                If k = Kind.Binary OrElse k = Kind.Text Then w.Write(BitConverter.GetBytes(ULong.MaxValue), 0, 8) Else w.WriteByte(0)
                Return
            End If
            Select Case k
                Case Kind.Bit : w.Write({1, CByte(If(Convert.ToUInt64(v) <> 0UL, 1, 0))}, 0, 2)
                Case Kind.Int4 : WriteFixed(w, BitConverter.GetBytes(Convert.ToInt32(v)))
                Case Kind.Int8 : WriteFixed(w, BitConverter.GetBytes(Convert.ToInt64(v)))
                Case Kind.Float : WriteFixed(w, BitConverter.GetBytes(Convert.ToDouble(v)))
                Case Kind.DateTime2
                    Dim d = CDate(v)
                    w.WriteByte(8)
                    w.Write(BitConverter.GetBytes(d.TimeOfDay.Ticks), 0, 5)
                    w.Write(BitConverter.GetBytes(CInt((d.Date - DateTime.MinValue).TotalDays)), 0, 3)
                Case Kind.Time
                    w.WriteByte(5)
                    w.Write(BitConverter.GetBytes(CType(v, TimeSpan).Ticks), 0, 5)
                Case Kind.Dec
                    Dim d = Decimal.Round(CDec(v), scale)
                    Dim digits = BigInteger.Parse(Math.Abs(d).ToString("F" & scale, CultureInfo.InvariantCulture).Replace(".", ""))
                    Dim bytes(15) As Byte
                    Dim m = digits.ToByteArray()
                    Array.Copy(m, bytes, Math.Min(m.Length, 16))
                    w.Write({17, CByte(If(d < 0, 0, 1))}, 0, 2)
                    w.Write(bytes, 0, 16)
                Case Else
                    WritePlp(w, If(k = Kind.Binary, CType(v, Byte()), Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))))
            End Select
        End Sub

        Private Shared Sub WriteFixed(w As MemoryStream, bytes As Byte())
            w.WriteByte(CByte(bytes.Length))
            w.Write(bytes, 0, bytes.Length)
        End Sub

        ''' <summary>A (MAX) value: its total length, one chunk, the terminator.</summary>
        Private Shared Sub WritePlp(w As MemoryStream, bytes As Byte())
            w.Write(BitConverter.GetBytes(CULng(bytes.Length)), 0, 8)
            If bytes.Length > 0 Then
                w.Write(BitConverter.GetBytes(bytes.Length), 0, 4)
                w.Write(bytes, 0, bytes.Length)
            End If
            w.Write(BitConverter.GetBytes(0), 0, 4)
        End Sub

        Private Shared Sub WriteDone(w As MemoryStream, status As Short, command As Short, count As Long)
            w.WriteByte(&HFD)
            w.Write(BitConverter.GetBytes(status), 0, 2)
            w.Write(BitConverter.GetBytes(command), 0, 2)
            w.Write(BitConverter.GetBytes(count), 0, 8)
        End Sub

        Private Sub WriteError(w As MemoryStream, number As Integer, message As String)
            WriteToken(w, &HAA, Sub(t)
                                    t.Write(BitConverter.GetBytes(number), 0, 4)
                                    t.Write({1, 16}, 0, 2)  ' state, class
                                    WriteUInt16(t, message.Length)
                                    Dim text = Encoding.Unicode.GetBytes(message)
                                    t.Write(text, 0, text.Length)
                                    WriteBVarChar(t, "127.0.0.1")
                                    WriteBVarChar(t, "")
                                    t.Write(BitConverter.GetBytes(1), 0, 4)
                                End Sub)
        End Sub

        Private Shared Sub WriteEnvChange(w As MemoryStream, type As Byte, value As String)
            WriteToken(w, &HE3, Sub(t)
                                    t.WriteByte(type)
                                    WriteBVarChar(t, value)
                                    WriteBVarChar(t, "")
                                End Sub)
        End Sub

        ''' <summary>A token with a USHORT length before its body.</summary>
        Private Shared Sub WriteToken(w As MemoryStream, token As Byte, body As Action(Of MemoryStream))
            Dim t As New MemoryStream()
            body(t)
            w.WriteByte(token)
            WriteUInt16(w, CInt(t.Length))
            t.WriteTo(w)
        End Sub

        Private Shared Sub WriteBVarChar(w As MemoryStream, s As String)
            If s.Length > 255 Then s = s.Substring(0, 255)
            w.WriteByte(CByte(s.Length))
            Dim bytes = Encoding.Unicode.GetBytes(s)
            w.Write(bytes, 0, bytes.Length)
        End Sub

        Private Shared Sub WriteUInt16(w As MemoryStream, value As Integer)
            w.Write(BitConverter.GetBytes(CUShort(value)), 0, 2)
        End Sub

    End Class

End Namespace
