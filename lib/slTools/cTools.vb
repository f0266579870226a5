' Framework part written from its callers in src/: input prompts, date and
' text helpers, message boxes, list items, mail sending.
Imports System.Net.Mail
Imports System.Text.RegularExpressions

Namespace slTools
    Public Class cTools
        ''' <summary>Error of the program, shown to the user with its inner error.</summary>
        Public Class SyvozaException
            Inherits Exception
            Public Sub New(msg As String)
                MyBase.New(msg)
            End Sub
            Public Sub New(msg As String, inner As Exception)
                MyBase.New(msg, inner)
            End Sub
        End Class

        ''' <summary>Asks for a number (v is the initial value); False when cancelled.</summary>
        Public Shared Function EnterDoubleNumber(prompt As String, ByRef v As Double) As Boolean
            Dim s As String = v.ToString()
            Do
                If Not frmInput.Ask(prompt, s, False, 0) Then Return False
                Dim d As Double
                If Double.TryParse(s.Replace("."c, Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), d) Then
                    v = d
                    Return True
                End If
                MessageBox.Show("Nombre invalide.", prompt, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Loop
        End Function

        Public Shared Function EnterInteger(prompt As String, ByRef v As Integer) As Boolean
            Dim s As String = v.ToString()
            Do
                If Not frmInput.Ask(prompt, s, False, 0) Then Return False
                Dim i As Integer
                If Integer.TryParse(s.Trim(), i) Then
                    v = i
                    Return True
                End If
                MessageBox.Show("Nombre entier invalide.", prompt, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Loop
        End Function

        ''' <summary>Asks for a percentage: fraction 0.1 is shown and entered as 10 (%).</summary>
        Public Shared Function EnterPercent(prompt As String, ByRef fraction As Double) As Boolean
            Dim p As Double = Math.Round(fraction * 100, 4)
            If Not EnterDoubleNumber(prompt & " (%)", p) Then Return False
            fraction = p / 100
            Return True
        End Function

        ''' <summary>Multi-line text of at most maxLen characters; Nothing when cancelled.</summary>
        Public Shared Function GetMultilineInput(title As String, def As String, maxLen As Integer) As String
            Dim s As String = If(def, "")
            Return If(frmInput.Ask(title, s, True, maxLen), s, Nothing)
        End Function

        ''' <summary>The part of s before the first sep (all of s when sep is absent).</summary>
        Public Shared Function SubstringBeforeFirst(s As String, sep As String) As String
            If s Is Nothing Then Return Nothing
            Dim i As Integer = s.IndexOf(sep, StringComparison.Ordinal)
            Return If(i < 0, s, s.Substring(0, i))
        End Function

        Public Shared Function FirstDayOfMonth(d As Date) As Date
            Return New Date(d.Year, d.Month, 1)
        End Function

        Public Shared Function LastDayOfMonth(d As Date) As Date
            Return New Date(d.Year, d.Month, Date.DaysInMonth(d.Year, d.Month))
        End Function

        Public Shared Function IsEmail(s As String) As Boolean
            Return s IsNot Nothing AndAlso Regex.IsMatch(s.Trim(), "^[^@\s;,]+@[^@\s;,]+\.[^@\s;,]+$")
        End Function

        ''' <summary>File chosen in a save dialog; Nothing when cancelled.</summary>
        Public Shared Function GetSaveFileName(filter As String, title As String) As String
            Using d As New SaveFileDialog() With {.Filter = filter, .Title = title, .OverwritePrompt = True}
                Return If(d.ShowDialog() = DialogResult.OK, d.FileName, Nothing)
            End Using
        End Function
    End Class

    Public Enum SyvozaMessageBoxButtons
        OK
        YesNo
    End Enum

    ''' <summary>Message boxes of the program: text (and a title line above it) with a caption.</summary>
    Public Class SyvozaMessage
        Public Shared Function Show(text As String, caption As String) As DialogResult
            Return Show(text, caption, SyvozaMessageBoxButtons.OK, MessageBoxIcon.Information)
        End Function

        Public Shared Function Show(text As String, title As String, caption As String) As DialogResult
            Return Show(text, title, caption, SyvozaMessageBoxButtons.OK, MessageBoxIcon.Information)
        End Function

        Public Shared Function Show(text As String, caption As String, buttons As SyvozaMessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, If(buttons = SyvozaMessageBoxButtons.YesNo, MessageBoxButtons.YesNo, MessageBoxButtons.OK), icon)
        End Function

        Public Shared Function Show(text As String, title As String, caption As String, buttons As SyvozaMessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return Show(title & vbCrLf & vbCrLf & text, caption, buttons, icon)
        End Function
    End Class

    ''' <summary>The program's trace: messages go to System.Diagnostics.Trace.</summary>
    Public Class CBaseTrace
        Private Shared ReadOnly _trace As New CBaseTrace()

        Public Shared Function GetTracePtr() As CBaseTrace
            Return _trace
        End Function

        Public Sub Write(msg As String)
            Trace.WriteLine(msg)
        End Sub
    End Class

    ''' <summary>An entry of a combo box (DisplayMember "Value", ValueMember "ID").</summary>
    Public Class ListItem
        Public Sub New(value As String, id As Integer)
            Me.Value = value
            Me.ID = id
        End Sub
        Public Property Value As String
        Public Property ID As Integer
        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    ''' <summary>
    ''' Mails through SMTP: server, port and sender from the host program's appSettings SmtpHost, SmtpPort, MailFrom
    ''' (defaults 127.0.0.1, 2525, factures@localhost).
    ''' </summary>
    Public Class cMailSend
        ''' <summary>Sends one HTML mail (attachments: file paths, or Nothing; cc: copies, "" = none); Nothing when sent.</summary>
        Public Shared Function SendMail(toAddr As String, subject As String, body As String, attachments As IEnumerable(Of String), cc As String, isHtml As Boolean) As Exception
            Try
                Using m As New MailMessage(slBase.AppSetting("MailFrom", "factures@localhost"), toAddr, subject, body),
                      c As New SmtpClient(slBase.AppSetting("SmtpHost", "127.0.0.1"), CInt(slBase.AppSetting("SmtpPort", "2525")))
                    m.IsBodyHtml = isHtml
                    m.BodyEncoding = Text.Encoding.UTF8
                    m.SubjectEncoding = Text.Encoding.UTF8
                    If Not String.IsNullOrEmpty(cc) Then m.CC.Add(cc)
                    If attachments IsNot Nothing Then
                        For Each f As String In attachments
                            ' named after the file alone, also for a path written with backslashes
                            m.Attachments.Add(New Attachment(f) With {.Name = f.Substring(f.LastIndexOfAny({"\"c, "/"c}) + 1)})
                        Next
                    End If
                    c.Send(m)
                    m.Attachments.Dispose() ' Mono's MailMessage.Dispose leaves the attached files open
                End Using
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function

        ''' <summary>
        ''' Asks the subject and message (frmMailContent, prefilled with subject and message, which get the accepted
        ''' ones), then sends one mail per address with its files attached (line breaks of the message become
        ''' &lt;br&gt;). Returns "" when all are sent, else one error line per failed address; Nothing when there was
        ''' nothing to send or the user cancelled.
        ''' </summary>
        Public Shared Function SendMailsWithAttachements(mails As Dictionary(Of String, List(Of String)), ByRef subject As String, ByRef message As String) As String
            If mails Is Nothing OrElse mails.Count = 0 Then Return Nothing
            Using frm As New frmMailContent With {.Subject = subject, .Message = message}
                If frm.ShowDialog() = DialogResult.Cancel Then Return Nothing
                subject = frm.Subject
                message = frm.Message
            End Using
            Dim errors As New Text.StringBuilder()
            Dim body As String = If(message, "").Replace(vbCrLf, "<br>").Replace(vbLf, "<br>")
            For Each kv As KeyValuePair(Of String, List(Of String)) In mails
                Dim ex As Exception = If(cTools.IsEmail(kv.Key), SendMail(kv.Key, subject, body, kv.Value, "", True),
                                         New FormatException("adresse invalide"))
                If ex IsNot Nothing Then errors.AppendLine(String.Format("Envoi du mail à {0} échoué : {1}", kv.Key, ex.Message))
            Next
            Return errors.ToString()
        End Function
    End Class
End Namespace
