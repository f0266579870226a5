' A user control that shows an invoice's bottom totals in a four-row grid. Row 0 holds column
' titles, row 1 rates, row 2 computed amounts and row 3 running totals. The properties read and
' write fixed cells through the column enum, and Initialize must run first to apply the row styles
' and merged title cells. RecalculateTotal starts from the pre-tax total in row 3 and carries a
' running price through each column to the final total.
Imports Syvoza.slCommun

Public Class ucBasFacture
    ' ======================================================================================
    '   We use an enum in order to know each column according to its name and not position
    ' ======================================================================================
    Private Enum colDef
        totalHT = 0
        remise = 1
        escompte = 2
        tp = 3
        tva = 4
        transport = 5
        totalTTC = 6
        lastCol = 7
    End Enum

    ''' <summary>
    ''' The transport tax rate is stored here. Its amount is cached in the next field, which
    ''' RecalculateTotal reads; only the TransportTVA setter recomputes that amount.
    ''' </summary>
    Private _transportTxTVA As Double
    Private _transportMontantTVA As Double

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Remise() As Double
        Get
            Return fgFacture.Item(1, colDef.remise)
        End Get
        Set(ByVal Value As Double)
            fgFacture.Item(1, colDef.remise) = Value
        End Set
    End Property

    Public Property Escompte() As Double
        Get
            Return fgFacture.Item(1, colDef.escompte)
        End Get
        Set(ByVal Value As Double)
            fgFacture.Item(1, colDef.escompte) = Value
        End Set
    End Property

    Public Property TP() As Double
        Get
            Return fgFacture.Item(1, colDef.tp)
        End Get
        Set(ByVal Value As Double)
            fgFacture.Item(1, colDef.tp) = Value
        End Set
    End Property

    Public Property TransportTVA() As Double
        Get
            Return _transportTxTVA
        End Get
        Set(ByVal Value As Double)
            _transportTxTVA = Value
            ' The amount depends on the current TransportHT, so setting the rate before the
            ' transport amount still works: the TransportHT setter reapplies this rate. Example:
            ' rate 0.2 with transport 50 gives 10.
            _transportMontantTVA = _transportTxTVA * TransportHT

            ' Row 1 of the transport column holds this formatted text instead of a number, so
            ' nothing reads that cell as a rate.
            fgFacture.Item(1, colDef.transport) = String.Format("TVA:{0:c} ({1:p})", _transportMontantTVA, _transportTxTVA)
        End Set
    End Property

    Public Property TotalHT() As Double
        Get
            ' The pre-tax total is kept in the totals row and is the starting value of
            ' RecalculateTotal.
            Return fgFacture.Item(3, colDef.totalHT)
        End Get
        Set(ByVal Value As Double)
            fgFacture.Item(3, colDef.totalHT) = Value
        End Set
    End Property

    Public Property TVA() As Double
        Get
            ' This is a tax amount in row 2, not a rate; RecalculateTotal adds it unchanged.
            Return fgFacture.Item(2, colDef.tva)
        End Get
        Set(ByVal Value As Double)
            fgFacture.Item(2, colDef.tva) = Value
        End Set
    End Property

    Public Property TransportHT() As Double
        Get
            Return fgFacture.Item(2, colDef.transport)
        End Get
        Set(ByVal Value As Double)
            fgFacture.Item(2, colDef.transport) = Value
            ' Reassigning the stored rate recomputes the cached transport tax amount and its label
            ' for the new transport cost.
            TransportTVA = _transportTxTVA
        End Set
    End Property

    Public ReadOnly Property TotalTTC() As Double
        Get
            Return fgFacture.Item(3, colDef.totalTTC)
        End Get
    End Property

