''' <summary>
''' The library's example: plays the host application's part (session start) and shows the
''' dialog named on its command line.
''' </summary>
Module Program
    <STAThread>
    Sub Main(args As String())
        Throw New NotImplementedException("step 11")
    End Sub
End Module
