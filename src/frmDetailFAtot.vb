' Shows and saves the totals of one invoice. It loads the amount before tax and the discount,
' early payment, parafiscal tax and transport figures, then lets the inherited form recompute
' them. ShowDialog must run before SaveFact, because it fills the fields that SaveFact sends to
' the stored procedure. For customer invoices and credit notes, the statistics are cleared and
' rebuilt around that write.
Imports Syvoza.slBase.StringTools
Imports Syvoza.slBase.StringFinanceTools
Imports Syvoza.slConnect
Imports Syvoza.slTools
Imports Syvoza.slCommun.defs

Public Class frmDetailFATot
    Inherits frmTotFact

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overloads Function ShowDialog(ByVal idFact As Integer, ByVal numFact As String, ByVal typeFact As slBase.TypeFact, ByVal totalHT As Double, ByVal pRemise As Double, _
                                         ByVal pEscompte As Double, ByVal pTP As Double, ByVal mTransport As Double, ByVal pTransport As Double, ByVal skipCalc As Boolean, Optional forceOK As Boolean = False) As System.Windows.Forms.DialogResult

        myIdFact = idFact
        skipTVACalc = skipCalc

        Me.typeFact = typeFact
        Me.numFact = numFact
        montant = totalHT


        lblHT.Value = montant
        ' pRemiseInitial is set before tbPRemise, so the ValueChanged handler finds no change and
        ' asks no confirmation while the dialog loads.
        pRemiseInitial = pRemise
        tbPRemise.Value = pRemise
        tbPEscompte.Value = pEscompte
        tbPTP.Value = pTP
        tbPTransport.Value = pTransport
        tbMTransport.Value = mTransport

        ComputeValues()

        ' With forceOK the user cannot dismiss the dialog without saving, because both the cancel
        ' button and the window's close box are hidden.
        If forceOK Then
            btCancel.Visible = False
            Me.ControlBox = False
        End If

        Return MyBase.ShowDialog()

    End Function

    Protected Overrides Sub SaveFact()
        Dim c As Integer = 0

        ' Statistics are removed before the update so that the later AddStatFact rebuilds them
        ' from the new totals. Otherwise they would be added on top of the old ones.
        If (typeFact = slBase.TypeFact.FactureClient Or typeFact = slBase.TypeFact.AvoirCli) Then
            If numFact <> "" Then
                cStatClient.DeleteStatFact(myIdFact)
            End If
        End If

        Dim p As New cProcExec("UpdateFactTot")
        p.AddParam("id", myIdFact)
        p.AddParam("montant", lblTTC.Value)
        p.AddParam("montantht", lblHT.Value)

        ' VAT amounts fill tva1, tva2 and so on in order. The loop below pads with zeros up to
        ' tva5, so two amounts leave tva3 to tva5 at 0.
        For Each amount As Double In gTVAMgr.GetAmounts
            c += 1
            p.AddParam("tva" + CStr(c), amount)
        Next
        While c < 5
            c += 1
            p.AddParam("tva" + CStr(c), 0)
        End While

        ' Rates are sent multiplied by 100, so a control value of 0.05 is stored as 5.
        p.AddParam("remise", CDbl(tbPRemise.Value) * 100)
        p.AddParam("escompte", CDbl(tbPEscompte.Value) * 100)
        p.AddParam("taxePara", CDbl(tbPTP.Value) * 100)
        p.AddParam("transportHT", tbMTransport.Value)
        p.AddParam("transportTVA", CDbl(tbPTransport.Value) * 100)
        p.AddParam("tvaFixe", IIf(skipTVACalc, 1, 0))

        p.Exec()
        p.Dispose()

        If (typeFact = slBase.TypeFact.FactureClient Or typeFact = slBase.TypeFact.AvoirCli) Then
            cStatClient.AddStatFact(myIdFact)
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private pRemiseInitial As Double = 0
    Private Sub tbPRemise_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPRemise.ValueChanged
        If pRemiseInitial <> CDbl(tbPRemise.Value) Then
            If SyvozaMessage.Show("La modification de la remise n'aura pas d'impact sur les prix moyens en stock.", _
                                  "Confirmez-vous la modification de la remise ?", _
                                  "Modification de facture", _
                                  SyvozaMessageBoxButtons.YesNo, _
                                  MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                ' Setting the value back raises ValueChanged again. It now equals pRemiseInitial,
                ' so no second prompt appears.
                tbPRemise.Value = pRemiseInitial
            End If
        End If
    End Sub

End Class
