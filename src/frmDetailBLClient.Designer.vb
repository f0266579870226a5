Imports C1.Win.C1Input
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDetailBLClient
    Inherits Syvoza.slBons.frmDetailBaseBL

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDetailBLClient))
        Me.tbRemise = New C1.Win.C1Input.C1NumericEdit
        Me.lblRemise = New System.Windows.Forms.Label
        Me.lblMarge = New System.Windows.Forms.Label
        Me.tbMarge = New C1.Win.C1Input.C1NumericEdit
        Me.btChangeRemise = New System.Windows.Forms.Button
        Me.btChangeMarge = New System.Windows.Forms.Button
        Me.btRefreshTransport = New System.Windows.Forms.Button
        Me.lblTPoids = New System.Windows.Forms.Label
        Me.lblPoids = New System.Windows.Forms.Label
        Me.lblTransport = New System.Windows.Forms.Label
        Me.lblTTransport = New System.Windows.Forms.Label
        CType(Me.lblMargeGlobale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGainGlobal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbObs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DSDetailBL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvDetailBL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbInfo.SuspendLayout()
        CType(Me.lblDest, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DSBon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvBon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbNum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbColis, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbResult.SuspendLayout()
        CType(Me.fgResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.szDialog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.szDialog.SuspendLayout()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbRemise, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbMarge, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblMargeGlobale
        '
        resources.ApplyResources(Me.lblMargeGlobale, "lblMargeGlobale")
        '
        'lblGainGlobal
        '
        resources.ApplyResources(Me.lblGainGlobal, "lblGainGlobal")
        '
        'lblTGainGlobal
        '
        resources.ApplyResources(Me.lblTGainGlobal, "lblTGainGlobal")
        '
        'lblTMargeGlobale
        '
        resources.ApplyResources(Me.lblTMargeGlobale, "lblTMargeGlobale")
        '
        'tbObs
        '
        resources.ApplyResources(Me.tbObs, "tbObs")
        '
        'lblTObs
        '
        Me.lblTObs.ForeColor = System.Drawing.Color.Blue
        resources.ApplyResources(Me.lblTObs, "lblTObs")
        '
        'dtpDate
        '
        Me.dtpDate.Calendar.Font = CType(resources.GetObject("dtpDate.Calendar.Font"), System.Drawing.Font)
        Me.dtpDate.Calendar.ShowClearButton = False
        Me.dtpDate.Calendar.ShowToday = True
        Me.dtpDate.Calendar.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        resources.ApplyResources(Me.dtpDate, "dtpDate")
        '
        'chkPrint
        '
        resources.ApplyResources(Me.chkPrint, "chkPrint")
        '
        'chkEtiq
        '
        resources.ApplyResources(Me.chkEtiq, "chkEtiq")
        '
        'chkAffichageDesPrixDachatExpediteur
        '
        resources.ApplyResources(Me.chkAffichageDesPrixDachatExpediteur, "chkAffichageDesPrixDachatExpediteur")
        '
        'lblDate
        '
        resources.ApplyResources(Me.lblDate, "lblDate")
        '
        'lblTDate
        '
        resources.ApplyResources(Me.lblTDate, "lblTDate")
        '
        'gbInfo
        '
        Me.gbInfo.Controls.Add(Me.btRefreshTransport)
        Me.gbInfo.Controls.Add(Me.lblTransport)
        Me.gbInfo.Controls.Add(Me.lblTPoids)
        Me.gbInfo.Controls.Add(Me.btChangeMarge)
        Me.gbInfo.Controls.Add(Me.lblTTransport)
        Me.gbInfo.Controls.Add(Me.btChangeRemise)
        Me.gbInfo.Controls.Add(Me.lblPoids)
        Me.gbInfo.Controls.Add(Me.lblMarge)
        Me.gbInfo.Controls.Add(Me.tbMarge)
        Me.gbInfo.Controls.Add(Me.tbRemise)
        Me.gbInfo.Controls.Add(Me.lblRemise)
        resources.ApplyResources(Me.gbInfo, "gbInfo")
        Me.gbInfo.Controls.SetChildIndex(Me.lblTMargeGlobale, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblTGainGlobal, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblGainGlobal, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblMargeGlobale, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblTObs, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.tbObs, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.tbNum, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblNum, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblRemise, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.tbRemise, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.tbMarge, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblMarge, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblPoids, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.btChangeRemise, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblTTransport, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.btChangeMarge, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblTPoids, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblTransport, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.btRefreshTransport, 0)
        '
        'btOK
        '
        resources.ApplyResources(Me.btOK, "btOK")
        '
        'lblDest
        '
        resources.ApplyResources(Me.lblDest, "lblDest")
        '
        'lblTDest
        '
        resources.ApplyResources(Me.lblTDest, "lblTDest")
        '
        'lblSource
        '
        resources.ApplyResources(Me.lblSource, "lblSource")
        '
        'lblTSource
        '
        resources.ApplyResources(Me.lblTSource, "lblTSource")
        '
        'lblNum
        '
        Me.lblNum.ForeColor = System.Drawing.Color.Blue
        resources.ApplyResources(Me.lblNum, "lblNum")
        '
        'tbNum
        '
        resources.ApplyResources(Me.tbNum, "tbNum")
        '
        'btPrintEtiq
        '
        resources.ApplyResources(Me.btPrintEtiq, "btPrintEtiq")
        '
        'tTip
        '
        Me.tTip.SetToolTip(Me.pbColis, resources.GetString("pbColis.ToolTip"))
        '
        'chkShowCoul
        '
        resources.ApplyResources(Me.chkShowCoul, "chkShowCoul")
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
        Me.fgResult.StyleInfo = resources.GetString("fgResult.StyleInfo")
        Me.fgResult.Tree.Column = 0
        Me.fgResult.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        '
        'szDialog
        '
        Me.szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.None
        Me.szDialog.GridDefinition = resources.GetString("szDialog.GridDefinition")
        resources.ApplyResources(Me.szDialog, "szDialog")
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
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 461)
        Me.C1StatusBar1.Size = New System.Drawing.Size(662, 23)
        '
        'tbRemise
        '
        Me.tbRemise.BorderColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        resources.ApplyResources(Me.tbRemise, "tbRemise")
        '
        'tbRemise.Calculator
        '
        Me.tbRemise.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.tbRemise.Calculator.VisualStyle = C1.Win.C1Input.VisualStyle.OfficeXP
        Me.tbRemise.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.OfficeXP
        Me.tbRemise.ErrorInfo.ErrorMessage = resources.GetString("tbRemise.ErrorInfo.ErrorMessage")
        Me.tbRemise.ErrorInfo.ErrorMessageCaption = resources.GetString("tbRemise.ErrorInfo.ErrorMessageCaption")
        Me.tbRemise.Name = "tbRemise"
        Me.tbRemise.NumericInputKeys = C1.Win.C1Input.NumericInputKeyFlags.Common
        Me.tbRemise.ReadOnly = True
        Me.tTip.SetToolTip(Me.tbRemise, resources.GetString("tbRemise.ToolTip"))
        '
        'lblRemise
        '
        Me.lblRemise.ForeColor = System.Drawing.Color.Blue
        resources.ApplyResources(Me.lblRemise, "lblRemise")
        Me.lblRemise.Name = "lblRemise"
        '
        'lblMarge
        '
        Me.lblMarge.ForeColor = System.Drawing.Color.Blue
        resources.ApplyResources(Me.lblMarge, "lblMarge")
        Me.lblMarge.Name = "lblMarge"
        '
        'tbMarge
        '
        Me.tbMarge.BorderColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        resources.ApplyResources(Me.tbMarge, "tbMarge")
        '
        'tbMarge.Calculator
        '
        Me.tbMarge.Calculator.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.tbMarge.Calculator.VisualStyle = C1.Win.C1Input.VisualStyle.OfficeXP
        Me.tbMarge.Calculator.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.OfficeXP
        Me.tbMarge.ErrorInfo.ErrorMessage = resources.GetString("tbMarge.ErrorInfo.ErrorMessage")
        Me.tbMarge.ErrorInfo.ErrorMessageCaption = resources.GetString("tbMarge.ErrorInfo.ErrorMessageCaption")
        Me.tbMarge.Name = "tbMarge"
        Me.tbMarge.NumericInputKeys = C1.Win.C1Input.NumericInputKeyFlags.Common
        Me.tbMarge.ReadOnly = True
        Me.tTip.SetToolTip(Me.tbMarge, resources.GetString("tbMarge.ToolTip"))
        '
        'btChangeRemise
        '
        resources.ApplyResources(Me.btChangeRemise, "btChangeRemise")
        Me.btChangeRemise.Name = "btChangeRemise"
        Me.btChangeRemise.UseVisualStyleBackColor = True
        '
        'btChangeMarge
        '
        resources.ApplyResources(Me.btChangeMarge, "btChangeMarge")
        Me.btChangeMarge.Name = "btChangeMarge"
        Me.btChangeMarge.UseVisualStyleBackColor = True
        '
        'btRefreshTransport
        '
        Me.btRefreshTransport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btRefreshTransport.Image = My.Resources.Transport_16
        resources.ApplyResources(Me.btRefreshTransport, "btRefreshTransport")
        Me.btRefreshTransport.Name = "btRefreshTransport"
        Me.btRefreshTransport.UseVisualStyleBackColor = True
        '
        'lblTPoids
        '
        resources.ApplyResources(Me.lblTPoids, "lblTPoids")
        Me.lblTPoids.Name = "lblTPoids"
        '
        'lblPoids
        '
        resources.ApplyResources(Me.lblPoids, "lblPoids")
        Me.lblPoids.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPoids.Name = "lblPoids"
        '
        'lblTransport
        '
        resources.ApplyResources(Me.lblTransport, "lblTransport")
        Me.lblTransport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTransport.Name = "lblTransport"
        '
        'lblTTransport
        '
        resources.ApplyResources(Me.lblTTransport, "lblTTransport")
        Me.lblTTransport.Name = "lblTTransport"
        '
        'frmDetailBLClient
        '
        resources.ApplyResources(Me, "$this")
        Me.Name = "frmDetailBLClient"
        CType(Me.lblMargeGlobale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGainGlobal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbObs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DSDetailBL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvDetailBL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbInfo.ResumeLayout(False)
        Me.gbInfo.PerformLayout()
        CType(Me.lblDest, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DSBon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvBon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbNum, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbColis, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbResult.ResumeLayout(False)
        CType(Me.fgResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.szDialog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.szDialog.ResumeLayout(False)
        Me.szDialog.PerformLayout()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbRemise, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbMarge, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbRemise As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents lblRemise As System.Windows.Forms.Label
    Friend WithEvents lblMarge As System.Windows.Forms.Label
    Friend WithEvents tbMarge As C1.Win.C1Input.C1NumericEdit
    Friend WithEvents btChangeRemise As System.Windows.Forms.Button
    Friend WithEvents btChangeMarge As System.Windows.Forms.Button
    Friend WithEvents btRefreshTransport As System.Windows.Forms.Button
    Friend WithEvents lblTPoids As System.Windows.Forms.Label
    Friend WithEvents lblTransport As System.Windows.Forms.Label
    Friend WithEvents lblTTransport As System.Windows.Forms.Label
    Friend WithEvents lblPoids As System.Windows.Forms.Label
End Class
