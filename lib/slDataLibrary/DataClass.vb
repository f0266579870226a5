' Schema of the forms' data sets (DataSetDef -> views over the database views of db/), read through reflection by
' the data-set stand-in (stubs/C1/C1Data.vb, whose header gives the contract), with the connection of slConnect.
Imports System.Data.SqlClient

Namespace slDataLibrary
    Public NotInheritable Class DataClass
        ' DataSetDef, view, SELECT; for a view that Update writes back: base table, key, written columns.
        Private Shared ReadOnly Views As String()() = {
            New String() {"DSBon", "DetailFacture", "SELECT * FROM DetailFacture"},
            New String() {"DSBon", "DetailBLClient", "SELECT * FROM DetailBLClient", "LivraisonRetour", "id", "obs,dateLivr,numero,type"},
            New String() {"DSBon", "DetailBCClient", "SELECT * FROM DetailBCClient", "Commande", "id", "obs,dateLivraison"},
            New String() {"DSDetailBL", "DetailBLClientLigne", "SELECT * FROM DetailBLClientLigne"},
            New String() {"DSDetailBC", "DetailBCClientLigne", "SELECT * FROM DetailBCClientLigne"},
            New String() {"DSDetailFALibre", "DetailFactureLibre", "SELECT * FROM DetailFactureLibre"},
            New String() {"DSDetailFA", "DetailFactureBL", "SELECT * FROM DetailFactureBL"},
            New String() {"DSDetailFA", "EchFact", "SELECT dateEch, montant, id, idFact FROM EchFact", "EchFact", "id", "idFact,dateEch,montant"},
            New String() {"DSDetailFA2", "DetailFactureModel", "SELECT * FROM DetailFactureModel"},
            New String() {"DSDetailFA2", "DetailFactureModelCouleur", "SELECT * FROM DetailFactureModelCouleur"},
            New String() {"DSDetailFA2", "DetailFactureModelBL", "SELECT * FROM DetailFactureModelBL"},
            New String() {"DSDetailFA2", "DetailFactureModelCouleurBL", "SELECT * FROM DetailFactureModelCouleurBL"},
            New String() {"DSDetailFA2", "DetailFactureArt", "SELECT * FROM DetailFactureArt"},
            New String() {"DSRechFacture", "RechFacture", "SELECT * FROM RechFacture"},
            New String() {"DSRechFacture", "RechFactureEch", "SELECT * FROM RechFactureEch"},
            New String() {"DSRechFactureClient", "RechFactureClient", "SELECT * FROM RechFactureClient"},
            New String() {"DSRechFactureClient", "RechFactureClientLibre", "SELECT * FROM RechFactureClientLibre"},
            New String() {"DSConsultEcheance", "ConsultEcheance", "SELECT * FROM ConsultEcheance"},
            New String() {"DSSaisieFact", "EchFact", "SELECT dateEch, montant, id, idFact FROM EchFact", "EchFact", "id", "idFact,dateEch,montant"}}

        Private Sub New()
        End Sub

        ''' <summary>Every view of a data set, in the order they are filled.</summary>
        Public Shared Function ViewNames(dataSetDef As String) As String()
            Return Views.Where(Function(v) String.Equals(v(0), dataSetDef, StringComparison.OrdinalIgnoreCase)).Select(Function(v) v(1)).ToArray()
        End Function

        ''' <summary>{SELECT, base table, key, written columns} of a view ("" for the last three when read-only),
        ''' or Nothing when the data set has no such view.</summary>
        Public Shared Function ViewDef(dataSetDef As String, viewName As String) As String()
            Dim v = Views.FirstOrDefault(Function(x) String.Equals(x(0), dataSetDef, StringComparison.OrdinalIgnoreCase) AndAlso
                                                     String.Equals(x(1), viewName, StringComparison.OrdinalIgnoreCase))
            If v Is Nothing Then Return Nothing
            Return If(v.Length > 3, v.Skip(2).ToArray(), New String() {v(2), "", "", ""})
        End Function

        ''' <summary>The transaction opened by gTxMgr, or Nothing.</summary>
        Public Shared Function Transaction() As SqlTransaction
            Return slConnect.gTxMgr.Transaction
        End Function

        ''' <summary>A new (closed) connection to the session's database.</summary>
        Public Shared Function NewConnection() As SqlConnection
            Return New SqlConnection(slConnect.gDBConfigMgr.cxString)
        End Function
    End Class
End Namespace
