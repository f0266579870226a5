Partial Class frmFactDispatch

    ' Laid out here in code: the form has no .resx.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitre = New System.Windows.Forms.Label
        Me.fgEch = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.btAdd = New System.Windows.Forms.Button
        Me.btRemove = New System.Windows.Forms.Button
        Me.lblReste = New System.Windows.Forms.Label
        Me.btOK = New System.Windows.Forms.Button
        Me.btCancel = New System.Windows.Forms.Button
        CType(Me.fgEch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitre
        '
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Location = New System.Drawing.Point(8, 8)
        Me.lblTitre.Size = New System.Drawing.Size(300, 18)
        '
        'fgEch : date et montant de chaque échéance
        '
        Me.fgEch.Name = "fgEch"
        Me.fgEch.Location = New System.Drawing.Point(8, 30)
        Me.fgEch.Size = New System.Drawing.Size(220, 170)
        Me.fgEch.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.fgEch.Rows.Fixed = 1
        Me.fgEch.Rows.Count = 1
        Me.fgEch.Cols.Count = 2
        Me.fgEch.Cols(0).Caption = "Date échéance"
        Me.fgEch.Cols(0).DataType = GetType(Date)
        Me.fgEch.Cols(0).Format = "dd/MM/yyyy"
        Me.fgEch.Cols(0).Width = 100
        Me.fgEch.Cols(1).Caption = "Montant"
        Me.fgEch.Cols(1).DataType = GetType(Double)
        Me.fgEch.Cols(1).Format = "c"
        Me.fgEch.Cols(1).Width = 100
        '
        'btAdd / btRemove
        '
        Me.btAdd.Name = "btAdd"
        Me.btAdd.Text = "Ajouter"
        Me.btAdd.Location = New System.Drawing.Point(236, 30)
        Me.btAdd.Size = New System.Drawing.Size(75, 23)
        Me.btAdd.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.btRemove.Name = "btRemove"
        Me.btRemove.Text = "Supprimer"
        Me.btRemove.Location = New System.Drawing.Point(236, 59)
        Me.btRemove.Size = New System.Drawing.Size(75, 23)
        Me.btRemove.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        '
        'lblReste
        '
        Me.lblReste.Name = "lblReste"
        Me.lblReste.Location = New System.Drawing.Point(8, 208)
        Me.lblReste.Size = New System.Drawing.Size(220, 18)
        Me.lblReste.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        '
        'btOK / btCancel
        '
        Me.btOK.Name = "btOK"
        Me.btOK.Text = "Valider"
        Me.btOK.Location = New System.Drawing.Point(155, 232)
        Me.btOK.Size = New System.Drawing.Size(75, 23)
        Me.btOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Text = "Annuler"
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(236, 232)
        Me.btCancel.Size = New System.Drawing.Size(75, 23)
        Me.btCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        '
        'frmFactDispatch
        '
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(319, 263)
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Échéances de la facture"
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblTitre, Me.fgEch, Me.btAdd, Me.btRemove, Me.lblReste, Me.btOK, Me.btCancel})
        Me.Name = "frmFactDispatch"
        CType(Me.fgEch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents fgEch As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btAdd As System.Windows.Forms.Button
    Friend WithEvents btRemove As System.Windows.Forms.Button
    Friend WithEvents lblReste As System.Windows.Forms.Label
    Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents btCancel As System.Windows.Forms.Button
End Class
