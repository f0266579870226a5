<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRechFAClient
    Inherits Syvoza.Detail.dtBons2.frmRechBonClient

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRechFAClient))
        Me.dvFactureClient = New C1.Data.C1DataView
        Me.DSRechFactureClient = New C1.Data.C1DataSet
        Me.pnlCA = New System.Windows.Forms.Panel
        Me.lblGain = New System.Windows.Forms.Label
        Me.lblSoldeHT = New System.Windows.Forms.Label
        Me.chkDisplayCA = New System.Windows.Forms.CheckBox
        Me.dvFactureClientLibre = New C1.Data.C1DataView
        Me.cbEtat = New System.Windows.Forms.ComboBox
        Me.lblTEtat = New System.Windows.Forms.Label
        Me.cbAgent = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cbModeRegl = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.UcDateEcheance = New Syvoza.slCommun.ucDateRange
        Me.chkFilterEch = New System.Windows.Forms.CheckBox
        Me.btPrintSelection = New C1.Win.C1Input.DropDownItem
        Me.btSendMailSelection = New C1.Win.C1Input.DropDownItem
        Me.btGenerateReglement = New C1.Win.C1Input.DropDownItem
        Me.btSendRelanceSelection = New C1.Win.C1Input.DropDownItem
        Me.chkDisplayRelance = New System.Windows.Forms.CheckBox
        CType(Me.lblSolde, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSolde.SuspendLayout()
        Me.gbResult.SuspendLayout()
        CType(Me.fgResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.szDialog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.szDialog.SuspendLayout()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvFactureClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DSRechFactureClient, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCA.SuspendLayout()
        CType(Me.dvFactureClientLibre, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ucDateSel
        '
        resources.ApplyResources(Me.ucDateSel, "ucDateSel")
        Me.ucDateSel.TitleText = "Date facture:"
        '
        'lblSolde
        '
        resources.ApplyResources(Me.lblSolde, "lblSolde")
        '
        'pnlSolde
        '
        Me.pnlSolde.BackColor = System.Drawing.Color.Blue
        Me.pnlSolde.Controls.Add(Me.pnlCA)
        resources.ApplyResources(Me.pnlSolde, "pnlSolde")
        Me.pnlSolde.Controls.SetChildIndex(Me.pnlCA, 0)
        Me.pnlSolde.Controls.SetChildIndex(Me.Label1, 0)
        Me.pnlSolde.Controls.SetChildIndex(Me.lblSolde, 0)
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        '
        'chkGroup
        '
        resources.ApplyResources(Me.chkGroup, "chkGroup")
        '
        'tbObs
        '
        resources.ApplyResources(Me.tbObs, "tbObs")
        '
        'lblObs
        '
        resources.ApplyResources(Me.lblObs, "lblObs")
        '
        'btSelectionSplit
        '
        Me.btSelectionSplit.Items.Add(Me.btPrintSelection)
        Me.btSelectionSplit.Items.Add(Me.btSendMailSelection)
        Me.btSelectionSplit.Items.Add(Me.btGenerateReglement)
        Me.btSelectionSplit.Items.Add(Me.btSendRelanceSelection)
        resources.ApplyResources(Me.btSelectionSplit, "btSelectionSplit")
        '
        'elemSel
        '
        resources.ApplyResources(Me.elemSel, "elemSel")
        '
        'lblNoResult
        '
        resources.ApplyResources(Me.lblNoResult, "lblNoResult")
        '
        'btSearch
        '
        resources.ApplyResources(Me.btSearch, "btSearch")
        '
        'gbResult
        '
        resources.ApplyResources(Me.gbResult, "gbResult")
        '
        'fgResult
        '
        Me.fgResult.Rows.Count = 3
        Me.fgResult.Rows.DefaultSize = 17
        resources.ApplyResources(Me.fgResult, "fgResult")
        Me.fgResult.Tree.Column = 0
        Me.fgResult.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        '
        'szDialog
        '
        Me.szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.None
        Me.szDialog.Controls.Add(Me.chkDisplayRelance)
        Me.szDialog.Controls.Add(Me.chkFilterEch)
        Me.szDialog.Controls.Add(Me.UcDateEcheance)
        Me.szDialog.Controls.Add(Me.cbModeRegl)
        Me.szDialog.Controls.Add(Me.Label3)
        Me.szDialog.Controls.Add(Me.cbAgent)
        Me.szDialog.Controls.Add(Me.Label2)
        Me.szDialog.Controls.Add(Me.cbEtat)
        Me.szDialog.Controls.Add(Me.lblTEtat)
        Me.szDialog.Controls.Add(Me.chkDisplayCA)
        Me.szDialog.GridDefinition = resources.GetString("szDialog.GridDefinition")
        resources.ApplyResources(Me.szDialog, "szDialog")
        Me.szDialog.Controls.SetChildIndex(Me.btSelectionSplit, 0)
        Me.szDialog.Controls.SetChildIndex(Me.chkDisplayCA, 0)
        Me.szDialog.Controls.SetChildIndex(Me.lblTEtat, 0)
        Me.szDialog.Controls.SetChildIndex(Me.cbEtat, 0)
        Me.szDialog.Controls.SetChildIndex(Me.Label2, 0)
        Me.szDialog.Controls.SetChildIndex(Me.cbAgent, 0)
        Me.szDialog.Controls.SetChildIndex(Me.Label3, 0)
        Me.szDialog.Controls.SetChildIndex(Me.cbModeRegl, 0)
        Me.szDialog.Controls.SetChildIndex(Me.lblObs, 0)
        Me.szDialog.Controls.SetChildIndex(Me.tbObs, 0)
        Me.szDialog.Controls.SetChildIndex(Me.chkGroup, 0)
        Me.szDialog.Controls.SetChildIndex(Me.btSearch, 0)
        Me.szDialog.Controls.SetChildIndex(Me.gbResult, 0)
        Me.szDialog.Controls.SetChildIndex(Me.lblNoResult, 0)
        Me.szDialog.Controls.SetChildIndex(Me.btClose, 0)
        Me.szDialog.Controls.SetChildIndex(Me.btPrint, 0)
        Me.szDialog.Controls.SetChildIndex(Me.elemSel, 0)
        Me.szDialog.Controls.SetChildIndex(Me.ucDateSel, 0)
        Me.szDialog.Controls.SetChildIndex(Me.UcDateEcheance, 0)
        Me.szDialog.Controls.SetChildIndex(Me.chkFilterEch, 0)
        Me.szDialog.Controls.SetChildIndex(Me.chkDisplayRelance, 0)
        '
        'btClose
        '
        resources.ApplyResources(Me.btClose, "btClose")
        '
        'btPrint
        '
        resources.ApplyResources(Me.btPrint, "btPrint")
        '
        'C1StatusBar1
        '
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 405)
        Me.C1StatusBar1.Size = New System.Drawing.Size(696, 23)
        '
        'dvFactureClient
        '
        Me.dvFactureClient.AllowAddNew = False
        Me.dvFactureClient.AllowDelete = False
        Me.dvFactureClient.DataSet = Me.DSRechFactureClient
        Me.dvFactureClient.ReadOnly = True
        Me.dvFactureClient.TableName = ""
        Me.dvFactureClient.TableViewName = "RechFactureClient"
        '
        'DSRechFactureClient
        '
        Me.DSRechFactureClient.DataLibrary = "slDataLibrary"
        Me.DSRechFactureClient.DataLibraryUrl = ""
        Me.DSRechFactureClient.DataSetDef = "DSRechFactureClient"
        Me.DSRechFactureClient.FillOnRequest = False
        Me.DSRechFactureClient.Locale = New System.Globalization.CultureInfo("fr-FR")
        Me.DSRechFactureClient.Name = "DSRechFactureClient"
        Me.DSRechFactureClient.SchemaClassName = "Syvoza.slDataLibrary.DataClass"
        Me.DSRechFactureClient.SchemaDef = Nothing
        '
        'pnlCA
        '
        Me.pnlCA.BackColor = System.Drawing.Color.Blue
        Me.pnlCA.Controls.Add(Me.lblGain)
        Me.pnlCA.Controls.Add(Me.lblSoldeHT)
        resources.ApplyResources(Me.pnlCA, "pnlCA")
        Me.pnlCA.Name = "pnlCA"
        '
        'lblGain
        '
        Me.lblGain.BackColor = System.Drawing.Color.Blue
        resources.ApplyResources(Me.lblGain, "lblGain")
        Me.lblGain.ForeColor = System.Drawing.Color.GhostWhite
        Me.lblGain.Name = "lblGain"
        '
        'lblSoldeHT
        '
        Me.lblSoldeHT.BackColor = System.Drawing.Color.Blue
        resources.ApplyResources(Me.lblSoldeHT, "lblSoldeHT")
        Me.lblSoldeHT.ForeColor = System.Drawing.Color.GhostWhite
        Me.lblSoldeHT.Name = "lblSoldeHT"
        '
        'chkDisplayCA
        '
        resources.ApplyResources(Me.chkDisplayCA, "chkDisplayCA")
        Me.chkDisplayCA.Name = "chkDisplayCA"
        '
        'dvFactureClientLibre
        '
        Me.dvFactureClientLibre.AllowAddNew = False
        Me.dvFactureClientLibre.AllowDelete = False
        Me.dvFactureClientLibre.DataSet = Me.DSRechFactureClient
        Me.dvFactureClientLibre.ReadOnly = True
        Me.dvFactureClientLibre.TableName = ""
        Me.dvFactureClientLibre.TableViewName = "RechFactureClientLibre"
        '
        'cbEtat
        '
        Me.cbEtat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cbEtat, "cbEtat")
        Me.cbEtat.Name = "cbEtat"
        '
        'lblTEtat
        '
        Me.lblTEtat.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblTEtat, "lblTEtat")
        Me.lblTEtat.Name = "lblTEtat"
        '
        'cbAgent
        '
        Me.cbAgent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cbAgent, "cbAgent")
        Me.cbAgent.Name = "cbAgent"
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'cbModeRegl
        '
        Me.cbModeRegl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cbModeRegl, "cbModeRegl")
        Me.cbModeRegl.Name = "cbModeRegl"
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'UcDateEcheance
        '
        resources.ApplyResources(Me.UcDateEcheance, "UcDateEcheance")
        Me.UcDateEcheance.IsReadOnly = False
        Me.UcDateEcheance.Name = "UcDateEcheance"
        Me.UcDateEcheance.TitleBold = False
        Me.UcDateEcheance.TitleText = "Période échéance:"
        '
        'chkFilterEch
        '
        resources.ApplyResources(Me.chkFilterEch, "chkFilterEch")
        Me.chkFilterEch.Name = "chkFilterEch"
        Me.chkFilterEch.UseVisualStyleBackColor = True
        '
        'btPrintSelection
        '
        resources.ApplyResources(Me.btPrintSelection, "btPrintSelection")
        '
        'btSendMailSelection
        '
        resources.ApplyResources(Me.btSendMailSelection, "btSendMailSelection")
        '
        'btGenerateReglement
        '
        resources.ApplyResources(Me.btGenerateReglement, "btGenerateReglement")
        '
        'btSendRelanceSelection
        '
        resources.ApplyResources(Me.btSendRelanceSelection, "btSendRelanceSelection")
        '
        'chkDisplayRelance
        '
        resources.ApplyResources(Me.chkDisplayRelance, "chkDisplayRelance")
        Me.chkDisplayRelance.Name = "chkDisplayRelance"
        '
        'frmRechFAClient
        '
        resources.ApplyResources(Me, "$this")
        Me.Name = "frmRechFAClient"
        CType(Me.lblSolde, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSolde.ResumeLayout(False)
        Me.gbResult.ResumeLayout(False)
        CType(Me.fgResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.szDialog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.szDialog.ResumeLayout(False)
        Me.szDialog.PerformLayout()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvFactureClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DSRechFactureClient, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCA.ResumeLayout(False)
        CType(Me.dvFactureClientLibre, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dvFactureClient As C1.Data.C1DataView
    Friend WithEvents DSRechFactureClient As C1.Data.C1DataSet
    Protected Friend WithEvents pnlCA As System.Windows.Forms.Panel
    Friend WithEvents lblSoldeHT As System.Windows.Forms.Label
    Friend WithEvents chkDisplayCA As System.Windows.Forms.CheckBox
    Friend WithEvents dvFactureClientLibre As C1.Data.C1DataView
    Protected Friend WithEvents cbEtat As System.Windows.Forms.ComboBox
    Protected Friend WithEvents lblTEtat As System.Windows.Forms.Label
    Friend WithEvents lblGain As System.Windows.Forms.Label
    Protected Friend WithEvents cbAgent As System.Windows.Forms.ComboBox
    Protected Friend WithEvents Label2 As System.Windows.Forms.Label
    Protected Friend WithEvents cbModeRegl As System.Windows.Forms.ComboBox
    Protected Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkFilterEch As System.Windows.Forms.CheckBox
    Friend WithEvents UcDateEcheance As Syvoza.slCommun.ucDateRange
    Friend WithEvents btPrintSelection As C1.Win.C1Input.DropDownItem
    Friend WithEvents btSendMailSelection As C1.Win.C1Input.DropDownItem
    Friend WithEvents btGenerateReglement As C1.Win.C1Input.DropDownItem
    Friend WithEvents btSendRelanceSelection As C1.Win.C1Input.DropDownItem
    Friend WithEvents chkDisplayRelance As System.Windows.Forms.CheckBox
End Class
