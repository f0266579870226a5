Public Class frmTotFact
    Inherits Syvoza.slBase.frmBaseDlg
    Protected Friend WithEvents tbPRemise As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents tbPEscompte As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents tbPTP As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents tbPTransport As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents tbMTransport As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblTTC As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblHT As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblMRemise As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblMEscompte As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblMTP As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblMTVA As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblTTransport As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblTTVA As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblTTP As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblTEscompte As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents lblTRemise As C1.Win.C1Input.C1NumericEdit
    Protected Friend WithEvents btOK As Button
    Protected Friend WithEvents btCancel As Button
    Protected Friend WithEvents gbTransport As GroupBox
    Protected Friend WithEvents GroupBox1 As GroupBox
    Protected Friend WithEvents Label6 As Label
    Protected Friend WithEvents Label7 As Label
    Protected myIdFact As Integer
    Protected skipTVACalc As Boolean
    Protected typeFact As Syvoza.slBase.TypeFact
    Protected numFact As String
    Protected montant As Double
    Protected Sub ComputeValues()
        Throw New NotImplementedException("step 10")
    End Sub
    Protected Overridable Sub SaveFact()
        Throw New NotImplementedException("step 10")
    End Sub
End Class
