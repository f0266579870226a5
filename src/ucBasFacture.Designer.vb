Partial Class ucBasFacture
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents fgFacture As C1.Win.C1FlexGrid.C1FlexGrid

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucBasFacture))
        Me.C1Sizer1 = New C1.Win.C1Sizer.C1Sizer
        Me.fgFacture = New C1.Win.C1FlexGrid.C1FlexGrid
        CType(Me.C1Sizer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgFacture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1Sizer1.SuspendLayout()
        Me.SuspendLayout()
        Me.C1Sizer1.AllowDrop = True
        '
        'fgFacture
        '
        Me.fgFacture.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgFacture.AllowEditing = False
        Me.fgFacture.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
        Me.fgFacture.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.fgFacture.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgFacture.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.fgFacture.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        resources.ApplyResources(Me.fgFacture, "fgFacture")
        Me.fgFacture.Cursor = System.Windows.Forms.Cursors.Default
        Me.fgFacture.HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
        Me.fgFacture.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.fgFacture.Name = "fgFacture"
        Me.fgFacture.Rows.Count = 4
        Me.fgFacture.Rows.DefaultSize = 17
        Me.fgFacture.Rows.Fixed = 0
        Me.fgFacture.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fgFacture.StyleInfo = resources.GetString("fgFacture.StyleInfo")
        '
        'C1Sizer1
        '
        Me.C1Sizer1.Controls.Add(Me.fgFacture)
        resources.ApplyResources(Me.C1Sizer1, "C1Sizer1")
        Me.C1Sizer1.GridDefinition = "88.8888888888889:False:False;" & vbTab & "98.6577181208054:False:False;"
        Me.C1Sizer1.Name = "C1Sizer1"
        Me.C1Sizer1.SplitterWidth = 0
        Me.C1Sizer1.TabStop = False
        '
        'ucBasFacture
        '
        Me.Controls.Add(Me.C1Sizer1)
        Me.Name = "ucBasFacture"
        resources.ApplyResources(Me, "$this")
        CType(Me.fgFacture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1Sizer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1Sizer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents C1Sizer1 As C1.Win.C1Sizer.C1Sizer

End Class
