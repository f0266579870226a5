' Print options of the framework's printer (Syvoza.slCommun.CGridPrinter), written from the calls that src/ makes.
Namespace slCommun
    ''' <summary>Page orientation of a printed document.</summary>
    Public Enum EPrintMode
        Portrait
        Landscape
    End Enum

    ''' <summary>
    ''' Options of one printed document (the grid base's printOptions): the title used as document
    ''' name, PDF title and mail subject, the orientation and the number of copies that Print sends.
    ''' </summary>
    Public Class cPrintOptions
        Public docTitle As String = ""
        Public orientation As EPrintMode = EPrintMode.Portrait
        Public NbrPrint As Integer = 1
    End Class

    ''' <summary>
    ''' Print options of client delivery notes and orders (the form's printOpt, may be Nothing):
    ''' pro-forma layout (invoice addresses) and printing of margins and purchase prices.
    ''' </summary>
    Public Class cPrintOpt
        Public proFormat As Boolean
        Public printPABrut As Boolean
    End Class
End Namespace
