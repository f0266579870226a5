' Framework part written from its callers in src/ (see /work/shared/gaps/framework.md).
Namespace slTools
    Public Class cTools
        Public Shared Function EnterDoubleNumber(p As String, ByRef v As Double) As Boolean
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function EnterInteger(p As String, ByRef v As Integer) As Boolean
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function EnterPercent(p As String, ByRef v As Double) As Boolean
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function GetMultilineInput(t As String, d As String, m As Integer) As String
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function SubstringBeforeFirst(s As String, sep As String) As String
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function FirstDayOfMonth(d As Date) As Date
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function LastDayOfMonth(d As Date) As Date
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function IsEmail(s As String) As Boolean
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function GetSaveFileName(f As String, t As String) As String
            Throw New NotImplementedException("step 6")
        End Function
        Public Class SyvozaException
            Inherits System.Exception
            Public Sub New(m As String)
                Throw New NotImplementedException("step 6")
            End Sub
            Public Sub New(m As String, inner As Exception)
                Throw New NotImplementedException("step 6")
            End Sub
        End Class
    End Class
    Public Class SyvozaMessage
        Public Shared Function Show(t As String, c As String) As DialogResult
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function Show(t As String, t2 As String, c As String) As DialogResult
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function Show(t As String, c As String, b As SyvozaMessageBoxButtons, i As MessageBoxIcon) As DialogResult
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function Show(t As String, t2 As String, c As String, b As SyvozaMessageBoxButtons, i As MessageBoxIcon) As DialogResult
            Throw New NotImplementedException("step 6")
        End Function
    End Class
    Public Enum SyvozaMessageBoxButtons
        OK
        YesNo
    End Enum
    Public Class CBaseTrace
        Public Shared Function GetTracePtr() As CBaseTrace
            Throw New NotImplementedException("step 6")
        End Function
    End Class
    Public Class ListItem
        Public Sub New(v As String, id As Integer)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Property Value As String
        Public Property ID As Integer
    End Class
    Public Class cMailSend
        Public Shared Function SendMailsWithAttachements(l As Dictionary(Of String, List(Of String)), s As String, m As String) As String
            Throw New NotImplementedException("step 6")
        End Function
        Public Shared Function SendMail(t As String, s As String, m As String, att As Object, cc As String, html As Boolean) As Exception
            Throw New NotImplementedException("step 6")
        End Function
    End Class
    Public Class cPDFTools
        Public Shared Sub MergeFiles(l As Dictionary(Of String, String), o As String)
            Throw New NotImplementedException("step 7")
        End Sub
    End Class
    Public Class frmExtendedMessage
        Inherits Form
        Public Enum MessageLevel
            ErrorLevel
        End Enum
        Public Sub AddLine(s As String, l As MessageLevel)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Overloads Function ShowDialog(t As String, c As String) As DialogResult
            Throw New NotImplementedException("step 6")
        End Function
    End Class
    Public Class frmMailContent
        Inherits Form
        Public Property Subject As String
        Public Property Message As String
    End Class
    Public Class frmStatus
        Inherits Form
        Public Overloads Sub Show(s As String)
            Throw New NotImplementedException("step 6")
        End Sub
    End Class
    Public Class frmEnterDate
        Inherits Form
        Public Overloads Function ShowDialog(d As Date) As DialogResult
            Throw New NotImplementedException("step 6")
        End Function
        Public ReadOnly Property Result As Date
    End Class
End Namespace
