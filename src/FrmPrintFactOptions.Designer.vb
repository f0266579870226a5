<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPrintFactOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPrintFactOptions))
        Me.rbListBL = New System.Windows.Forms.RadioButton()
        Me.rbListModeles = New System.Windows.Forms.RadioButton()
        Me.rbListArt = New System.Windows.Forms.RadioButton()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btOK = New System.Windows.Forms.Button()
        Me.Label = New System.Windows.Forms.Label()
        Me.tbNbrPrint = New System.Windows.Forms.NumericUpDown()
        Me.chkPrintObsMod = New System.Windows.Forms.CheckBox()
        Me.chkNoTitle = New System.Windows.Forms.CheckBox()
        Me.gbPrintOpt = New System.Windows.Forms.GroupBox()
        Me.pnlFactDet = New System.Windows.Forms.Panel()
        Me.chkPrintObsBL = New System.Windows.Forms.CheckBox()
        Me.chkPrintPoids = New System.Windows.Forms.CheckBox()
        CType(Me.tbNbrPrint, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPrintOpt.SuspendLayout()
        Me.pnlFactDet.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbListBL
        '
        resources.ApplyResources(Me.rbListBL, "rbListBL")
        Me.rbListBL.Name = "rbListBL"
        Me.rbListBL.UseVisualStyleBackColor = True
        '
        'rbListModeles
        '
        resources.ApplyResources(Me.rbListModeles, "rbListModeles")
        Me.rbListModeles.Checked = True
        Me.rbListModeles.Name = "rbListModeles"
        Me.rbListModeles.TabStop = True
        Me.rbListModeles.UseVisualStyleBackColor = True
        '
        'rbListArt
        '
        resources.ApplyResources(Me.rbListArt, "rbListArt")
        Me.rbListArt.Name = "rbListArt"
        Me.rbListArt.UseVisualStyleBackColor = True
        '
        'btCancel
        '
        resources.ApplyResources(Me.btCancel, "btCancel")
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Name = "btCancel"
        '
        'btOK
        '
        resources.ApplyResources(Me.btOK, "btOK")
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.Name = "btOK"
        '
        'Label
        '
        resources.ApplyResources(Me.Label, "Label")
        Me.Label.Name = "Label"
        '
        'tbNbrPrint
        '
        resources.ApplyResources(Me.tbNbrPrint, "tbNbrPrint")
        Me.tbNbrPrint.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tbNbrPrint.Name = "tbNbrPrint"
        Me.tbNbrPrint.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkPrintObsMod
        '
        resources.ApplyResources(Me.chkPrintObsMod, "chkPrintObsMod")
        Me.chkPrintObsMod.Name = "chkPrintObsMod"
        Me.chkPrintObsMod.UseVisualStyleBackColor = True
        '
        'chkNoTitle
        '
        resources.ApplyResources(Me.chkNoTitle, "chkNoTitle")
        Me.chkNoTitle.Name = "chkNoTitle"
        Me.tTip.SetToolTip(Me.chkNoTitle, resources.GetString("chkNoTitle.ToolTip"))
        Me.chkNoTitle.UseVisualStyleBackColor = True
        '
        'gbPrintOpt
        '
        Me.gbPrintOpt.Controls.Add(Me.rbListBL)
        Me.gbPrintOpt.Controls.Add(Me.rbListModeles)
        Me.gbPrintOpt.Controls.Add(Me.rbListArt)
        resources.ApplyResources(Me.gbPrintOpt, "gbPrintOpt")
        Me.gbPrintOpt.Name = "gbPrintOpt"
        Me.gbPrintOpt.TabStop = False
        '
        'pnlFactDet
        '
        Me.pnlFactDet.Controls.Add(Me.chkPrintPoids)
        Me.pnlFactDet.Controls.Add(Me.chkPrintObsBL)
        Me.pnlFactDet.Controls.Add(Me.gbPrintOpt)
        Me.pnlFactDet.Controls.Add(Me.chkPrintObsMod)
        resources.ApplyResources(Me.pnlFactDet, "pnlFactDet")
        Me.pnlFactDet.Name = "pnlFactDet"
        '
        'chkPrintObsBL
        '
        resources.ApplyResources(Me.chkPrintObsBL, "chkPrintObsBL")
        Me.chkPrintObsBL.Name = "chkPrintObsBL"
        Me.chkPrintObsBL.UseVisualStyleBackColor = True
        '
        'chkPrintPoids
        '
        resources.ApplyResources(Me.chkPrintPoids, "chkPrintPoids")
        Me.chkPrintPoids.Name = "chkPrintPoids"
        Me.chkPrintPoids.UseVisualStyleBackColor = True
        '
        'FrmPrintFactOptions
        '
        Me.AcceptButton = Me.btOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.Controls.Add(Me.pnlFactDet)
        Me.Controls.Add(Me.chkNoTitle)
        Me.Controls.Add(Me.Label)
        Me.Controls.Add(Me.tbNbrPrint)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btOK)
        Me.Name = "FrmPrintFactOptions"
        CType(Me.tbNbrPrint, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPrintOpt.ResumeLayout(False)
        Me.gbPrintOpt.PerformLayout()
        Me.pnlFactDet.ResumeLayout(False)
        Me.pnlFactDet.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbListBL As System.Windows.Forms.RadioButton
    Friend WithEvents rbListModeles As System.Windows.Forms.RadioButton
    Friend WithEvents rbListArt As System.Windows.Forms.RadioButton
    Protected Friend WithEvents btCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btOK As System.Windows.Forms.Button
    Friend WithEvents Label As System.Windows.Forms.Label
    Friend WithEvents tbNbrPrint As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkPrintObsMod As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoTitle As System.Windows.Forms.CheckBox
    Friend WithEvents gbPrintOpt As System.Windows.Forms.GroupBox
    Friend WithEvents pnlFactDet As System.Windows.Forms.Panel
    Friend WithEvents chkPrintObsBL As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintPoids As System.Windows.Forms.CheckBox

End Class
