Imports Syvoza.slBase
Imports Syvoza.slCommun
Imports Syvoza.slConnect
Imports Syvoza.Detail.dtBons2

''' <summary>The framework rules the jobs rest on, through the code that calls them.</summary>
Public Class FrameworkRulesTests
    Public Sub New()
        TestSession.Start()
    End Sub

    <Fact>
    Public Sub NumberingGivesTheNextNumberAndARollbackUndoesIt()
        Dim issuer = NewClient("Émetteur numérotation")
        gTxMgr.StartTransaction()
        ' For an issuer with no numbering yet, successive calls give 1 then 2, both inside the
        ' transaction opened above.
        Assert.Equal(1, Utils.CalculateNumBon(TypeNumerotationBon.Facture, issuer))
        Assert.Equal(2, Utils.CalculateNumBon(TypeNumerotationBon.Facture, issuer))
        ' the framework's reads (as the check FrmDetailFa makes on a new number) run inside the same transaction
        Assert.Equal(2, CInt(ReadTable("SELECT numero FROM NumBons WHERE type = @t AND idSrc = @s", "@t", CInt(TypeNumerotationBon.Facture), "@s", issuer).Rows(0)(0)))
        ' Undoing the transaction must bring the counter back, so the next call after it gives 1
        ' again.
        gTxMgr.RollbackTransaction()
        gTxMgr.RollbackTransaction() ' none open: nothing happens
        Assert.Equal(1, Utils.CalculateNumBon(TypeNumerotationBon.Facture, issuer))
    End Sub

    <Fact>
    Public Sub DateRangeAndClientSelectionSelectTheRightRows()
        Dim a = NewClient("Client A filtre"), b = NewClient("Client B filtre")
        Dim inside = NewInvoice(5, "9101", 10D, a), lastDay = NewInvoice(5, "9102", 10D, a)
        Dim before = NewInvoice(5, "9103", 10D, a), other = NewInvoice(5, "9104", 10D, b)
        Exec("UPDATE FactureAvoir SET dateFact = @p1 WHERE id = @p0", inside, New Date(2026, 3, 10))
        ' 18:00 on the range's last day must still count, so the end date covers that whole day.
        ' The 28 February invoice falls outside the range and the other invoice belongs to client
        ' b, so only inside and lastDay make the count of 2.
        Exec("UPDATE FactureAvoir SET dateFact = @p1 WHERE id = @p0", lastDay, New Date(2026, 3, 31, 18, 0, 0))
        Exec("UPDATE FactureAvoir SET dateFact = @p1 WHERE id = @p0", before, New Date(2026, 2, 28))
        Exec("UPDATE FactureAvoir SET dateFact = @p1 WHERE id = @p0", other, New Date(2026, 3, 10))
        Dim range As New ucDateRange()
        range.StartDate(New Date(2026, 3, 1))
        range.EndDate(New Date(2026, 3, 31))
        gClientSelector.Reload()
        gClientSelector.SelectElems(a)
        Try
            Dim sql = String.Format("SELECT COUNT(*) FROM FactureAvoir WHERE idFourn IN (@p0, @p1) AND ({0}) AND ({1})",
                                    range.SearchInterval("dateFact"), gClientSelector.BuildElemFilter("idFourn"))
            Assert.Equal(2, CInt(Exec(sql, a, b)))
        Finally
            ' gClientSelector is global, so its selection is reset even when the assertion fails.
            ' With all clients selected, its filter is the empty string.
            gClientSelector.SelectAll()
        End Try
        Assert.Equal("", gClientSelector.BuildElemFilter("idFourn"))
    End Sub

    <Fact>
    Public Sub InvoiceFooterRoundsEachStep()
        Using f As New Form()
            Dim uc As New ucBasFacture() With {.Dock = DockStyle.Fill}
            f.Controls.Add(uc)
            f.Show()
            uc.Initialize()
            ' Worked: 1000 less 10 % remise (100) is 900, less 2 % escompte (18) is 882, plus 5 %
            ' TP (44.1) is 926.1, with no VAT or transport.
            uc.TotalHT = 1000
            uc.Remise = 0.1
            uc.Escompte = 0.02
            uc.TP = 0.05
            uc.TVA = 0
            uc.TransportHT = 0
            uc.RecalculateTotal()
            ' Lets pending UI messages run, so the grid holds the recalculated rows before it is
            ' read.
            Application.DoEvents()
            Assert.Equal(4, uc.Grid.Rows.Count)
            Assert.Equal(100.0, CDbl(uc.Grid(2, 1)))
            Assert.Equal(44.1, CDbl(uc.Grid(2, 3)), 6)
            Assert.Equal(926.1, uc.TotalTTC, 6)
        End Using
    End Sub
End Class
