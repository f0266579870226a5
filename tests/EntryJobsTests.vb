Imports C1.Win.C1FlexGrid
Imports Syvoza.slBase
Imports Syvoza.slCommun.defs
Imports Syvoza.Detail.dtBons2

''' <summary>Jobs 6 and 12: a client's payment spread over invoices, and the end of an invoice's entry.</summary>
Public Class EntryJobsTests
    Public Sub New()
        TestSession.Start()
    End Sub

    ''' <summary>
    ''' Scans only the data rows, from Rows.Fixed to the last, and returns the first row whose cell
    ''' in col equals value, or -1 when none does. Equals compares the boxed values, so an Integer
    ''' id only matches a cell that holds an Integer of the same value.
    ''' </summary>
    Private Shared Function RowOf(g As C1FlexGrid, col As Integer, value As Object) As Integer
        For r = g.Rows.Fixed To g.Rows.Count - 1
            If Equals(g(r, col), value) Then Return r
        Next
        Return -1
    End Function

    <Fact>
    Public Sub PaymentIsSpreadOverTheTickedInvoices()
        Dim client = NewClient("Client règlement")
        Dim f1 = NewInvoice(5, "9201", 80D, client), f2 = NewInvoice(5, "9202", 50D, client)
        ' This invoice is made with etat 2, and the dialog must not list it at all; the dialog
        ' checks this before any row is ticked.
        Dim paid = NewInvoice(5, "9203", 30D, client, etat:=2)
        Exec("UPDATE FactureAvoir SET dateFact = @p1 WHERE id = @p0", f1, Date.Today.AddDays(-1))
        Using f As New frmReglRechFact()
            ' The handler is registered before ShowDialog, because ShowDialog blocks until the
            ' dialog closes. The action then runs inside the dialog's own loop.
            OnShown(Of frmReglRechFact)(Sub(d)
                                            Dim g = Find(Of C1FlexGrid)(d, "fgResult")
                                            Assert.Equal(-1, RowOf(g, 1, paid))
                                            For Each id In {f1, f2}
                                                g.Row = RowOf(g, 1, id)
                                                g.Col = 0
                                                ' Space on column 0 ticks the row. f1 is ticked
                                                ' before f2, so of the 100 paid, f1 takes its full
                                                ' 80 and f2 the remaining 20. That leaves 0 and 30
                                                ' in column 5.
                                                PressKey(g, Keys.Space)
                                            Next
                                            Assert.Equal(0.0, CDbl(g(RowOf(g, 1, f1), 5)))
                                            Assert.Equal(30.0, CDbl(g(RowOf(g, 1, f2), 5)))
                                            Click(d, "btOK")
                                        End Sub)
            Assert.Equal(DialogResult.OK, f.ShowDialog(client, 100))
            Check()
            Dim l = f.ListNewFactRegl
            Assert.Equal(2, l.Count)
            Assert.Equal(80.0, l(f1))
            Assert.Equal(20.0, l(f2))
        End Using
    End Sub

    ''' <summary>In the due-date dialog that opens next: first on the last line (a new one when addLine), the rest on a new line, OK.</summary>
    Public Shared Sub SpreadNextDueDates(first As Double, addLine As Boolean)
        ' This only registers the handler, so it must be called before the click that opens
        ' frmFactDispatch modally.
        OnShown(Of frmFactDispatch)(Sub(disp)
                                        Dim g = Find(Of C1FlexGrid)(disp, "fgEch")
                                        If addLine Then Click(disp, "btAdd")
                                        g(g.Rows.Count - 1, 1) = first
                                        Click(disp, "btAdd")
                                        Click(disp, "btOK")
                                    End Sub)
    End Sub

    <Fact>
    Public Sub EndOfEntrySavesTheInvoiceWithItsDueDates()
        Using f As New frmFinSaisieFact()
            OnShown(Of frmFinSaisieFact)(Sub(d)
                                             ' The handler is registered inside the end-of-entry
                                             ' action, just before btDispatch opens the due-date
                                             ' dialog from there.
                                             SpreadNextDueDates(60.0, True)
                                             Click(d, "btDispatch")
                                             Click(d, "btOK")
                                         End Sub)
            ' The host hands the VAT of the lines before discount: 20 on 100; 90 is already discounted by 10 %
            gTVAMgr.InitTVATable()
            gTVAMgr.AddAmountFromPos(1, 20)
            ' Worked: 90 plus the 20 of VAT less 10 % (18) gives 108 TTC. The due-date dialog puts
            ' 60 on the first date and 108 - 60 = 48 on the next.
            Assert.Equal(DialogResult.OK, f.ShowDialog("9301", TypeFact.FactCli, 90, 0.1, Date.Today.ToShortDateString()))
            Check()
            Assert.True(f.idFact > 0)
            Assert.Equal(108.0, f.MontantTTC, 2)
            Assert.Equal(108D, CDec(Exec("SELECT montant FROM FactureAvoir WHERE id = @p0", f.idFact)))
            Assert.Equal("60.00|48.00", CStr(Exec("SELECT GROUP_CONCAT(montant ORDER BY dateEch SEPARATOR '|') FROM EchFact WHERE idFact = @p0", f.idFact)))
        End Using
    End Sub
End Class
