' Framework part written from its callers in src/: the connection settings,
' the shared transaction, stored procedures (cProcExec) and the client statistics of db/'s procedures.
Imports System.Configuration
Imports System.Data.SqlClient

Namespace slConnect
    Public Module defs
        Public gDBConfigMgr As New cDBConfigMgr()
        Public gTxMgr As New cTxMgr()
    End Module

    ''' <summary>
    ''' Database settings of the host program: connection string "Detail" of its .config (connectionStrings), else
    ''' the default of this machine; IsDorsatec from appSettings "IsDorsatec" (default False).
    ''' </summary>
    Public Class cDBConfigMgr
        Public Const DefaultCxString As String = "Data Source=127.0.0.1,14330;Initial Catalog=Detail;User ID=detail;Password=detail;Pooling=False"
        Private _cx As String

        Public Property cxString As String
            Get
                If String.IsNullOrEmpty(_cx) Then
                    Dim cs As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("Detail")
                    If cs IsNot Nothing Then _cx = cs.ConnectionString
                    If String.IsNullOrEmpty(_cx) Then _cx = DefaultCxString
                End If
                Return _cx
            End Get
            Set(value As String)
                _cx = value
            End Set
        End Property

        Public ReadOnly Property IsDorsatec As Boolean
            Get
                Dim s As String = ConfigurationManager.AppSettings("IsDorsatec")
                Return Not String.IsNullOrEmpty(s) AndAlso CBool(s)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The transaction shared by cProcExec, SqlUtils and the data sets while it is open: one connection and one
    ''' SqlTransaction between StartTransaction and Commit/RollbackTransaction.
    ''' </summary>
    Public Class cTxMgr
        Public ReadOnly Property Connection As SqlConnection
        Public ReadOnly Property Transaction As SqlTransaction

        Public ReadOnly Property InTransaction As Boolean
            Get
                Return Transaction IsNot Nothing
            End Get
        End Property

        Public Sub StartTransaction()
            If InTransaction Then Throw New InvalidOperationException("Une transaction est déjà ouverte.")
            _Connection = New SqlConnection(gDBConfigMgr.cxString)
            _Connection.Open()
            _Transaction = _Connection.BeginTransaction()
        End Sub

        Public Sub CommitTransaction()
            If Not InTransaction Then Throw New InvalidOperationException("Aucune transaction ouverte.")
            Try
                Transaction.Commit()
            Finally
                Close()
            End Try
        End Sub

        ''' <summary>Undoes the open transaction; does nothing when none is open.</summary>
        Public Sub RollbackTransaction()
            If Not InTransaction Then Return
            Try
                Transaction.Rollback()
            Finally
                Close()
            End Try
        End Sub

        Private Sub Close()
            _Transaction.Dispose()
            _Connection.Dispose()
            _Transaction = Nothing
            _Connection = Nothing
        End Sub

        ''' <summary>A command on the open transaction, or on a new open connection (own = True: the caller closes it).</summary>
        Public Function GetCommand(sql As String, ByRef own As Boolean) As SqlCommand
            own = Not InTransaction
            If own Then
                Dim cn As New SqlConnection(gDBConfigMgr.cxString)
                cn.Open()
                Return New SqlCommand(sql, cn)
            End If
            Return New SqlCommand(sql, Connection, Transaction)
        End Function
    End Class

    ''' <summary>
    ''' A stored procedure of the database: parameters by name (prefixed "@"), output values, run in gTxMgr's
    ''' transaction when one is open, otherwise on its own connection.
    ''' </summary>
    Public Class cProcExec
        Implements IDisposable
        Private ReadOnly _cmd As New SqlCommand()

        Public Sub New(procName As String)
            _cmd.CommandText = procName
            _cmd.CommandType = CommandType.StoredProcedure
        End Sub

        Private Shared Function PName(n As String) As String
            Return If(n.StartsWith("@"), n, "@" & n)
        End Function

        Private Shared Function DbValue(v As Object) As Object
            Return If(v Is Nothing, DBNull.Value, v)
        End Function

        Public Sub AddParam(name As String, value As Object)
            AddParam(name, value, ParameterDirection.Input)
        End Sub

        Public Sub AddParam(name As String, value As Object, dir As ParameterDirection)
            Dim p As SqlParameter = _cmd.Parameters.AddWithValue(PName(name), DbValue(value))
            p.Direction = dir
            ' An output parameter's type and size come from its initial value; text outputs get room.
            If dir <> ParameterDirection.Input AndAlso TypeOf value Is String Then p.Size = 4000
            If dir <> ParameterDirection.Input AndAlso TypeOf value Is Decimal Then p.Precision = 19 : p.Scale = 4
        End Sub

        ''' <summary>A text parameter of the given size (a date value is sent as dd/MM/yyyy).</summary>
        Public Sub AddParam(name As String, value As Object, size As Integer, dir As ParameterDirection)
            Dim p As New SqlParameter(PName(name), SqlDbType.NVarChar, size) With {.Direction = dir}
            _cmd.Parameters.Add(p)
            ChangeParamValue(name, value)
        End Sub

        Public Sub ChangeParamValue(name As String, value As Object)
            Dim p As SqlParameter = _cmd.Parameters(PName(name))
            If TypeOf value Is Date AndAlso p.SqlDbType = SqlDbType.NVarChar Then
                value = CDate(value).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
            End If
            p.Value = DbValue(value)
        End Sub

        Public Sub Exec()
            Dim own As Boolean = Not gTxMgr.InTransaction
            If own Then
                _cmd.Connection = New SqlConnection(gDBConfigMgr.cxString)
                _cmd.Transaction = Nothing
            Else
                _cmd.Connection = gTxMgr.Connection
                _cmd.Transaction = gTxMgr.Transaction
            End If
            Try
                If own Then _cmd.Connection.Open()
                _cmd.ExecuteNonQuery()
            Finally
                If own Then _cmd.Connection.Dispose()
                _cmd.Connection = Nothing
                _cmd.Transaction = Nothing
            End Try
        End Sub

        Public Function ParamValue(name As String) As Object
            Return _cmd.Parameters(PName(name)).Value
        End Function

        ''' <summary>Value of an (output) parameter as an Integer; NULL reads as 0.</summary>
        Public Function IntParamValue(name As String) As Integer
            Dim v As Object = ParamValue(name)
            Return If(v Is Nothing OrElse IsDBNull(v), 0, CInt(v))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _cmd.Dispose()
        End Sub
    End Class

    ''' <summary>Client statistics of a client invoice or credit note (procedures AddStatFact / DeleteStatFact).</summary>
    Public Class cStatClient
        Public Shared Sub AddStatFact(idFact As Integer)
            Using p As New cProcExec("AddStatFact")
                p.AddParam("idFact", idFact)
                p.Exec()
            End Using
        End Sub

        Public Shared Sub DeleteStatFact(idFact As Integer)
            Using p As New cProcExec("DeleteStatFact")
                p.AddParam("idFact", idFact)
                p.Exec()
            End Using
        End Sub
    End Class
End Namespace
