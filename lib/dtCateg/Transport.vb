' Framework part written from its callers in src/: transport zones
' (ZoneTransport) and prices by zone and weight (procedure GetPrixTransport of db/).
Imports System.Data.SqlClient
Imports Syvoza.slConnect

Namespace Detail.dtCateg
    Public Module defs
        Public gTransportManager As New cTransportManager()
    End Module

    Public Class cTransportManager
        ''' <summary>Price of a shipment of poids grams to zone idZone.</summary>
        Public Function GetPrice(idZone As Integer, poids As Decimal) As Decimal
            Using p As New cProcExec("GetPrixTransport")
                p.AddParam("idZone", idZone)
                p.AddParam("poids", poids)
                p.AddParam("prix", 0D, ParameterDirection.Output)
                p.Exec()
                Dim v As Object = p.ParamValue("prix")
                Return If(IsDBNull(v), 0D, CDec(v))
            End Using
        End Function
    End Class

    ''' <summary>Picks a transport zone (or none) in the list of ZoneTransport.</summary>
    Public Class frmSelectZone
        Inherits slTools.frmSmallDlg
        Private WithEvents lstZones As New ListBox() With {.DisplayMember = "nom", .ValueMember = "id"}

        Public Sub New()
            MyBase.New("Zone de transport", 260, 240, True)
            lstZones.SetBounds(12, 12, 236, 184)
            Controls.Add(lstZones)
        End Sub

        ''' <summary>The chosen zone after OK (Nothing = "Aucune").</summary>
        Public ReadOnly Property SelectedZone As Integer?

        Public Overloads Function ShowDialog(zone As Integer?) As DialogResult
            Dim t As New DataTable()
            Using cn As New SqlConnection(gDBConfigMgr.cxString),
                  da As New SqlDataAdapter("SELECT id, nom FROM ZoneTransport ORDER BY nom", cn)
                da.Fill(t)
            End Using
            Dim none As DataRow = t.NewRow()
            none("id") = -1
            none("nom") = "<Aucune>"
            t.Rows.InsertAt(none, 0)
            lstZones.DataSource = t
            lstZones.SelectedValue = If(zone, -1)
            Dim r As DialogResult = ShowDialog()
            If r = DialogResult.OK Then
                Dim id As Integer = CInt(lstZones.SelectedValue)
                _SelectedZone = If(id = -1, CType(Nothing, Integer?), id)
            End If
            Return r
        End Function

        Private Sub lstZones_DoubleClick(sender As Object, e As EventArgs) Handles lstZones.DoubleClick
            DialogResult = DialogResult.OK
        End Sub
    End Class
End Namespace
