' Framework part written from its callers in src/: the session's globals
' (store and client selections, depot, VAT rates), the client's invoice defaults, and the session start that the host
' program calls once.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Syvoza.slBase
Imports Syvoza.slConnect

Namespace slCommun
    Public Module defs
        Public gMagSelector As cElemSelector
        Public gClientSelector As cElemSelector
        ''' <summary>The session's own depot/store (FournMag id).</summary>
        Public gIdDepot As Integer
        Public gTVAMgr As New cTVAMgr()

        ''' <summary>Rows of a query with parameters ("@name", value pairs), read on gTxMgr's transaction when open.</summary>
        Public Function ReadTable(sql As String, ParamArray nameValuePairs() As Object) As DataTable
            Dim own As Boolean
            Using cmd As SqlCommand = gTxMgr.GetCommand(sql, own)
                Try
                    For i As Integer = 0 To nameValuePairs.Length - 2 Step 2
                        cmd.Parameters.AddWithValue(CStr(nameValuePairs(i)), nameValuePairs(i + 1))
                    Next
                    Dim t As New DataTable()
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(t)
                    End Using
                    Return t
                Finally
                    If own Then cmd.Connection.Dispose()
                End Try
            End Using
        End Function
    End Module

    ''' <summary>
    ''' Selection of stores (or clients) of the session: the elements (id, nom) of FournMag of one typeFM, and the ids
    ''' selected among them.
    ''' </summary>
    Public Class cElemSelector
        Private ReadOnly _typeFM As Integer
        Private _selected As New List(Of Integer)
        Private ReadOnly _saved As New Stack(Of List(Of Integer))
        Public ReadOnly Property Elements As New DataTable()

        ''' <summary>typeFM: 2 stores/depots, 3 clients (FournMag.typeFM).</summary>
        Public Sub New(typeFM As Integer)
            _typeFM = typeFM
        End Sub

        ''' <summary>(Re)reads the elements; the selection keeps the ids still present, all of them when none is left.</summary>
        Public Sub Reload()
            _Elements = ReadTable("SELECT id, nom FROM FournMag WHERE typeFM = @t ORDER BY nom", "@t", _typeFM)
            Dim ids As List(Of Integer) = AllIds()
            _selected = _selected.Where(Function(i) ids.Contains(i)).ToList()
            If _selected.Count = 0 Then _selected = ids
        End Sub

        Private Function AllIds() As List(Of Integer)
            Return Elements.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("id"))).ToList()
        End Function

        Public Sub SelectAll()
            _selected = AllIds()
        End Sub

        Public Sub SelectElems(ParamArray ids() As Integer)
            _selected = ids.Distinct().ToList()
        End Sub

        ''' <summary>The (first) selected element; -1 when none.</summary>
        Public ReadOnly Property SelectedElemId As Integer
            Get
                Return If(_selected.Count = 0, -1, _selected(0))
            End Get
        End Property

        Public Function AllElemSelected() As Boolean
            Return AllIds().All(Function(i) _selected.Contains(i))
        End Function

        ''' <summary>Rows (id, nom) of the selected elements.</summary>
        Public Function SelectedElemList() As List(Of DataRow)
            Return Elements.Rows.Cast(Of DataRow)().Where(Function(r) _selected.Contains(CInt(r("id")))).ToList()
        End Function

        ''' <summary>SQL condition on field: "" when all are selected, else "field IN (ids)".</summary>
        Public Function BuildElemFilter(field As String) As String
            If AllElemSelected() Then Return ""
            If _selected.Count = 0 Then Return "1 = 0"
            Return String.Format("{0} IN ({1})", field, String.Join(",", _selected))
        End Function

        Public Sub SaveMagSelection()
            _saved.Push(New List(Of Integer)(_selected))
        End Sub

        Public Sub RestoreMagSelection()
            If _saved.Count > 0 Then _selected = _saved.Pop()
        End Sub
    End Class

    ''' <summary>
    ''' The five VAT slots: rates from TauxTVA (percent in the table, fractions here; slot 1 = base rate) and the
    ''' amounts of the invoice being computed.
    ''' </summary>
    Public Class cTVAMgr
        Private ReadOnly _rates(4) As Double
        Private ReadOnly _amounts(4) As Double

        Public Sub LoadRates()
            Array.Clear(_rates, 0, 5)
            For Each r As DataRow In ReadTable("SELECT num, taux FROM TauxTVA").Rows
                Dim n As Integer = CInt(r("num"))
                If n >= 1 AndAlso n <= 5 Then _rates(n - 1) = CDbl(r("taux")) / 100
            Next
        End Sub

        ''' <summary>Empties the amounts.</summary>
        Public Sub InitTVATable()
            Array.Clear(_amounts, 0, 5)
        End Sub

        ''' <summary>Adds an amount to slot pos (1..5).</summary>
        Public Sub AddAmountFromPos(pos As Integer, amount As Double)
            _amounts(pos - 1) += amount
        End Sub

        ''' <summary>The amounts of slots 1..5.</summary>
        Public Function GetAmounts() As List(Of Double)
            Return _amounts.ToList()
        End Function

        ''' <summary>The base rate (slot 1) as a fraction: 0.2 for 20 %.</summary>
        Public Function GetBaseTVA() As Double
            Return _rates(0)
        End Function
    End Class

    ''' <summary>A client's invoice defaults (procedure GetClientFactInfo).</summary>
    Public Class cClientFactInfo
        Implements IDisposable
        Private ReadOnly _idClient As Integer

        Public Sub New(idClient As Integer)
            _idClient = idClient
        End Sub

        ''' <summary>
        ''' dueDate: in, the invoice date (none = today); out, the client's due date. modeRegl: name of the client's payment
        ''' mode, Nothing when none.
        ''' </summary>
        Public Sub GetClientInfo(ByRef dueDate As Date, ByRef modeRegl As String)
            Using p As New cProcExec("GetClientFactInfo")
                p.AddParam("idClient", _idClient)
                p.AddParam("dateFact", If(dueDate = Date.MinValue, Nothing, dueDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)))
                p.AddParam("dateEch", Date.Today, ParameterDirection.Output)
                p.AddParam("modeRegl", "", ParameterDirection.Output)
                p.Exec()
                dueDate = CDate(p.ParamValue("dateEch"))
                Dim m As Object = p.ParamValue("modeRegl")
                modeRegl = If(IsDBNull(m), Nothing, CStr(m))
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The session of the host program, started once before any dialog opens.</summary>
    Public Class Session
        Public Shared ReadOnly Property IdUser As Integer

        ''' <summary>
        ''' Opens the session: connection string (Nothing = the host's setting), own depot/store idDepot (also the store
        ''' selected in gMagSelector), user login (its rights), French culture, VAT rates, transport prices.
        ''' </summary>
        Public Shared Sub Start(cxString As String, idDepot As Integer, login As String)
            ' Mono's fr-FR data gives U+066A as percent sign: the French "%" is set here
            Dim fr As CultureInfo = CType(CultureInfo.GetCultureInfo("fr-FR").Clone(), CultureInfo)
            fr.NumberFormat.PercentSymbol = "%"
            CultureInfo.DefaultThreadCurrentCulture = fr
            CultureInfo.DefaultThreadCurrentUICulture = fr
            Threading.Thread.CurrentThread.CurrentCulture = fr
            Threading.Thread.CurrentThread.CurrentUICulture = fr
            If Not String.IsNullOrEmpty(cxString) Then gDBConfigMgr.cxString = cxString
            gTxMgr.RollbackTransaction()

            Dim u As DataTable = ReadTable("SELECT id FROM Utilisateur WHERE login = @l", "@l", login)
            If u.Rows.Count = 0 Then Throw New slTools.cTools.SyvozaException("Utilisateur inconnu : " & login)
            _IdUser = CInt(u.Rows(0)("id"))
            gAdminOptMgr.Rights.Clear()
            For Each r As DataRow In ReadTable("SELECT droit FROM UtilisateurDroit WHERE idUser = @u", "@u", IdUser).Rows
                gAdminOptMgr.Rights.Add(CStr(r("droit")))
            Next

            gIdDepot = idDepot
            gMagSelector = New cElemSelector(2)
            gMagSelector.Reload()
            gMagSelector.SelectElems(idDepot)
            gClientSelector = New cElemSelector(3)
            gClientSelector.Reload()
            gTVAMgr.LoadRates()
            gTVAMgr.InitTVATable()
            Detail.dtCateg.gTransportManager = New Detail.dtCateg.cTransportManager()
        End Sub
    End Class
End Namespace
