Public Class frmFactDispatch
    Inherits Syvoza.slBase.frmBaseDlg
    Public Overloads Function ShowDialog(idFact As Integer, numFact As String, t As Syvoza.slBase.TypeFact, ttc As Double, dv As C1.Data.C1DataView) As DialogResult
        Throw New NotImplementedException("step 10")
    End Function
End Class
