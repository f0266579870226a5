' Framework part written from its callers in src/: small dialogs built in
' code (input prompt, error report, mail text, progress status, date entry).
Namespace slTools
    ''' <summary>Base of the small dialogs: OK / Annuler buttons at the bottom right.</summary>
    Public Class frmSmallDlg
        Inherits Form
        Protected WithEvents btOK As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
        Protected WithEvents btCancel As New Button() With {.Text = "Annuler", .DialogResult = DialogResult.Cancel}

        Protected Sub New(title As String, w As Integer, h As Integer, withCancel As Boolean)
            Text = title
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(w, h)
            ' With a Cancel button, OK sits one slot (84 px) to its left; without one, OK takes
            ' Cancel's slot. For example, w = 360 puts OK at x = 192 and Cancel at x = 276, or OK
            ' alone at x = 276.
            btOK.SetBounds(w - If(withCancel, 168, 84), h - 32, 75, 23)
            btCancel.SetBounds(w - 84, h - 32, 75, 23)
            Controls.Add(btOK)
            AcceptButton = btOK
            If withCancel Then
                Controls.Add(btCancel)
                CancelButton = btCancel
            Else
                ' With no Cancel button, Escape also presses OK, so a one-button dialog still
                ' closes on Escape and ShowDialog returns OK.
                CancelButton = btOK
            End If
        End Sub
    End Class

    ''' <summary>The input prompt of cTools: one line, or several lines of at most maxLen characters.</summary>
    Friend Class frmInput
        Inherits frmSmallDlg
        Private ReadOnly tbValue As New TextBox()

        Private Sub New(prompt As String, value As String, multiline As Boolean, maxLen As Integer)
            ' The caption of the dialog is the prompt itself. The height grows from 90 to 200 to
            ' make room for the 128-pixel multi-line box.
            MyBase.New(prompt, 360, If(multiline, 200, 90), True)
            Dim lbl As New Label() With {.Text = prompt, .AutoSize = True, .Location = New Point(9, 9)}
            tbValue.Multiline = multiline
            tbValue.AcceptsReturn = multiline
            If multiline Then tbValue.ScrollBars = ScrollBars.Vertical
            ' A maxLen of 0 or less keeps the TextBox's own default limit.
            If maxLen > 0 Then tbValue.MaxLength = maxLen
            tbValue.SetBounds(12, 28, 336, If(multiline, 128, 20))
            tbValue.Text = value
            Controls.AddRange(New Control() {lbl, tbValue})
        End Sub

        ''' <summary>Shows the prompt; value holds the entry when True (OK).</summary>
        Public Shared Function Ask(prompt As String, ByRef value As String, multiline As Boolean, maxLen As Integer) As Boolean
            Using f As New frmInput(prompt, value, multiline, maxLen)
                ' On Cancel or close, value is not assigned, so the caller's variable keeps the
                ' value it passed in.
                If f.ShowDialog() <> DialogResult.OK Then Return False
                value = f.tbValue.Text
                Return True
            End Using
        End Function
    End Class

    ''' <summary>A report of several lines (errors in red).</summary>
    Public Class frmExtendedMessage
        Inherits frmSmallDlg
        Public Enum MessageLevel
            InfoLevel
            WarningLevel
            ErrorLevel
        End Enum
        Private ReadOnly lblTitle As New Label() With {.AutoSize = True, .Location = New Point(9, 9)}
        Private ReadOnly rtbLines As New RichTextBox() With {.ReadOnly = True}

        Public Sub New()
            ' The caption and title stay empty until ShowDialog(caption, title) fills them. There
            ' is only an OK button, which Escape also presses.
            MyBase.New("", 480, 300, False)
            lblTitle.Font = New Font(Font, FontStyle.Bold)
            rtbLines.SetBounds(12, 30, 456, 226)
            Controls.AddRange(New Control() {lblTitle, rtbLines})
        End Sub

        Public Sub AddLine(text As String, level As MessageLevel)
            ' The caret moves to the end first, so SelectionColor applies only to the text
            ' appended next and earlier lines keep their colours.
            rtbLines.SelectionStart = rtbLines.TextLength
            rtbLines.SelectionColor = If(level = MessageLevel.ErrorLevel, Color.Red, If(level = MessageLevel.WarningLevel, Color.DarkOrange, Color.Black))
            ' Each call ends on a line break. A line already ending in LF gets none added, so a
            ' line never doubles its break.
            rtbLines.AppendText(text & If(text.EndsWith(vbLf), "", vbCrLf))
        End Sub

        Public Overloads Function ShowDialog(caption As String, title As String) As DialogResult
            Text = caption
            lblTitle.Text = title
            Return ShowDialog()
        End Function
    End Class

    ''' <summary>Subject and text of a mail, edited by the user (Cancel aborts).</summary>
    Public Class frmMailContent
        Inherits frmSmallDlg
        Private ReadOnly tbSubject As New TextBox()
        Private ReadOnly tbMessage As New TextBox() With {.Multiline = True, .AcceptsReturn = True, .ScrollBars = ScrollBars.Vertical}

        Public Sub New()
            MyBase.New("Contenu du message", 480, 320, True)
            Dim l1 As New Label() With {.Text = "Objet :", .AutoSize = True, .Location = New Point(9, 12)}
            Dim l2 As New Label() With {.Text = "Message :", .AutoSize = True, .Location = New Point(9, 40)}
            tbSubject.SetBounds(80, 9, 388, 20)
            tbMessage.SetBounds(12, 58, 456, 220)
            Controls.AddRange(New Control() {l1, tbSubject, l2, tbMessage})
        End Sub

        Public Property Subject As String
            Get
                Return tbSubject.Text
            End Get
            Set(value As String)
                tbSubject.Text = value
            End Set
        End Property

        Public Property Message As String
            Get
                ' LF becomes CRLF, then the CR CRLF that an existing CRLF turned into is reduced
                ' back. For example, "a\r\nb" becomes "a\r\r\nb", then "a\r\nb"; "a\nb" becomes
                ' "a\r\nb".
                Return tbMessage.Text.Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf)
            End Get
            Set(value As String)
                tbMessage.Text = value
            End Set
        End Property
    End Class

    ''' <summary>A small window showing the progress of a long task.</summary>
    Public Class frmStatus
        Inherits Form
        Private ReadOnly lblStatus As New Label() With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

        Public Sub New()
            Text = "Traitement en cours"
            FormBorderStyle = FormBorderStyle.FixedToolWindow
            ' Without a control box the user cannot close the window, so the code that showed it
            ' must close or hide it.
            ControlBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Size(320, 60)
            Controls.Add(lblStatus)
        End Sub

        Public Overloads Sub Show(text As String)
            lblStatus.Text = text
            ' The window is shown only on the first call; later calls just change the text.
            ' Refresh paints the new text at once instead of waiting for the message loop.
            If Not Visible Then Show()
            Refresh()
        End Sub
    End Class

    ''' <summary>Asks for a date; Result holds it after OK.</summary>
    Public Class frmEnterDate
        Inherits frmSmallDlg
        Private ReadOnly dtpDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short}

        Public Sub New()
            MyBase.New("Entrez la date", 240, 80, True)
            dtpDate.SetBounds(12, 12, 216, 20)
            Controls.Add(dtpDate)
        End Sub

        Public ReadOnly Property Result As Date
            Get
                ' Only the date part is returned; the picker's time of day is dropped.
                Return dtpDate.Value.Date
            End Get
        End Property

        Public Overloads Function ShowDialog(initial As Date) As DialogResult
            ' The picker is set before the dialog opens; Result is meaningful only when the
            ' returned value is OK.
            dtpDate.Value = initial
            Return ShowDialog()
        End Function
    End Class
End Namespace
