Imports Syvoza.Detail.dtBons2
Imports Syvoza.Detail.dtCateg
Imports Syvoza.slBaseGrid.defs

''' <summary>Jobs 10 and 11: a client delivery note and a client order.</summary>
Public Class NoteOrderTests
    ''' <summary>
    ''' TestSession.Start returns at once after its first call, so every test instance can call it
    ''' before it uses the session.
    ''' </summary>
    Public Sub New()
        TestSession.Start()
    End Sub

    ''' <summary>Answers the next prompt of cTools with text.</summary>
    Private Shared Sub Answer(text As String)
        ' Queues a handler for the next form named frmInput that fills its first TextBox and
        ' presses OK, so Answer must be called before the click that opens the prompt.
        OnShown(Of Form)(Sub(p)
                             p.Controls.OfType(Of TextBox)().First().Text = text
                             Click(p, "OK")
                         End Sub, "frmInput")
    End Sub

    <Fact>
    Public Sub NoteDiscountRewritesItsStatisticsAndTheZoneSetsTheTransport()
        Dim client = NewClient("Client livraison", "livraison9801@test.local")
        ' Zone 1 is the client's zone, and the transport must end on this zone after the zone
        ' switches below.
        Exec("UPDATE Client SET idZone = 1 WHERE idFournMag = @p0", client)
        Dim art = NewArticle("Veste livraison", 300, client)
        Dim bl = NewNote(1, client, "9801", Nothing, art, 2, 50D)
        Using f As New frmDetailBLClient()
            OnShown(Of frmDetailBLClient)(Sub(d)
                                              ' The expected 600 g matches 300 per piece times the
                                              ' quantity of 2 put on the note.
                                              Assert.Equal("600 g", Find(Of Label)(d, "lblPoids").Text)
                                              ' The answer is queued first, so the prompt that
                                              ' btChangeRemise opens takes a discount of 15.
                                              Answer("15")
                                              Click(d, "btChangeRemise")
                                              ' another zone than the client's (1), then the client's again
                                              For Each zone In {2, 1}
                                                  OnShown(Of frmSelectZone)(Sub(z)
                                                                                z.Controls.OfType(Of ListBox)().First().SelectedValue = zone
                                                                                Click(z, "OK")
                                                                            End Sub)
                                                  Click(d, "btRefreshTransport")
                                              Next
                                              ' Zone 2 was picked and then zone 1 again, so the
                                              ' label must show zone 1's price for 600, formatted
                                              ' as currency.
                                              Assert.Equal(gTransportManager.GetPrice(1, 600D).ToString("c"), Find(Of Label)(d, "lblTransport").Text)
                                              ' mailed to the client's billing address
                                              OnShown(Of Syvoza.slTools.frmMailContent)(Sub(m) Click(m, "OK"))
                                              ' The first item of the print button's context menu
                                              ' sends the mail, and the frmMailContent it shows is
                                              ' confirmed by the handler queued just above.
                                              Find(Of Button)(d, "btPrint").ContextMenuStrip.Items(0).PerformClick()
                                          End Sub)
            f.ShowDialog(bl, AutoPrintMode.None)
            Check()
        End Using
        ' The recipient is the address given to NewClient for this client.
        Assert.Contains("To: livraison9801@test.local", LastMail())
        Assert.Equal(15D, CDec(Exec("SELECT remise FROM LivraisonRetour WHERE id = @p0", bl)))
        ' The saved transport zone is the last one chosen, not zone 2.
        Assert.Equal(1, CInt(Exec("SELECT idZoneTransport FROM LivraisonRetour WHERE id = @p0", bl)))
        ' statistics rewritten at the price charged (50 less 15 %), and the change logged
        Assert.Equal(85D, CDec(Exec("SELECT SUM(montantPV) FROM StatV WHERE idBL = @p0", bl)))
        ' Exactly one type-2 entry for the note, so the zone refreshes and the mail add none of
        ' that type.
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM JournalOperation WHERE idBon = @p0 AND typeOp = 2", bl)))
    End Sub

    <Fact>
    Public Sub OrderMarginPriorityAndDiscountAreSaved()
        Dim client = NewClient("Client commande")
        Dim art = NewArticle("Pull commande", 200, client)
        ' The order starts with comRetro 1.5, so the 2.00 read at the end can only come from the
        ' margin prompt.
        Dim bc = Insert("INSERT INTO Commande (idMag, idFourn, numero, dateCom, comRetro) VALUES (1, @p0, '9901', @p1, 1.5)", client, Date.Today)
        ' One line of 3 pieces bought at 20 each, and grid row 1 below is this line.
        Exec("INSERT INTO LigneCommande (idCom, idArt, qte, prixAchat, prixVente) VALUES (@p0, @p1, 3, 20, 40)", bc, art)
        Using f As New frmDetailBCClient()
            OnShown(Of frmDetailBCClient)(Sub(d)
                                              Answer("2")
                                              Click(d, "btChangeMarge")
                                              ' the new margin shows at once: 20 x 2 a piece, gain 3 x 20
                                              Assert.Equal(40D, CDec(Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(d, "fgResult")(1, 9)))
                                              Assert.Equal(60D.ToString("c"), Find(Of Label)(d, "lblGainGlobal").Text)
                                              ' Ticking chkPrioritaire is the step behind the 1
                                              ' expected in the prioritaire column.
                                              UserClick(Find(Of CheckBox)(d, "chkPrioritaire"))
                                              Answer("10")
                                              Click(d, "btChangeRemise")
                                          End Sub)
            f.ShowDialog(bc)
            Check()
        End Using
        ' The three saved values are joined with '|': margin 2.00, priority 1 and discount 10.00.
        Assert.Equal("2.00|1|10.00", CStr(Exec("SELECT CONCAT(comRetro, '|', prioritaire, '|', remise) FROM Commande WHERE id = @p0", bc)))
    End Sub
End Class
