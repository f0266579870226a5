Imports C1.Win.C1FlexGrid
Imports Syvoza.slBase
Imports Syvoza.slCommun.defs
Imports Syvoza.Detail.dtBons2

''' <summary>Jobs 7 to 9: the invoice detail, its totals and due dates, its print and PDF.</summary>
Public Class InvoiceDetailTests
    Public Sub New()
        TestSession.Start()
    End Sub

    ''' <summary>A client invoice (TTC 240, HT 200) of two notes of one line each (2 x 50), and its client.</summary>
    Private Shared Function NewClientInvoice(numero As String, ByRef client As Integer) As Integer
        ' The client gets an invoicing address for the mail test to find. The two notes each carry
        ' one line of 2 x 50, so each is worth 100, and together they make the invoice's 200 HT.
        client = NewClient("Client " & numero, "client" & numero & "@test.local")
        Dim fact = NewInvoice(5, numero, 240D, client, ht:=200D)
        Dim art = NewArticle("Robe " & numero, 300, client)
        NewNote(1, client, numero & "1", fact, art, 2, 50D)
        NewNote(1, client, numero & "2", fact, art, 2, 50D)
        Return fact
    End Function

    Private Shared Function Column(g As C1FlexGrid, col As Integer) As List(Of String)
        ' Returns the text of column col on every data row, from Rows.Fixed to the last.
        Return Enumerable.Range(g.Rows.Fixed, g.Rows.Count - g.Rows.Fixed).Select(Function(r) CStr(g(r, col))).ToList()
    End Function

    <Fact>
    Public Sub InvoiceShowsNotesModelTotalAndBalanceAndSavesItsState()
        Dim client As Integer
        Dim fact = NewClientInvoice("9601", client)
        ' a line of another model on the first note
        Exec("INSERT INTO LigneBL (idLivr, idArt, qte, prixAchat) SELECT id, @p1, 1, 20 FROM LivraisonRetour WHERE idFact = @p0 AND numero = '96011'",
             fact, NewArticle("Veste 9601", 200, client))
        ' The 60 paid is allocated to this invoice, leaving 240 - 60 = 180 as the balance checked
        ' below. The line added above puts 1 x 20 of another model on note 96011, so the model
        ' total reaches 220.
        NewPayment(client, 60D, fact, 60D)
        Exec("UPDATE FactureAvoir SET etat = 1, modeRegl = 2, dateFact = @p1 WHERE id = @p0", fact, Date.Today.AddDays(-40))
        ' Fermer on the unchanged invoice (dated before today) asks nothing
        Messages.Clear()
        Using f As New FrmDetailFa()
            OnShown(Of FrmDetailFa)(Sub(d) Click(d, "btClose"))
            f.ShowDialog(fact)
            Check()
        End Using
        Assert.Empty(Messages)
        Using f As New FrmDetailFa()
            OnShown(Of FrmDetailFa)(Sub(d)
                                        ' the stored state (en portefeuille) and payment mode (Chèque) are shown
                                        Assert.Equal(1, CInt(Find(Of ComboBox)(d, "cbEtat").SelectedValue))
                                        Assert.Equal("Chèque", Find(Of ComboBox)(d, "cbModeRegl").Text)
                                        ' The note numbers are sorted before comparing, so the
                                        ' grid's row order plays no part.
                                        Assert.Equal({"96011", "96012"}, Column(Find(Of C1FlexGrid)(d, "fgResult"), 0).OrderBy(Function(n) n))
                                        Dim m = Find(Of C1FlexGrid)(d, "fgCumulModel")
                                        Assert.Equal("Total H.T.", CStr(m(m.Rows.Count - 1, 1)))
                                        Assert.Equal(220.0, CDbl(m(m.Rows.Count - 1, 9)), 2)
                                        Assert.Contains((180).ToString("c"), Find(Of Label)(d, "lblSoldeRegl").Text)
                                        ' printed with its articles: a subtotal per note, under the note's number, even when the
                                        ' database gives the lines by model (it gives them in no set order), so that the notes interleave
                                        CType(d.GetType().GetProperty("dvDetFactArt", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(d),
                                              C1.Data.C1DataView).Sort = "nomMod, idLivr"
                                        ' Both handlers are registered before btPrint, whose click
                                        ' opens the print options and then the preview modally.
                                        ' The preview is closed at once.
                                        OnShown(Of FrmPrintFactOptions)(Sub(o)
                                                                            Find(Of RadioButton)(o, "rbListArt").Checked = True
                                                                            Click(o, "btOK")
                                                                        End Sub)
                                        OnShown(Of PrintPreviewDialog)(Sub(p) p.Close())
                                        Click(d, "btPrint")
                                        Dim a = Find(Of C1FlexGrid)(d, "fgDetail")
                                        ' Each subtotal row reads "Total bon N°" followed by the
                                        ' note number, so Substring(12, 5) takes the five-digit
                                        ' number. Note 96011 gives 3 pieces for 120 (2 x 50 + 1 x
                                        ' 20), and 96012 gives 2 pieces for 100.
                                        Assert.Equal({"96011 3 120", "96012 2 100"},
                                                     Enumerable.Range(1, a.Rows.Count - 1).Where(Function(r) CStr(a(r, 1)) Like "Total bon N°*").
                                                         Select(Function(r) CStr(a(r, 1)).Substring(12, 5) & " " & CDbl(a(r, 10)) & " " & CDbl(a(r, 14))))
                                        ' State 2 chosen here must be saved on OK while modeRegl
                                        ' stays 2, hence "2|2" read back below.
                                        Find(Of ComboBox)(d, "cbEtat").SelectedValue = 2
                                        Click(d, "btOK")
                                    End Sub)
            Assert.Equal(DialogResult.OK, f.ShowDialog(fact))
            Check()
        End Using
        Assert.Equal("2|2", CStr(Exec("SELECT CONCAT(etat, '|', modeRegl) FROM FactureAvoir WHERE id = @p0", fact)))
    End Sub

    <Fact>
    Public Sub DueDatesSpreadInTheDetailAreWrittenBack()
        Dim client As Integer
        Dim fact = NewClientInvoice("9607", client)
        Dim other = NewInvoice(5, "9608", 10D, client)
        ' Each invoice gets one due date for its full amount. The other invoice's row must be
        ' neither listed nor changed.
        Exec("INSERT INTO EchFact (idFact, dateEch, montant) VALUES (@p0, @p2, 240), (@p1, @p2, 10)", fact, other, Date.Today)
        Using f As New FrmDetailFa()
            OnShown(Of FrmDetailFa)(Sub(d)
                                        ' only the invoice's own due date is listed
                                        Assert.Equal(1, Find(Of C1.Win.C1List.C1List)(d, "lstEch").ListCount)
                                        ' With addLine False, 100 goes on the existing due date
                                        ' and the remaining 240 - 100 = 140 on a new one.
                                        EntryJobsTests.SpreadNextDueDates(100.0, False)
                                        Click(d, "btDispatch")
                                        Click(d, "btOK")
                                    End Sub)
            Assert.Equal(DialogResult.OK, f.ShowDialog(fact))
            Check()
        End Using
        ' The id breaks ties between due dates that fall on the same date.
        Assert.Equal("100.00|140.00", CStr(Exec("SELECT GROUP_CONCAT(montant ORDER BY dateEch, id SEPARATOR '|') FROM EchFact WHERE idFact = @p0", fact)))
        Assert.Equal(10D, CDec(Exec("SELECT montant FROM EchFact WHERE idFact = @p0", other)))
    End Sub

    <Fact>
    Public Sub NumberCheckRefusesAUsedNumber()
        Dim client As Integer
        Dim fact = NewClientInvoice("9602", client)
        ' usedNum is the id of an extra invoice whose numero is then set to that id, so it is a
        ' number already held by another invoice. freeNum is fact + 100000.
        Dim usedNum = CStr(NewInvoice(5, "0", 10D, client)), freeNum = CStr(fact + 100000)
        Exec("UPDATE FactureAvoir SET numero = id WHERE id = @p0", CInt(usedNum))
        Exec("UPDATE NumBons SET numero = 999999 WHERE type = 1 AND idSrc = 1")
        For Each entry In {usedNum, freeNum}
            Messages.Clear()
            Using f As New FrmDetailFa()
                OnShown(Of FrmDetailFa)(Sub(d)
                                            ' The handler matches a plain Form by its class name,
                                            ' frmInput. It is registered before btChangeNum opens
                                            ' that form, and it types the candidate number and
                                            ' confirms.
                                            OnShown(Of Form)(Sub(p)
                                                                 p.Controls.OfType(Of TextBox)().First().Text = entry
                                                                 Click(p, "OK")
                                                             End Sub, "frmInput")
                                            Click(d, "btChangeNum")
                                            Click(d, "btOK")
                                        End Sub)
                f.ShowDialog(fact)
                Check()
            End Using
            Dim used = entry = usedNum
            ' A used number must raise a message and leave 9602 in place. A free one raises none
            ' and is saved.
            Assert.Equal(used, Messages.Count > 0)
            Assert.Equal(If(used, "9602", freeNum), CStr(Exec("SELECT numero FROM FactureAvoir WHERE id = @p0", fact)))
        Next
    End Sub

    <Fact>
    Public Sub NewTotalsAreWrittenThroughUpdateFactTot()
        Dim client As Integer
        Dim fact = NewClientInvoice("9603", client)
        ' FrmDetailFa hands the invoice's VAT amounts, kept as they are (fixed VAT)
        gTVAMgr.InitTVATable()
        ' Worked: 10 % off 200 HT gives 180, and the 40 of VAT is kept, so the stored TTC is 220
        ' and remise reads back as 10.
        gTVAMgr.AddAmountFromPos(1, 40)
        Using f As New frmDetailFATot()
            OnShown(Of frmDetailFATot)(Sub(d)
                                           Find(Of C1.Win.C1Input.C1NumericEdit)(d, "tbPRemise").Value = 0.1
                                           Click(d, "btOK")
                                       End Sub)
            Assert.Equal(DialogResult.OK, f.ShowDialog(fact, "9603", TypeFact.FactCli, 200, 0, 0, 0, 0, 0, True))
            Check()
        End Using
        Assert.Equal(10D, CDec(Exec("SELECT remise FROM FactureAvoir WHERE id = @p0", fact)))
        Assert.Equal(220D, CDec(Exec("SELECT montant FROM FactureAvoir WHERE id = @p0", fact)))
    End Sub

    <Fact>
    Public Sub EntryGivesTheInvoiceItsNumberAndItsClientsDueDate()
        Dim client As Integer
        Dim fact = NewClientInvoice("9610", client)
        ' With a zero amount, as in the cancelled-entry test, the dialog asks for the totals
        ' before the detail. The numero of -1 must be replaced by a new number.
        Exec("UPDATE FactureAvoir SET montant = 0, numero = '-1' WHERE id = @p0", fact)
        ' The counter is read before the dialog runs, since the saved number must be the next one,
        ' last + 1.
        Dim last = CInt(Exec("SELECT numero FROM NumBons WHERE type = 1 AND idSrc = 1"))
        Using f As New FrmDetailFa()
            ' the detail loads behind the totals it asks first
            OnShown(Of frmDetailFATot)(Sub(t)
                                           Click(t, "btOK")
                                           ' The detail handler is registered from inside the
                                           ' totals action, because the detail only shows once the
                                           ' totals dialog is done. chkPrint is cleared before OK.
                                           OnShown(Of FrmDetailFa)(Sub(d)
                                                                       Find(Of CheckBox)(d, "chkPrint").Checked = False
                                                                       Click(d, "btOK")
                                                                   End Sub)
                                       End Sub)
            Assert.Equal(DialogResult.OK, f.ShowDialog(fact))
            Check()
        End Using
        Assert.Equal(CStr(last + 1), CStr(Exec("SELECT numero FROM FactureAvoir WHERE id = @p0", fact)))
        ' The journal entry for the invoice must carry the new number after "N°".
        Assert.Contains("N°" & (last + 1), CStr(Exec("SELECT texte FROM JournalOperation WHERE idBon = @p0", fact)))
        ' the client pays at 30 days
        Assert.Equal(Date.Today.AddDays(30), CDate(Exec("SELECT dateEch FROM EchFact WHERE idFact = @p0", fact)))
    End Sub

    <Fact>
    Public Sub CancelledEntryDeletesTheInvoiceAndFreesItsNotes()
        Dim client As Integer
        Dim fact = NewClientInvoice("9604", client)
        Exec("UPDATE FactureAvoir SET montant = 0 WHERE id = @p0", fact)
        ' No answers every message box on closing, and the invoice is then expected gone, with no
        ' note left on it. The shared answer is reset in Finally so later tests get OK.
        MessageAnswer = DialogResult.No
        Try
            Using f As New FrmDetailFa()
                ' entry mode asks for the totals first
                OnShown(Of frmDetailFATot)(Sub(t)
                                               Click(t, "btOK")
                                               OnShown(Of FrmDetailFa)(Sub(d) Click(d, "btClose"))
                                           End Sub)
                f.ShowDialog(fact)
                Check()
            End Using
        Finally
            MessageAnswer = DialogResult.OK
        End Try
        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM FactureAvoir WHERE id = @p0", fact)))
        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM LivraisonRetour WHERE idFact = @p0", fact)))
    End Sub

    <Fact>
    Public Sub InvoiceIsSavedAsPdfAndMailed()
        Dim client As Integer
        Dim fact = NewClientInvoice("9605", client)
        Exec("UPDATE FactureAvoir SET remise = 10 WHERE id = @p0", fact)
        Dim pdf = IO.Path.Combine(IO.Path.GetTempPath(), "facture9605.pdf"), logo = IO.Path.Combine(IO.Path.GetTempPath(), "logo9605.png")
        ' The file is deleted first, so one left by an earlier run cannot satisfy the checks.
        IO.File.Delete(pdf)
        Using b As New Bitmap(40, 20)
            ' A blank 40 x 20 PNG is the logo; the raw "/Subtype/Image" check below looks for an
            ' image in the PDF.
            b.Save(logo, Imaging.ImageFormat.Png)
        End Using
        ' with a logo set at the left of the header
        gGlobalOptions.LogoPosition = cGlobalOptions.PositionLogo.Gauche
        gGlobalOptions.LogoFile = logo
        Try
            Using f As New FrmDetailFa()
                f.OutputFile = pdf
                ' OutputFile, set above, names the file this pdfoutput run writes. No handler is
                ' registered for this run.
                f.ShowDialog(fact, Syvoza.slBaseGrid.defs.AutoPrintMode.pdfoutput)
            End Using
        Finally
            ' The logo options are global, so the position is put back even if writing the PDF
            ' fails.
            gGlobalOptions.LogoPosition = cGlobalOptions.PositionLogo.Absent
        End Try
        Dim text = PdfText(pdf)
        Assert.Contains("9605", text)
        Assert.Contains("Robe 9605", text)
        Assert.Contains("Total H.T.", text)
        ' The remise of 10 set above must appear as "10,00 %", with a comma as decimal separator.
        Assert.Contains("10,00 %", text)
        Assert.Contains("/Subtype/Image", IO.File.ReadAllText(pdf))
        ' mailed from the dialog (right click on Imprimer) to the client's invoicing address
        Dim mails = IO.Directory.GetFiles("/tmp/detail-mail").Length
        Using f As New FrmDetailFa()
            OnShown(Of Syvoza.slTools.frmMailContent)(Sub(m) Click(m, "OK"))
            ' Item 0 of btPrint's context menu starts the mail, and the frmMailContent handler
            ' registered just before confirms it.
            OnShown(Of FrmDetailFa)(Sub(d) Find(Of Button)(d, "btPrint").ContextMenuStrip.Items(0).PerformClick())
            f.ShowDialog(fact)
            Check()
        End Using
        Assert.Equal(mails + 1, IO.Directory.GetFiles("/tmp/detail-mail").Length)
        Dim eml = LastMail()
        Assert.Contains("client9605@test.local", eml)
        Assert.Contains("application/pdf", eml)
    End Sub

    <Fact>
    Public Sub InternalInvoiceToItselfAsksForTheRecipient()
        ' The invoice has type 3 and idFourn 1, the same depot NewInvoice sets as idMag, so it
        ' goes from the depot to itself.
        Dim fact = NewInvoice(3, "9606", 50D, 1)
        Dim pdf = IO.Path.Combine(IO.Path.GetTempPath(), "facture9606.pdf")
        Using f As New FrmDetailFa()
            ' The recipient dialog is filled with a name and a company, and only the company is
            ' then looked for in the PDF text.
            OnShown(Of frmFactSortieStock)(Sub(d)
                                               Find(Of TextBox)(d, "tbNom").Text = "Jean Martin"
                                               Find(Of TextBox)(d, "tbSociete").Text = "Société Sortie"
                                               Click(d, "btValider")
                                           End Sub)
            f.OutputFile = pdf
            f.ShowDialog(fact, Syvoza.slBaseGrid.defs.AutoPrintMode.pdfoutput)
            Check()
        End Using
        Assert.Contains("Société Sortie", PdfText(pdf))
    End Sub
End Class
