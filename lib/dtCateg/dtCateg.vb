' Framework part written from its callers in src/ (see /work/shared/gaps/framework.md).
Namespace Detail.dtCateg
    Public Module defs
        Public gTransportManager As cTransportManager
    End Module
    Public Class cTransportManager
        Public Function GetPrice(z As Integer, p As Decimal) As Decimal
            Throw New NotImplementedException("step 6")
        End Function
    End Class
    Public Class frmSelectZone
        Inherits Form
        Public Overloads Function ShowDialog(z As Integer?) As DialogResult
            Throw New NotImplementedException("step 6")
        End Function
        Public ReadOnly Property SelectedZone As Integer?
    End Class
End Namespace
