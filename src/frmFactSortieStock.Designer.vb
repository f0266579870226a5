<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFactSortieStock
    Inherits Syvoza.slBase.frmBaseDlg

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFactSortieStock))
        Me.btValider = New System.Windows.Forms.Button
        Me.btAnnuler = New System.Windows.Forms.Button
        Me.lblNom = New System.Windows.Forms.Label
        Me.lblSociete = New System.Windows.Forms.Label
        Me.lblAdresse = New System.Windows.Forms.Label
        Me.tbNom = New System.Windows.Forms.TextBox
        Me.tbSociete = New System.Windows.Forms.TextBox
        Me.tbAddresse = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btValider
        '
        Me.btValider.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.btValider, "btValider")
        Me.btValider.Name = "btValider"
        Me.btValider.UseVisualStyleBackColor = True
        '
        'btAnnuler
        '
        Me.btAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btAnnuler, "btAnnuler")
        Me.btAnnuler.Name = "btAnnuler"
        Me.btAnnuler.UseVisualStyleBackColor = True
        '
        'lblNom
        '
        resources.ApplyResources(Me.lblNom, "lblNom")
        Me.lblNom.Name = "lblNom"
        '
        'lblSociete
        '
        resources.ApplyResources(Me.lblSociete, "lblSociete")
        Me.lblSociete.Name = "lblSociete"
        '
        'lblAdresse
        '
        resources.ApplyResources(Me.lblAdresse, "lblAdresse")
        Me.lblAdresse.Name = "lblAdresse"
        '
        'tbNom
        '
        resources.ApplyResources(Me.tbNom, "tbNom")
        Me.tbNom.Name = "tbNom"
        '
        'tbSociete
        '
        resources.ApplyResources(Me.tbSociete, "tbSociete")
        Me.tbSociete.Name = "tbSociete"
        '
        'tbAddresse
        '
        resources.ApplyResources(Me.tbAddresse, "tbAddresse")
        Me.tbAddresse.Name = "tbAddresse"
        '
        'frmFactSortieStock
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btAnnuler
        Me.Controls.Add(Me.tbAddresse)
        Me.Controls.Add(Me.tbSociete)
        Me.Controls.Add(Me.tbNom)
        Me.Controls.Add(Me.lblAdresse)
        Me.Controls.Add(Me.lblSociete)
        Me.Controls.Add(Me.lblNom)
        Me.Controls.Add(Me.btAnnuler)
        Me.Controls.Add(Me.btValider)
        Me.Name = "frmFactSortieStock"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btValider As System.Windows.Forms.Button
    Friend WithEvents btAnnuler As System.Windows.Forms.Button
    Friend WithEvents lblNom As System.Windows.Forms.Label
    Friend WithEvents lblSociete As System.Windows.Forms.Label
    Friend WithEvents lblAdresse As System.Windows.Forms.Label
    Friend WithEvents tbNom As System.Windows.Forms.TextBox
    Friend WithEvents tbSociete As System.Windows.Forms.TextBox
    Friend WithEvents tbAddresse As System.Windows.Forms.TextBox

End Class
