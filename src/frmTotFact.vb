Imports Syvoza.slCommun
Imports Syvoza.slCommun.defs

''' <summary>
''' Totals of an invoice: H.T., discount, early-payment discount, parafiscal tax, VAT (amounts of
''' gTVAMgr), transport and its VAT, T.T.C. Rates are fractions in the boxes (0.1 = 10 %); the
''' derived forms fill the boxes, call ComputeValues and save in SaveFact.
''' </summary>
Public Class frmTotFact
    Inherits Syvoza.slBase.frmBaseDlg

#Region "Déclarations"
    Protected myIdFact As Integer
    ''' <summary>Fixed VAT: the amounts of gTVAMgr are the final ones, whatever the rates.</summary>
    Protected skipTVACalc As Boolean
    Protected typeFact As Syvoza.slBase.TypeFact
    Protected numFact As String
    ''' <summary>Total H.T. before discount.</summary>
    Protected montant As Double

    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
    End Sub
#End Region

#Region "Calcul"
    ''' <summary>
    ''' Each step works on the running total of the one before, as ucBasFacture does: 1000 H.T.,
    ''' 10 % discount gives 900, 2 % early payment 882, 5 % tax 926.10, then the VAT and the
    ''' transport T.T.C. are added. The VAT slots of gTVAMgr hold the amounts before the rates;
    ''' without fixed VAT their sum follows the rates, with fixed VAT it is kept as it is.
    ''' </summary>
    Protected Sub ComputeValues()
        Dim prix As Double = montant
        Dim pRemise As Double = Num(tbPRemise.Value)
        Dim pEscompte As Double = Num(tbPEscompte.Value)
        Dim pTP As Double = Num(tbPTP.Value)

        lblMRemise.Value = CV.CMoney(prix * pRemise)
        prix -= CDbl(lblMRemise.Value)
        lblTRemise.Value = prix

        lblMEscompte.Value = CV.CMoney(prix * pEscompte)
        prix -= CDbl(lblMEscompte.Value)
        lblTEscompte.Value = prix

        lblMTP.Value = CV.CMoney(prix * pTP)
        prix += CDbl(lblMTP.Value)
        lblTTP.Value = prix

        Dim totTva As Double = 0
        For Each d As Double In gTVAMgr.GetAmounts
            totTva += d
        Next
        If Not skipTVACalc Then totTva *= (1 - pRemise) * (1 - pEscompte) * (1 + pTP)
        lblMTVA.Value = Math.Round(totTva, 2)
        prix = CV.CMoney(prix + CDbl(lblMTVA.Value))
        lblTTVA.Value = prix

        Dim mTransport As Double = Num(tbMTransport.Value)
        lblTTransport.Value = CV.CMoney(mTransport + mTransport * Num(tbPTransport.Value))

        lblTTC.Value = CV.CMoney(prix + CDbl(lblTTransport.Value))
    End Sub

    Private Shared Function Num(v As Object) As Double
        If v Is Nothing OrElse IsDBNull(v) Then Return 0
        Return CDbl(v)
    End Function

    Private Sub Input_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPRemise.ValueChanged, _
            tbPEscompte.ValueChanged, tbPTP.ValueChanged, tbPTransport.ValueChanged, tbMTransport.ValueChanged
        ComputeValues()
    End Sub
#End Region

#Region "Validation"
    ''' <summary>Saves the totals; the derived forms set DialogResult = OK when done.</summary>
    Protected Overridable Sub SaveFact()
    End Sub

    Private Sub btOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btOK.Click
        ComputeValues()
        SaveFact()
    End Sub
#End Region

End Class
