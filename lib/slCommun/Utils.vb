' Framework part written from its callers in src/: conversions, rights,
' numbering and the operation log (procedures NextNumBon and AddLogOperation of db/), simple SQL helpers.
Imports Syvoza.slBase
Imports Syvoza.slConnect

Namespace slCommun
    Public Module CV
        ''' <summary>An amount rounded to the cent, halves away from zero (Nothing/DBNull = 0).</summary>
        Public Function CMoney(v As Object) As Double
            If v Is Nothing OrElse IsDBNull(v) Then Return 0
            Return CDbl(Math.Round(CDec(v), 2, MidpointRounding.AwayFromZero))
        End Function

        ''' <summary>Name of an invoice type (also called with the Integer stored in the database).</summary>
        Public Function TypeBonText(t As TypeFact) As String
            Select Case t
                Case TypeFact.FactCom : Return "Facture"
                Case TypeFact.AvoirCom : Return "Avoir"
                Case TypeFact.FactInt : Return "Facture interne"
                Case TypeFact.AvoirInt : Return "Avoir interne"
                Case TypeFact.FactCli : Return "Facture client"
                Case TypeFact.AvoirCli : Return "Avoir client"
                Case Else : Return "Bon"
            End Select
        End Function
    End Module

    Public Module Utils
        ''' <summary>The user may see purchase prices and margins (right voirPA).</summary>
        Public Function CanViewPA() As Boolean
            Return gAdminOptMgr.HasRight("voirPA")
        End Function

        ''' <summary>The user may see suppliers (right voirFourn).</summary>
        Public Function CanShowFourn() As Boolean
            Return gAdminOptMgr.HasRight("voirFourn")
        End Function

        ''' <summary>The program's look of a grid.</summary>
        Public Sub SetGridVisualStyle(g As C1.Win.C1FlexGrid.C1FlexGrid)
            g.BackColor = Color.White
            g.ForeColor = Color.Black
            g.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Columns
            g.HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
        End Sub

        ''' <summary>Allocates and returns the next number of a numbering (NumBons row of type t and issuer id).</summary>
        Public Function CalculateNumBon(t As TypeNumerotationBon, id As Integer) As Integer
            Using p As New cProcExec("NextNumBon")
                p.AddParam("type", CInt(t))
                p.AddParam("idSrc", id)
                p.AddParam("numero", 0, ParameterDirection.Output)
                p.Exec()
                Return p.IntParamValue("numero")
            End Using
        End Function

        ''' <summary>
        ''' Writes an operation to the log (JournalOperation) of the store or party idMag. The two last flags are passed
        ''' False by every caller and not used.
        ''' </summary>
        Public Sub LogOperation(idMag As Integer, text As String, montant As Double, qtt As Decimal, t As TypeOperation, idBon As Integer, b1 As Boolean, b2 As Boolean)
            SqlUtils.ExecSimpleProc("AddLogOperation", "idFournMag", idMag, "texte", text, "montant", montant, "qte", qtt,
                                    "typeOp", CInt(t), "idBon", idBon)
        End Sub
    End Module

    Public Module SqlUtils
        ''' <summary>Runs a procedure with ("name", value) pairs, in gTxMgr's transaction when open.</summary>
        Public Sub ExecSimpleProc(proc As String, ParamArray nameValuePairs() As Object)
            Using p As New cProcExec(proc)
                For i As Integer = 0 To nameValuePairs.Length - 2 Step 2
                    p.AddParam(CStr(nameValuePairs(i)), nameValuePairs(i + 1))
                Next
                p.Exec()
            End Using
        End Sub

        ''' <summary>The first value of a query as an Integer (no row or NULL = 0), in gTxMgr's transaction when open.</summary>
        Public Function GetIntegerFromBase(sql As String) As Integer
            Dim own As Boolean
            Using cmd As Data.SqlClient.SqlCommand = gTxMgr.GetCommand(sql, own)
                Try
                    Dim v As Object = cmd.ExecuteScalar()
                    Return If(v Is Nothing OrElse IsDBNull(v), 0, CInt(v))
                Finally
                    If own Then cmd.Connection.Dispose()
                End Try
            End Using
        End Function
    End Module
End Namespace
