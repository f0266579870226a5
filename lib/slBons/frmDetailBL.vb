' Framework part written from its callers in src/ (FrmDetailFa.ZoomGrid): the read-only detail of a supplier delivery
' or return note and of an internal one, opened from an invoice. The note's row comes from the base view, whose
' source is the store (idMag) and destination the other party (idFourn: the supplier, or the sending store).
Imports Syvoza.slBase

Namespace slBons
    ''' <summary>Supplier note (commercial invoice): the store receives from the supplier.</summary>
    Public Class frmDetailBL
        Inherits frmDetailBaseBL

        Private ReadOnly _txtLivraison As String, _txtRetour As String

        Public Sub New()
            Me.New(ModeBon.Commercial, "livraison fournisseur", "retour fournisseur", "Magasin :", "Fournisseur :")
        End Sub

        Protected Sub New(mode As ModeBon, txtLivraison As String, txtRetour As String, tSource As String, tDest As String)
            MyBase.New()
            modeDeBon = mode
            _txtLivraison = txtLivraison
            _txtRetour = txtRetour
            lblTSource.Text = tSource
            lblTDest.Text = tDest
            chkPrint.Visible = False
        End Sub

        ''' <summary>Caption and typeDeBon from the note's type (a return or a delivery), prices from its coefficients.</summary>
        Protected Overrides Sub InitializeDialog()
            Dim isRetour As Boolean = CInt(dvBon(0)("type")) = TypeBonLivraison.retour
            typeBonText = If(isRetour, _txtRetour, _txtLivraison)
            typeDeBon = If(isRetour, TypeBon.BRCom, TypeBon.BLCom)
            Text = "Détail " & typeBonText
            coefRemiseMarge = CDbl(dvBon(0)("comRetro")) * (1 - CDbl(dvBon(0)("remise")) / 100)
            MyBase.InitializeDialog()
        End Sub
    End Class

    ''' <summary>Internal note (internal invoice) between two stores: the other store (idFourn) is the sender.</summary>
    Public Class frmDetailBLInterne
        Inherits frmDetailBL

        Public Sub New()
            MyBase.New(ModeBon.Interne, "livraison interne", "retour interne", "Destinataire :", "Emetteur :")
        End Sub
    End Class
End Namespace
