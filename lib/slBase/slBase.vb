' Framework part written from its callers in src/ (see /work/shared/gaps/framework.md).
Namespace slBase
    Public Class frmBaseDlg
        Inherits C1.Win.C1Ribbon.C1RibbonForm
        Protected Friend WithEvents tTip As ToolTip
        Protected Overridable Sub LoadDialogOptions()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub SaveDialogOptions()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Sub SetIcon(o As Object)
            Throw New NotImplementedException("step 8")
        End Sub
    End Class
    Public Enum TypeFact
        FactCom = 1
        facture = 1
        FactureFournisseur = 1
        AvoirCom = 2
        avoir = 2
        AvoirFournisseur = 2
        FactInt = 3
        AvoirInt = 4
        FactCli = 5
        FactureClient = 5
        AvoirCli = 6
    End Enum
    Public Enum TypeBon
        BLCom
        BRCom
        BLCli
        BRCli
        TypeCmdClient
        bonLivraisonClient
        bonRetourClient
        bonLivratClProforma
        clientFact
        facture
    End Enum
    Public Enum ModeBon
        Commercial
        Interne
        Client
        Second
        BonCommClient
        detail
    End Enum
    Public Enum TypeBonLivraison
        livraison
        retour
        Proforma
    End Enum
    Public Enum PosteAccess
        poAdmStk
    End Enum
    Public Enum FilterTableType
        FournMag
    End Enum
    Public Enum TypeNumerotationBon
        Facture
        ClientLivraison
    End Enum
    Public Enum TypeOperation
        Facture
        Modification
        Deletion
    End Enum
    Public Enum UserAccess
        admin
    End Enum
    Public Module defs
        Public gDialogOptMgr As cDialogOptMgr
        Public gGlobalOptions As cGlobalOptions
        Public MyPoste As cPoste
        Public gAdminOptMgr As cAdminOptMgr
        Public Enum LogoPos
            NoADisplay = -1
        End Enum
    End Module
    Public Class cDialogOptMgr
        Public Sub SetOption(f As Form, c As CheckBox)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub SetOption(f As Form, k As String, v As String)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Function GetOption(f As Form, c As CheckBox, d As Boolean) As Boolean
            Throw New NotImplementedException("step 6")
        End Function
        Public Function GetOption(f As Form, k As String, d As String) As String
            Throw New NotImplementedException("step 6")
        End Function
    End Class
    Public Class cAdminOptMgr
        Public Function HasRight(p As PosteAccess) As Boolean
            Throw New NotImplementedException("step 6")
        End Function
    End Class
    Public Class cGlobalOptions
        Public Enum PositionLogo
            Absent = -1
        End Enum
        Public Property LogoPosition As PositionLogo
        Public Property QttType As System.Type
        Public Property UseLongueur As Boolean
        Public Property UseTransporteur As Boolean
        Public Property AutoriserQttNegSurBLC As Boolean
    End Class
    Public Class cPoste
        Public Property MentionTaxeFacture As String
    End Class
    Public Enum EtatFactureClient As Byte
        nonAffectee = 0
        enPortefeuille = 1
        payee = 2
    End Enum
End Namespace
