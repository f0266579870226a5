' Framework part written from its callers in src/ (see /work/shared/gaps/framework.md).
Namespace slBons
    Public Class frmDetailBon
        Inherits Syvoza.slBaseGrid.frmBaseGrid
        Protected Friend WithEvents lblDate As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTDate As Label
        Protected Friend WithEvents gbInfo As GroupBox
        Protected Friend WithEvents lblDest As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTDest As Label
        Protected Friend WithEvents lblSource As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTSource As Label
        Protected Friend WithEvents DSBon As C1.Data.C1DataSet
        Protected Friend WithEvents dvBon As C1.Data.C1DataView
        Protected Friend WithEvents tbNum As C1.Win.C1Input.C1TextBox
        Protected Friend WithEvents lblNum As Label
        Protected Friend WithEvents pbColis As PictureBox
        Protected Friend WithEvents btOK As Button
        Protected Friend WithEvents btPrintEtiq As Button
        Protected Friend WithEvents chkShowCoul As CheckBox
        Protected IdBon As Integer
        Protected idDest As Integer
        Protected idSource As Integer
        Protected initializingForm As Boolean
        Protected initialTotal As Double
        Protected initialQtt As Decimal
        Protected modeDeBon As Syvoza.slBase.ModeBon
        Protected typeDeBon As Syvoza.slBase.TypeBon
        Protected typeBonText As String
        Protected NbrPrint As Integer
        Public PrintCanceled As Boolean
        Protected PrintMode As Syvoza.slBaseGrid.defs.AutoPrintMode
        Protected printingDetail As Boolean
        Protected skipGridPrint As Boolean
        Public OutputFile As String
        Protected ReadOnlyMode As Boolean
        Protected modeSaisieCB As Boolean
        Protected destInfo As Syvoza.slCommun.cFournMagInfo
        Protected sourceInfo As Syvoza.slCommun.cFournMagInfo
        Protected printOpt As Syvoza.slCommun.cPrintOpt
        Public Sub SetReadOnlyMode()
            Throw New NotImplementedException("step 9")
        End Sub
        Protected Overridable ReadOnly Property TypeBonFacture As Boolean
            Get
                Throw New NotImplementedException("step 9")
            End Get
        End Property
        Public Overloads Function ShowDialog(idDuBon As Integer, Optional aPrintMode As Syvoza.slBaseGrid.defs.AutoPrintMode = Syvoza.slBaseGrid.defs.AutoPrintMode.None) As DialogResult
            Throw New NotImplementedException("step 9")
        End Function
        Protected Overridable Sub LoadDialog()
            Throw New NotImplementedException("step 9")
        End Sub
        Protected Overridable Sub RefreshPrintModeBoundControls()
            Throw New NotImplementedException("step 9")
        End Sub
        Protected Overridable Function DataHasChanged() As Boolean
            Throw New NotImplementedException("step 9")
        End Function
        Protected Overridable Function SaveDataChanges() As Boolean
            Throw New NotImplementedException("step 9")
        End Function
        Protected Overridable Sub CancelDataChanges()
            Throw New NotImplementedException("step 9")
        End Sub
        Protected Overridable Sub WriteLog()
            Throw New NotImplementedException("step 9")
        End Sub
    End Class
    Public Class frmDetailBaseBL
        Inherits frmDetailBon
        Protected Friend WithEvents lblMargeGlobale As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblGainGlobal As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTMargeGlobale As Label
        Protected Friend WithEvents lblTGainGlobal As Label
        Protected Friend WithEvents tbObs As C1.Win.C1Input.C1TextBox
        Protected Friend WithEvents lblTObs As Label
        Protected Friend WithEvents DSDetailBL As C1.Data.C1DataSet
        Protected Friend WithEvents dvDetailBL As C1.Data.C1DataView
        Protected Friend WithEvents dtpDate As C1.Win.C1Input.C1DateEdit
        Protected Friend WithEvents chkAffichageDesPrixDachatExpediteur As CheckBox
        Protected Friend WithEvents chkEtiq As CheckBox
        Protected Friend WithEvents chkPrint As CheckBox
        Protected coefRemiseMarge As Double
        Protected coefChanged As Boolean
        Protected colPVM As Integer
        Protected colPAExp As Integer
        Protected selectAllOnInit As Boolean
        Protected CheckStocks As Boolean
        Protected headerTable As C1.C1Preview.RenderTable
        Protected Overridable Function GetNumBon() As String
            Throw New NotImplementedException("step 9")
        End Function
        Protected Overridable Sub UpdateStocks()
            Throw New NotImplementedException("step 9")
        End Sub
        Protected Overridable Sub UpdateStats()
            Throw New NotImplementedException("step 9")
        End Sub
        Protected Overridable Sub PrepareHeaders()
            Throw New NotImplementedException("step 9")
        End Sub
    End Class
    Public Class frmDetailBaseBC
        Inherits frmDetailBon
        Protected Friend WithEvents tbRemise As C1.Win.C1Input.C1NumericEdit
        Protected Friend WithEvents lblRemise As Label
        Protected Friend WithEvents btChangeRemise As Button
        Protected Friend WithEvents lblMargeGlobale As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblGainGlobal As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTMargeGlobale As Label
        Protected Friend WithEvents lblTGainGlobal As Label
        Protected Friend WithEvents tbObs As C1.Win.C1Input.C1TextBox
        Protected Friend WithEvents lblTObs As Label
        Protected Friend WithEvents DSDetailBC As C1.Data.C1DataSet
        Protected Friend WithEvents dvDetailBC As C1.Data.C1DataView
        Protected Friend WithEvents dtpLivraison As C1.Win.C1Input.C1DateEdit
        Protected Friend WithEvents lblTDateLiv As Label
        Protected Friend WithEvents chkAffichageDesPrixDachatExpediteur As CheckBox
        Protected coefRemiseMarge As Double
        Protected coefChanged As Boolean
        Protected colPVM As Integer
        Protected colPAExp As Integer
        Protected Sub SetTotalCols()
            Throw New NotImplementedException("step 9")
        End Sub
        Protected Sub ChangeVisualisation()
            Throw New NotImplementedException("step 9")
        End Sub
        Protected Sub DoChangeRemise()
            Throw New NotImplementedException("step 9")
        End Sub
        Protected Overridable Sub ChangeRemise()
            Throw New NotImplementedException("step 9")
        End Sub
    End Class
    Public Class frmDetailBL
        Inherits frmDetailBaseBL
    End Class
    Public Class frmDetailBLInterne
        Inherits frmDetailBaseBL
    End Class
    Public Class frmRechBon
        Inherits Syvoza.slBaseGrid.frmBaseRech
        Protected Friend WithEvents gbFilter As GroupBox
        Protected Friend WithEvents ucDateSel As Syvoza.slCommun.ucDateRange
        Protected Friend WithEvents cbFournMag As ComboBox
        Protected Friend WithEvents rbFournMag As RadioButton
        Protected Friend WithEvents rbAllFournMag As RadioButton
        Protected Friend WithEvents lblObs As Label
        Protected Friend WithEvents tbObs As TextBox
        Protected Friend WithEvents Label1 As Label
        Protected Friend WithEvents lblSolde As C1.Win.C1Input.C1Label
        Protected Friend WithEvents pnlSolde As Panel
        Protected Friend WithEvents btDelete As Button
        Protected Friend WithEvents chkAllMag As CheckBox
        Protected typeBon As Syvoza.slBase.TypeBon
        Protected modeBon As Syvoza.slBase.ModeBon
        Protected colId As Integer
        Protected colNumBon As Integer
        Protected colAtypique As Integer
        Protected soldeColPlus As Integer
        Protected soldeColMoins As Integer
        Protected totalLabelCol As Integer
        Protected RequiredAccess As Syvoza.slBase.UserAccess
        Protected idDest As Integer
        Protected idMag As Integer
        Protected Overridable Function InitDetailForm() As frmDetailBon
            Throw New NotImplementedException("step 8")
        End Function
    End Class
    Public Class cToolsBon
        Public Shared Sub DoAddStockFromBL(id As Integer, a As Boolean, b As Boolean, c As Boolean, d As Boolean)
            Throw New NotImplementedException("step 9")
        End Sub
        Public Shared Function PoidsBL(id As Integer) As Double
            Throw New NotImplementedException("step 9")
        End Function
    End Class
End Namespace
