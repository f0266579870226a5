' Framework part written from its callers in src/: the enums with the
' values stored in db/ (its header lists them), the session's options and rights, per-dialog options.
Imports System.Configuration
Imports System.IO

Namespace slBase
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
        livraison = 1
        retour = 2
        Proforma = 3
    End Enum
    Public Enum EtatFactureClient As Byte
        nonAffectee = 0
        enPortefeuille = 1
        payee = 2
    End Enum
    Public Enum TypeNumerotationBon
        Facture = 1
        ClientLivraison = 2
    End Enum
    Public Enum TypeOperation
        Facture = 1
        Modification = 2
        Deletion = 3
    End Enum
    ''' <summary>Rights of the user (UtilisateurDroit.droit holds the member's name).</summary>
    Public Enum UserAccess
        admin
    End Enum
    Public Enum PosteAccess
        poAdmStk
    End Enum
    Public Enum FilterTableType
        FournMag
    End Enum

    Public Module defs
        Public gDialogOptMgr As New cDialogOptMgr()
        Public gGlobalOptions As New cGlobalOptions()
        Public MyPoste As New cPoste()
        Public gAdminOptMgr As New cAdminOptMgr()

        ''' <summary>A setting of the host program's appSettings, or the default.</summary>
        Friend Function AppSetting(key As String, def As String) As String
            Dim s As String = ConfigurationManager.AppSettings(key)
            Return If(String.IsNullOrEmpty(s), def, s)
        End Function
    End Module

    ''' <summary>
    ''' Options of the dialogs, kept per user in ApplicationData/Syvoza/DialogOptions.txt, one "form.key" TAB value
    ''' line each (a check box's key is its name).
    ''' </summary>
    Public Class cDialogOptMgr
        Private _opts As Dictionary(Of String, String)

        Public Shared ReadOnly Property FileName As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Syvoza", "DialogOptions.txt")
            End Get
        End Property

        Private Shared Function Key(f As Form, k As String) As String
            Return If(String.IsNullOrEmpty(f.Name), f.GetType().Name, f.Name) & "." & k
        End Function

        Private Shared Function Esc(s As String) As String
            Return s.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n")
        End Function

        Private Shared Function Unesc(s As String) As String
            Dim sb As New Text.StringBuilder()
            Dim i As Integer = 0
            While i < s.Length
                If s(i) = "\"c AndAlso i + 1 < s.Length Then
                    i += 1
                    Select Case s(i)
                        Case "t"c : sb.Append(vbTab)
                        Case "r"c : sb.Append(vbCr)
                        Case "n"c : sb.Append(vbLf)
                        Case Else : sb.Append(s(i))
                    End Select
                Else
                    sb.Append(s(i))
                End If
                i += 1
            End While
            Return sb.ToString()
        End Function

        Private Function Opts() As Dictionary(Of String, String)
            If _opts Is Nothing Then
                _opts = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                If File.Exists(FileName) Then
                    For Each l As String In File.ReadAllLines(FileName)
                        Dim t As Integer = l.IndexOf(vbTab)
                        If t > 0 Then _opts(l.Substring(0, t)) = Unesc(l.Substring(t + 1))
                    Next
                End If
            End If
            Return _opts
        End Function

        Public Sub SetOption(f As Form, key As String, value As String)
            Opts()(cDialogOptMgr.Key(f, key)) = If(value, "")
            Directory.CreateDirectory(Path.GetDirectoryName(FileName))
            File.WriteAllLines(FileName, _opts.Select(Function(p) p.Key & vbTab & Esc(p.Value)).ToArray())
        End Sub

        Public Sub SetOption(f As Form, chk As CheckBox)
            SetOption(f, chk.Name, chk.Checked.ToString())
        End Sub

        Public Function GetOption(f As Form, key As String, def As String) As String
            Dim v As String = Nothing
            Return If(Opts().TryGetValue(cDialogOptMgr.Key(f, key), v), v, def)
        End Function

        ''' <summary>Restores the check box's state (def when never stored) and returns it.</summary>
        Public Function GetOption(f As Form, chk As CheckBox, def As Boolean) As Boolean
            chk.Checked = CBool(GetOption(f, chk.Name, def.ToString()))
            Return chk.Checked
        End Function
    End Class

    ''' <summary>The user's rights, read at the session start from UtilisateurDroit.</summary>
    Public Class cAdminOptMgr
        Public ReadOnly Property Rights As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Public Function HasRight(r As String) As Boolean
            Return Rights.Contains(r)
        End Function

        Public Function HasRight(r As PosteAccess) As Boolean
            Return HasRight(r.ToString())
        End Function

        Public Function HasRight(r As UserAccess) As Boolean
            Return HasRight(r.ToString())
        End Function
    End Class

    ''' <summary>Program-wide options, from the host program's appSettings (keys = property names) or their defaults.</summary>
    Public Class cGlobalOptions
        Public Enum PositionLogo
            Absent = -1
            Gauche = 0
            Droite = 1
        End Enum
        Public Property LogoPosition As PositionLogo = CType([Enum].Parse(GetType(PositionLogo), AppSetting("LogoPosition", "Absent"), True), PositionLogo)
        ''' <summary>Image file of the logo (relative to the program's folder; "" = none).</summary>
        Public Property LogoFile As String = AppSetting("LogoFile", "")
        ''' <summary>Type of the quantity columns (whole quantities).</summary>
        Public Property QttType As System.Type = GetType(Integer)
        Public Property UseLongueur As Boolean = CBool(AppSetting("UseLongueur", "True"))
        Public Property UseTransporteur As Boolean = CBool(AppSetting("UseTransporteur", "True"))
        Public Property AutoriserQttNegSurBLC As Boolean = CBool(AppSetting("AutoriserQttNegSurBLC", "False"))
    End Class

    ''' <summary>The workstation's settings.</summary>
    Public Class cPoste
        ''' <summary>Header of the parafiscal-tax column of invoice totals.</summary>
        Public Property MentionTaxeFacture As String = AppSetting("MentionTaxeFacture", "Taxe para.")
    End Class

    ''' <summary>Imported by the invoice total forms; text helpers.</summary>
    Public Class StringTools
    End Class

    ''' <summary>Imported by the invoice total forms; amount helpers.</summary>
    Public Class StringFinanceTools
    End Class
End Namespace