#Region " Initialisation Grille"
    Public ReadOnly Property Grid() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return Me.fgFacture
        End Get
    End Property

    Public Sub Initialize()
        ' define Title style
        Dim sT As C1.Win.C1FlexGrid.CellStyle = fgFacture.Styles.Add("Title")
        sT.Font = New Font(fgFacture.Font, FontStyle.Bold)
        sT.ForeColor = Color.Black
        sT.BackColor = Color.LightGray
        sT.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        'title row of fixed cell store col title
        fgFacture(0, colDef.remise) = "Remise"
        fgFacture(0, colDef.escompte) = "Escompte"
        fgFacture(0, colDef.tp) = Syvoza.slBase.defs.MyPoste.MentionTaxeFacture
        fgFacture(0, colDef.tva) = "T.V.A."
        fgFacture(0, colDef.transport) = "Transport"

        ' Attach style to first row
        fgFacture.Rows(0).Style = sT

        Dim sPC As C1.Win.C1FlexGrid.CellStyle = fgFacture.Styles.Add("DataPercent")
        sPC.Format = "p"
        ' Attach style to second row
        fgFacture.Rows(1).Style = sPC

        ' Define Calc'n style
        Dim sCalc As C1.Win.C1FlexGrid.CellStyle = fgFacture.Styles.Add("Calcul")
        sCalc.ForeColor = Color.Black
        sCalc.BackColor = Color.LightGray
        sCalc.Format = "c"
        ' Attach style to third row
        fgFacture.Rows(2).Style = sCalc

        ' Define Result style
        Dim sResult As C1.Win.C1FlexGrid.CellStyle = fgFacture.Styles.Add("Result")
        sResult.Font = New Font(fgFacture.Font, FontStyle.Bold)
        sResult.ForeColor = Color.Black
        sResult.BackColor = Color.Violet
        sResult.Format = "c"
        ' Attach style to last row
        fgFacture.Rows(3).Style = sResult
        ' END of Sum row format

        ' Define Result title style
        Dim bsTitle As C1.Win.C1FlexGrid.CellStyle = fgFacture.Styles.Add("BigResultTitle")
        bsTitle.MergeWith(sT)

        bsTitle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom

        bsTitle.Font = New Font(fgFacture.Font.Name, 10, FontStyle.Bold)

        '--------------------------------------------------------------------------------------------------------
        ' Show result
        fgFacture.Cols(colDef.totalHT).AllowMerging = True
        ' Rows 0 to 2 of this column are merged into one title cell, leaving only row 3 for the
        ' value; the total TTC column gets the same treatment.
        Dim cr As C1.Win.C1FlexGrid.CellRange = fgFacture.GetCellRange(0, colDef.totalHT, 2, colDef.totalHT)
        cr.Data = "Total H.T"
        cr.Style = bsTitle

        fgFacture.Cols(colDef.totalTTC).AllowMerging = True
        cr = fgFacture.GetCellRange(0, colDef.totalTTC, 2, colDef.totalTTC)

        cr.Data = "Total T.T.C"
        cr.Style = bsTitle

        ' Define Result style
        Dim sBigResult As C1.Win.C1FlexGrid.CellStyle = fgFacture.Styles.Add("BigResult")
        sBigResult.MergeWith(sResult)

        sBigResult.Font = New Font(fgFacture.Font.Name, 10, FontStyle.Bold)

        cr = Me.fgFacture.GetCellRange(3, colDef.totalHT)
        cr.Style = sBigResult

        cr = Me.fgFacture.GetCellRange(3, colDef.totalTTC)
        cr.Style = sBigResult
    End Sub
#End Region

    Public Sub RecalculateTotal()
        Dim prix As Double = fgFacture.Item(3, colDef.totalHT)
        ' Example: a total HT of 1000 with a remise of 0.1 gives 100, leaving 900. An escompte of
        ' 0.02 on 900 gives 18, leaving 882. Each rate applies to the already reduced price, so
        ' the order of the columns changes the result.
        fgFacture.Item(2, colDef.remise) = CV.CMoney(CDbl(fgFacture.Item(1, colDef.remise)) * prix)
        prix -= CDbl(fgFacture.Item(2, colDef.remise))
        fgFacture.Item(3, colDef.remise) = prix

        fgFacture.Item(2, colDef.escompte) = CV.CMoney(CDbl(fgFacture.Item(1, colDef.escompte)) * prix)
        prix -= CDbl(fgFacture.Item(2, colDef.escompte))
        fgFacture.Item(3, colDef.escompte) = prix

        fgFacture.Item(2, colDef.tp) = CV.CMoney(CDbl(fgFacture.Item(1, colDef.tp)) * prix)
        ' Unlike remise and escompte, this amount is added. Continuing the example, 0.01 on 882
        ' gives 8.82, for 890.82.
        prix += CDbl(fgFacture.Item(2, colDef.tp))
        fgFacture.Item(3, colDef.tp) = prix

        ' The TVA amount from row 2 is added as entered, for example 178 raises 890.82 to 1068.82.
        prix += CDbl(fgFacture.Item(2, colDef.tva))
        fgFacture.Item(3, colDef.tva) = CV.CMoney(prix)

        ' The transport total is its cost plus the cached tax amount, for example 50 plus 10 gives
        ' 60. The tax amount only changes when TransportTVA or TransportHT is set.
        fgFacture.Item(3, colDef.transport) = CV.CMoney(CDbl(fgFacture.Item(2, colDef.transport)) + _transportMontantTVA)

        ' The final total adds the transport total to the running price, for example 1068.82 plus
        ' 60 gives 1128.82.
        fgFacture.Item(3, colDef.totalTTC) = CV.CMoney(prix + CDbl(fgFacture.Item(3, colDef.transport)))
    End Sub
End Class
