' Framework part written from its callers in src/ (frmDetailBLClient): stock movements and weight of a delivery note,
' through the procedures AddStockFromBL and PoidsBL of db/.
Imports Syvoza.slConnect

Namespace slBons
    Public Class cToolsBon
        ''' <summary>
        ''' Writes the stock movements of note idBL (replacing any earlier ones): sortieStock = the goods leave the note's
        ''' store (a return brings them back). The three other flags are passed False by every caller and not used.
        ''' </summary>
        Public Shared Sub DoAddStockFromBL(idBL As Integer, sortieStock As Boolean, b2 As Boolean, b3 As Boolean, b4 As Boolean)
            Using pe As New cProcExec("AddStockFromBL")
                pe.AddParam("idBL", idBL)
                pe.AddParam("sortieStock", sortieStock)
                pe.Exec()
            End Using
        End Sub

        ''' <summary>Weight of note idBL in grams.</summary>
        Public Shared Function PoidsBL(idBL As Integer) As Double
            Using pe As New cProcExec("PoidsBL")
                pe.AddParam("idBL", idBL)
                pe.AddParam("poids", 0, ParameterDirection.Output)
                pe.Exec()
                Return pe.IntParamValue("poids")
            End Using
        End Function
    End Class
End Namespace
