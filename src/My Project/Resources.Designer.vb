Option Strict On
Option Explicit On
Namespace My.Resources
    ' Typed access to My Project/Resources.resx (written by hand: no resource generator on this build).
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Syvoza.Detail.dtBons2.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        Friend ReadOnly Property Avoir_Rech_16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Avoir_Rech_16", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property Avoir_Base_16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Avoir_Base_16", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property Fact_Base_16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Fact_Base_16", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property Avoir_Int_16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Avoir_Int_16", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property Fact_Int_16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Fact_Int_16", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property BL_Base_16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("BL_Base_16", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property Fact_Rech_16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Fact_Rech_16", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property Fact_Regl_16() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Fact_Regl_16", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
        Friend ReadOnly Property Transport_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Transport_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
        Friend ReadOnly Property TxtAvoirInterne() As String
            Get
                Return ResourceManager.GetString("TxtAvoirInterne", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtFactureInterne() As String
            Get
                Return ResourceManager.GetString("TxtFactureInterne", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtConstError() As String
            Get
                Return ResourceManager.GetString("TxtConstError", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtEntrezLaNouvelleMarge() As String
            Get
                Return ResourceManager.GetString("TxtEntrezLaNouvelleMarge", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property ErrorErreurDeMiseAJourDuBonDeCommande() As String
            Get
                Return ResourceManager.GetString("ErrorErreurDeMiseAJourDuBonDeCommande", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtLivraisonClient() As String
            Get
                Return ResourceManager.GetString("TxtLivraisonClient", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtDepot() As String
            Get
                Return ResourceManager.GetString("TxtDepot", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtClient() As String
            Get
                Return ResourceManager.GetString("TxtClient", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtRetourClient() As String
            Get
                Return ResourceManager.GetString("TxtRetourClient", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtLivraisonDeCommandeClient() As String
            Get
                Return ResourceManager.GetString("TxtLivraisonDeCommandeClient", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtFormatTypeDeBonClientInconnu0BonN1NInterne2() As String
            Get
                Return ResourceManager.GetString("TxtFormatTypeDeBonClientInconnu0BonN1NInterne2", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtBonDeRetour() As String
            Get
                Return ResourceManager.GetString("TxtBonDeRetour", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtBonDeLivraison() As String
            Get
                Return ResourceManager.GetString("TxtBonDeLivraison", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtMarge() As String
            Get
                Return ResourceManager.GetString("TxtMarge", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtRemise() As String
            Get
                Return ResourceManager.GetString("TxtRemise", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtMargeGlobale() As String
            Get
                Return ResourceManager.GetString("TxtMargeGlobale", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtGainGlobal() As String
            Get
                Return ResourceManager.GetString("TxtGainGlobal", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtEntrezLaNouvelleRemise() As String
            Get
                Return ResourceManager.GetString("TxtEntrezLaNouvelleRemise", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property ErrorErreurDeMiseAJourDuBonDeLivraison() As String
            Get
                Return ResourceManager.GetString("ErrorErreurDeMiseAJourDuBonDeLivraison", resourceCulture)
            End Get
        End Property
        Friend ReadOnly Property TxtFormatModificationDuBonDe0N12Du3DdMMYy() As String
            Get
                Return ResourceManager.GetString("TxtFormatModificationDuBonDe0N12Du3DdMMYy", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
