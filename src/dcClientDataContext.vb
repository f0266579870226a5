''' <summary>
''' The customer context under the root namespace, where the order and delivery-note dialogs
''' look for it.
''' </summary>
Public Class dcClientDataContext
    Inherits EClient.dcClientDataContext

    Public Sub New(ByVal connection As String)
        MyBase.New(connection)
    End Sub
End Class
