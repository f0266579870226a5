Imports Syvoza.slCommun
Imports C1.Win.C1FlexGrid

''' <summary>
''' Search base of the client documents (frmRechFAClient): date range on the documents' dateFact,
''' balance of the rows found, grouping by client with a subtotal per client, the split button of
''' actions on the ticked rows (the derived form adds its items; the last one calls
''' HandleCustomMenu1) and infoTable printed under the grid.
''' </summary>
Public Class frmRechBonClient
    Inherits Syvoza.slBaseGrid.frmBaseRech

#Region "Déclarations"
    Protected typeBon As Syvoza.slBase.TypeBon
    ''' <summary>Balance = Σ soldeColPlus − Σ soldeColMoins over the rows found.</summary>
    Protected soldeColPlus As Integer = -1
    Protected soldeColMoins As Integer = -1
    ''' <summary>Grid rows holding the documents (and, grouped, the subtotal rows), total row excluded.</summary>
    Protected firstDataRow As Integer
    Protected lastDataRow As Integer
    ''' <summary>The rows are grouped by client under subtotal (node) rows.</summary>
    Protected isTreeMode As Boolean
    ''' <summary>Table printed under the grid (set by the derived PostPrintGrid).</summary>
    Protected infoTable As C1.C1Preview.RenderTable

    ''' <summary>The documents' date column filtered by ucDateSel; the grid's client column.</summary>
    Private Const DateField As String = "dateFact"
    Private Const groupCol As Integer = 1

    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' The client searches pick among the clients (gClientSelector feeds their filters).
        elemSel.Selector = Syvoza.slCommun.defs.gClientSelector
    End Sub
#End Region

#Region "Recherche"
    ''' <summary>The custom entry goes last, after the derived form's items.</summary>
    Protected Overrides Sub InitializeDialog()
        If Not btSelectionSplit.Items.Contains(btCustomMenu1) Then btSelectionSplit.Items.Add(btCustomMenu1)
        MyBase.InitializeDialog()
    End Sub

    Protected Overrides Sub AddSearchFilters(ds As C1.Data.C1DataSet, view As String, e As C1.Data.FillEventArgs)
        MyBase.AddSearchFilters(ds, view, e)
        Dim f As String = ucDateSel.SearchInterval(DateField)
        If Not String.IsNullOrEmpty(f) Then e.Filter.Add(New C1.Data.FilterCondition(ds, view, f))
    End Sub

    ''' <summary>A new search keeps the grouping chosen.</summary>
    Protected Overrides Sub ProcessStartSearch()
        isTreeMode = False
        MyBase.ProcessStartSearch()
        If chkGroup.Checked Then
            ChangeGrouping()
        Else
            SetDataRows()
        End If
    End Sub

    Private Sub SetDataRows()
        firstDataRow = fgResult.Rows.Fixed
        lastDataRow = If(totalRow >= 0, totalRow, fgResult.Rows.Count) - 1
    End Sub

    Protected Overrides Sub ComputeTotal()
        MyBase.ComputeTotal()
        If totalRow < 0 Then Return
        lblSolde.Value = Num(soldeColPlus) - Num(soldeColMoins)
    End Sub

    Private Function Num(c As Integer) As Double
        If c < 0 OrElse fgResult(totalRow, c) Is Nothing Then Return 0
        Return CDbl(fgResult(totalRow, c))
    End Function
#End Region

#Region "Groupement"
    Private Sub chkGroup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkGroup.CheckedChanged
        ChangeGrouping()
    End Sub

    ''' <summary>
    ''' Grouped: the rows are sorted by client (keeping their order within a client) and a subtotal
    ''' row of every summed column follows each client. Ungrouped: the subtotal rows go away. The
    ''' total row stays last and is computed again.
    ''' </summary>
    Protected Overridable Sub ChangeGrouping()
        Dim hasTotal As Boolean = totalRow >= 0
        Dim totalStyle As CellStyle = Nothing
        fgResult.BeginUpdate()
        fgResult.Subtotal(AggregateEnum.Clear)
        If hasTotal Then
            totalStyle = fgResult.Rows(fgResult.Rows.Count - 1).Style
            fgResult.Rows.Remove(fgResult.Rows.Count - 1)
        End If
        isTreeMode = chkGroup.Checked AndAlso fgResult.Rows.Count > fgResult.Rows.Fixed
        If isTreeMode Then
            fgResult.Sort(SortFlags.Ascending, groupCol)
            fgResult.Tree.Column = groupCol
            For c As Integer = 0 To ColList.Count - 1
                If (ColList(c).Flags And 2) <> 0 Then fgResult.Subtotal(AggregateEnum.Sum, 0, groupCol, c, "Total {0}")
            Next
        End If
        If hasTotal Then
            totalRow = fgResult.Rows.Add().Index
            fgResult.Rows(totalRow).Style = totalStyle
        End If
        SetDataRows()
        If totalRow >= 0 Then ComputeTotal()
        fgResult.EndUpdate()
    End Sub
#End Region

#Region "Sélection et impression"
    ''' <summary>Action of the split button's last entry.</summary>
    Protected Overridable Sub HandleCustomMenu1()
    End Sub

    Private Sub btCustomMenu1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btCustomMenu1.Click
        HandleCustomMenu1()
    End Sub

    Protected Overrides Sub PostPrintGrid()
        If infoTable IsNot Nothing Then
            cp.NewLine(2)
            cp.AddElement(infoTable)
            infoTable = Nothing
        End If
        MyBase.PostPrintGrid()
    End Sub
#End Region

End Class
