' Dialog for a customer delivery note, return note or proforma delivery: it builds the form from
' the note's row in dvBon, lets the user change the note's margin coefficient and discount, pick a
' transport zone, and print. InitializeDialog sets the note type, labels, grid column indices and
' transport zone before it hands over to the base class, so later hooks can read them. A margin or
' discount change opens a transaction, writes the new value, rebuilds sales statistics for
' delivery notes, commits and reloads the grid. Each grid fill recomputes the note's weight and,
' when a zone is known, its transport price.
Imports Syvoza.slBase.defs
Imports Syvoza.slBons
Imports Syvoza.slCommun
Imports Syvoza.slCommun.defs
Imports Syvoza.slConnect
Imports Syvoza.slConnect.defs
Imports Syvoza.Detail.dtCateg
Imports Syvoza.Detail.dtCateg.defs
Imports Syvoza.slTools
Imports Syvoza.slTools.cTools
Imports Syvoza.slBase
Imports Syvoza.slBaseGrid.defs


Partial Public Class frmDetailBLClient
    Inherits frmDetailBaseBL
    Dim tr As CBaseTrace = CBaseTrace.GetTracePtr()

    ''' <summary>
    ''' Zone used to price transport: the note's own zone if it has one, otherwise the client's
    ''' default zone; it stays Nothing when neither is set.
    ''' </summary>
    Dim idZoneTransport As Integer? = Nothing
    ''' <summary>
    ''' The client's default zone, read only when the note carries no zone of its own.
    ''' </summary>
    Dim idZoneTransportClient As Integer? = Nothing

    Public Sub New()
        InitializeComponent()

        szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.Grid
        ' Sets the note mode before the base class initialises.
        modeDeBon = ModeBon.Second
    End Sub

    Public Shadows Function ShowDialog(ByVal idBon As Integer, ByVal printMode As AutoPrintMode) As DialogResult
        Return MyBase.ShowDialog(idBon, printMode)
    End Function

    Protected Overrides Sub RefreshPrintModeBoundControls()
        ' Reloads margin and discount from the note row before the base class refreshes its own
        ' bound controls.
        tbMarge.Value = dvBon(0)("comRetro")
        tbRemise.Value = dvBon(0)("remise")
        MyBase.RefreshPrintModeBoundControls()
    End Sub

    Protected Overrides Sub InitializeDialog()
        selectAllOnInit = True

        tbMarge.Value = CDbl(dvBon(0)("comRetro"))
        tbRemise.Value = dvBon(0)("remise")

        ' Combined factor of margin and discount, e.g. comRetro 1.5 and remise 10 give 1.5 × (1 −
        ' 0.10) = 1.35.
        coefRemiseMarge = CDbl(dvBon(0)("comRetro")) * (1 - CDbl(dvBon(0)("remise")) / 100)
        tbNum.Enabled = False

        Select Case CType(dvBon(0)("type"), TypeBonLivraison)
            Case TypeBonLivraison.livraison
                SetIcon(My.Resources.BL_Base_16)
                typeBonText = My.Resources.TxtLivraisonClient
                lblTSource.Text = My.Resources.TxtDepot
                lblTDest.Text = My.Resources.TxtClient
                typeDeBon = TypeBon.bonLivraisonClient
            Case TypeBonLivraison.retour
                typeBonText = My.Resources.TxtRetourClient
                lblTSource.Text = My.Resources.TxtDepot
                lblTDest.Text = My.Resources.TxtClient
                typeDeBon = TypeBon.bonRetourClient
            ' A proforma keeps typeDeBon as bonLivratClProforma but its in-memory row type is set
            ' to livraison. It also hides the label and margin controls.
            Case TypeBonLivraison.Proforma
                SetIcon(My.Resources.BL_Base_16)
                typeBonText = My.Resources.TxtLivraisonDeCommandeClient
                typeDeBon = TypeBon.bonLivratClProforma
                dvBon(0)("type") = TypeBonLivraison.livraison
                chkEtiq.Visible = False
                tbMarge.Visible = False
                lblMarge.Visible = False
                ' Stock checks are skipped only when the station has the admin stock right and the
                ' option allowing negative quantities on client notes is on; if either is missing,
                ' stocks are checked.
                CheckStocks = Not (gAdminOptMgr.HasRight(PosteAccess.poAdmStk) And gGlobalOptions.AutoriserQttNegSurBLC)
            Case Else
                Throw New SyvozaException(String.Format(My.Resources.TxtFormatTypeDeBonClientInconnu0BonN1NInterne2, dvBon(0)("type"), lblNum.Text, IdBon))
        End Select

        If ReadOnlyMode Or modeSaisieCB Then
            btChangeMarge.Enabled = False
            btChangeRemise.Enabled = False
        End If

        ' Column indices are set before MyBase.InitializeDialog runs, so the base class sees them.
        colPVM = 0
        colPAExp = 11

        ' Returns and installs without the carrier option get no zone, so the transport labels and
        ' button are hidden instead.
        If typeDeBon <> TypeBon.bonRetourClient AndAlso gGlobalOptions.UseTransporteur Then
            Using dcc As New dcClientDataContext(gDBConfigMgr.cxString)
                idZoneTransport = dcc.LivraisonRetours.First(Function(f) f.id = IdBon).idZoneTransport
                If Not idZoneTransport.HasValue Then
                    ' Falls back to the default zone of the client whose idFournMag matches the
                    ' destination. If the client has none, the price label is left empty and a
                    ' tooltip explains why.
                    idZoneTransportClient = dcc.Clients.First(Function(f) f.idFournMag = Me.idDest).idZone
                    If Not idZoneTransportClient.HasValue Then
                        tTip.SetToolTip(lblTransport, "Le transporteur n'a pas été défini pour ce client.")
                    Else
                        idZoneTransport = idZoneTransportClient
                    End If
                End If
            End Using
        Else
            lblTransport.Visible = False
            lblTTransport.Visible = False
            btRefreshTransport.Visible = False
        End If
        MyBase.InitializeDialog()

    End Sub


    Private Sub frmDetailBLClient_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A proforma always shows colours, and the user cannot switch this off.
        If typeDeBon = TypeBon.bonLivratClProforma Then
            Me.chkShowCoul.Checked = True
            Me.chkShowCoul.Visible = False
        End If
    End Sub

    Protected Overrides Sub PrepareGrid()
        MyBase.PrepareGrid()


        If Not Utils.CanViewPA Then
            ' Column 12 is hidden when the user may not see purchase prices.
            fgResult.Cols(12).Visible = False
        End If

        Dim cr As C1.Win.C1FlexGrid.CellRange = fgResult.GetCellRange(0, 12, 0, 14)
        ' Setting Data on the range writes the same caption into header cells 12 to 14.
        cr.Data = "Prix Revente"

        fgResult.Cols(15).Visible = False
        fgResult.Cols(16).Visible = False
        If Me.typeDeBon = TypeBon.bonLivratClProforma Then
            Me.fgResult.Cols(2).Visible = True
            ' For a proforma, column 2 is shown and displayed with the "Y;N" format.
            Me.fgResult.Cols(2).Format = "Y;N"
        End If
    End Sub

    Protected Overrides Sub PostFillGrid()
        MyBase.PostFillGrid()
        RefreshPoidsTransport()
    End Sub

    Protected Overrides Function GetNumBon() As String
        ' Number is drawn from the client-delivery series of the note's shop.
        Return CStr(CalculateNumBon(TypeNumerotationBon.ClientLivraison, CInt(dvBon(0)("idMag"))))
    End Function

    Protected Overrides Sub UpdateStocks()
        MyBase.UpdateStocks()
        ' Runs after the base stock update and applies this note's stock movement.
        cToolsBon.DoAddStockFromBL(IdBon, True, False, False, False)
    End Sub

    Protected Overrides Sub UpdateStats()
        MyBase.UpdateStats()

        ' Adds this note's sales statistics, flagged as a stock exit, after the base statistics
        ' update.
        Using cp As New cProcExec("AddStatVFromBL")
            cp.AddParam("idBL", IdBon)
            cp.AddParam("sortieStock", True)
            cp.Exec()
        End Using
    End Sub

    Protected Overrides Function GetTextReportHeader() As String
        If typeDeBon = TypeBon.bonRetourClient Then
            Return My.Resources.TxtBonDeRetour
        Else
            Return My.Resources.TxtBonDeLivraison
        End If
    End Function

    Protected Overrides Sub PrepareGridForPrint()
        ' Column 3 is hidden only while the grid is printed; EndProcessPrintGrid shows it again,
        ' depending on Utils.CanShowFourn.
        fgResult.Cols(3).Visible = False
        MyBase.PrepareGridForPrint()
    End Sub

    Protected Overrides Sub EndProcessPrintGrid()
        fgResult.Cols(3).Visible = Utils.CanShowFourn
        MyBase.EndProcessPrintGrid()
    End Sub

    Protected Overrides Sub PrepareHeaders()
        MyBase.PrepareHeaders()

        If Not printOpt Is Nothing AndAlso printOpt.printPABrut Then

            ' Margin, discount, overall margin and overall gain are printed only when the print
            ' options ask for gross purchase prices.
            headerTable.Cells(0, 0).Text = My.Resources.TxtMarge & CStr(tbMarge.Value)
            headerTable.Cells(0, 1).Text = My.Resources.TxtRemise & tbRemise.Text
            headerTable.Cells(1, 0).Text = My.Resources.TxtMargeGlobale & CStr(lblMargeGlobale.Value)
            headerTable.Cells(1, 1).Text = My.Resources.TxtGainGlobal & lblGainGlobal.Text
        End If
        ' A header table that still has only its first row is dropped.
        If headerTable.Rows.Count = 1 Then headerTable = Nothing
    End Sub

    Protected Overrides Sub PrintHeader()
        Dim adressTable As C1.C1Preview.RenderTable = cp.PrepareAdressHeader()
        sourceInfo.FillAdressTable(adressTable, cFournMagInfo.FillAddressTablePosition.backLine)
        ' The last argument is True when a logo is printed, that is when its position is not
        ' Absent.
        destInfo.FillClientLivrAdressTable(adressTable, tbNum.Text, CStr(lblDate.Value), (gGlobalOptions.LogoPosition <> cGlobalOptions.PositionLogo.Absent))
        cp.AddElement(adressTable)
        MyBase.PrintHeader()
    End Sub

    Private Sub ChangeRemise()
        ' EnterPercent works on a fraction, so a discount of 10 is passed as 0.1; a returned 0.15
        ' becomes 15 after the multiply below.
        Dim perc As Double = (CDbl(tbRemise.Value) / 100)
        If EnterPercent(My.Resources.TxtEntrezLaNouvelleRemise, perc) Then
            perc *= 100
            ' Nothing is written or recomputed when the value is unchanged.
            If perc <> CDbl(tbRemise.Value) Then
                tbRemise.Value = perc
                coefRemiseMarge = (1 - perc / 100) * CDbl(tbMarge.Value)
                coefChanged = True

                Try
                    ' The transaction started here is committed by UpdateStatsOnCoefChange; if the
                    ' update or statistics step throws, it is rolled back and rethrown wrapped.
                    gTxMgr.StartTransaction()
                    SqlUtils.ExecSimpleProc("UpdateBLRemise", "idBL", IdBon, "remise", perc)
                    UpdateStatsOnCoefChange()

                Catch ex As Exception
                    gTxMgr.RollbackTransaction()
                    Throw New SyvozaException(My.Resources.ErrorErreurDeMiseAJourDuBonDeLivraison, ex)
                End Try
            End If
        End If
    End Sub

    Private Sub ChangeMarge()
        Dim perc As Double = CDbl(tbMarge.Value)
        If EnterDoubleNumber(My.Resources.TxtEntrezLaNouvelleMarge, perc) Then
            If perc <> CDbl(tbMarge.Value) Then
                tbMarge.Value = perc
                ' Same formula as in InitializeDialog, with the new margin and the current
                ' discount.
                coefRemiseMarge = perc * (1 - CDbl(tbRemise.Value) / 100)
                coefChanged = True

                Try
                    ' Same transaction pattern as ChangeRemise: the commit happens in
                    ' UpdateStatsOnCoefChange.
                    gTxMgr.StartTransaction()
                    SqlUtils.ExecSimpleProc("UpdateBLComRetro", "idBL", IdBon, "comRetro", perc)
                    UpdateStatsOnCoefChange()

                Catch ex As Exception
                    gTxMgr.RollbackTransaction()
                    Throw New SyvozaException(My.Resources.ErrorErreurDeMiseAJourDuBonDeLivraison, ex)
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Must run inside the transaction opened by ChangeRemise or ChangeMarge, which it commits. For
    ''' returns and proformas only the commit, reload and no log take place.
    ''' </summary>
    Private Sub UpdateStatsOnCoefChange()
        If typeDeBon = TypeBon.bonLivraisonClient Then ' mise à jour des statistiques
            ' Suppression des statistiques précédentes pour ce BL (on ajoute en effet toutes les lignes de la vue dans StatV)
            SqlUtils.ExecSimpleProc("DeleteStatVFromBL", "idBL", IdBon)
            ' Ajout de la sortie de stock sur le client pour ce bon
            SqlUtils.ExecSimpleProc("AddStatVFromBL", "idBL", IdBon, "sortieStock", True)
        End If
        ' The commit comes before the grid is reloaded, so the reload reads the new coefficient.
        gTxMgr.CommitTransaction()
        ProcessStartSearch()
        If typeDeBon = TypeBon.bonLivraisonClient Then ' log
            ' The logged amount is the new grid total in column 14 minus initialTotal, e.g. 1200
            ' after a change from 1000 logs 200.
            LogOperation(idSource, String.Format(My.Resources.TxtFormatModificationDuBonDe0N12Du3DdMMYy,
                                                 typeBonText, tbNum.Text, "vers " & lblDest.Text, lblDate.Value),
                                                 CDbl(fgResult(totalRow, 14)) - initialTotal, 0D, TypeOperation.Modification, IdBon, False, False)
        End If

    End Sub

    Private Sub btChangeRemise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btChangeRemise.Click
        ChangeRemise()
    End Sub

    Private Sub btChangeMarge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btChangeMarge.Click
        ChangeMarge()
    End Sub


    Protected Overrides Sub SaveDialogOptions()
        MyBase.SaveDialogOptions()

        ' Stores the state of the expeditor purchase-price checkbox with the dialog options.
        gDialogOptMgr.SetOption(Me, chkAffichageDesPrixDachatExpediteur)
    End Sub

    Protected Overrides Sub LoadDialogOptions()
        MyBase.LoadDialogOptions()
        If Utils.CanViewPA Then
            ' The stored checkbox state is restored only for users who may see purchase prices;
            ' other users do not see the box at all.
            gDialogOptMgr.GetOption(Me, Me.chkAffichageDesPrixDachatExpediteur, Me.chkAffichageDesPrixDachatExpediteur.Checked)
        Else
            chkAffichageDesPrixDachatExpediteur.Visible = False
        End If
    End Sub

    Private Sub RefreshPoidsTransport()
        Dim poids As Double = cToolsBon.PoidsBL(IdBon)
        ' Weights are in grams: 850 shows as "850 g", while 2500 is divided to 2.5 and shown in
        ' kg.
        If poids < 1000 Then
            lblPoids.Text = String.Format("{0} g", poids)
        Else
            lblPoids.Text = String.Format("{0} kg", CV.CMoney(poids / 1000))
        End If

        If idZoneTransport.HasValue Then
            ' Price comes from the transport manager for the zone and the weight in grams,
            ' formatted as currency.
            lblTransport.Text = String.Format("{0:c}", gTransportManager.GetPrice(idZoneTransport.Value, CDec(poids)))
        End If
    End Sub

    Private Sub RefreshTransporteur()
        Using frm As New frmSelectZone
            ' The dialog opens on the current zone, which may be Nothing.
            If frm.ShowDialog(idZoneTransport) = Windows.Forms.DialogResult.OK Then
                ' Nullable.Equals treats two nulls as equal, so a missing zone compares without
                ' error. Only a zone that differs from the one in use (the note's, else the
                ' client's default) is written to the note.
                If Not Nullable.Equals(frm.SelectedZone, idZoneTransport) Then 'le transporteur du client peut être null
                    idZoneTransport = frm.SelectedZone
                    Using dcb As New dcBonsDataContext(gDBConfigMgr.cxString)
                        dcb.LivraisonRetours.First(Function(f) f.id = IdBon).idZoneTransport = idZoneTransport
                        dcb.SubmitChanges()
                    End Using
                End If
                ' Weight and price are recomputed after any OK, even if the zone is unchanged.
                RefreshPoidsTransport()
            End If
        End Using
    End Sub

    Private Sub btRefreshTransport_Click(sender As System.Object, e As System.EventArgs) Handles btRefreshTransport.Click
        RefreshTransporteur()
    End Sub
End Class
