Partial Class frmTotFact

    ' Laid out here in code: the base has no .resx. The derived designers (frmDetailFATot,
    ' frmFinSaisieFact) re-apply their own resources over these controls.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.gbTransport = New System.Windows.Forms.GroupBox
        Me.lblTitreRemise = New System.Windows.Forms.Label
        Me.lblTitreEscompte = New System.Windows.Forms.Label
        Me.lblTitreTP = New System.Windows.Forms.Label
        Me.lblTitreTVA = New System.Windows.Forms.Label
        Me.lblTitreMTransport = New System.Windows.Forms.Label
        Me.lblTitrePTransport = New System.Windows.Forms.Label
        Me.tbPRemise = New C1.Win.C1Input.C1NumericEdit
        Me.tbPEscompte = New C1.Win.C1Input.C1NumericEdit
        Me.tbPTP = New C1.Win.C1Input.C1NumericEdit
        Me.tbPTransport = New C1.Win.C1Input.C1NumericEdit
        Me.tbMTransport = New C1.Win.C1Input.C1NumericEdit
        Me.lblHT = New C1.Win.C1Input.C1Label
        Me.lblTTC = New C1.Win.C1Input.C1Label
        Me.lblMRemise = New C1.Win.C1Input.C1Label
        Me.lblMEscompte = New C1.Win.C1Input.C1Label
        Me.lblMTP = New C1.Win.C1Input.C1Label
        Me.lblMTVA = New C1.Win.C1Input.C1Label
        Me.lblTRemise = New C1.Win.C1Input.C1Label
        Me.lblTEscompte = New C1.Win.C1Input.C1Label
        Me.lblTTP = New C1.Win.C1Input.C1Label
        Me.lblTTVA = New C1.Win.C1Input.C1Label
        Me.lblTTransport = New C1.Win.C1Input.C1Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.btOK = New System.Windows.Forms.Button
        Me.btCancel = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.gbTransport.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6 / lblHT
        '
        SetRow(Me.Label6, "Total H.T. :", 12, 14, 100)
        SetValueCell(Me.lblHT, "lblHT", 300, 12, True)
        '
        'GroupBox1 : taux, montant et cumul de chaque étape
        '
        Me.GroupBox1.Text = "Totaux"
        Me.GroupBox1.Location = New System.Drawing.Point(8, 38)
        Me.GroupBox1.Size = New System.Drawing.Size(396, 128)
        Me.GroupBox1.Name = "GroupBox1"
        SetRow(Me.lblTitreRemise, "Remise :", 10, 24, 110)
        SetRow(Me.lblTitreEscompte, "Escompte :", 10, 50, 110)
        SetRow(Me.lblTitreTP, "Taxe parafiscale :", 10, 76, 110)
        SetRow(Me.lblTitreTVA, "T.V.A. :", 10, 102, 110)
        SetRateBox(Me.tbPRemise, "tbPRemise", 118, 21)
        SetRateBox(Me.tbPEscompte, "tbPEscompte", 118, 47)
        SetRateBox(Me.tbPTP, "tbPTP", 118, 73)
        SetValueCell(Me.lblMRemise, "lblMRemise", 190, 21, False)
        SetValueCell(Me.lblMEscompte, "lblMEscompte", 190, 47, False)
        SetValueCell(Me.lblMTP, "lblMTP", 190, 73, False)
        SetValueCell(Me.lblMTVA, "lblMTVA", 190, 99, False)
        SetValueCell(Me.lblTRemise, "lblTRemise", 292, 21, False)
        SetValueCell(Me.lblTEscompte, "lblTEscompte", 292, 47, False)
        SetValueCell(Me.lblTTP, "lblTTP", 292, 73, False)
        SetValueCell(Me.lblTTVA, "lblTTVA", 292, 99, False)
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitreRemise, Me.lblTitreEscompte, Me.lblTitreTP, Me.lblTitreTVA, _
            Me.tbPRemise, Me.tbPEscompte, Me.tbPTP, Me.lblMRemise, Me.lblMEscompte, Me.lblMTP, Me.lblMTVA, _
            Me.lblTRemise, Me.lblTEscompte, Me.lblTTP, Me.lblTTVA})
        '
        'gbTransport : montant H.T., taux de T.V.A. et total T.T.C. du transport
        '
        Me.gbTransport.Text = "Transport"
        Me.gbTransport.Location = New System.Drawing.Point(8, 170)
        Me.gbTransport.Size = New System.Drawing.Size(396, 52)
        Me.gbTransport.Name = "gbTransport"
        SetRow(Me.lblTitreMTransport, "Montant H.T. :", 10, 24, 80)
        Me.tbMTransport.Name = "tbMTransport"
        Me.tbMTransport.CustomFormat = "c"
        Me.tbMTransport.Location = New System.Drawing.Point(90, 21)
        Me.tbMTransport.Size = New System.Drawing.Size(84, 20)
        SetRow(Me.lblTitrePTransport, "T.V.A. :", 178, 24, 44)
        SetRateBox(Me.tbPTransport, "tbPTransport", 222, 21)
        SetValueCell(Me.lblTTransport, "lblTTransport", 292, 21, False)
        Me.gbTransport.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitreMTransport, Me.tbMTransport, _
            Me.lblTitrePTransport, Me.tbPTransport, Me.lblTTransport})
        '
        'Label7 / lblTTC
        '
        SetRow(Me.Label7, "Total T.T.C. :", 12, 234, 100)
        SetValueCell(Me.lblTTC, "lblTTC", 300, 232, True)
        '
        'btOK / btCancel
        '
        Me.btOK.Name = "btOK"
        Me.btOK.Text = "Valider"
        Me.btOK.Location = New System.Drawing.Point(248, 264)
        Me.btOK.Size = New System.Drawing.Size(75, 23)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Text = "Annuler"
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(329, 264)
        Me.btCancel.Size = New System.Drawing.Size(75, 23)
        '
        'frmTotFact
        '
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(412, 296)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Totaux de la facture"
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label6, Me.lblHT, Me.GroupBox1, Me.gbTransport, _
            Me.Label7, Me.lblTTC, Me.btOK, Me.btCancel})
        Me.Name = "frmTotFact"
        Me.GroupBox1.ResumeLayout(False)
        Me.gbTransport.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private Shared Sub SetRow(l As System.Windows.Forms.Label, text As String, x As Integer, y As Integer, w As Integer)
        l.Text = text
        l.Location = New System.Drawing.Point(x, y)
        l.Size = New System.Drawing.Size(w, 16)
    End Sub

    ' Taux saisis en fraction (0,1) et affichés en pourcentage (10,00 %).
    Private Shared Sub SetRateBox(tb As C1.Win.C1Input.C1NumericEdit, name As String, x As Integer, y As Integer)
        tb.Name = name
        tb.CustomFormat = "p2"
        tb.Location = New System.Drawing.Point(x, y)
        tb.Size = New System.Drawing.Size(66, 20)
    End Sub

    Private Shared Sub SetValueCell(l As C1.Win.C1Input.C1Label, name As String, x As Integer, y As Integer, bold As Boolean)
        l.Name = name
        l.DataType = GetType(Double)
        l.CustomFormat = "c"
        l.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        l.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        l.Location = New System.Drawing.Point(x, y)
        l.Size = New System.Drawing.Size(96, 20)
        If bold Then l.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold)
    End Sub

    Private lblTitreRemise As System.Windows.Forms.Label
    Private lblTitreEscompte As System.Windows.Forms.Label
    Private lblTitreTP As System.Windows.Forms.Label
    Private lblTitreTVA As System.Windows.Forms.Label
    Private lblTitreMTransport As System.Windows.Forms.Label
    Private lblTitrePTransport As System.Windows.Forms.Label
    Protected Friend WithEvents tbPRemise As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents tbPEscompte As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents tbPTP As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents tbPTransport As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents tbMTransport As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblHT As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblTTC As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblMRemise As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblMEscompte As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblMTP As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblMTVA As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblTRemise As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblTEscompte As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblTTP As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblTTVA As C1.Win.C1Input.C1Label
    Protected Friend WithEvents lblTTransport As C1.Win.C1Input.C1Label
    Protected Friend WithEvents btOK As System.Windows.Forms.Button
    Protected Friend WithEvents btCancel As System.Windows.Forms.Button
    Protected Friend WithEvents gbTransport As System.Windows.Forms.GroupBox
    Protected Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Protected Friend WithEvents Label6 As System.Windows.Forms.Label
    Protected Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
