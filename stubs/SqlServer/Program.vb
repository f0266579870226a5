' SQL Server stand-in: a TDS 7.4 listener on this machine that hands each statement, translated, to MariaDB.
' Arguments: --host 127.0.0.1 --port 14330 --mysql "<MySqlConnector connection string>" [--verbose]
Imports System.Net
Imports System.Net.Sockets

Module Program
    Sub Main(args As String())
        Dim host = "127.0.0.1", port = 14330, mysql = "Server=127.0.0.1;Port=33306;Database=Detail;User ID=detail;Password=detail"
        For i = 0 To args.Length - 1
            Select Case args(i).ToLowerInvariant()
                Case "--host" : i += 1 : host = args(i)
                Case "--port" : i += 1 : port = CInt(args(i))
                Case "--mysql" : i += 1 : mysql = args(i)
                Case "--verbose" : TdsSession.Verbose = True
                Case Else : Throw New ArgumentException("unknown argument " & args(i))
            End Select
        Next
        ' UPDATE counts found rows, as SQL Server does; @_o user variables carry OUT parameters
        Dim b As New MySqlConnectionStringBuilder(mysql) With {.UseAffectedRows = False, .AllowUserVariables = True,
            .GuidFormat = MySqlGuidFormat.None, .ConvertZeroDateTime = True}
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim l As New TcpListener(IPAddress.Parse(host), port)
        l.Start()
        Console.WriteLine("SQL Server stand-in listening on " & host & ":" & port & ", MariaDB " & b.Server & ":" & b.Port & "/" & b.Database)
        Do
            Dim s = l.AcceptSocket()
            s.NoDelay = True
            Dim t As New Threading.Thread(AddressOf New TdsSession(s, b.ConnectionString).Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module
