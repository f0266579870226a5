Imports Syvoza.slCommun

''' <summary>Opens the framework's session once, as the example (the host program's part) does.</summary>
Public Module TestSession
    Private started As Boolean

    Public Sub Start()
        If started Then Return
        Session.Start(Cx, 1, "admin")
        ' the host application's Data folder, where the client search writes the invoices it mails
        IO.Directory.CreateDirectory(IO.Path.Combine(Application.StartupPath, "Data"))
        started = True
    End Sub
End Module
