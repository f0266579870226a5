Imports C1.Win.C1FlexGrid
Imports Syvoza.slCommun
Imports Syvoza.Detail.dtBons2



''' <summary>Jobs 4 and 5: the client invoice search and what it does with its selection.</summary>
Public Class ClientSearchTests
    ''' <summary>
    ''' Each instance starts the shared test session before any test opens forms or runs queries.
    ''' </summary>
    Public Sub New()
        TestSession.Start()
    End Sub

    ''' <summary>Two invoices of a new client (TTC 120 and 80, one note and one due date today each).</summary>
    Private Shared Function NewClientWithInvoices(name As String, ByRef f1 As Integer, ByRef f2 As Integer) As Integer
        ' The mail checks later look for this address in the last written mail.
        Dim client = NewClient(name, "relance@test.local")
        Dim art = NewArticle("Modèle " & name, 100, client)
        ' The invoices have TTC 120 and 80 and HT 100 and 70. Their numbers are the client name
        ' followed by 1 and 2, e.g. 97031 and 97032, which the PDF and attachment checks search
        ' for.
        f1 = NewInvoice(5, name & "1", 120D, client, ht:=100D)
        f2 = NewInvoice(5, name & "2", 80D, client, ht:=70D)
        ' Each invoice gets one note line of the shared article: 2 at 50 for the first invoice, 1
        ' at 70 for the second.
        NewNote(1, client, name & "1", f1, art, 2, 50D)
        NewNote(1, client, name & "2", f2, art, 1, 70D)
        ' Each invoice gets one due date of today for its full TTC, so the search's due-date
        ' filter lists both rows.
        Exec("INSERT INTO EchFact (idFact, dateEch, montant) VALUES (@p0, @p2, 120), (@p1, @p2, 80)", f1, f2, Date.Today)
        Exec("UPDATE FactureAvoir SET ech = 1 WHERE id IN (@p0, @p1)", f1, f2)
        Return client
    End Function

    ''' <summary>Opens the search on the client's rows (due-date filter on), runs action, closes.</summary>
    Private Shared Sub Search(client As Integer, action As Action(Of frmRechFAClient, C1FlexGrid), Optional other As Integer = 0)
        ' The selector is reloaded so it knows the clients this test just created. It is then
        ' narrowed to the client and, when given, the second client id (other is 0 by default).
        gClientSelector.Reload()
        gClientSelector.SelectElems(client, other)
        Try
            Using f As New frmRechFAClient()
                ' The handler is registered before ShowDialog because the dialog blocks. While the
                ' form is open, the handler ticks the due-date filter, runs the search and passes
                ' the result grid to action.
                OnShown(Of frmRechFAClient)(Sub(d)
                                                Find(Of CheckBox)(d, "chkFilterEch").Checked = True
                                                Click(d, "btSearch")
                                                action(d, Find(Of C1FlexGrid)(d, "fgResult"))
                                            End Sub)
                f.ShowDialog()
                Check()
            End Using
        Finally
            ' The selector goes back to all clients even when the action throws, so later tests do
            ' not inherit the narrowed selection.
            gClientSelector.SelectAll()
        End Try
    End Sub

    ''' <summary>Chooses the entry of the selection button whose text starts with text.</summary>
    Private Shared Sub Choose(d As Form, text As String)
        ' First throws when no item of the split button starts with text.
        Find(Of C1.Win.C1Input.C1SplitButton)(d, "btSelectionSplit").Items.First(Function(i) i.Text.StartsWith(text)).PerformClick()
    End Sub

    Private Shared Sub TickAll(g As C1FlexGrid)
        For r = g.Rows.Fixed To g.Rows.Count - 1
            ' Rows without an id and group subtotal nodes are skipped. Each invoice row is ticked
            ' by pressing Space on the selection column, which goes through the grid's own key
            ' handling rather than setting the cell directly.
            If g(r, frmRechFAClient.colDef.id) IsNot Nothing AndAlso Not g.Rows(r).IsNode Then
                g.Row = r
                g.Col = frmRechFAClient.colDef.sel
                PressKey(g, Keys.Space)
            End If
        Next
    End Sub

    <Fact>
    Public Sub SearchShowsTheClientsInvoicesAndTheBalanceLessUnallocatedPayments()
        Dim f1, f2 As Integer
        Dim client = NewClientWithInvoices("9701", f1, f2)
        NewPayment(client, 50D, f1, 30D)
        NewPayment(client, 10D)
        NewPayment(client, 10D)
        Search(client, Sub(d, g)
                           ' Ids are read from every non-fixed row with empty ids dropped, then
                           ' compared sorted so the grid's row order does not matter.
                           Dim ids = Enumerable.Range(g.Rows.Fixed, g.Rows.Count - g.Rows.Fixed).Select(Function(r) g(r, frmRechFAClient.colDef.id)).Where(Function(x) x IsNot Nothing).ToList()
                           Assert.Equal({f1, f2}, ids.Select(Function(x) CInt(x)).OrderBy(Function(x) x))
                           ' balances 90 + 80, less the 20 of the payment not allocated and the two payments of 10
                           Assert.Equal(130.0, CDbl(Find(Of C1.Win.C1Input.C1Label)(d, "lblSolde").Value), 2)
                           ' grouped by client: one subtotal row for the client, the balance unchanged
                           UserClick(Find(Of CheckBox)(d, "chkGroup"))
                           ' After grouping exactly one row is a node, the client's subtotal,
                           ' since every listed invoice belongs to that one client.
                           Assert.Equal(1, Enumerable.Range(0, g.Rows.Count).Count(Function(r) g.Rows(r).IsNode))
                           Assert.Equal(130.0, CDbl(Find(Of C1.Win.C1Input.C1Label)(d, "lblSolde").Value), 2)
                       End Sub)
    End Sub

    <Fact>
    Public Sub SelectionGetsPaymentsAndReminders()
        Dim f1, f2 As Integer
        Dim client = NewClientWithInvoices("9702", f1, f2)
        NewPayment(client, 30D, f1, 30D)
        ' The mail file count taken before the search lets the test tell that the reminder wrote a
        ' new file.
        Dim mails = IO.Directory.GetFiles("/tmp/detail-mail").Length
        Search(client, Sub(d, g)
                           TickAll(g)
                           ' Générer acts on the ticked due dates. The rows are then ticked again
                           ' before the reminder is chosen.
                           Choose(d, "Générer")
                           TickAll(g)
                           ' The mail form handler is set before the reminder entry is chosen,
                           ' since that entry opens the form modally.
                           OnShown(Of Syvoza.slTools.frmMailContent)(Sub(m)
                                                                         m.Subject = "Relance"
                                                                         m.Message = "Bonjour," & vbCrLf & "[tableau]"
                                                                         Click(m, "OK")
                                                                     End Sub)
                           Choose(d, "Envoyer une relance")
                       End Sub)
        ' one payment a due date; only the invoice whose due amount equals its balance is paid
        Assert.Equal(3, CInt(Exec("SELECT COUNT(*) FROM Reglement WHERE idClient = @p0", client)))
        ' f1 already has 30 paid, so its balance is 90 against a due amount of 120 and its etat
        ' stays 0. f2's due amount of 80 equals its balance of 80, so f2 turns to 2.
        Assert.Equal("0|2", CStr(Exec("SELECT GROUP_CONCAT(etat ORDER BY id SEPARATOR '|') FROM FactureAvoir WHERE id IN (@p0, @p1)", f1, f2)))
        ' Two reminders in all, one on each invoice of the client.
        Assert.Equal(2, CInt(Exec("SELECT SUM(nbrRelances) FROM FactureAvoir WHERE id IN (@p0, @p1)", f1, f2)))
        Assert.True(IO.Directory.GetFiles("/tmp/detail-mail").Length > mails)
        Assert.Contains("relance@test.local", LastMail())
    End Sub

    <Fact>
    Public Sub SelectionIsMailedPrintedAndExportedAsOnePdf()
        Dim f1, f2 As Integer
        Dim client = NewClientWithInvoices("9703", f1, f2)
        ' a client without an address, whose invoice is reported and not mailed
        Dim noMail = NewClient("C14 sans adresse")
        ' Invoice 97041 of 50 gets a due date of today, so it appears in the same search once
        ' noMail is passed as the second selected client.
        Exec("INSERT INTO EchFact (idFact, dateEch, montant) VALUES (@p0, @p1, 50)", NewInvoice(5, "97041", 50D, noMail), Date.Today)
        Dim report = ""
        Dim merged = IO.Path.Combine(IO.Path.GetTempPath(), "selection9703.pdf")
        IO.File.Delete(merged)
        Dim printed = PrintedFiles()
        Dim mails = IO.Directory.GetFiles("/tmp/detail-mail").Length
        Search(client, Sub(d, g)
                           TickAll(g)
                           OnShown(Of Syvoza.slTools.frmMailContent)(Sub(m)
                                                                         m.Subject = "Factures 9703"
                                                                         m.Message = "Vos factures"
                                                                         Click(m, "OK")
                                                                     End Sub)
                           ' The text of the message form shown after mailing is kept, so the test
                           ' can check that it reports the client without an address.
                           OnShown(Of Syvoza.slTools.frmExtendedMessage)(Sub(x) report = x.Controls.OfType(Of RichTextBox)().First().Text)
                           Choose(d, "Envoyer par e-mail")
                           ' offered again the next time; cancelled, nothing is sent
                           OnShown(Of Syvoza.slTools.frmMailContent)(Sub(m)
                                                                         ' The second mail form opens with the subject and
                                                                         ' message typed the first time. Cancelling it must
                                                                         ' send nothing, which the count of mails + 1
                                                                         ' confirms.
                                                                         Assert.Equal("Factures 9703|Vos factures", m.Subject & "|" & m.Message)
                                                                         Click(m, "Annuler")
                                                                     End Sub)
                           Choose(d, "Envoyer par e-mail")
                           OnShown(Of FrmPrintFactOptions)(Sub(o) Click(o, "btOK"))
                           Choose(d, "Imprimer")
                           ' The save dialog is matched by its window class DialogForm. Its empty
                           ' combo box receives the target path before Save is clicked.
                           OnShown(Of Form)(Sub(s)
                                                s.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = merged
                                                Click(s, "Save")
                                            End Sub, "DialogForm")
                           Choose(d, "Exporter")
                       End Sub, noMail)
        Assert.Contains("adresse invalide", report)
        Dim text = PdfText(merged)
        Assert.Contains("97031", text)
        Assert.Contains("97032", text)
        ' The extracted text is split into pages on form feeds: three non-empty pages for the
        ' three ticked invoices.
        Assert.Equal(3, text.Split(ChrW(12)).Count(Function(p) p.Trim().Length > 0))
        ' one mail to the client's address with both invoices attached
        Dim eml = LastMail()
        Assert.Equal(mails + 1, IO.Directory.GetFiles("/tmp/detail-mail").Length)
        Assert.Contains("relance@test.local", eml)
        Assert.Contains("Subject: Factures 9703", eml)
        ' The body is checked in Base64 form, as the mail file carries it encoded.
        Assert.Contains(Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("Vos factures")), eml)
        ' Each attachment is named after the client name and the invoice number.
        Assert.Contains("filename=9703_97031.pdf", eml)
        Assert.Contains("filename=9703_97032.pdf", eml)
        ' all printed on the printer
        Assert.Equal(printed + 3, PrintedFiles(printed + 3))
    End Sub

    <Fact>
    Public Sub AnInvoiceOfTwoDueDatesIsExportedOnce()
        Dim f1, f2 As Integer
        Dim client = NewClientWithInvoices("9706", f1, f2)
        ' A second due date of 0 for f1 gives f1 two rows in the grid, so TickAll ticks that
        ' invoice twice.
        Exec("INSERT INTO EchFact (idFact, dateEch, montant) VALUES (@p0, @p1, 0)", f1, Date.Today)
        Dim merged = IO.Path.Combine(IO.Path.GetTempPath(), "selection9706.pdf")
        IO.File.Delete(merged)
        Search(client, Sub(d, g)
                           TickAll(g)
                           OnShown(Of Form)(Sub(s)
                                                s.Controls.OfType(Of ComboBox)().First(Function(c) c.Text = "").Text = merged
                                                Click(s, "Save")
                                            End Sub, "DialogForm")
                           Choose(d, "Exporter")
                       End Sub)
        ' The export still holds two pages, one for each invoice, not three.
        Assert.Equal(2, PdfText(merged).Split(ChrW(12)).Count(Function(p) p.Trim().Length > 0))
    End Sub
End Class
