Public Class frmRechBonClient
    Inherits Syvoza.slBaseGrid.frmBaseRech
    Protected Friend WithEvents ucDateSel As Syvoza.slCommun.ucDateRange
    Protected Friend WithEvents lblObs As Label
    Protected Friend WithEvents tbObs As TextBox
    Protected Friend WithEvents Label1 As Label
    Protected Friend WithEvents lblSolde As C1.Win.C1Input.C1Label
    Protected Friend WithEvents pnlSolde As Panel
    Protected Friend WithEvents chkGroup As CheckBox
    Protected Friend WithEvents btSelectionSplit As C1.Win.C1Input.C1SplitButton
    Protected typeBon As Syvoza.slBase.TypeBon
    Protected soldeColPlus As Integer
    Protected soldeColMoins As Integer
    Protected totalLabelCol As Integer
    Protected firstDataRow As Integer
    Protected lastDataRow As Integer
    Protected isTreeMode As Boolean
    Protected infoTable As C1.C1Preview.RenderTable
    Protected Function CountCheckedRows() As Integer
        Throw New NotImplementedException("step 10")
    End Function
    Protected Function HasRowChecked() As Boolean
        Throw New NotImplementedException("step 10")
    End Function
    Protected Overridable Sub ComputeTotal()
        Throw New NotImplementedException("step 10")
    End Sub
    Protected Overridable Sub ChangeGrouping()
        Throw New NotImplementedException("step 10")
    End Sub
    Protected Overridable Sub HandleCustomMenu1()
        Throw New NotImplementedException("step 10")
    End Sub
End Class
