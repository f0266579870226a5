' Sums supplier invoice and credit-note due amounts over twelve months from a reference month, per
' store line and month column, and opens the matching invoices when a cell is zoomed. FillGrid
' triggers the data fill, whose BeforeFill handler adds the date and type filters. It then adds
' each row's amount into its cell.
Imports Syvoza.slCommun.defs

Public Class frmEchFourn

    Public Sub New()
        InitializeComponent()
        szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.Grid
    End Sub

    Protected Overrides Function FillGrid() As Integer
        SetGridDisplay()
        BeginDatabaseSearch()
        DSConsultEcheance.Clear()
        DSConsultEcheance.Fill()

        If dvEcheance.Count = 0 Then Return 0
        EndDatabaseSearch()

        Dim i As Integer
        Dim row As C1.Data.C1DataRow
        Dim dateEch As DateTime
        Dim nLine, nCol As Integer

        For i = 0 To dvEcheance.Count - 1
            StepProgressBar(i / dvEcheance.Count)
            row = dvEcheance(i)
            dateEch = DateTime.Parse(CStr(row("dateEch")))
            nLine = GetGridLine(dateEch, CInt(row("idMag")))
            nCol = GetGridCol(dateEch)
            ' Several due dates can fall in the same line and month, so each amount is added to
            ' the cell's current value.
            fgResult.Item(nLine, nCol) = CDbl(fgResult.Item(nLine, nCol)) + CDbl(row("montant"))
        Next

        Return magCount * 3
    End Function

    Protected Overrides Sub ZoomGrid(ByVal gridRow As C1.Win.C1FlexGrid.Row)
        ' Only month columns beyond the first four that hold a value open the detail.
        If (fgResult.ColSel <= 3) OrElse (gridRow(fgResult.ColSel) Is Nothing) Then Exit Sub

        If magCount > 1 Then
            If CInt(gridRow(2)) = -1 Then Exit Sub
            ' With several stores, the selection is saved before opening the search for the row's
            ' store and restored afterwards.
            gMagSelector.SaveMagSelection()
        End If

        Using dlg As New frmRechFA

            If magCount > 1 Then
                dlg.ShowDialog(CInt(gridRow(2)), CDate(fgResult.Item(0, fgResult.ColSel)), CInt(gridRow(3)))
            Else
                dlg.ShowDialog(gMagSelector.SelectedElemId, CDate(fgResult.Item(0, fgResult.ColSel)), CInt(gridRow(3)))
            End If
        End Using

        If magCount > 1 Then gMagSelector.RestoreMagSelection()
    End Sub

    Private Sub DSConsultEcheance_BeforeFill(ByVal sender As Object, ByVal e As C1.Data.FillEventArgs) Handles DSConsultEcheance.BeforeFill
        ' Style 103 reads day/month/year, so a reference of month 3, year Y keeps due dates from
        ' 01/3/Y up to but excluding 01/3/Y+1.
        e.Filter.Add(New C1.Data.FilterCondition(DSConsultEcheance, dvEcheance.TableViewName, String.Format("dateEch >= CONVERT(DATETIME, '01/{0}/{1}', 103)", CDate(dtpRef.Value).Month, CDate(dtpRef.Value).Year)))
        e.Filter.Add(New C1.Data.FilterCondition(DSConsultEcheance, dvEcheance.TableViewName, String.Format("dateEch < CONVERT(DATETIME, '01/{0}/{1}', 103)", CDate(dtpRef.Value).Month, CDate(dtpRef.Value).Year + 1)))
        e.Filter.Add(New C1.Data.FilterCondition(DSConsultEcheance, dvEcheance.TableViewName, String.Format("type={0:d} or type={1:d}", slBase.TypeFact.AvoirFournisseur, slBase.TypeFact.FactureFournisseur)))
    End Sub
End Class
