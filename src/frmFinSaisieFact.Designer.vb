Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFinSaisieFact
    Inherits Syvoza.Detail.dtBons2.frmTotFact

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dvEchFact As C1.Data.C1DataView
    Friend WithEvents DSSaisieFact As C1.Data.C1DataSet


    'NOTE: The following procedure is required by the Windows Form Designer
    Friend WithEvents btDispatch As System.Windows.Forms.Button

    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFinSaisieFact))
        Me.dvEchFact = New C1.Data.C1DataView()
        Me.DSSaisieFact = New C1.Data.C1DataSet()
        Me.btDispatch = New System.Windows.Forms.Button()
        Me.gbTransport.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.lblTTC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbPRemise, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMRemise, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMEscompte, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbPEscompte, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMTP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbPTP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMTVA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbPTransport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbMTransport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTTransport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTTVA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTTP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTEscompte, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTRemise, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvEchFact, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DSSaisieFact, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbTransport
        '
        resources.ApplyResources(Me.gbTransport, "gbTransport")
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        '
        'btOK
        '
        resources.ApplyResources(Me.btOK, "btOK")
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        '
        'lblTTC
        '
        resources.ApplyResources(Me.lblTTC, "lblTTC")
        '
        'tbPRemise
        '
        Me.tbPRemise.ReadOnly = True
        Me.tTip.SetToolTip(Me.tbPRemise, resources.GetString("tbPRemise.ToolTip"))
        '
        'lblMRemise
        '
        resources.ApplyResources(Me.lblMRemise, "lblMRemise")
        '
        'lblMEscompte
        '
        resources.ApplyResources(Me.lblMEscompte, "lblMEscompte")
        '
        'lblMTP
        '
        resources.ApplyResources(Me.lblMTP, "lblMTP")
        '
        'lblMTVA
        '
        resources.ApplyResources(Me.lblMTVA, "lblMTVA")
        '
        'lblTTVA
        '
        resources.ApplyResources(Me.lblTTVA, "lblTTVA")
        '
        'lblTTP
        '
        resources.ApplyResources(Me.lblTTP, "lblTTP")
        '
        'lblTEscompte
        '
        resources.ApplyResources(Me.lblTEscompte, "lblTEscompte")
        '
        'lblTRemise
        '
        resources.ApplyResources(Me.lblTRemise, "lblTRemise")
        '
        'lblHT
        '
        resources.ApplyResources(Me.lblHT, "lblHT")
        '
        'btCancel
        '
        resources.ApplyResources(Me.btCancel, "btCancel")
        '
        'dvEchFact
        '
        Me.dvEchFact.BindingContextCtrl = Me
        Me.dvEchFact.DataSet = Me.DSSaisieFact
        Me.dvEchFact.TableName = "EchFact"
        Me.dvEchFact.TableViewName = ""
        '
        'DSSaisieFact
        '
        Me.DSSaisieFact.BindingContextCtrl = Me
        Me.DSSaisieFact.DataLibrary = "slDataLibrary"
        Me.DSSaisieFact.DataLibraryUrl = ""
        Me.DSSaisieFact.DataSetDef = "DSSaisieFact"
        Me.DSSaisieFact.EnforceConstraints = False
        Me.DSSaisieFact.FillOnRequest = False
        Me.DSSaisieFact.Locale = New System.Globalization.CultureInfo("fr-FR")
        Me.DSSaisieFact.Name = "DSSaisieFact"
        Me.DSSaisieFact.SchemaClassName = "Syvoza.slDataLibrary.DataClass"
        Me.DSSaisieFact.SchemaDef = Nothing
        '
        'btDispatch
        '
        resources.ApplyResources(Me.btDispatch, "btDispatch")
        Me.btDispatch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btDispatch.Name = "btDispatch"
        '
        'frmFinSaisieFact
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btDispatch)
        Me.Name = "frmFinSaisieFact"
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.gbTransport, 0)
        Me.Controls.SetChildIndex(Me.btOK, 0)
        Me.Controls.SetChildIndex(Me.lblHT, 0)
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.lblTTC, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.btCancel, 0)
        Me.Controls.SetChildIndex(Me.btDispatch, 0)
        Me.gbTransport.ResumeLayout(False)
        Me.gbTransport.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.lblTTC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbPRemise, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMRemise, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMEscompte, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbPEscompte, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMTP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbPTP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMTVA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbPTransport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbMTransport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTTransport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTTVA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTTP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTEscompte, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTRemise, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvEchFact, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DSSaisieFact, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
