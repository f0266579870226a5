Partial Class frmRechBonClient

    ' Laid out here in code: the base has no .resx. frmRechFAClient re-applies its own resources
    ' over these controls and adds the items of btSelectionSplit.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ucDateSel = New Syvoza.slCommun.ucDateRange
        Me.lblObs = New System.Windows.Forms.Label
        Me.tbObs = New System.Windows.Forms.TextBox
        Me.chkGroup = New System.Windows.Forms.CheckBox
        Me.pnlSolde = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblSolde = New C1.Win.C1Input.C1Label
        Me.btSelectionSplit = New C1.Win.C1Input.C1SplitButton
        Me.btCustomMenu1 = New C1.Win.C1Input.DropDownItem
        Me.pnlSolde.SuspendLayout()
        Me.szDialog.SuspendLayout()
        '
        'ucDateSel : filtre sur la date du document
        '
        Me.ucDateSel.Name = "ucDateSel"
        Me.ucDateSel.Location = New System.Drawing.Point(266, 4)
        '
        'chkGroup
        '
        Me.chkGroup.Name = "chkGroup"
        Me.chkGroup.Text = "Grouper"
        Me.chkGroup.AutoSize = True
        Me.chkGroup.Location = New System.Drawing.Point(530, 12)
        Me.chkGroup.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        '
        'lblObs / tbObs
        '
        Me.lblObs.Name = "lblObs"
        Me.lblObs.Text = "Observations :"
        Me.lblObs.AutoSize = True
        Me.lblObs.Location = New System.Drawing.Point(8, 41)
        Me.tbObs.Name = "tbObs"
        Me.tbObs.Location = New System.Drawing.Point(100, 38)
        Me.tbObs.Size = New System.Drawing.Size(250, 20)
        '
        'gbResult
        '
        Me.gbResult.SetBounds(8, 64, 678, 358)
        '
        'pnlSolde : solde des documents trouvés
        '
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Solde :"
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label1.Location = New System.Drawing.Point(3, 7)
        Me.lblSolde.Name = "lblSolde"
        Me.lblSolde.DataType = GetType(Double)
        Me.lblSolde.CustomFormat = "C"
        Me.lblSolde.ForeColor = System.Drawing.Color.GhostWhite
        Me.lblSolde.Font = New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont, System.Drawing.FontStyle.Bold)
        Me.lblSolde.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSolde.Location = New System.Drawing.Point(50, 3)
        Me.lblSolde.Size = New System.Drawing.Size(120, 20)
        Me.pnlSolde.Name = "pnlSolde"
        Me.pnlSolde.Location = New System.Drawing.Point(8, 428)
        Me.pnlSolde.Size = New System.Drawing.Size(420, 28)
        Me.pnlSolde.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.pnlSolde.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.lblSolde})
        '
        'btSelectionSplit : actions sur les lignes cochées
        '
        Me.btSelectionSplit.Name = "btSelectionSplit"
        Me.btSelectionSplit.Text = "Sélection"
        Me.btSelectionSplit.Location = New System.Drawing.Point(434, 430)
        Me.btSelectionSplit.Size = New System.Drawing.Size(90, 23)
        Me.btSelectionSplit.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.btCustomMenu1.Text = "Exporter la sélection en PDF"
        '
        'szDialog
        '
        Me.szDialog.Controls.AddRange(New System.Windows.Forms.Control() {Me.ucDateSel, Me.chkGroup, Me.lblObs, Me.tbObs, Me.pnlSolde, Me.btSelectionSplit})
        Me.pnlSolde.ResumeLayout(False)
        Me.szDialog.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents ucDateSel As Syvoza.slCommun.ucDateRange
    Protected Friend WithEvents lblObs As System.Windows.Forms.Label
    Protected Friend WithEvents tbObs As System.Windows.Forms.TextBox
    Protected Friend WithEvents Label1 As System.Windows.Forms.Label
    Protected Friend WithEvents lblSolde As C1.Win.C1Input.C1Label
    Protected Friend WithEvents pnlSolde As System.Windows.Forms.Panel
    Protected Friend WithEvents chkGroup As System.Windows.Forms.CheckBox
    Protected Friend WithEvents btSelectionSplit As C1.Win.C1Input.C1SplitButton
    Private WithEvents btCustomMenu1 As C1.Win.C1Input.DropDownItem
End Class
