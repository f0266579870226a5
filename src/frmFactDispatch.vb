Imports Syvoza.slCommun
Imports Syvoza.slTools
Imports C1.Win.C1FlexGrid

''' <summary>
''' Spreads an invoice's T.T.C. over due dates. The rows of the given EchFact view are edited in a
''' grid and written back to the view on OK only (nothing is saved to the database here: the
''' caller saves them with the invoice); Cancel leaves the view as it was.
''' </summary>
Public Class frmFactDispatch
    Inherits Syvoza.slBase.frmBaseDlg

    Private dvEch As C1.Data.C1DataView
    Private idFact As Integer
    Private totalTTC As Double

    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
    End Sub

    ''' <summary>dv holds the EchFact rows of the invoice (dateEch, montant, idFact).</summary>
    Public Overloads Function ShowDialog(idFact As Integer, numFact As String, t As Syvoza.slBase.TypeFact, ttc As Double, dv As C1.Data.C1DataView) As DialogResult
        Me.idFact = idFact
        Me.totalTTC = CV.CMoney(ttc)
        Me.dvEch = dv
        ' An invoice not numbered yet ("-1") shows no number.
        lblTitre.Text = CV.TypeBonText(t) & If(numFact = "" OrElse numFact = "-1", "", " N° " & numFact) & String.Format(" : {0:c} T.T.C.", totalTTC)

        fgEch.Rows.Count = fgEch.Rows.Fixed
        For k As Integer = 0 To dv.Count - 1
            Dim r As Row = fgEch.Rows.Add()
            r(0) = dv(k).Item("dateEch")
            r(1) = dv(k).Item("montant")
        Next
        ShowReste()
        Return MyBase.ShowDialog()
    End Function

#Region "Saisie"
    ''' <summary>Sum of the amounts entered (cells that are not numbers count as 0).</summary>
    Private Function TotalEch() As Double
        Dim s As Double = 0
        For r As Integer = fgEch.Rows.Fixed To fgEch.Rows.Count - 1
            If IsNumeric(fgEch(r, 1)) Then s += CDbl(fgEch(r, 1))
        Next
        Return CV.CMoney(s)
    End Function

    Private Sub ShowReste()
        lblReste.Text = String.Format("Reste à répartir : {0:c}", CV.CMoney(totalTTC - TotalEch()))
    End Sub

    ''' <summary>A new line one month after the last one (today for the first), for the amount left.</summary>
    Private Sub btAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btAdd.Click
        Dim d As Date = Today
        Dim last As Integer = fgEch.Rows.Count - 1
        If last >= fgEch.Rows.Fixed AndAlso TypeOf fgEch(last, 0) Is Date Then d = CDate(fgEch(last, 0)).AddMonths(1)
        Dim r As Row = fgEch.Rows.Add()
        r(0) = d
        r(1) = Math.Max(0, CV.CMoney(totalTTC - TotalEch()))
        fgEch.Row = r.Index
        ShowReste()
    End Sub

    Private Sub btRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btRemove.Click
        If fgEch.Row < fgEch.Rows.Fixed OrElse fgEch.Row >= fgEch.Rows.Count Then Return
        fgEch.Rows.Remove(fgEch.Row)
        ShowReste()
    End Sub

    Private Sub fgEch_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles fgEch.AfterEdit
        ShowReste()
    End Sub
#End Region

#Region "Validation"
    ''' <summary>
    ''' Every line needs a date and an amount, and the amounts must add up to the T.T.C. (no line
    ''' at all is allowed: the invoice then has no due date). The lines, in date order, replace the
    ''' rows of the view: existing rows are updated, extra lines added, surplus rows deleted.
    ''' </summary>
    Private Sub btOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btOK.Click
        fgEch.FinishEditing(True)
        For r As Integer = fgEch.Rows.Fixed To fgEch.Rows.Count - 1
            If Not TypeOf fgEch(r, 0) Is Date OrElse Not IsNumeric(fgEch(r, 1)) Then
                SyvozaMessage.Show("Chaque échéance doit avoir une date et un montant.", "Échéances")
                Return
            End If
        Next
        Dim n As Integer = fgEch.Rows.Count - fgEch.Rows.Fixed
        If n > 0 AndAlso TotalEch() <> totalTTC Then
            SyvozaMessage.Show(String.Format("Le total des échéances ({0:c}) doit être égal au montant T.T.C. de la facture ({1:c}).", TotalEch(), totalTTC), "Échéances")
            Return
        End If
        fgEch.Sort(SortFlags.Ascending, 0)

        For k As Integer = 0 To n - 1
            Dim row As C1.Data.C1DataRow
            If k < dvEch.Count Then
                row = dvEch(k)
            Else
                row = dvEch.AddNew()
                row("idFact") = idFact
            End If
            row("dateEch") = CDate(fgEch(fgEch.Rows.Fixed + k, 0))
            row("montant") = CDbl(fgEch(fgEch.Rows.Fixed + k, 1))
            row.EndEdit()
        Next
        For k As Integer = dvEch.Count - 1 To n Step -1
            dvEch(k).Delete()
        Next
        Me.DialogResult = DialogResult.OK
    End Sub
#End Region

End Class
