Imports Syvoza.slBaseGrid
Imports Syvoza.slCommun
Imports Syvoza.slTools
Imports Syvoza.slBase

Partial Class frmRechFA
#Region " Windows Form Designer generated code "

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    Friend WithEvents DSRechFA As C1.Data.C1DataSet
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRechFA))
        Me.DSRechFA = New C1.Data.C1DataSet()
        Me.dvFact = New C1.Data.C1DataView()
        Me.cbEtat = New System.Windows.Forms.ComboBox()
        Me.lblTEtat = New System.Windows.Forms.Label()
        Me.gbFilter.SuspendLayout()
        CType(Me.lblSolde, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSolde.SuspendLayout()
        Me.gbResult.SuspendLayout()
        CType(Me.fgResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.szDialog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.szDialog.SuspendLayout()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DSRechFA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dvFact, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ucDateSel
        '
        resources.ApplyResources(Me.ucDateSel, "ucDateSel")
        '
        'gbFilter
        '
        Me.gbFilter.Controls.Add(Me.cbEtat)
        Me.gbFilter.Controls.Add(Me.lblTEtat)
        resources.ApplyResources(Me.gbFilter, "gbFilter")
        Me.gbFilter.Controls.SetChildIndex(Me.ucDateSel, 0)
        Me.gbFilter.Controls.SetChildIndex(Me.cbFournMag, 0)
        Me.gbFilter.Controls.SetChildIndex(Me.rbAllFournMag, 0)
        Me.gbFilter.Controls.SetChildIndex(Me.rbFournMag, 0)
        Me.gbFilter.Controls.SetChildIndex(Me.lblObs, 0)
        Me.gbFilter.Controls.SetChildIndex(Me.tbObs, 0)
        Me.gbFilter.Controls.SetChildIndex(Me.lblTEtat, 0)
        Me.gbFilter.Controls.SetChildIndex(Me.cbEtat, 0)
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        '
        'lblSolde
        '
        resources.ApplyResources(Me.lblSolde, "lblSolde")
        '
        'rbFournMag
        '
        resources.ApplyResources(Me.rbFournMag, "rbFournMag")
        '
        'rbAllFournMag
        '
        resources.ApplyResources(Me.rbAllFournMag, "rbAllFournMag")
        '
        'cbFournMag
        '
        resources.ApplyResources(Me.cbFournMag, "cbFournMag")
        '
        'pnlSolde
        '
        resources.ApplyResources(Me.pnlSolde, "pnlSolde")
        '
        'tbObs
        '
        resources.ApplyResources(Me.tbObs, "tbObs")
        '
        'btDelete
        '
        resources.ApplyResources(Me.btDelete, "btDelete")
        Me.tTip.SetToolTip(Me.btDelete, resources.GetString("btDelete.ToolTip"))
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
        Me.fgResult.Cursor = System.Windows.Forms.Cursors.Default
        Me.fgResult.Rows.Count = 3
        Me.fgResult.Rows.DefaultSize = 17
        resources.ApplyResources(Me.fgResult, "fgResult")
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
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 462)
        Me.C1StatusBar1.Size = New System.Drawing.Size(694, 23)
        '
        'DSRechFA
        '
        Me.DSRechFA.BindingContextCtrl = Me
        Me.DSRechFA.DataLibrary = "slDataLibrary"
        Me.DSRechFA.DataLibraryUrl = ""
        Me.DSRechFA.DataSetDef = "DSRechFacture"
        Me.DSRechFA.FillOnRequest = False
        Me.DSRechFA.Locale = New System.Globalization.CultureInfo("fr-FR")
        Me.DSRechFA.Name = "DSRechFA"
        Me.DSRechFA.SchemaClassName = "Syvoza.slDataLibrary.DataClass"
        Me.DSRechFA.SchemaDef = Nothing
        '
        'dvFact
        '
        Me.dvFact.AllowAddNew = False
        Me.dvFact.AllowDelete = False
        Me.dvFact.BindingContextCtrl = Me
        Me.dvFact.DataSet = Me.DSRechFA
        Me.dvFact.ReadOnly = True
        Me.dvFact.TableName = ""
        Me.dvFact.TableViewName = ""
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
        'frmRechFA
        '
        resources.ApplyResources(Me, "$this")
        Me.Name = "frmRechFA"
        Me.gbFilter.ResumeLayout(False)
        Me.gbFilter.PerformLayout()
        CType(Me.lblSolde, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSolde.ResumeLayout(False)
        Me.gbResult.ResumeLayout(False)
        CType(Me.fgResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.szDialog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.szDialog.ResumeLayout(False)
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DSRechFA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dvFact, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents cbEtat As System.Windows.Forms.ComboBox
    Protected Friend WithEvents lblTEtat As System.Windows.Forms.Label
    Friend WithEvents dvFact As C1.Data.C1DataView

#End Region

End Class
