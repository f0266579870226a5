' Framework part written from its callers in src/ (see /work/shared/gaps/framework.md).
Namespace slConnect
    Public Class cProcExec
        Implements IDisposable
        Public Sub New(name As String)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub AddParam(n As String, v As Object)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub AddParam(n As String, v As Object, d As System.Data.ParameterDirection)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub AddParam(n As String, v As Object, size As Integer, d As System.Data.ParameterDirection)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub ChangeParamValue(n As String, v As Object)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub Exec()
            Throw New NotImplementedException("step 6")
        End Sub
        Public Function IntParamValue(n As String) As Integer
            Throw New NotImplementedException("step 6")
        End Function
    End Class
    Public Class cStatClient
        Public Shared Sub AddStatFact(id As Integer)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Shared Sub DeleteStatFact(id As Integer)
            Throw New NotImplementedException("step 6")
        End Sub
    End Class
    Public Module defs
        Public gDBConfigMgr As cDBConfigMgr
        Public gTxMgr As cTxMgr
    End Module
    Public Class cDBConfigMgr
        Public ReadOnly Property cxString As String
        Public ReadOnly Property IsDorsatec As Boolean
    End Class
    Public Class cTxMgr
        Public Sub StartTransaction()
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub CommitTransaction()
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub RollbackTransaction()
            Throw New NotImplementedException("step 6")
        End Sub
    End Class
End Namespace
