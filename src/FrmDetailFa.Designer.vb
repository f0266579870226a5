<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDetailFa
    Inherits Syvoza.slBons.frmDetailBon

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

    Protected Friend WithEvents btDispatch As System.Windows.Forms.Button
    Friend WithEvents UcBF As Syvoza.Detail.dtBons2.ucBasFacture
    Friend WithEvents DSDetailFA As C1.Data.C1DataSet
    Friend WithEvents dvEchFact As C1.Data.C1DataView
    Friend WithEvents dvDetFactBL As C1.Data.C1DataView
    Friend WithEvents dvDetFactMod As C1.Data.C1DataView
    Friend WithEvents dvDetFactArt As C1.Data.C1DataView
    Friend WithEvents DSDetailFA2 As C1.Data.C1DataSet
    Protected Friend WithEvents fgCumulModel As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents gbCumulModel As System.Windows.Forms.GroupBox
    Friend WithEvents dvDetFactModBL As C1.Data.C1DataView
    Friend WithEvents chkCumulModel As System.Windows.Forms.CheckBox
    Friend WithEvents lstEch As C1.Win.C1List.C1List
    Protected Friend WithEvents fgDetail As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btChange As System.Windows.Forms.Button
    Protected Friend WithEvents chkPrint As System.Windows.Forms.CheckBox
    Protected Friend WithEvents cbEtat As System.Windows.Forms.ComboBox
    Protected Friend WithEvents lblTEtat As System.Windows.Forms.Label
    Protected Friend WithEvents lblEtat As C1.Win.C1Input.C1Label
    Friend WithEvents btChangeNum As System.Windows.Forms.Button
    Protected Friend WithEvents btMention As System.Windows.Forms.Button
    Protected Friend WithEvents fgObs As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents pnlOther As System.Windows.Forms.Panel
    Friend WithEvents lstRegl As C1.Win.C1List.C1List
    Friend WithEvents lblSoldeRegl As System.Windows.Forms.Label
    Friend WithEvents cbModeRegl As System.Windows.Forms.ComboBox
    Protected Friend WithEvents lblTModeRegl As System.Windows.Forms.Label
    Protected Friend WithEvents lblModeRegl As C1.Win.C1Input.C1Label
    Friend WithEvents chkShowColors As System.Windows.Forms.CheckBox
    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée en utilisant le Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    Friend WithEvents dvDetFactModCoul As C1.Data.C1DataView
    Friend WithEvents dvDetFactModCoulBL As C1.Data.C1DataView
    Friend WithEvents dtpDate As C1.Win.C1Input.C1DateEdit
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDetailFa))
        Me.btDispatch = New System.Windows.Forms.Button()
        Me.dvEchFact = New C1.Data.C1DataView()
        Me.DSDetailFA = New C1.Data.C1DataSet()
        Me.fgCumulModel = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.dvDetFactBL = New C1.Data.C1DataView()
        Me.dvDetFactMod = New C1.Data.C1DataView()
        Me.DSDetailFA2 = New C1.Data.C1DataSet()
        Me.dvDetFactArt = New C1.Data.C1DataView()
        Me.gbCumulModel = New System.Windows.Forms.GroupBox()
        Me.chkShowColors = New System.Windows.Forms.CheckBox()
        Me.chkCumulModel = New System.Windows.Forms.CheckBox()
        Me.fgObs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.fgDetail = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.dvDetFactModBL = New C1.Data.C1DataView()
        Me.lstEch = New C1.Win.C1List.C1List()
        Me.btChange = New System.Windows.Forms.Button()
        Me.chkPrint = New System.Windows.Forms.CheckBox()
        Me.dtpDate = New C1.Win.C1Input.C1DateEdit()
        Me.UcBF = New Syvoza.Detail.dtBons2.ucBasFacture()
        Me.cbEtat = New System.Windows.Forms.ComboBox()
        Me.lblTEtat = New System.Windows.Forms.Label()
        Me.lblEtat = New C1.Win.C1Input.C1Label()
        Me.btChangeNum = New System.Windows.Forms.Button()
        Me.btMention = New System.Windows.Forms.Button()
        Me.pnlOther = New System.Windows.Forms.Panel()
        Me.lblSoldeRegl = New System.Windows.Forms.Label()
        Me.lstRegl = New C1.Win.C1List.C1List()
        Me.cbModeRegl = New System.Windows.Forms.ComboBox()
        Me.lblTModeRegl = New System.Windows.Forms.Label()
        Me.lblModeRegl = New C1.Win.C1Input.C1Label()
        Me.dvDetFactModCoul = New C1.Data.C1DataView()
        Me.dvDetFactModCoulBL = New C1.Data.C1DataView()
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
        CType(Me.dvEchFact, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DSDetailFA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgCumulModel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvDetFactBL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvDetFactMod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DSDetailFA2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvDetFactArt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCumulModel.SuspendLayout()
        CType(Me.fgObs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvDetFactModBL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstEch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEtat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOther.SuspendLayout()
        CType(Me.lstRegl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblModeRegl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvDetFactModCoul, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvDetFactModCoulBL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblDate
        '
        Me.lblDate.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        resources.ApplyResources(Me.lblDate, "lblDate")
        Me.lblDate.VisualStyleBaseStyle = CType(6, C1.Win.C1Input.VisualStyle)
        '
        'lblTDate
        '
        resources.ApplyResources(Me.lblTDate, "lblTDate")
        '
        'gbInfo
        '
        Me.gbInfo.Controls.Add(Me.lblTModeRegl)
        Me.gbInfo.Controls.Add(Me.cbModeRegl)
        Me.gbInfo.Controls.Add(Me.btChangeNum)
        Me.gbInfo.Controls.Add(Me.cbEtat)
        Me.gbInfo.Controls.Add(Me.lblTEtat)
        Me.gbInfo.Controls.Add(Me.lblEtat)
        Me.gbInfo.Controls.Add(Me.lblModeRegl)
        resources.ApplyResources(Me.gbInfo, "gbInfo")
        Me.gbInfo.Controls.SetChildIndex(Me.lblModeRegl, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblEtat, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.tbNum, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblNum, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblTEtat, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.cbEtat, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.btChangeNum, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.cbModeRegl, 0)
        Me.gbInfo.Controls.SetChildIndex(Me.lblTModeRegl, 0)
        '
        'btOK
        '
        resources.ApplyResources(Me.btOK, "btOK")
        '
        'lblDest
        '
        Me.lblDest.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        resources.ApplyResources(Me.lblDest, "lblDest")
        Me.lblDest.VisualStyleBaseStyle = CType(6, C1.Win.C1Input.VisualStyle)
        '
        'lblTDest
        '
        resources.ApplyResources(Me.lblTDest, "lblTDest")
        '
        'lblSource
        '
        Me.lblSource.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(251, Byte), Integer))
        resources.ApplyResources(Me.lblSource, "lblSource")
        Me.lblSource.VisualStyleBaseStyle = CType(6, C1.Win.C1Input.VisualStyle)
        '
        'lblTSource
        '
        resources.ApplyResources(Me.lblTSource, "lblTSource")
        '
        'dvBon
        '
        Me.dvBon.TableViewName = "DetailFacture"
        '
        'lblNum
        '
        resources.ApplyResources(Me.lblNum, "lblNum")
        '
        'tbNum
        '
        resources.ApplyResources(Me.tbNum, "tbNum")
        Me.tTip.SetToolTip(Me.tbNum, resources.GetString("tbNum.ToolTip"))
        '
        'btPrintEtiq
        '
        resources.ApplyResources(Me.btPrintEtiq, "btPrintEtiq")
        '
        'pbColis
        '
        resources.ApplyResources(Me.pbColis, "pbColis")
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
        resources.ApplyResources(Me.fgResult, "fgResult")
        Me.fgResult.Rows.Count = 3
        Me.fgResult.Rows.DefaultSize = 17
        Me.fgResult.StyleInfo = resources.GetString("fgResult.StyleInfo")
        Me.fgResult.Tree.Column = 0
        Me.fgResult.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        '
        'szDialog
        '
        Me.szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.None
        Me.szDialog.Controls.Add(Me.pnlOther)
        Me.szDialog.Controls.Add(Me.btDispatch)
        Me.szDialog.Controls.Add(Me.dtpDate)
        Me.szDialog.Controls.Add(Me.btMention)
        Me.szDialog.Controls.Add(Me.btChange)
        Me.szDialog.Controls.Add(Me.gbCumulModel)
        Me.szDialog.Controls.Add(Me.UcBF)
        Me.szDialog.Controls.Add(Me.chkPrint)
        Me.szDialog.GridDefinition = resources.GetString("szDialog.GridDefinition")
        resources.ApplyResources(Me.szDialog, "szDialog")
        Me.szDialog.Controls.SetChildIndex(Me.btPrintEtiq, 0)
        Me.szDialog.Controls.SetChildIndex(Me.chkShowCoul, 0)
        Me.szDialog.Controls.SetChildIndex(Me.chkPrint, 0)
        Me.szDialog.Controls.SetChildIndex(Me.gbInfo, 0)
        Me.szDialog.Controls.SetChildIndex(Me.UcBF, 0)
        Me.szDialog.Controls.SetChildIndex(Me.btClose, 0)
        Me.szDialog.Controls.SetChildIndex(Me.btPrint, 0)
        Me.szDialog.Controls.SetChildIndex(Me.gbResult, 0)
        Me.szDialog.Controls.SetChildIndex(Me.lblTDate, 0)
        Me.szDialog.Controls.SetChildIndex(Me.lblTDest, 0)
        Me.szDialog.Controls.SetChildIndex(Me.btOK, 0)
        Me.szDialog.Controls.SetChildIndex(Me.lblTSource, 0)
        Me.szDialog.Controls.SetChildIndex(Me.gbCumulModel, 0)
        Me.szDialog.Controls.SetChildIndex(Me.btChange, 0)
        Me.szDialog.Controls.SetChildIndex(Me.btMention, 0)
        Me.szDialog.Controls.SetChildIndex(Me.dtpDate, 0)
        Me.szDialog.Controls.SetChildIndex(Me.lblSource, 0)
        Me.szDialog.Controls.SetChildIndex(Me.btDispatch, 0)
        Me.szDialog.Controls.SetChildIndex(Me.lblDate, 0)
        Me.szDialog.Controls.SetChildIndex(Me.lblDest, 0)
        Me.szDialog.Controls.SetChildIndex(Me.pnlOther, 0)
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
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 515)
        Me.C1StatusBar1.Size = New System.Drawing.Size(694, 23)
        '
        'btDispatch
        '
        resources.ApplyResources(Me.btDispatch, "btDispatch")
        Me.btDispatch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btDispatch.Name = "btDispatch"
        '
        'dvEchFact
        '
        Me.dvEchFact.BindingContextCtrl = Me
        Me.dvEchFact.DataSet = Me.DSDetailFA
        Me.dvEchFact.TableName = ""
        Me.dvEchFact.TableViewName = "EchFact"
        '
        'DSDetailFA
        '
        Me.DSDetailFA.BindingContextCtrl = Me
        Me.DSDetailFA.DataLibrary = "slDataLibrary"
        Me.DSDetailFA.DataLibraryUrl = ""
        Me.DSDetailFA.DataSetDef = "DSDetailFA"
        Me.DSDetailFA.FillOnRequest = False
        Me.DSDetailFA.Locale = New System.Globalization.CultureInfo("fr-FR")
        Me.DSDetailFA.Name = "DSDetailFA"
        Me.DSDetailFA.SchemaClassName = "Syvoza.slDataLibrary.DataClass"
        Me.DSDetailFA.SchemaDef = Nothing
        '
        'fgCumulModel
        '
        Me.fgCumulModel.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgCumulModel.AllowEditing = False
        resources.ApplyResources(Me.fgCumulModel, "fgCumulModel")
        Me.fgCumulModel.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgCumulModel.ForeColor = System.Drawing.Color.Black
        Me.fgCumulModel.HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
        Me.fgCumulModel.Name = "fgCumulModel"
        Me.fgCumulModel.Rows.Count = 3
        Me.fgCumulModel.Rows.DefaultSize = 17
        Me.fgCumulModel.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgCumulModel.StyleInfo = resources.GetString("fgCumulModel.StyleInfo")
        Me.fgCumulModel.SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.BelowData
        Me.fgCumulModel.Tree.Column = 0
        Me.fgCumulModel.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        '
        'dvDetFactBL
        '
        Me.dvDetFactBL.AllowAddNew = False
        Me.dvDetFactBL.AllowDelete = False
        Me.dvDetFactBL.BindingContextCtrl = Me
        Me.dvDetFactBL.DataSet = Me.DSDetailFA
        Me.dvDetFactBL.ReadOnly = True
        Me.dvDetFactBL.TableName = ""
        Me.dvDetFactBL.TableViewName = "DetailFactureBL"
        '
        'dvDetFactMod
        '
        Me.dvDetFactMod.AllowAddNew = False
        Me.dvDetFactMod.AllowDelete = False
        Me.dvDetFactMod.BindingContextCtrl = Me
        Me.dvDetFactMod.DataSet = Me.DSDetailFA2
        Me.dvDetFactMod.ReadOnly = True
        Me.dvDetFactMod.TableName = ""
        Me.dvDetFactMod.TableViewName = "DetailFactureModel"
        '
        'DSDetailFA2
        '
        Me.DSDetailFA2.BindingContextCtrl = Me
        Me.DSDetailFA2.DataLibrary = "slDataLibrary"
        Me.DSDetailFA2.DataLibraryUrl = ""
        Me.DSDetailFA2.DataSetDef = "DSDetailFA2"
        Me.DSDetailFA2.FillOnRequest = False
        Me.DSDetailFA2.Locale = New System.Globalization.CultureInfo("fr-FR")
        Me.DSDetailFA2.Name = "DSDetailFA2"
        Me.DSDetailFA2.SchemaClassName = "Syvoza.slDataLibrary.DataClass"
        Me.DSDetailFA2.SchemaDef = Nothing
        '
        'dvDetFactArt
        '
        Me.dvDetFactArt.AllowAddNew = False
        Me.dvDetFactArt.AllowDelete = False
        Me.dvDetFactArt.BindingContextCtrl = Me
        Me.dvDetFactArt.DataSet = Me.DSDetailFA2
        Me.dvDetFactArt.ReadOnly = True
        Me.dvDetFactArt.TableName = ""
        Me.dvDetFactArt.TableViewName = "DetailFactureArt"
        '
        'gbCumulModel
        '
        Me.gbCumulModel.Controls.Add(Me.chkShowColors)
        Me.gbCumulModel.Controls.Add(Me.chkCumulModel)
        Me.gbCumulModel.Controls.Add(Me.fgObs)
        Me.gbCumulModel.Controls.Add(Me.fgDetail)
        Me.gbCumulModel.Controls.Add(Me.fgCumulModel)
        Me.gbCumulModel.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.gbCumulModel, "gbCumulModel")
        Me.gbCumulModel.Name = "gbCumulModel"
        Me.gbCumulModel.TabStop = False
        '
        'chkShowColors
        '
        resources.ApplyResources(Me.chkShowColors, "chkShowColors")
        Me.chkShowColors.Name = "chkShowColors"
        '
        'chkCumulModel
        '
        resources.ApplyResources(Me.chkCumulModel, "chkCumulModel")
        Me.chkCumulModel.Name = "chkCumulModel"
        '
        'fgObs
        '
        Me.fgObs.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgObs.AllowEditing = False
        resources.ApplyResources(Me.fgObs, "fgObs")
        Me.fgObs.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgObs.ForeColor = System.Drawing.Color.Black
        Me.fgObs.HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
        Me.fgObs.Name = "fgObs"
        Me.fgObs.Rows.Count = 3
        Me.fgObs.Rows.DefaultSize = 19
        Me.fgObs.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgObs.StyleInfo = resources.GetString("fgObs.StyleInfo")
        Me.fgObs.SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.BelowData
        Me.fgObs.Tree.Column = 0
        Me.fgObs.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        '
        'fgDetail
        '
        Me.fgDetail.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgDetail.AllowEditing = False
        resources.ApplyResources(Me.fgDetail, "fgDetail")
        Me.fgDetail.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgDetail.ForeColor = System.Drawing.Color.Black
        Me.fgDetail.HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
        Me.fgDetail.Name = "fgDetail"
        Me.fgDetail.Rows.Count = 3
        Me.fgDetail.Rows.DefaultSize = 17
        Me.fgDetail.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgDetail.StyleInfo = resources.GetString("fgDetail.StyleInfo")
        Me.fgDetail.SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.BelowData
        Me.fgDetail.Tree.Column = 0
        Me.fgDetail.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.None
        '
        'dvDetFactModBL
        '
        Me.dvDetFactModBL.AllowAddNew = False
        Me.dvDetFactModBL.AllowDelete = False
        Me.dvDetFactModBL.BindingContextCtrl = Me
        Me.dvDetFactModBL.DataSet = Me.DSDetailFA2
        Me.dvDetFactModBL.ReadOnly = True
        Me.dvDetFactModBL.TableName = ""
        Me.dvDetFactModBL.TableViewName = "DetailFactureModelBL"
        '
        'lstEch
        '
        Me.lstEch.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.lstEch.AllowColMove = False
        Me.lstEch.AllowColSelect = False
        Me.lstEch.AllowDrop = True
        Me.lstEch.AllowRowSizing = C1.Win.C1List.RowSizingEnum.None
        Me.lstEch.AllowSort = False
        Me.lstEch.AlternatingRows = True
        Me.lstEch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lstEch, "lstEch")
        Me.lstEch.ColumnWidth = 70
        Me.lstEch.DataSource = Me.dvEchFact
        Me.lstEch.DeadAreaBackColor = System.Drawing.Color.Gray
        Me.lstEch.ExtendRightColumn = True
        Me.lstEch.Images.Add(CType(resources.GetObject("lstEch.Images"), System.Drawing.Image))
        Me.lstEch.MatchEntryTimeout = CType(2000, Long)
        Me.lstEch.Name = "lstEch"
        Me.lstEch.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.lstEch.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.lstEch.PreviewInfo.ZoomFactor = 75
        Me.lstEch.PrintInfo.PageSettings = CType(resources.GetObject("lstEch.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.lstEch.RowDivider.Color = System.Drawing.Color.Gainsboro
        Me.lstEch.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.lstEch.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.lstEch.ShowHeaderCheckBox = False
        Me.lstEch.PropBag = resources.GetString("lstEch.PropBag")
        '
        'btChange
        '
        resources.ApplyResources(Me.btChange, "btChange")
        Me.btChange.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btChange.Name = "btChange"
        '
        'chkPrint
        '
        resources.ApplyResources(Me.chkPrint, "chkPrint")
        Me.chkPrint.Name = "chkPrint"
        '
        'dtpDate
        '
        Me.dtpDate.AutoOpen = False
        resources.ApplyResources(Me.dtpDate, "dtpDate")
        Me.dtpDate.Calendar.Font = CType(resources.GetObject("dtpDate.Calendar.Font"), System.Drawing.Font)
        Me.dtpDate.Calendar.ShowClearButton = False
        Me.dtpDate.Calendar.ShowToday = True
        Me.dtpDate.Calendar.VisualStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.dtpDate.Calendar.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        Me.dtpDate.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.dtpDate.Name = "dtpDate"
        '
        'UcBF
        '
        Me.UcBF.Escompte = 0.0R
        resources.ApplyResources(Me.UcBF, "UcBF")
        Me.UcBF.Name = "UcBF"
        Me.UcBF.Remise = 0.0R
        Me.UcBF.TotalHT = 0.0R
        Me.UcBF.TP = 0.0R
        Me.UcBF.TransportHT = 0.0R
        Me.UcBF.TransportTVA = 0.0R
        Me.UcBF.TVA = 0.0R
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
        'lblEtat
        '
        Me.lblEtat.BackColor = System.Drawing.Color.Transparent
        Me.lblEtat.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblEtat.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.dvBon, "etat", True))
        Me.lblEtat.DataType = GetType(Byte)
        Me.lblEtat.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.lblEtat, "lblEtat")
        Me.lblEtat.Name = "lblEtat"
        '
        'btChangeNum
        '
        Me.btChangeNum.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.btChangeNum, "btChangeNum")
        Me.btChangeNum.Name = "btChangeNum"
        Me.tTip.SetToolTip(Me.btChangeNum, resources.GetString("btChangeNum.ToolTip"))
        Me.btChangeNum.UseVisualStyleBackColor = True
        '
        'btMention
        '
        resources.ApplyResources(Me.btMention, "btMention")
        Me.btMention.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btMention.Name = "btMention"
        '
        'pnlOther
        '
        Me.pnlOther.Controls.Add(Me.lblSoldeRegl)
        Me.pnlOther.Controls.Add(Me.lstRegl)
        Me.pnlOther.Controls.Add(Me.lstEch)
        resources.ApplyResources(Me.pnlOther, "pnlOther")
        Me.pnlOther.Name = "pnlOther"
        '
        'lblSoldeRegl
        '
        resources.ApplyResources(Me.lblSoldeRegl, "lblSoldeRegl")
        Me.lblSoldeRegl.Name = "lblSoldeRegl"
        '
        'lstRegl
        '
        Me.lstRegl.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.lstRegl.AllowColMove = False
        Me.lstRegl.AllowDrop = True
        Me.lstRegl.AllowRowSizing = C1.Win.C1List.RowSizingEnum.None
        Me.lstRegl.AllowSort = False
        Me.lstRegl.AlternatingRows = True
        Me.lstRegl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lstRegl, "lstRegl")
        Me.lstRegl.ColumnWidth = 70
        Me.lstRegl.DataMode = C1.Win.C1List.DataModeEnum.AddItem
        Me.lstRegl.DeadAreaBackColor = System.Drawing.Color.Gray
        Me.lstRegl.ExtendRightColumn = True
        Me.lstRegl.Images.Add(CType(resources.GetObject("lstRegl.Images"), System.Drawing.Image))
        Me.lstRegl.MatchEntryTimeout = CType(2000, Long)
        Me.lstRegl.Name = "lstRegl"
        Me.lstRegl.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.lstRegl.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.lstRegl.PreviewInfo.ZoomFactor = 75
        Me.lstRegl.PrintInfo.PageSettings = CType(resources.GetObject("lstRegl.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.lstRegl.RowDivider.Color = System.Drawing.Color.Gainsboro
        Me.lstRegl.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.lstRegl.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.lstRegl.ShowHeaderCheckBox = False
        Me.lstRegl.PropBag = resources.GetString("lstRegl.PropBag")
        '
        'cbModeRegl
        '
        Me.cbModeRegl.DisplayMember = "id"
        Me.cbModeRegl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbModeRegl.FormattingEnabled = True
        resources.ApplyResources(Me.cbModeRegl, "cbModeRegl")
        Me.cbModeRegl.Name = "cbModeRegl"
        Me.cbModeRegl.ValueMember = "id"
        '
        'lblTModeRegl
        '
        Me.lblTModeRegl.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblTModeRegl, "lblTModeRegl")
        Me.lblTModeRegl.Name = "lblTModeRegl"
        '
        'lblModeRegl
        '
        Me.lblModeRegl.BackColor = System.Drawing.Color.Transparent
        Me.lblModeRegl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblModeRegl.DataBindings.Add(New System.Windows.Forms.Binding("Value", Me.dvBon, "modeRegl", True))
        Me.lblModeRegl.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.lblModeRegl, "lblModeRegl")
        Me.lblModeRegl.Name = "lblModeRegl"
        '
        'dvDetFactModCoul
        '
        Me.dvDetFactModCoul.AllowAddNew = False
        Me.dvDetFactModCoul.AllowDelete = False
        Me.dvDetFactModCoul.BindingContextCtrl = Me
        Me.dvDetFactModCoul.DataSet = Me.DSDetailFA2
        Me.dvDetFactModCoul.ReadOnly = True
        Me.dvDetFactModCoul.TableName = ""
        Me.dvDetFactModCoul.TableViewName = "DetailFactureModelCouleur"
        '
        'dvDetFactModCoulBL
        '
        Me.dvDetFactModCoulBL.AllowAddNew = False
        Me.dvDetFactModCoulBL.AllowDelete = False
        Me.dvDetFactModCoulBL.BindingContextCtrl = Me
        Me.dvDetFactModCoulBL.DataSet = Me.DSDetailFA2
        Me.dvDetFactModCoulBL.ReadOnly = True
        Me.dvDetFactModCoulBL.TableName = ""
        Me.dvDetFactModCoulBL.TableViewName = "DetailFactureModelCouleurBL"
        '
        'FrmDetailFa
        '
        resources.ApplyResources(Me, "$this")
        Me.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(164, Byte), Integer), CType(CType(195, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.Name = "FrmDetailFa"
        Me.VisualStyleHolder = CType(2, C1.Win.C1Ribbon.VisualStyle)
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbInfo.ResumeLayout(False)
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
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvEchFact, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DSDetailFA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgCumulModel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvDetFactBL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvDetFactMod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DSDetailFA2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvDetFactArt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCumulModel.ResumeLayout(False)
        CType(Me.fgObs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvDetFactModBL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstEch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEtat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOther.ResumeLayout(False)
        Me.pnlOther.PerformLayout()
        CType(Me.lstRegl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblModeRegl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvDetFactModCoul, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvDetFactModCoulBL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


End Class
