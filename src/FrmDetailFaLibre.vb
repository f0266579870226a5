Imports Syvoza.slBase
Imports Syvoza.slBase.defs
Imports Syvoza.slCommun
Imports Syvoza.slTools
Imports Syvoza.slBaseGrid.defs
Imports C1.Win.C1FlexGrid

''' <summary>
''' Detail of a free client invoice or credit note (one without delivery notes, FactureAvoir.qtt
''' other than -1): header from DetailFacture, its lines (DetailFactureLibre), totals, payment mode
''' and due dates. Read only. Printed, mailed and saved as PDF through the base's pipeline with the
''' parts FrmDetailFa prints for a client invoice: address header, lines, invoice footer.
''' </summary>
Public Class FrmDetailFaLibre
    Inherits Syvoza.slBons.frmDetailBon

#Region "Déclarations"
    Enum colDef
        designation
        qte
        prixUnitaire
        numTVA
        montantHT
    End Enum
    Private myColList As New List(Of cGridColDesc) From {
        New cGridColDesc("Désignation", cGridColDesc.gridColType.CTString),
        New cGridColDesc("Qté", cGridColDesc.gridColType.CTInteger),
        New cGridColDesc("P.U. H.T.", cGridColDesc.gridColType.CTMoney),
        New cGridColDesc("N° T.V.A.", cGridColDesc.gridColType.CTInteger),
        New cGridColDesc("Montant H.T.", cGridColDesc.gridColType.CTMoney)}

    ''' <summary>Prints without asking the print options (batch print, mail, PDF of a selection).</summary>
    Public SkipPrintOpt As Boolean

    Private _mention As String
    ''' <summary>"Règlement en …" and the due dates, shown under the lines and printed in the footer.</summary>
    Private _infoRegl As String = ""

    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        fgAllowEdit = False
        hasTotalRow = False
        ColList = myColList
    End Sub
#End Region

#Region "Chargement"
    Protected Overrides Sub InitializeDialog()
        Dim dr As C1.Data.C1DataRow = dvBon.Item(0)
        lblDate.Value = dr("dateFact")
        ' Nothing to change here: no OK button, no colour choice.
        ReadOnlyMode = True
        chkShowCoul.Visible = False

        modeDeBon = ModeBon.Client
        If CInt(dr("type")) = TypeFact.AvoirCli Then
            typeBonText = "Avoir client"
            typeDeBon = TypeBon.BRCli
            SetIcon(My.Resources.Avoir_Base_16)
        Else
            typeBonText = "Facture client"
            typeDeBon = TypeBon.BLCli
            SetIcon(My.Resources.Fact_Base_16)
        End If
        lblTSource.Text = "Dépôt :"
        lblTDest.Text = "Client :"
        Text = "Détail " & typeBonText & " libre"
        gbResult.Text = "Lignes de la facture"

        ' Not numbered yet: the number stays hidden.
        If CStr(dr("numero")) = "-1" Then
            tbNum.Visible = False
            lblNum.Visible = False
        End If
        _mention = If(IsDBNull(dr("mention")), destInfo.mentionFacture, CStr(dr("mention")))

        If Not IsDBNull(dr("modeRegl")) AndAlso CStr(dr("modeRegl")) <> "Aucun" Then
            _infoRegl = "Règlement en " & CStr(dr("modeRegl")) & vbCrLf
        End If
        Dim ech As DataTable = ReadTable("SELECT dateEch, montant FROM EchFact WHERE idFact = @id ORDER BY dateEch", "@id", IdBon)
        If ech.Rows.Count <> 0 Then
            _infoRegl &= "Echéance(s): "
            For Each r As DataRow In ech.Rows
                _infoRegl &= String.Format("{0:dd/MM/yy}: {1:c}; ", CDate(r("dateEch")), r("montant"))
            Next
        End If
        lblRegl.Text = _infoRegl

        RefreshBasFacture(dr)
        MyBase.InitializeDialog()
    End Sub

    ''' <summary>Totals as FrmDetailFa shows them: the VAT slots follow the rates unless the VAT is fixed.</summary>
    Private Sub RefreshBasFacture(dr As C1.Data.C1DataRow)
        Dim totTva As Double = 0
        For i As Integer = 1 To 5
            If CBool(dr("tvaFixe")) Then
                totTva += CDbl(dr("montanttva" & i))
            Else
                totTva += CDbl(dr("montanttva" & i)) * (1 - CDbl(dr("remise")) / 100) * (1 - CDbl(dr("escompte")) / 100) * (1 + CDbl(dr("taxepara")) / 100)
            End If
        Next
        With UcBF
            .Initialize()
            .TotalHT = CDbl(dr("montantht"))
            .Remise = CDbl(dr("remise")) / 100
            .Escompte = CDbl(dr("escompte")) / 100
            .TP = CDbl(dr("taxepara")) / 100
            .TransportTVA = CDbl(dr("transporttva")) / 100
            .TransportHT = CDbl(dr("transportht"))
            .TVA = Math.Round(totTva, 2)
            .RecalculateTotal()
        End With
    End Sub

    Protected Overrides Function FillGrid() As Integer
        Dim t As DataTable = ReadTable("SELECT designation, qte, prixUnitaire, numTVA, montantHT FROM DetailFactureLibre WHERE idFact = @id ORDER BY id", "@id", IdBon)
        For Each r As DataRow In t.Rows
            Dim gr As Row = fgResult.Rows.Add()
            gr(colDef.designation) = r("designation")
            gr(colDef.qte) = r("qte")
            gr(colDef.prixUnitaire) = CDbl(r("prixUnitaire"))
            gr(colDef.numTVA) = r("numTVA")
            gr(colDef.montantHT) = CDbl(r("montantHT"))
        Next
        Return t.Rows.Count
    End Function
#End Region

#Region "Impression"
    ''' <summary>Asks the number of copies (the options without the model/article choice) unless SkipPrintOpt.</summary>
    Protected Overrides Sub ProcessPrintGrid(Optional ByVal forcePreview As Boolean = False)
        If Not SkipPrintOpt Then
            Using fOptions As New FrmPrintFactOptions()
                If fOptions.ShowDialog(False) <> Windows.Forms.DialogResult.OK Then
                    PrintCanceled = True
                    Return
                End If
                NbrPrint = fOptions.NbrPrint
            End Using
        End If
        MyBase.ProcessPrintGrid(forcePreview)
    End Sub

    Protected Overrides Sub EmailGrid()
        printOptions.docTitle = "Facture"
        MyBase.EmailGrid()
    End Sub

    Protected Overrides Function IncludeLogoInHeader() As Boolean
        Return True
    End Function

    Protected Overrides Sub PrepareGridForPrint()
        printOptions.orientation = EPrintMode.Portrait
        MyBase.PrepareGridForPrint()
    End Sub

    Protected Overrides Function GetTextReportHeader() As String
        Return ""
    End Function

    ''' <summary>Depot on the left, client on the right, number and date beside them (below the logo when there is one).</summary>
    Protected Overrides Sub PrintHeader()
        Dim t As C1.C1Preview.RenderTable = cp.PrepareAdressHeader
        sourceInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Left)
        If gGlobalOptions.LogoPosition <> cGlobalOptions.PositionLogo.Absent Then
            destInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Right)
            AddHeaderInfo(t, 6)
        Else
            AddHeaderInfo(t, 0)
            destInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Right)
        End If
        destInfo.AddClientFactInfo(t)
        cp.AddElement(t)
        MyBase.PrintHeader()
    End Sub

    Private Sub AddHeaderInfo(t As C1.C1Preview.RenderTable, r As Integer)
        t.Cells(r, 1).Text = cTools.SubstringBeforeFirst(typeBonText, " ") & " N°"
        t.Cells(r, 2).Text = tbNum.Text
        t.Cells(r + 1, 1).Text = "Date:"
        t.Cells(r + 1, 2).Text = CDate(lblDate.Value).ToShortDateString
        For k As Integer = r + 2 To 5
            t.Cells(k, 1).Text = " "
        Next
    End Sub

    ''' <summary>Footer: mention, payment mode and due dates, totals; the depot's details at the foot of the page.</summary>
    Protected Overrides Sub PostPrintGrid()
        Dim t As C1.C1Preview.RenderTable = cp.PrepareBasFacture()
        t.Cells(0, 0).Text = _mention
        t.Cells(1, 0).Text = " "
        If _infoRegl.Length <> 0 Then
            t.Cells(2, 0).Text = _infoRegl
            t.Cells(3, 0).Text = " "
        End If
        cp.AddTableGridWithoutBreak(t, t.Rows.Count(), 0, UcBF.Grid)
        t.Cells(t.Rows.Count() - 1, 0).Style.Borders.All = C1.C1Preview.LineDef.Default
        cp.AddElementToBottom(t)
        sourceInfo.AddInfoToFooter(cp)
        MyBase.PostPrintGrid()
    End Sub

    Protected Overrides Function GetEmailDestination() As String
        Return destInfo.eMailFacturation
    End Function
#End Region

End Class
