' Mail server stand-in (stubs/MailServer): hosts the fake SMTP server of the netDumbster package on 127.0.0.1 and
' writes each message it receives, as received, into a .eml file of a folder.
' Usage: dotnet MailServer.dll [folder (default /tmp/detail-mail)] [port (default 2525)]
Imports System.IO
Imports System.Net
Imports netDumbster.smtp

Module Program
    Sub Main(args As String())
        Dim folder As String = If(args.Length > 0, args(0), "/tmp/detail-mail")
        Dim port As Integer = If(args.Length > 1, CInt(args(1)), 2525)
        Directory.CreateDirectory(folder)
        Dim count As Integer = 0
        Dim server As SimpleSmtpServer = Configuration.Configure().WithAddress(IPAddress.Loopback).WithPort(port).Build()
        AddHandler server.MessageReceived,
            Sub(sender, e)
                Dim n As Integer = Threading.Interlocked.Increment(count)
                File.WriteAllText(Path.Combine(folder, String.Format("{0:yyyyMMdd-HHmmss}-{1:D4}.eml", Date.Now, n)), e.Message.Data)
                server.ClearReceivedEmail()
            End Sub
        Console.WriteLine("SMTP 127.0.0.1:{0} -> {1}", port, folder)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
