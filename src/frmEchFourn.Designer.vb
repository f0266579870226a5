<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEchFourn
    Inherits slBaseGrid.frmBaseEch

    'UserControl1 remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEchFourn))
        Me.DSConsultEcheance = New C1.Data.C1DataSet
        Me.dvEcheance = New C1.Data.C1DataView
        CType(Me.dtpRef, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbResult.SuspendLayout()
        CType(Me.fgResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.szDialog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.szDialog.SuspendLayout()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DSConsultEcheance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvEcheance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        '
        'dtpRef
        '
        Me.dtpRef.Calendar.ShowClearButton = CType(resources.GetObject("dtpRef.Calendar.ShowClearButton"), Boolean)
        Me.dtpRef.Calendar.ShowToday = True
        resources.ApplyResources(Me.dtpRef, "dtpRef")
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
        Me.fgResult.Rows.Count = 0
        Me.fgResult.Rows.DefaultSize = 17
        Me.fgResult.Rows.Fixed = 0
        resources.ApplyResources(Me.fgResult, "fgResult")
        Me.fgResult.StyleInfo = resources.GetString("fgResult.StyleInfo")
        Me.fgResult.Tree.Column = 0
        Me.fgResult.Tree.Style = CType(0, C1.Win.C1FlexGrid.TreeStyleFlags)
        '
        'szDialog
        '
        Me.szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.[None]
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
        'DSConsultEcheance
        '
        Me.DSConsultEcheance.DataLibrary = "slDataLibrary"
        Me.DSConsultEcheance.DataLibraryUrl = ""
        Me.DSConsultEcheance.DataSetDef = "DSConsultEcheance"
        Me.DSConsultEcheance.FillOnRequest = False
        Me.DSConsultEcheance.Locale = New System.Globalization.CultureInfo("fr-FR")
        Me.DSConsultEcheance.Name = "DSConsultEcheance"
        Me.DSConsultEcheance.SchemaClassName = "Syvoza.slDataLibrary.DataClass"
        Me.DSConsultEcheance.SchemaDef = Nothing
        '
        'dvEcheance
        '
        Me.dvEcheance.DataSet = Me.DSConsultEcheance
        Me.dvEcheance.Sort = "dateEch"
        Me.dvEcheance.TableName = ""
        Me.dvEcheance.TableViewName = "ConsultEcheance"
        '
        'frmEchFourn
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(164, Byte), Integer), CType(CType(195, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.Name = "frmEchFourn"
        CType(Me.dtpRef, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbResult.ResumeLayout(False)
        CType(Me.fgResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.szDialog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.szDialog.ResumeLayout(False)
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DSConsultEcheance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvEcheance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DSConsultEcheance As C1.Data.C1DataSet
    Friend WithEvents dvEcheance As C1.Data.C1DataView
End Class
