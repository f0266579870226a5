Imports C1.Win.C1FlexGrid
Imports Syvoza.Detail.dtBons2

''' <summary>Jobs 1 to 3: the supplier invoice search, its due-date mode and the supplier due dates per store.</summary>
Public Class SupplierSearchTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, and TestSession.Start opens the session only on
    ''' the first call.
    ''' </summary>
    Public Sub New()
        TestSession.Start()
    End Sub

    ''' <summary>
    ''' Collects the text of one column from the first non-fixed row to the last, skipping empty
    ''' cells, so the header rows never reach the assertions.
    ''' </summary>
    Private Shared Function Numbers(g As C1FlexGrid, col As Integer) As List(Of String)
        Dim l As New List(Of String)
        For r = g.Rows.Fixed To g.Rows.Count - 1
            If g(r, col) IsNot Nothing Then l.Add(CStr(g(r, col)))
        Next
        Return l
    End Function

    <Fact>
    Public Sub SearchListsTheSupplierInvoicesOfTheChosenState()
        Dim supplier = Insert("INSERT INTO FournMag (nom, typeFM) VALUES ('Fournisseur recherche', 1)")
        NewInvoice(1, "9401", 300D, supplier)
        NewInvoice(2, "9402", 100D, supplier)
        ' 9403 has etat 2, so the search on state 0 must leave it and its 999 out.
        NewInvoice(1, "9403", 999D, supplier, etat:=2)
        Using f As New frmRechFA()
            OnShown(Of frmRechFA)(Sub(d)
                                      Find(Of RadioButton)(d, "rbFournMag").Checked = True
                                      Find(Of ComboBox)(d, "cbFournMag").SelectedValue = supplier
                                      Find(Of ComboBox)(d, "cbEtat").SelectedValue = 0
                                      Click(d, "btSearch")
                                      Dim g = Find(Of C1FlexGrid)(d, "fgResult")
                                      ' Only numbers starting with 94 are compared, so invoices
                                      ' left in the same database by other tests cannot break the
                                      ' check, and sorting makes the grid order irrelevant.
                                      Assert.Equal({"9401", "9402"}, Numbers(g, frmRechFA.colDef.numero).Where(Function(n) n.StartsWith("94")).OrderBy(Function(n) n))
                                      ' The expected 200 is 300 from 9401 less 100 from 9402, so
                                      ' the type-2 invoice counts against the balance.
                                      Assert.Equal(200.0, CDbl(Find(Of C1.Win.C1Input.C1Label)(d, "lblSolde").Value), 2)
                                      ' the list is printed from the preview's print button
                                      OnShown(Of PrintPreviewDialog)(Sub(p)
                                                                         Dim bar = p.Controls.OfType(Of ToolBar)().First()
                                                                         ' ToolBar buttons have no public click method, so
                                                                         ' the protected OnButtonClick is invoked by
                                                                         ' reflection with the first button, which is the
                                                                         ' preview's print button.
                                                                         GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(bar, {New ToolBarButtonClickEventArgs(bar.Buttons(0))})
                                                                     End Sub)
                                      Click(d, "btPrint")
                                      ' and mailed to the address typed for it
                                      OnShown(Of Form)(Sub(p)
                                                           p.Controls.OfType(Of TextBox)().First().Text = "compta9401@test.local"
                                                           Click(p, "OK")
                                                       End Sub, "frmInput")
                                      OnShown(Of Syvoza.slTools.frmMailContent)(Sub(m) Click(m, "OK"))
                                      Find(Of Button)(d, "btPrint").ContextMenuStrip.Items(0).PerformClick()
                                  End Sub)
            ' The count of printed files is taken before the dialog opens, so exactly one new file
            ' is expected after it closes.
            Dim printed = PrintedFiles()
            f.ShowDialog()
            Check()
            Assert.Equal(printed + 1, PrintedFiles(printed + 1))
        End Using
        Assert.Contains("To: compta9401@test.local", LastMail())
    End Sub

    <Fact>
    Public Sub DeletedInvoiceIsLoggedAndFreesItsNotes()
        Dim supplier = Insert("INSERT INTO FournMag (nom, typeFM) VALUES ('Fournisseur suppression', 1)")
        Dim fact = NewInvoice(1, "9411", 300D, supplier)
        Dim bl = NewNote(1, supplier, "9411", fact)
        ' Every message box is answered Yes so the delete confirmation goes through, and the
        ' Finally block puts OK back for the other tests.
        MessageAnswer = DialogResult.Yes
        Try
            Using f As New frmRechFA()
                OnShown(Of frmRechFA)(Sub(d)
                                          Find(Of RadioButton)(d, "rbFournMag").Checked = True
                                          Find(Of ComboBox)(d, "cbFournMag").SelectedValue = supplier
                                          Click(d, "btSearch")
                                          Dim g = Find(Of C1FlexGrid)(d, "fgResult")
                                          ' Picks the grid row whose id column holds the invoice
                                          ' just created.
                                          g.Row = Enumerable.Range(g.Rows.Fixed, g.Rows.Count - 1).First(Function(r) Equals(g(r, frmRechFA.colDef.id), fact))
                                          g.Col = frmRechFA.colDef.selection
                                          ' Space on the selection column ticks that row, and
                                          ' btDelete then acts on it.
                                          PressKey(g, Keys.Space)
                                          Click(d, "btDelete")
                                          Assert.DoesNotContain("9411", Numbers(g, frmRechFA.colDef.numero))
                                      End Sub)
                f.ShowDialog()
                Check()
            End Using
        Finally
            MessageAnswer = DialogResult.OK
        End Try
        ' The delete has three effects: the invoice row is gone, the note's idFact is NULL again,
        ' and one type-3 entry is logged against the invoice id.
        Assert.Equal(0, CInt(Exec("SELECT COUNT(*) FROM FactureAvoir WHERE id = @p0", fact)))
        Assert.True(IsDBNull(Exec("SELECT idFact FROM LivraisonRetour WHERE id = @p0", bl)))
        Assert.Equal(1, CInt(Exec("SELECT COUNT(*) FROM JournalOperation WHERE idBon = @p0 AND typeOp = 3", fact)))
    End Sub

    <Fact>
    Public Sub DueDatesOfOneStoreAndPeriodAddUpAndOpenTheDueDateSearch()
        Dim supplier = Insert("INSERT INTO FournMag (nom, typeFM) VALUES ('Fournisseur échéances', 1)")
        Dim fact = NewInvoice(1, "9501", 150D, supplier)
        ' Two due dates in May 2031, 100 on the 3rd and 50 on the 7th, add up to the invoice's
        ' 150.
        Exec("INSERT INTO EchFact (idFact, dateEch, montant) VALUES (@p0, @p1, 100), (@p0, @p2, 50)", fact, New Date(2031, 5, 3), New Date(2031, 5, 7))
        Using f As New frmEchFourn()
            OnShown(Of frmEchFourn)(Sub(d)
                                        Find(Of C1.Win.C1Input.C1DateEdit)(d, "dtpRef").Value = New Date(2031, 5, 1)
                                        Click(d, "btSearch")
                                        Dim g = Find(Of C1FlexGrid)(d, "fgResult")
                                        ' The May column is found by the date in its header cell
                                        ' in row 0, searching from column 4 onward.
                                        Dim col = Enumerable.Range(4, g.Cols.Count - 4).First(Function(c) TypeOf g(0, c) Is Date AndAlso CDate(g(0, c)).Month = 5)
                                        Dim row = Enumerable.Range(g.Rows.Fixed, g.Rows.Count - g.Rows.Fixed).First(Function(r) Equals(g(r, 2), 1) AndAlso CInt(g(r, 3)) = 1)
                                        ' Both May due dates are summed into one cell: 100 + 50 =
                                        ' 150.
                                        Assert.Equal(150.0, CDbl(g(row, col)), 2)
                                        ' Queued before the double-click, which must open
                                        ' frmRechFA with invoice 9501 in its list.
                                        OnShown(Of frmRechFA)(Sub(ech)
                                                                  Assert.Contains("9501", Numbers(Find(Of C1FlexGrid)(ech, "fgResult"), frmRechFA.colDef.numero))
                                                              End Sub)
                                        g.Row = row
                                        g.Col = col
                                        ' Setting ColSel equal to Col makes the selection this
                                        ' single cell before the double-click.
                                        g.ColSel = col
                                        DoubleClick(g)
                                    End Sub)
            f.ShowDialog()
            Check()
        End Using
    End Sub
End Class
