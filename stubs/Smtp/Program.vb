' Stand-in for the SMTP server that EmailService sends through: the command line that starts it.
'   mono SmtpStandIn.exe [port] [folder]
' listens on 127.0.0.1:port (default 2525) and writes each message received to folder as NNNNNN.eml
' (no files when no folder is given). It runs until it is killed, or until a line "quit" is read on
' its standard input.
Imports System.Threading

Namespace Global.SmtpStandIn

    Public Module Program

        Public Function Main(args As String()) As Integer
            Dim port = 2525
            If args.Length > 0 AndAlso Not Integer.TryParse(args(0), port) Then
                Console.Error.WriteLine("usage: SmtpStandIn.exe [port] [folder]")
                Return 2
            End If
            Dim folder = If(args.Length > 1, args(1), Nothing)
            Dim server As New SmtpServer(folder)
            server.Start(port)
            Console.WriteLine("SMTP stand-in listening on 127.0.0.1:" & server.Port & If(folder Is Nothing, "", ", writing messages to " & IO.Path.GetFullPath(folder)))
            Console.Out.Flush()
            Do
                Dim line As String
                Try
                    line = Console.In.ReadLine()
                Catch ex As Exception
                    line = Nothing
                End Try
                ' No standard input (closed or at its end): keep serving until killed.
                If line Is Nothing Then Thread.Sleep(Timeout.Infinite)
                If line.Trim().ToLowerInvariant() = "quit" Then Exit Do
            Loop
            server.Stop()
            Return 0
        End Function

    End Module

End Namespace
