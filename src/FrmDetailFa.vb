' Shows and edits one invoice or credit note, which may be commercial, internal or client, built
' from delivery or return slips. InitializeDialog reads the invoice row in dvBon to pick the mode,
' captions and visible controls. PrepareGrid and FillGrid then build the slip list, the model
' summary, the observations and the client payments, while the article grid is filled only when
' the article layout is printed. An invoice amount of zero puts the form in entry mode: totals
' must be entered, and cancelling deletes the invoice. Saving runs the detail updates, number
' assignment, the UpdateFact procedure and client statistics in one transaction, and printing
' switches between slip, model and article layouts and stores the last choice in dialog options.
Imports Syvoza.Detail
Imports Syvoza.slTools
Imports Syvoza.slCommun
Imports Syvoza.slBase
Imports Syvoza.Detail.dtBons2.ERegl
Imports Syvoza.slConnect
Imports Syvoza.slBaseGrid.defs

''' <summary>
''' Supplies the overrides and grid code for invoices on top of slBons.frmDetailBon. The inherited
''' members dvBon, DSBon, IdBon, modeDeBon and typeDeBon carry the invoice row and its kind through
''' every method here.
''' </summary>
Public Class FrmDetailFa
    Inherits slBons.frmDetailBon

#Region "Types"
    ''' <summary>
    ''' Columns of fgResult, one row per slip of the invoice. The order must match _myColList, which
    ''' the constructor assigns to ColList, so a column added here needs a matching entry there.
    ''' </summary>
    Private Enum ColDef
        Numero = 0
        Montant
        DateLivr
        IsAty

        ''' <summary>
        ''' Hidden slip id, matched against IdLivr of the model and article grids to find the
        ''' delivery date printed in each per-slip total row.
        ''' </summary>
        IdBon
        LastCol
    End Enum

    ''' <summary>
    ''' Columns of fgDetail, the per-article grid, with LastCol as the column count. The header
    ''' merge spans NomFourn through Longueur and the total-row merges span NumBL through Longueur,
    ''' so these columns must stay contiguous.
    ''' </summary>
    Private Enum ColDefBonDetail
        IdLivr = 0
        NumBL
        IdArt
        NomFourn
        NomCat
        NomScat
        NomMod
        Couleur
        Taille
        Longueur
        Quantite
        ''' <summary>
        ''' Lot and Dlu are given captions and filled only when _isDorsatecFC is set; otherwise
        ''' PrepareGrid hides them.
        ''' </summary>
        Lot
        Dlu
        Montant
        Total
        LastCol
    End Enum

    ''' <summary>
    ''' Column indexes of fgCumulModel, with LastCol used as the column count. The header merge
    ''' assumes Fourn through Couleur are contiguous, and the total-row merges assume Numero through
    ''' Model are.
    ''' </summary>
    Protected Enum ColDefModel
        IdLivr = 0
        Numero
        Fourn
        Cat
        Scat
        Model
        Couleur
        Qte
        PAM
        PAT
        Poids
        IdMod
        LastCol
    End Enum

    ''' <summary>
    ''' Columns of fgObs, which gets one row for each model whose observation text is not empty.
    ''' </summary>
    Private Enum ColDefObservations
        DescMod = 0
        Observation
        LastCol
    End Enum
#End Region


    ''' <summary>
    ''' Captions and value types for the ColDef columns, listed in the same order as the enum.
    ''' </summary>
    Private ReadOnly _myColList As New List(Of cGridColDesc) From {
        New cGridColDesc("N°", cGridColDesc.gridColType.Text),
        New cGridColDesc("Montant", cGridColDesc.gridColType.Money),
        New cGridColDesc("Date livr.", cGridColDesc.gridColType.Date),
        New cGridColDesc("Atyp.", cGridColDesc.gridColType.Boolean),
        New cGridColDesc("idBon", cGridColDesc.gridColType.Num, 1)
    }
    ''' <summary>
    ''' Plural name of the slip kind for the current invoice type, used in the title of the group
    ''' box holding the slip list.
    ''' </summary>
    Private _typeBLStr As String


    ''' <summary>
    ''' Invoice type read from the "type" column of the invoice row; it sets the mode, the numbering
    ''' source and whether client statistics and due dates are handled.
    ''' </summary>
    Protected TypeFacture As TypeFact
    ''' <summary>
    ''' View feeding the grid being filled. DSDetailFA2_BeforeFill filters on this view's table, so
    ''' it must be assigned before any DSDetailFA2.Fill call.
    ''' </summary>
    Private _currentDv As C1.Data.C1DataView
    ''' <summary>
    ''' Set by FillModelGrid when no model rows can be loaded even after a fill. From then on
    ''' FillArtGrid does nothing, and printing falls back to the base layout.
    ''' </summary>
    Private _isAtypique As Boolean = False
    ''' <summary>
    ''' True when the stored invoice amount is zero, meaning the invoice was just created and its
    ''' totals have not yet been entered.
    ''' </summary>
    Private _modeSaisie As Boolean = False
    ''' <summary>
    ''' Copy of the row's tvaFixe flag. It decides whether the TVA amounts are summed as stored or
    ''' adjusted by discount, escompte and tax rates, and it is passed on to the totals dialog.
    ''' </summary>
    Private _tvaFixe As Boolean
    ''' <summary>
    ''' Mention printed in the footer when the row has none, taken from the destination's invoice
    ''' mention.
    ''' </summary>
    Private _mentionDefaut As String = Nothing
    ''' <summary>
    ''' Mention from the invoice row or from user entry. Printing and editing use it when set, and
    ''' _mentionDefaut otherwise.
    ''' </summary>
    Private _mention As String = Nothing
    ''' <summary>
    ''' Print switches for model observations, slip observations, weight and the title. They are
    ''' loaded from dialog options, changed by the print options dialog, and read by PostPrintGrid.
    ''' </summary>
    Private _printObsMod As Boolean = False
    Private _printObsBL As Boolean = False
    Private _printPoids As Boolean = False
    Private _noPrintTitle As Boolean = False
    Private _printLogo As Boolean = False
    ''' <summary>
    ''' Observations of all slips, one per line, appended by FillGrid and printed after the grids
    ''' when _printObsBL is set.
    ''' </summary>
    Private _obsBL As String = ""
    ''' <summary>
    ''' True for client invoices when the configuration reports Dorsatec. It adds the lot and
    ''' limit-date columns to the article grid.
    ''' </summary>
    Private _isDorsatecFC As Boolean

    ''' <summary>
    ''' Caption of the slip number column: return slip text for credit notes, delivery slip text for
    ''' invoices. It is applied to all three grids in PrepareGrid.
    ''' </summary>
    Private _colNumCaption As String = ""
    ''' <summary>
    ''' Guard that stops the label and combo handlers for state and payment mode from triggering
    ''' each other endlessly while they copy values back and forth.
    ''' </summary>
    Protected Changing As Boolean

    ''' <summary>
    ''' Invoice date at load time. SaveDataChanges compares it with the saved date to decide whether
    ''' client statistics must be rebuilt.
    ''' </summary>
    Private _dateInit As Date
    ''' <summary>
    ''' Client due date filled by cClientFactInfo in LoadDialog and used to create the first due
    ''' date in entry mode.
    ''' </summary>
    Private _dateEchFactureClient As Date

    ''' <summary>
    ''' Layout chosen at the last print. While it is CancelPrint, or the form is not auto printing,
    ''' PrintFactOpt asks the user again.
    ''' </summary>
    Public LastPrintFactOptions As FrmPrintFactOptions.PrintFactOption = _
    FrmPrintFactOptions.PrintFactOption.CancelPrint

    ''' <summary>
    ''' Always True, marking this form as an invoice form for the base class.
    ''' </summary>
    Protected Overrides ReadOnly Property TypeBonFacture As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Cycle de vie"
    ''' <summary>
    ''' Builds the form. Column descriptions and grid flags are set here, before the base dialog's
    ''' load sequence runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.Grid

        ' The slip list is read-only and has no total row; totals are shown by UcBF and by the
        ' subtotal rows of the summary grids.
        fgAllowEdit = False
        hasTotalRow = False

        ' In entry mode dtpDate supplies the invoice date, so it starts at the current date.
        dtpDate.Value = Now

        ColList = _myColList

        fgCumulModel.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Passes the invoice id and the auto print mode straight to the base ShowDialog, which drives
    ''' InitializeDialog, LoadDialog and filling.
    ''' </summary>
    Public Overloads Function ShowDialog(idDuBon As Integer, _
                                         Optional aPrintMode As AutoPrintMode = AutoPrintMode.None) As DialogResult

        Return MyBase.ShowDialog(idDuBon, aPrintMode)
    End Function

    ''' <summary>
    ''' Configures the form from the invoice row before the base initialisation runs. Mode, slip
    ''' type, captions and icons come from TypeFacture, then the numbering, mention, state and
    ''' entry-mode rules are applied.
    ''' </summary>
    Protected Overrides Sub InitializeDialog()

        ''On initialise le form différement suivant le type de facture.
        lblDate.Value = dvBon.Item(0)("dateFact")
        _dateInit = CDate(lblDate.Value)

        ' The numeric "type" column is cast to TypeFact; a value that matches no case below raises
        ' SyvozaException.
        TypeFacture = CType(CInt(dvBon.Item(0)("type")), TypeFact)

        ' Starts empty, so internal invoices get an empty state list; their state controls are
        ' hidden further down anyway.
        Dim items() As ListItem = {}

        ''Type Avoir Commercial
        Select Case TypeFacture
            Case TypeFact.AvoirCom
                SetIcon(My.Resources.Avoir_Rech_16)

                modeDeBon = ModeBon.Commercial
                typeBonText = "Avoir"
                typeDeBon = TypeBon.BRCom

                _typeBLStr = "Bons de retour"
                SetIcon(My.Resources.Avoir_Base_16)

                _colNumCaption = "N° B.R."

                ''Type Facture commercial.
            Case TypeFact.FactCom
                SetIcon(My.Resources.Fact_Base_16)

                modeDeBon = ModeBon.Commercial
                typeBonText = "Facture"
                typeDeBon = TypeBon.BLCom

                _typeBLStr = "Bons de livraison"
                SetIcon(My.Resources.Fact_Base_16)

                _colNumCaption = "N° B.L."

                ''Avoir interne
            Case TypeFact.AvoirInt
                modeDeBon = ModeBon.Interne
                typeBonText = My.Resources.TxtAvoirInterne
                typeDeBon = TypeBon.BRCom

                _typeBLStr = "Bons de retour internes"
                lblTSource.Text = "Destinataire de l'avoir:"
                lblTDest.Text = "Emetteur de l'avoir:"

                SetIcon(My.Resources.Avoir_Int_16)

                _colNumCaption = "N° B.R."

                ''Facture interne
            Case TypeFact.FactInt
                modeDeBon = ModeBon.Interne
                typeBonText = My.Resources.TxtFactureInterne
                typeDeBon = TypeBon.BLCom
                _typeBLStr = "Bons de livraison internes"
                lblTSource.Text = "Emetteur de la facture:"
                lblTDest.Text = "Destinataire de la facture:"

                SetIcon(My.Resources.Fact_Int_16)

                _colNumCaption = "N° B.L."

                ''Avoir client
            Case TypeFact.AvoirCli
                modeDeBon = ModeBon.Client
                typeBonText = "Avoir client"
                typeDeBon = TypeBon.BRCli

                _typeBLStr = "Bons de retour client"

                SetIcon(My.Resources.Avoir_Base_16)

                _colNumCaption = "N° B.R."

                ''Facture client
            Case TypeFact.FactCli
                modeDeBon = ModeBon.Client
                typeBonText = "Facture client"
                typeDeBon = TypeBon.BLCli

                _typeBLStr = "Bons de livraison client"

                SetIcon(My.Resources.Fact_Base_16)

                _colNumCaption = "N° B.L."

            Case Else
                Throw New cTools.SyvozaException("Type de bon inconnu " & TypeFacture)
        End Select

        ''Spécificités liées aux type de source/destination.
        If modeDeBon = ModeBon.Client Then
            ' Client invoices name the depot as source and the client as destination, and they are
            ' the only ones showing payment modes.
            lblTSource.Text = "Depot:"
            lblTDest.Text = "Client:"

            'Remplir les modes de règlements
            Using dc As New dcReglementDataContext(gDBConfigMgr.cxString)
                cbModeRegl.DisplayMember = "nom"
                cbModeRegl.ValueMember = "id"
                ' Payment modes come from the ModeReglClients table, displayed by "nom" and keyed
                ' by "id".
                cbModeRegl.DataSource = dc.ModeReglClients.GetNewBindingList()
            End Using

            ' State values stored in the "etat" column: 0 unpaid, 2 paid and 1 in portfolio. Only
            ' client invoices offer the portfolio state.
            items = New ListItem() {
                New ListItem("Non réglée", 0),
                New ListItem("Réglée", 2),
                New ListItem("En portefeuille", 1)
            }

        Else
            lblTModeRegl.Visible = False
            cbModeRegl.Visible = False
            lblModeRegl.Visible = False
        End If

        ' Commercial invoices cannot change number or mention, and they get only the unpaid and
        ' paid states.
        If modeDeBon = ModeBon.Commercial Then
            btMention.Visible = False
            btChangeNum.Visible = False

            items = New ListItem() {
                New ListItem("Non réglée", 0),
                New ListItem("Réglée", 2)
            }

        Else
            ' For internal and client invoices the number cannot be typed; it changes only through
            ' btChangeNum and ChangeFactNumber, which check it.
            tbNum.Enabled = False

            ' A null mention leaves _mention as Nothing so the default is used. A stored mention
            ' takes priority over the default.
            If dvBon.Item(0)("mention") Is DBNull.Value Then
                _mentionDefaut = destInfo.mentionFacture
            Else
                _mention = CStr(dvBon.Item(0)("mention"))
            End If
        End If

        If modeDeBon = ModeBon.Interne Then
            cbEtat.Visible = False
            lblTEtat.Visible = False
            lblEtat.Visible = False
        End If

        ' A number of "-1" means no number has been assigned yet. The field stays hidden until
        ' SaveDataChanges computes the real number.
        If CStr(dvBon.Item(0)("numero")) = "-1" Then
            tbNum.Visible = False
            lblNum.Visible = False
            btChangeNum.Visible = False
        End If

        ''Définir la liste de choix de l'état.
        cbEtat.DisplayMember = "Value"
        cbEtat.ValueMember = "ID"
        cbEtat.DataSource = items

        ''Si l'on est en mode de saisi. Le montant est nul.
        If CDbl(dvBon.Item(0)("montant")) = 0 Then
            ' Zero amount means entry mode: the date becomes the editable picker, OK stays
            ' disabled until totals are entered in ChangeFactTot, and printing after saving is
            ' offered through chkPrint.
            lblDate.Visible = False
            btPrint.Visible = False
            btOK.Enabled = False
            chkPrint.Checked = True
            _modeSaisie = True
        Else
            ' In consultation mode the date is shown in lblDate, which can be double-clicked to
            ' edit, and there is nothing to print on save.
            chkPrint.Visible = False
            dtpDate.Visible = False
        End If

        ''Changement du titre + texte spécifique.
        Text = "Détail " & typeBonText
        gbResult.Text = _typeBLStr & " associés"

        ''Avoir un seul réglement par facture.
        lstEch.Splits(0).DisplayColumns(2).Visible = False
        lstEch.Splits(0).DisplayColumns(3).Visible = False

        ' Set here because PrepareGrid and FillArtGrid read it to add the lot and limit-date
        ' columns.
        _isDorsatecFC = gDBConfigMgr.IsDorsatec AndAlso typeDeBon = TypeBon.BLCli

        ' Called last, so the base initialisation sees the mode, slip type and captions set above.
        MyBase.InitializeDialog()
    End Sub

    ''' <summary>
    ''' Applies the shared grid style to the three grids this form adds on top of the base grid.
    ''' </summary>
    Protected Overrides Sub SetVisualStyle()
        MyBase.SetVisualStyle()
        Utils.SetGridVisualStyle(fgCumulModel)
        Utils.SetGridVisualStyle(fgDetail)
        Utils.SetGridVisualStyle(fgObs)
    End Sub

    ''' <summary>
    ''' Prepares client payment data, forces totals entry in entry mode, and sets grid visibility
    ''' before the base load.
    ''' </summary>
    Protected Overrides Sub LoadDialog()
        ''Si on est en facture client. Verifier l'ecart avec la date d'échéance.
        If TypeFacture = TypeFact.FactCli Then
            Dim modeRegl As String = Nothing

            ' GetClientInfo is given the client's due date field and the local modeRegl; both are
            ' read right after the call.
            Using fci As New cClientFactInfo(idDest)
                fci.GetClientInfo(_dateEchFactureClient, modeRegl)
            End Using

            ' The client's default payment mode is proposed only when the invoice row has none;
            ' with no default either, the combo is left without a selection.
            If lblModeRegl.Text.Length = 0 Then
                'Pas de regl en base..
                If modeRegl Is Nothing Then
                    'Pas de mode reglement default pour le client.
                    cbModeRegl.SelectedIndex = -1
                Else
                    cbModeRegl.Text = modeRegl
                End If
            End If
        End If

        ' A new invoice cannot exist without totals, so the totals dialog opens with forceOK set.
        If _modeSaisie Then
            ChangeFactTot(True)


            If TypeFacture = TypeFact.FactCli Then
                ' A due date on the invoice date itself is not recorded. Any other date creates a
                ' single due date covering the whole TTC total.
                If _dateEchFactureClient.Date <> Now.Date Then
                    Try
                        ' The due date is created in the database at once, then the due dates view
                        ' is refilled and the "ech" flag set so the due date grid appears.
                        SqlUtils.ExecSimpleProc("AddEchFact", _
                                            "idFact", IdBon, _
                                            "dateEch", _dateEchFactureClient.ToShortDateString, _
                                            "montant", UcBF.TotalTTC)
                        DSDetailFA.Fill(New String() {dvEchFact.TableViewName})
                        dvBon(0)("ech") = True
                        SetEchGridVisibility()
                    Catch ex As Exception
                        ' A failure here is only reported; the invoice stays open without its due
                        ' date.
                        SyvozaMessage.Show(ex.Message, "L'échéance de la facture n'a pas été créée", "Saisie facture")
                    End Try
                End If

            End If

        End If

        ' Called again because FillGrid, through FillReglementsGC, has set lstRegl visibility.
        SetEchGridVisibility()

        MyBase.LoadDialog()
    End Sub
#End Region

#Region "Remplir la grille"


    ''' <summary> Gerer la visiblite des grilles d'echeances et de reglement. </summary>
    Private Sub SetEchGridVisibility()
        ' Shows the due date grid from the row's "ech" flag, then lays out the right-hand panel
        ' for the four combinations of due date and payment grids.
        Dim showEch As Boolean
        If CBool(dvBon.Item(0)("ech")) Then
            lstEch.Visible = True
            showEch = True
        Else
            lstEch.Visible = False
            showEch = False
        End If

        If showEch And lstRegl.Visible Then
            ''Afficher les deux grilles sur la zone de droite.
            pnlOther.Visible = True
            ' Both grids are shown: the panel is 339 wide and placed 354 from the right edge. For
            ' a form 1000 wide, the panel starts at 646 and gbResult is 637 wide.
            pnlOther.Width = 339 '339 = width echeance + width reglement + marges
            pnlOther.Left = Me.Width - 354
            gbResult.Width = Me.Width - 363
            lstRegl.Left = 160
            lblSoldeRegl.Left = 160

        ElseIf showEch And Not lstRegl.Visible Then
            ''Afficher juste la grille echeance.
            pnlOther.Visible = True
            ' Only one grid is shown, so the panel is 170 wide at 185 from the right edge and
            ' gbResult shrinks by 196.
            pnlOther.Width = 170
            pnlOther.Left = Me.Width - 185
            gbResult.Width = Me.Width - 196

        ElseIf Not showEch And lstRegl.Visible Then
            ''Juste la grille reglement.
            pnlOther.Visible = True
            pnlOther.Width = 170
            pnlOther.Left = Me.Width - 185
            gbResult.Width = Me.Width - 196
            ' The payment grid moves into the place the due date grid would occupy.
            lstRegl.Left = 3 '3 = left echeance + marge
            lblSoldeRegl.Left = 3

        Else
            ''Aucune grille à afficher. 
            pnlOther.Visible = False

            ' With no side grid, the slip list takes the width of fgCumulModel.
            gbResult.Width = fgCumulModel.Width

        End If
    End Sub

#Region "Refresh"
    ''' <summary>
    ''' Copies state and payment mode from the invoice row into their labels. The ValueChanged
    ''' handlers then sync the matching combos.
    ''' </summary>
    Protected Overrides Sub RefreshPrintModeBoundControls()
        lblEtat.Value = dvBon.Item(0)("etat")
        lblModeRegl.Value = dvBon.Item(0)("ModeRegl")

        MyBase.RefreshPrintModeBoundControls()
    End Sub


    ''' <summary>
    ''' Builds the column layout of the model, article and observation grids, applies the
    ''' mode-specific visibility and captions, then loads the totals.
    ''' </summary>
    Protected Overrides Sub PrepareGrid()
        MyBase.PrepareGrid()

        With fgCumulModel
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            ' Keeps only the header row; FillModelGrid adds the data rows.
            .Rows.Count = 1

            .Rows.Item(0).AllowMerging = True

            ' The column count comes from ColDefModel.LastCol, so every column index in that enum
            ' is valid.
            .Cols.Count = ColDefModel.LastCol
            .Cols.Item(ColDefModel.IdMod).Visible = False

            .Cols.Item(ColDefModel.IdLivr).Visible = False
            ' Colour column visibility follows chkShowColors, which also chooses the source view
            ' in FillModelGrid.
            .Cols.Item(ColDefModel.Couleur).Visible = chkShowColors.Checked

            .Cols.Item(ColDefModel.Numero).DataType = GetType(String)
            .Cols.Item(ColDefModel.Fourn).DataType = GetType(String)
            .Cols.Item(ColDefModel.Cat).DataType = GetType(String)
            .Cols.Item(ColDefModel.Scat).DataType = GetType(String)
            .Cols.Item(ColDefModel.Model).DataType = GetType(String)
            .Cols.Item(ColDefModel.Couleur).DataType = GetType(String)

            .Cols.Item(ColDefModel.Poids).Visible = False
            .Cols.Item(ColDefModel.Poids).DataType = GetType(Double)

            ' Merges the header cells from Fourn to Couleur under one "Désignation" caption.
            ' FillModelGrid keeps this merge, at index 0, when it clears the others.
            Dim cr As C1.Win.C1FlexGrid.CellRange = _
                    .GetCellRange(0, ColDefModel.Fourn, 0, ColDefModel.Couleur)

            cr.Data = "Désignation"

            .MergedRanges.Add(cr)

            .Cols.Item(ColDefModel.Qte).Caption = "Quantité"
            ' Quantity type follows the global option, so quantities may be integers or decimals.
            .Cols.Item(ColDefModel.Qte).DataType = gGlobalOptions.QttType

            .Cols.Item(ColDefModel.PAM).Caption = "Px Unit."
            .Cols.Item(ColDefModel.PAM).Format = "c"
            .Cols.Item(ColDefModel.PAM).DataType = GetType(Double)

            .Cols.Item(ColDefModel.PAT).Caption = "Total"
            .Cols.Item(ColDefModel.PAT).Format = "c"
            .Cols.Item(ColDefModel.PAT).DataType = GetType(Double)

        End With

        ' Same layout for the article grid, with the header merge running from NomFourn to
        ' Longueur.
        With fgDetail
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            .Rows.Count = 1

            .Rows.Item(0).AllowMerging = True
            .Cols.Count = ColDefBonDetail.LastCol

            .Cols.Item(ColDefBonDetail.IdLivr).Visible = False
            .Cols.Item(ColDefBonDetail.IdArt).Caption = "Ref"
            .Cols.Item(ColDefBonDetail.IdArt).DataType = GetType(Long)

            .Cols.Item(ColDefBonDetail.NumBL).Caption = "N° B.L."
            .Cols.Item(ColDefBonDetail.NumBL).DataType = GetType(String)
            .Cols.Item(ColDefBonDetail.NomFourn).DataType = GetType(String)
            .Cols.Item(ColDefBonDetail.NomCat).DataType = GetType(String)
            .Cols.Item(ColDefBonDetail.NomScat).DataType = GetType(String)
            .Cols.Item(ColDefBonDetail.NomMod).DataType = GetType(String)
            .Cols.Item(ColDefBonDetail.Couleur).DataType = GetType(String)
            .Cols.Item(ColDefBonDetail.Taille).DataType = GetType(String)

            .Cols.Item(ColDefBonDetail.Longueur).DataType = GetType(String)
            ' The length column is shown only when lengths are enabled globally.
            .Cols.Item(ColDefBonDetail.Longueur).Visible = gGlobalOptions.UseLongueur


            Dim cr As C1.Win.C1FlexGrid.CellRange = _
                     .GetCellRange(0, ColDefBonDetail.NomFourn, 0, ColDefBonDetail.Longueur)

            cr.Data = "Désignation"

            .MergedRanges.Add(cr)

            .Cols.Item(ColDefBonDetail.Quantite).Caption = "Quantité"
            .Cols.Item(ColDefBonDetail.Quantite).DataType = gGlobalOptions.QttType

            .Cols.Item(ColDefBonDetail.Montant).Caption = "Px Unit."
            .Cols.Item(ColDefBonDetail.Montant).Format = "c"
            .Cols.Item(ColDefBonDetail.Montant).DataType = GetType(Double)

            .Cols.Item(ColDefBonDetail.Total).Caption = "Px Total"
            .Cols.Item(ColDefBonDetail.Total).Format = "c"
            .Cols.Item(ColDefBonDetail.Total).DataType = GetType(Double)

            ' Dorsatec client invoices show the lot and the limit date as text columns and use a
            ' shorter quantity caption.
            If _isDorsatecFC Then
                .Cols.Item(ColDefBonDetail.Quantite).Caption = "Qtt"

                .Cols.Item(ColDefBonDetail.Lot).Caption = "Lot"
                .Cols.Item(ColDefBonDetail.Lot).DataType = GetType(String)

                .Cols.Item(ColDefBonDetail.Dlu).Caption = "Date lim."
                .Cols.Item(ColDefBonDetail.Dlu).DataType = GetType(String)
            Else
                .Cols.Item(ColDefBonDetail.Lot).Visible = False
                .Cols.Item(ColDefBonDetail.Dlu).Visible = False
            End If


        End With

        With fgObs
            .Rows.Count = 1
            .Cols.Count = ColDefObservations.LastCol

            .Cols.Item(ColDefObservations.DescMod).Caption = "Modèle"
            .Cols.Item(ColDefObservations.DescMod).DataType = GetType(String)
            .Cols.Item(ColDefObservations.Observation).Caption = "Observations"
            .Cols.Item(ColDefObservations.Observation).DataType = GetType(String)
        End With

        ' Commercial invoices hide the supplier columns. The other modes hide the atypical flag
        ' instead, because only commercial invoices show it.
        If modeDeBon = ModeBon.Commercial Then
            fgDetail.Cols.Item(ColDefBonDetail.NomFourn).Visible = False
            fgCumulModel.Cols.Item(ColDefModel.Fourn).Visible = False
        Else
            ' The atypical flag is shown only for commercial invoices.
            fgResult.Cols.Item(ColDef.IsAty).Visible = False
        End If

        ' The slip number caption set in InitializeDialog is applied to all three grids at once.
        fgDetail.Cols.Item(ColDefBonDetail.NumBL).Caption = _colNumCaption
        fgCumulModel.Cols.Item(ColDefModel.Numero).Caption = _colNumCaption
        fgResult.Cols.Item(ColDef.Numero).Caption = _colNumCaption

        ' The totals control cannot be edited directly; totals change only through ChangeFactTot.
        UcBF.Enabled = False

        ' Loads totals from the invoice row already in memory, without refilling it from the
        ' database.
        RefreshBasFacture()

    End Sub


    ''' <summary>
    ''' Fills the slip list from the slip view and returns its count, then fills the model,
    ''' observation and payment grids.
    ''' </summary>
    Protected Overrides Function FillGrid() As Integer
        ' DSDetailFA_BeforeFill limits this fill to the slips and due dates of this invoice.
        DSDetailFA.Fill()

        With fgResult
            Dim i As Integer, dr As C1.Data.C1DataRow, r As C1.Win.C1FlexGrid.Row
            For i = 0 To dvDetFactBL.Count - 1
                dr = dvDetFactBL.Item(i)
                r = .Rows.Add()
                r.Item(ColDef.IdBon) = dr.Item("idBL")
                r.Item(ColDef.Numero) = dr.Item("numero")
                r.Item(ColDef.DateLivr) = dr.Item("dateLivr")

                'Traiter le montant si l'on est en mode atypique.
                If dr.Item("montant") Is DBNull.Value Then
                    ' A null amount marks an atypical slip. Its atypical total is shown instead,
                    ' and the row is flagged so ZoomGrid will not open it.
                    r.Item(ColDef.Montant) = dr.Item("totAtypique")
                    r.Item(ColDef.IsAty) = True
                Else
                    r.Item(ColDef.Montant) = dr.Item("montant")
                    r.Item(ColDef.IsAty) = False
                End If

                ''Traiter l'observation
                _obsBL &= CStr(dr.Item("obs")) & vbCrLf
            Next
        End With

        ''Cacher les watchs si un seul bl.
        If dvDetFactBL.Count = 1 Then
            ' With a single slip, cumulating by model would change nothing, so the option is
            ' hidden.
            chkCumulModel.Visible = False
        End If

        ''Remplir la grille des modeles.
        FillModelGrid()

        FillObsGrid()

        ''Traiter les reglements GC.
        FillReglementsGC()

        ' The slip count is returned whether or not model detail could be loaded.
        Return dvDetFactBL.Count
    End Function


    ''' <summary>
    ''' Rebuilds the model summary grid from one of four views chosen by the cumul and colour
    ''' options, sorts it, and adds per-slip subtotals (only when not cumulated) and a grand total.
    ''' </summary>
    Private Sub FillModelGrid()
        fgCumulModel.BeginUpdate()

        ''Assigner la b.d sur laquelle vont se baser les informations à affiche.
        If chkCumulModel.Checked Then
            ' Cumulated views merge all slips and hide the slip number. Per-slip views keep IdLivr
            ' and the number so subtotals can be grouped by slip.
            If chkShowColors.Checked Then
                _currentDv = dvDetFactModCoul
            Else
                _currentDv = dvDetFactMod
            End If

            fgCumulModel.Cols.Item(ColDefModel.Numero).Visible = False
        Else
            If chkShowColors.Checked Then
                _currentDv = dvDetFactModCoulBL
            Else
                _currentDv = dvDetFactModBL
            End If

            fgCumulModel.Cols.Item(ColDefModel.Numero).Visible = True
        End If

        ''Verifier si l'on connait le detail des articles des BL.
        If _currentDv.Count = 0 Then
            ' Views are loaded only the first time they are needed; the BeforeFill filter uses
            ' _currentDv, which is set just above.
            DSDetailFA2.Fill(New String() {_currentDv.TableViewName})
        End If

        ''Si toujours pas d'article. C'est que l'on a pas acces au détails de la facture.
        If _currentDv.Count = 0 Then
            ' Still no rows after filling means the detail cannot be read. The form is treated as
            ' atypical from then on, and the grid is left as it was.
            chkCumulModel.Enabled = False
            _isAtypique = True
            fgCumulModel.EndUpdate()
            Return
        End If

        ' Clears the data rows and the old subtotals so that toggling the options does not add
        ' rows twice.
        fgCumulModel.Rows.RemoveRange(1, fgCumulModel.Rows.Count - 1)
        fgCumulModel.Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Clear)

        Dim i As Integer
        ' Removes merges from the last down to index 1, keeping the header merge added in
        ' PrepareGrid at index 0.
        For i = fgCumulModel.MergedRanges.Count - 1 To 1 Step -1
            fgCumulModel.MergedRanges.RemoveAt(i)
        Next

        Dim dr As C1.Data.C1DataRow
        Dim r As C1.Win.C1FlexGrid.Row

        For i = 0 To _currentDv.Count - 1
            dr = _currentDv.Item(i)
            r = fgCumulModel.Rows.Add()

            ' Slip id and number are written only in per-slip mode; cumulated views are read
            ' without them.
            If Not chkCumulModel.Checked Then
                r(ColDefModel.IdLivr) = dr.Item("idLivr")
                r(ColDefModel.Numero) = dr.Item("numero")
            End If

            If chkShowColors.Checked Then
                r(ColDefModel.Couleur) = dr.Item("nomCoul")
            End If

            r(ColDefModel.IdMod) = dr.Item("idMod")
            r(ColDefModel.Fourn) = dr.Item("nomFourn")
            r(ColDefModel.Cat) = dr.Item("nomcat")
            r(ColDefModel.Scat) = dr.Item("nomscat")
            r(ColDefModel.Model) = dr.Item("nommod")
            r(ColDefModel.Qte) = dr.Item("qte")
            r(ColDefModel.PAM) = dr.Item("prixAchat")
            ' Line total is unit price times quantity; for example 12.50 times 4 gives 50.00.
            r(ColDefModel.PAT) = CDbl(r(ColDefModel.PAM)) * CDec(r(ColDefModel.Qte))
            r(ColDefModel.Poids) = dr.Item("poids")
        Next

        With fgCumulModel
            ' Sorts by each descriptive column in turn, ending with supplier, and then by slip
            ' when numbers are shown, so rows of one slip are adjacent before the subtotals group
            ' them on Numero.
            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefModel.Couleur)
            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefModel.Model)
            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefModel.Scat)
            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefModel.Cat)
            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefModel.Fourn)

            Dim idBonCur As Integer

            ' The Numero column is visible only in per-slip mode, so this branch builds the
            ' per-slip totals.
            If .Cols.Item(ColDefModel.Numero).Visible Then
                .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefModel.IdLivr)

                .Tree.Column = ColDefModel.Numero

                ' Per-BL subtotals at level 1, grouped on the Numero column.
                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, ColDefModel.Numero, ColDefModel.Qte, "Total bon N°{0} du ")
                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, ColDefModel.Numero, ColDefModel.PAT, "Total bon N°{0} du ")
                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, ColDefModel.Numero, ColDefModel.Poids, "Total bon N°{0} du ")

                Dim c As Integer
                ''Merger tout les noeuds
                For i = 1 To fgCumulModel.Rows.Count - 1
                    ' A node whose Numero text starts with "Total bon" is a per-slip subtotal. Its
                    ' caption gets the delivery date from the fgResult row whose IdBon equals
                    ' idBonCur, and it is merged from Numero to Model.
                    If (fgCumulModel.Rows.Item(i).IsNode AndAlso CStr(fgCumulModel.Item(i, ColDefModel.Numero)).StartsWith("Total bon")) Then
                        For c = 1 To fgResult.Rows.Count - 1
                            If idBonCur = CInt(fgResult.Item(c, ColDef.IdBon)) Then
                                fgCumulModel.Item(i, ColDefModel.Numero) = _
                                    CStr(fgCumulModel.Item(i, ColDefModel.Numero)) & CStr(fgResult.Item(c, ColDef.DateLivr))
                                Exit For
                            End If
                        Next

                        r = .Rows.Item(i)
                        r.AllowMerging = True
                        Dim cr As C1.Win.C1FlexGrid.CellRange = fgCumulModel.GetCellRange(i, ColDefModel.Numero, i, ColDefModel.Model)
                        cr.Data = fgCumulModel.Item(i, ColDefModel.Numero)
                        .MergedRanges.Add(cr)

                    Else
                        ' A data row: its slip id is kept in idBonCur for the next total row
                        ' found.
                        idBonCur = CInt(fgCumulModel.Item(i, ColDefModel.IdLivr))
                    End If
                Next

            Else
                ' In cumulated mode the tree hangs on the model column, and only the grand total
                ' is added.
                .Tree.Column = ColDefModel.Model

            End If

            ' Grand total over the quantity, total and weight columns. PostPrintGrid reads the
            ' weight from the last row, which this total occupies.
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, -1, ColDefModel.Qte, "Total H.T.")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, -1, ColDefModel.PAT, "Total H.T.")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, -1, ColDefModel.Poids, "Total H.T.")
            ' The grand total caption is merged from Numero to Model, so it stays readable when
            ' Numero is hidden.
            .Rows.Item(.Rows.Count - 1).AllowMerging = True
            Dim cr2 As C1.Win.C1FlexGrid.CellRange = _
                    fgCumulModel.GetCellRange(.Rows.Count - 1, ColDefModel.Numero, .Rows.Count - 1, ColDefModel.Model)

            cr2.Data = "Total H.T."

            .MergedRanges.Add(cr2)

            .AutoSizeCols()
            .AutoSizeRows()

            .EndUpdate()
        End With
    End Sub


    ''' <summary>
    ''' Lists each model's observation once. lstFa records model ids already seen in the per-slip
    ''' view, so a model delivered on several slips appears only once.
    ''' </summary>
    Private Sub FillObsGrid()
        Dim lstFa As New List(Of Integer)
        fgObs.BeginUpdate()

        Dim i As Integer, dr As C1.Data.C1DataRow
        Dim idMod As Integer, obs As String
        For i = 0 To dvDetFactModBL.Count - 1
            dr = dvDetFactModBL.Item(i)

            idMod = CInt(dr.Item("idMod"))

            ' The first row of each model decides: if its observation is empty, later rows of that
            ' model are skipped too.
            If Not lstFa.Contains(idMod) Then
                obs = CStr(dr.Item("observations"))

                If obs.Length <> 0 Then
                    Dim gr As C1.Win.C1FlexGrid.Row = fgObs.Rows.Add()

                    ' Describes the model as its name followed by category and subcategory in
                    ' brackets.
                    gr.Item(ColDefObservations.DescMod) = _
                        String.Format("{0} ({1} {2})", dr.Item("nommod"), dr.Item("nomcat"), dr.Item("nomscat"))
                    gr.Item(ColDefObservations.Observation) = obs
                End If

                lstFa.Add(idMod)
            End If
        Next

        fgObs.AutoSizeCols()
        fgObs.AutoSizeRows()

        fgObs.EndUpdate()
    End Sub


    ''' <summary>
    ''' Builds the article grid used only for the article print layout. It has per-slip subtotals
    ''' when several slips are shown, and a grand total row merged over the description columns.
    ''' </summary>
    Private Sub FillArtGrid()
        Dim idBonCur As Integer

        If _isAtypique Then
            Exit Sub
        End If

        ' Sets _currentDv before the fill so that DSDetailFA2_BeforeFill filters the article view
        ' on this invoice.
        _currentDv = dvDetFactArt

        If _currentDv.Count = 0 Then
            DSDetailFA2.Fill(New String() {_currentDv.TableViewName})
        End If

        fgDetail.BeginUpdate()

        fgDetail.Rows.Count = 1

        ' Slip numbers show only when the invoice has several slips and the model grid is not
        ' cumulated; the per-slip subtotals depend on this visibility.
        fgDetail.Cols(ColDefBonDetail.NumBL).Visible = dvDetFactBL.Count > 1 AndAlso Not chkCumulModel.Checked

        Dim i As Integer, dr As C1.Data.C1DataRow, r As C1.Win.C1FlexGrid.Row
        For i = 0 To _currentDv.Count - 1
            dr = _currentDv.Item(i)
            r = fgDetail.Rows.Add()

            r(ColDefBonDetail.IdLivr) = dr.Item("idLivr")
            r(ColDefBonDetail.NumBL) = dr.Item("numero")
            r(ColDefBonDetail.IdArt) = dr.Item("idArt")
            r(ColDefBonDetail.NomFourn) = dr.Item("nomFourn")
            r(ColDefBonDetail.NomCat) = dr.Item("nomCat")
            r(ColDefBonDetail.NomScat) = dr.Item("nomScat")
            r(ColDefBonDetail.NomMod) = dr.Item("nomMod")
            r(ColDefBonDetail.Couleur) = dr.Item("couleur")
            r(ColDefBonDetail.Taille) = dr.Item("taille")
            r(ColDefBonDetail.Longueur) = dr.Item("longueur")
            r(ColDefBonDetail.Quantite) = dr.Item("qte")
            r(ColDefBonDetail.Montant) = dr.Item("prixAchat")
            ' Line total is price times quantity; 3 items at 7.00 give 21.00.
            r(ColDefBonDetail.Total) = CDbl(dr.Item("prixAchat")) * CDbl(dr.Item("qte"))

            If _isDorsatecFC Then
                r(ColDefBonDetail.Lot) = dr.Item("lot")
                r(ColDefBonDetail.Dlu) = dr.Item("dateLimiteUtilisation")
            End If

        Next

        ' Per-slip subtotals and date captions follow the same rules as in FillModelGrid, using
        ' the NumBL and IdLivr columns.
        With fgDetail
            If .Cols.Item(ColDefBonDetail.NumBL).Visible Then
                ' Each BL's rows together before the per-BL subtotals, as in FillModelGrid.
                .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefBonDetail.IdLivr)

                .Tree.Column = ColDefBonDetail.NumBL

                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, ColDefBonDetail.NumBL, ColDefBonDetail.Quantite, "Total bon N°{0} du ")
                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 1, ColDefBonDetail.NumBL, ColDefBonDetail.Total, "Total bon N°{0} du ")

                Dim c As Integer
                ''Merger tout les noeuds
                For i = 1 To .Rows.Count - 1
                    If (.Rows.Item(i).IsNode AndAlso CStr(.Item(i, ColDefBonDetail.NumBL)).StartsWith("Total bon")) Then
                        For c = 1 To fgResult.Rows.Count - 1
                            If idBonCur = CInt(fgResult.Item(c, ColDef.IdBon)) Then
                                .Item(i, ColDefBonDetail.NumBL) = _
                                    CStr(.Item(i, ColDefBonDetail.NumBL)) & CStr(fgResult.Item(c, ColDef.DateLivr))
                                Exit For
                            End If
                        Next

                        r = .Rows.Item(i)
                        r.AllowMerging = True
                        Dim cr As C1.Win.C1FlexGrid.CellRange = .GetCellRange(i, ColDefBonDetail.NumBL, i, ColDefBonDetail.Longueur)
                        cr.Data = .Item(i, ColDefBonDetail.NumBL)
                        .MergedRanges.Add(cr)

                    Else
                        idBonCur = CInt(.Item(i, ColDefBonDetail.IdLivr))
                    End If
                Next

            Else
                ' Without slip numbers, the tree hangs on the model name.
                .Tree.Column = ColDefBonDetail.NomMod
            End If

            ' Grand totals of quantity and amount, merged from NumBL to Longueur under "Total
            ' H.T.".
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, -1, -1, ColDefBonDetail.Quantite, "Total H.T.")
            .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, -1, -1, ColDefBonDetail.Total, "Total H.T.")
            .Rows.Item(.Rows.Count - 1).AllowMerging = True
            Dim cr2 As C1.Win.C1FlexGrid.CellRange = _
                    .GetCellRange(.Rows.Count - 1, ColDefBonDetail.NumBL, .Rows.Count - 1, ColDefBonDetail.Longueur)

            cr2.Data = "Total H.T."

            .MergedRanges.Add(cr2)


            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefBonDetail.Couleur)
            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefBonDetail.NomMod)
            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefBonDetail.NomScat)
            .Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, ColDefBonDetail.NomCat)

            ' Autosizing runs after EndUpdate, so widths are measured on the final rows.
            .EndUpdate()

            .AutoSizeCols()
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Lists the client payments allocated to this invoice and shows the balance still due. Only
    ''' client delivery invoices query payments; the list is hidden when empty.
    ''' </summary>
    Private Sub FillReglementsGC()
        lstRegl.ClearItems()

        If typeDeBon = TypeBon.BLCli Then
            Using dc As New dcReglementDataContext(gDBConfigMgr.cxString)
                ' Joins each payment with its allocation rows for this invoice and keeps the
                ' payment total, the cashing date and the amount allocated here.
                Dim c = From r In dc.Reglement _
                        Join rf In dc.Regl_Facts On r.id Equals rf.idRegl _
                        Where rf.idFact = IdBon _
                        Select totalRegl = r.montant, dateEncaissement = r.dateEncaissement, montant = rf.montant

                Dim totalUtilise As Decimal

                For Each regl In c
                    ' Each item holds three fields separated by ";": date, payment total and
                    ' amount used. PostPrintGrid reads them back by column index.
                    lstRegl.AddItem(String.Format("{0:dd/MM/yy};{1:c};{2:c}", regl.dateEncaissement, regl.totalRegl, regl.montant))
                    totalUtilise += regl.montant
                Next

                ' Balance is the TTC total minus the amounts used: 500.00 invoiced with 300.00
                ' allocated shows a balance of 200.00.
                lblSoldeRegl.Text = String.Format("Solde: {0:c}", (UcBF.TotalTTC - totalUtilise))
            End Using

        End If

        ''Cacher les listes de reglements si elles sont vides.
        If lstRegl.ListCount = 0 Then
            ' Hidden both for empty client lists and for every other invoice type, which never
            ' queries payments.
            lstRegl.Visible = False
            lblSoldeRegl.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Loads totals into UcBF from the invoice row and registers the five TVA amounts with gTVAMgr.
    ''' With refreshData, the row is refilled from the database first, after the totals dialog has
    ''' saved.
    ''' </summary>
    Private Sub RefreshBasFacture(Optional ByVal refreshData As Boolean = False)
        If refreshData Then
            DSBon.Fill(New String() {dvBon.TableViewName})
        End If

        Dim dr As C1.Data.C1DataRow = dvBon.Item(0)
        Dim totTva As Double = 0

        Dim i As Integer
        ' The TVA table is reset first, so repeated calls do not add the amounts twice.
        gTVAMgr.InitTVATable()
        _tvaFixe = CBool(dr.Item("tvaFixe"))

        ' The row holds five TVA amounts, montanttva1 to montanttva5, each added at its position.
        For i = 1 To 5
            gTVAMgr.AddAmountFromPos(i, CDbl(dr("montanttva" & i)))

            If _tvaFixe Then
                totTva += CDbl(dr("montanttva" & i))
            Else
                ' Without fixed TVA, each amount is reduced by discount and escompte and raised by
                ' the parafiscal tax: 20.00 with 10% discount, 2% escompte and no tax gives 20 ×
                ' 0.9 × 0.98 = 17.64.
                totTva += CDbl(dr("montanttva" & i)) * (1 - CDbl(dr("remise")) / 100) * (1 - CDbl(dr("escompte")) / 100) * (1 + CDbl(dr("taxepara")) / 100)
            End If
        Next

        With UcBF
            .Initialize()

            ' Percentages are stored as whole numbers and passed to UcBF as fractions, so a stored
            ' 10 becomes 0.10.
            .TotalHT = CDbl(dr.Item("montantht"))
            .Remise = CDbl(dr("remise")) / 100
            .Escompte = CDbl(dr("escompte")) / 100
            .TP = CDbl(dr("taxepara")) / 100

            .TransportTVA = CDbl(dr("transporttva")) / 100
            .TransportHT = CDbl(dr("transportht"))

            ' The TVA sum is rounded to two decimals before the total is recalculated.
            .TVA = Math.Round(totTva, 2)

            'Recalcul du total.
            .RecalculateTotal()
        End With
    End Sub

    ''' <summary>
    ''' Before the form is shown, the loaded TTC total is saved so that WriteLog can record how much
    ''' a modification changed it.
    ''' </summary>
    Protected Overrides Sub PostFillGrid()
        If Not Visible Then
            initialTotal = UcBF.TotalTTC
            initialQtt = 0D
        End If

        MyBase.PostFillGrid()
    End Sub

    ''' <summary>
    ''' Opens the selected slip read-only in the detail form matching the mode. Nothing opens in
    ''' entry mode or for atypical slips.
    ''' </summary>
    Protected Overrides Sub ZoomGrid(ByVal gridRow As C1.Win.C1FlexGrid.Row)
        If Not _modeSaisie And Not CBool(gridRow.Item(ColDef.IsAty)) Then
            Select Case modeDeBon
                Case ModeBon.Commercial
                    Using fBL As New slBons.frmDetailBL
                        fBL.SetReadOnlyMode()

                        fBL.ShowDialog(CInt(gridRow.Item(ColDef.IdBon)), AutoPrintMode.None)
                    End Using

                Case ModeBon.Interne
                    Using fBLI As New slBons.frmDetailBLInterne
                        fBLI.SetReadOnlyMode()

                        fBLI.ShowDialog(CInt(gridRow.Item(ColDef.IdBon)), AutoPrintMode.None)
                    End Using

                Case ModeBon.Client
                    Using fBLC As New Syvoza.Detail.dtBons2.frmDetailBLClient
                        fBLC.SetReadOnlyMode()

                        fBLC.ShowDialog(CInt(gridRow.Item(ColDef.IdBon)), AutoPrintMode.None)
                    End Using
            End Select
        End If
    End Sub

#End Region

#Region "Modification de facture."
    ''' <summary>
    ''' Opens the due date split dialog for the current TTC total. On OK, the "Ech" flag is set from
    ''' whether any due dates remain, and the panels are laid out again.
    ''' </summary>
    Private Sub DispatchFact()
        Using frmFD As New Syvoza.Detail.dtBons2.frmFactDispatch()
            If frmFD.ShowDialog(IdBon, tbNum.Text, TypeFacture, UcBF.TotalTTC, dvEchFact) = System.Windows.Forms.DialogResult.OK Then
                'mise à jour flag Ech
                If dvEchFact.Count <> 0 Then
                    dvBon.Item(0)("Ech") = True

                Else
                    dvBon.Item(0)("Ech") = False

                End If

                SetEchGridVisibility()
            End If

        End Using
    End Sub

    ''' <summary>
    ''' Opens the totals dialog with the current amounts. forceOK is passed through from entry mode.
    ''' On OK, totals are reloaded and the due dates adjusted.
    ''' </summary>
    Private Sub ChangeFactTot(Optional ByVal forceOK As Boolean = False)
        Using fFT As New frmDetailFATot()
            If fFT.ShowDialog(IdBon, _
                              tbNum.Text, _
                              TypeFacture, _
                              UcBF.TotalHT, _
                              UcBF.Remise, _
                              UcBF.Escompte, _
                              UcBF.TP, _
                              UcBF.TransportHT, _
                              UcBF.TransportTVA, _
                              _tvaFixe, _
                              forceOK) = Windows.Forms.DialogResult.OK Then

                ' The dialog has changed the row in the database, so the row is refilled before
                ' totals are shown.
                RefreshBasFacture(True)

                If _modeSaisie Then
                    btOK.Enabled = True
                Else
                    ' After a change outside entry mode the close button is hidden; DataHasChanged
                    ' then reports a change, so closing goes through the save path.
                    btClose.Visible = False
                End If

                ' A single due date follows the new total directly. With several, the user must
                ' split the new total again.
                If dvEchFact.Count = 1 Then
                    dvEchFact.Item(0)("montant") = UcBF.TotalTTC
                ElseIf dvEchFact.Count > 1 Then
                    DispatchFact()
                End If

            End If
        End Using
    End Sub

    ''' <summary>
    ''' Writes the picker date into the invoice row as a short date string.
    ''' </summary>
    Private Overloads Sub ChangeDate()
        dvBon.Item(0)("dateFact") = CDate(dtpDate.Value).ToShortDateString
    End Sub

    ''' <summary>
    ''' Lets the user edit the date of an existing invoice in a dialog seeded with the current date,
    ''' then updates both the row and the label.
    ''' </summary>
    Private Overloads Sub ChangeDateConsult()
        Using fDate As New frmEnterDate
            If fDate.ShowDialog(CDate(dvBon.Item(0)("dateFact"))) = Windows.Forms.DialogResult.OK Then
                dvBon.Item(0)("dateFact") = fDate.Result
                lblDate.Value = fDate.Result
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Lets the user pick an earlier number for the invoice. It must be lower than the last issued
    ''' number and not used by another invoice of the same type.
    ''' </summary>
    Private Sub ChangeFactNumber()
        Dim intNewNum As Integer = CInt(tbNum.Value)
        If Not cTools.EnterInteger("Entrez le nouveau numéro de facture", intNewNum) Then
            Exit Sub
        End If

        Dim intLastFactNum As Integer

        ' Internal invoices are numbered by their destination; all other types are numbered by
        ' their source.
        If TypeFacture = TypeFact.FactInt Then
            intLastFactNum = SqlUtils.GetIntegerFromBase( _
                                    String.Format("SELECT numero FROM NumBons WHERE type = {0} AND idSrc = {1}", CInt(TypeNumerotationBon.Facture), idDest))
        Else
            ''BR
            intLastFactNum = SqlUtils.GetIntegerFromBase( _
                                    String.Format("SELECT numero FROM NumBons WHERE type = {0} AND idSrc = {1}", CInt(TypeNumerotationBon.Facture), idSource))
        End If

        ' If the last number issued is 150, entering 150 or more is refused, while 149 is accepted
        ' if no invoice of this type uses it.
        If intNewNum >= intLastFactNum Then
            SyvozaMessage.Show( _
                String.Format("Le numéro entré est supérieur ou egal au dernier numéro de facture enregistré ({0}).", intLastFactNum), _
                "L'opération ne peut être effectuée", _
                "Modification facture")
            Exit Sub
        End If

        ' Counts invoices of the same type already carrying the new number; any match is refused.
        If SqlUtils.GetIntegerFromBase( _
                                    String.Format("SELECT count(*) FROM FactureAvoir WHERE type = {0} AND numero = {1}", _
                                                   CInt(TypeFacture), intNewNum)) <> 0 Then
            SyvozaMessage.Show( _
                     "Ce numéro est déjà utilisé dans une facture.", _
                     "L'opération ne peut être effectuée", _
                     "Modification facture")
            Exit Sub
        End If

        ' Only the row and the field change here; the number is written to the database when the
        ' form is saved.
        dvBon(0)("numero") = intNewNum
        tbNum.Value = intNewNum

    End Sub

    ''' <summary>
    ''' Edits the mention, up to 500 characters, starting from the current mention or the default.
    ''' </summary>
    Private Sub ChangeMentionFacture()
        Dim newMention As String = cTools.GetMultilineInput( _
                                                   "Mention facture", _
                                                   If(_mention Is Nothing, _mentionDefaut, _mention), 500)

        ' VB treats Nothing and an empty string as equal here, so an empty result also leaves the
        ' mention unchanged.
        If newMention = Nothing Then
            Exit Sub
        End If

        _mention = newMention
        dvBon(0)("mention") = _mention
    End Sub

    ''' <summary>
    ''' Reports whether saving is needed. Entry mode always saves, and so do pending row or due date
    ''' edits and a hidden close button.
    ''' </summary>
    Protected Overrides Function DataHasChanged() As Boolean
        'Changement de la date de la facture.
        Dim hasChanged As Boolean = False

        ' In entry mode the picker date is copied into the row first, so it is part of what gets
        ' saved.
        If _modeSaisie Then
            ChangeDate()
            hasChanged = True
        End If

        ' Ends pending binding edits so that HasChanges sees values still being edited in bound
        ' controls.
        BindingContext(dvBon).EndCurrentEdit()

        If DSBon.HasChanges Then
            hasChanged = True
        End If

        BindingContext(dvEchFact).EndCurrentEdit()
        If Me.DSDetailFA.HasChanges() Then
            hasChanged = True
        End If

        If Not btClose.Visible Then
            'En cours de modification d'une facture 
            ' => si on clique sur la croix alors que la facture est anormalement litgieuse,
            ' il faut ressortir quand meme une erreur..
            hasChanged = True

        End If


        Return hasChanged
    End Function

    ''' <summary>
    ''' Saves in one transaction: due dates, final number, removal of old client statistics, the
    ''' UpdateFact procedure, then new statistics. Logging and optional printing follow the commit.
    ''' </summary>
    Protected Overrides Function SaveDataChanges() As Boolean
        Try
            gTxMgr.StartTransaction()

            ' Due date changes are written first, before the invoice row.
            If Me.DSDetailFA.HasChanges() Then
                Me.DSDetailFA.Update()
            End If

            ''Calculer le vrai numero de facture si besoin.
            If CStr(dvBon.Item(0)("numero")) = "-1" Then
                ' The number placeholder is replaced by the next number from the same source
                ' ChangeFactNumber uses: destination for internal invoices, source otherwise.
                tbNum.Visible = True
                lblNum.Visible = True

                If TypeFacture = TypeFact.FactInt Then
                    dvBon.Item(0)("numero") = Utils.CalculateNumBon(TypeNumerotationBon.Facture, idDest).ToString()
                Else
                    dvBon.Item(0)("numero") = Utils.CalculateNumBon(TypeNumerotationBon.Facture, idSource).ToString()
                End If

                ' The row edit is ended so the new number is part of the changes sent below.
                dvBon.Item(0).EndEdit()
            End If


            ' When the date of a client invoice or credit note changed, its statistics are deleted
            ' before the update and added again after it, so they follow the new date.
            If TypeFacture = TypeFact.FactCli OrElse TypeFacture = TypeFact.AvoirCli Then
                If _dateInit <> CDate(dvBon.Item(0)("dateFact")) Then
                    'deleter la stat existante
                    cStatClient.DeleteStatFact(CInt(dvBon.Item(0)("id")))

                End If

            End If

            ' The chosen payment mode is saved only for client invoices and only when a mode is
            ' selected.
            If TypeFacture = TypeFact.FactCli AndAlso cbModeRegl.SelectedIndex <> -1 Then
                dvBon.Item(0)("modeRegl") = cbModeRegl.Text
            End If

            ''Si le bon a été modifié. On exécute le stockproc update quand meme
            'car il y a le cas de reinit des montants de BL pour les factures atyp.
            If DSBon.HasChanges Then
                ' UpdateFact receives id, number, due date flag, short date, state, mention and
                ' payment mode of the invoice row.
                Using pc As New cProcExec("UpdateFact")
                    pc.AddParam("id", dvBon.Item(0)("id"))
                    pc.AddParam("numero", dvBon.Item(0)("numero"))
                    pc.AddParam("ech", dvBon.Item(0)("ech"))
                    pc.AddParam("date", CDate(dvBon.Item(0)("dateFact")).ToShortDateString)
                    pc.AddParam("etat", dvBon.Item(0)("etat"))

                    If dvBon.Item(0)("mention") IsNot Nothing Then
                        pc.AddParam("mention", dvBon.Item(0)("mention"))
                    End If

                    pc.AddParam("modeRegl", dvBon.Item(0)("modeRegl"))

                    pc.Exec()
                End Using
            End If


            If TypeFacture = TypeFact.FactCli OrElse TypeFacture = TypeFact.AvoirCli Then
                If _dateInit <> CDate(dvBon.Item(0)("dateFact")) Then
                    'ajouter la nouvelle stat
                    cStatClient.AddStatFact(CInt(dvBon.Item(0)("id")))

                End If

            End If


            ' All the steps above are committed together. Any exception rolls them back and is
            ' raised again wrapped in SyvozaException.
            gTxMgr.CommitTransaction()

        Catch ex As Exception
            gTxMgr.RollbackTransaction()
            Throw New cTools.SyvozaException(My.Resources.TxtConstError, ex)

        End Try

        ' Logging and printing run only after a successful commit; they are not part of the
        ' transaction.
        WriteLog()

        ' chkPrint is visible only in entry mode, so printing on save applies to newly entered
        ' invoices.
        If chkPrint.Visible AndAlso chkPrint.Checked Then
            ProcessPrintGrid()
        End If

        Return True
    End Function


    ''' <summary>
    ''' In entry mode, cancelling removes the invoice just created, along with its client statistics
    ''' for client types.
    ''' </summary>
    Protected Overrides Sub CancelDataChanges()
        If _modeSaisie Then
            If TypeFacture = TypeFact.FactCli OrElse TypeFacture = TypeFact.AvoirCli Then
                cStatClient.DeleteStatFact(IdBon)

            End If


            SqlUtils.ExecSimpleProc("DeleteFacture", "idBon", IdBon)
        End If
    End Sub

    ''' <summary>
    ''' Logs creation with the full TTC total, or modification with the change in total; going from
    ''' 1000.00 to 1200.00 logs 200.00.
    ''' </summary>
    Protected Overrides Sub WriteLog()
        If _modeSaisie Then
            Utils.LogOperation(idSource, String.Format("Création {0} N°{1} ({2})", _
                                                typeBonText, tbNum.Text, lblDest.Text), _
                            UcBF.TotalTTC, _
                            Decimal.Zero, _
                            TypeOperation.Facture, _
                            IdBon, _
                            False, _
                            False)
        Else
            Utils.LogOperation(idSource, String.Format("Modification {0} N°{1} ({2}) du {3:dd/MM/yy}", _
                                               typeBonText, tbNum.Text, lblDest.Text, lblDate.Value), _
                            UcBF.TotalTTC - initialTotal, _
                            Decimal.Zero, _
                            TypeOperation.Facture, _
                            IdBon, _
                            False, _
                            False)
        End If
    End Sub

    ''' <summary>
    ''' Atypical invoices print the base layout. Otherwise PrintFactOpt chooses the layout, and the
    ''' article layout prints with printingDetail set only for the duration of the call.
    ''' </summary>
    Protected Overrides Sub ProcessPrintGrid(Optional ByVal forcePreview As Boolean = False)
        If _isAtypique Then
            MyBase.ProcessPrintGrid(forcePreview)

            Exit Sub
        End If
        Select Case PrintFactOpt()
            Case FrmPrintFactOptions.PrintFactOption.BL, _
                FrmPrintFactOptions.PrintFactOption.Model
                MyBase.ProcessPrintGrid(forcePreview)

            Case FrmPrintFactOptions.PrintFactOption.Article
                ' printingDetail makes PostPrintGrid add fgDetail instead of fgCumulModel.
                printingDetail = True
                MyBase.ProcessPrintGrid(forcePreview)
                printingDetail = False

            Case FrmPrintFactOptions.PrintFactOption.CancelPrint
                'Nothing-To-Do

        End Select
    End Sub

    ''' <summary>
    ''' Email uses the saved print options without showing the options dialog and always skips the
    ''' slip grid, leaving PostPrintGrid to add the summary or article grid.
    ''' </summary>
    Protected Overrides Sub EmailGrid()
        skipGridPrint = True


        Using fOptions As New FrmPrintFactOptions()
            ' Loads the stored option values into the dialog without showing it, then copies the
            ' print switches.
            fOptions.ForceLoadOptions()
            _printObsMod = fOptions.PrintObservationsModeles
            _printObsBL = fOptions.PrintObservationsBL
            _printPoids = fOptions.PrintPoids
            _noPrintTitle = fOptions.NoTitle
        End Using

        If printingDetail Then
            ' The article grid is filled only if a previous print chose the article layout.
            FillArtGrid()
        End If

        printOptions.docTitle = "Facture"

        MyBase.EmailGrid()
    End Sub

    ''' <summary>
    ''' Same preparation as EmailGrid, for saving to PDF without asking for options.
    ''' </summary>
    Protected Overrides Sub SavePdfGrid(Optional fileName As String = Nothing)
        skipGridPrint = True


        Using fOptions As New FrmPrintFactOptions()
            fOptions.ForceLoadOptions()
            _printObsMod = fOptions.PrintObservationsModeles
            _printObsBL = fOptions.PrintObservationsBL
            _printPoids = fOptions.PrintPoids
            _noPrintTitle = fOptions.NoTitle
        End Using

        If printingDetail Then
            FillArtGrid()
        End If

        MyBase.SavePdfGrid(fileName)
    End Sub


    ''' <summary>
    ''' Returns the print layout. The options dialog is shown when the last choice is CancelPrint or
    ''' the form is not auto printing; the result sets skipGridPrint and may fill the article grid.
    ''' </summary>
    Private Function PrintFactOpt() As FrmPrintFactOptions.PrintFactOption

        ''Déterminer si l'on a deja imprimé avant (pour savoir si l'on demande de forcer le type ou non. )
        If LastPrintFactOptions = FrmPrintFactOptions.PrintFactOption.CancelPrint OrElse PrintMode = AutoPrintMode.None Then
            Using fOptions As New FrmPrintFactOptions()
                fOptions.PrintObservationsModeles = _printObsMod
                fOptions.PrintObservationsBL = _printObsBL
                fOptions.PrintPoids = _printPoids

                ' A previous real choice becomes the dialog's starting value.
                If LastPrintFactOptions <> FrmPrintFactOptions.PrintFactOption.CancelPrint Then
                    fOptions.Result = LastPrintFactOptions
                End If

                ' On OK, the copy count, the print switches and the layout are kept for this print
                ' and for saving as dialog options.
                If fOptions.ShowDialog(True) = Windows.Forms.DialogResult.OK Then
                    NbrPrint = fOptions.NbrPrint

                    _printObsMod = fOptions.PrintObservationsModeles
                    _printObsBL = fOptions.PrintObservationsBL
                    _printPoids = fOptions.PrintPoids

                    _noPrintTitle = fOptions.NoTitle

                    LastPrintFactOptions = fOptions.Result
                Else
                    ' Cancel is remembered, so the next print asks again, and PrintCanceled is
                    ' set.
                    LastPrintFactOptions = FrmPrintFactOptions.PrintFactOption.CancelPrint
                    PrintCanceled = True
                    Return LastPrintFactOptions
                End If
            End Using
        End If

        'suivant le choix => on bascule la grille du BL en grille résumé du cumulModel ou en grille detail du cumulModel
        '(on est obligé aussi d'activer la grille detailArt si elle n'est pas chargé 
        Select Case LastPrintFactOptions
            ' The slip layout prints the base grid as is. The model and article layouts skip it,
            ' and PostPrintGrid adds their grid instead.
            Case FrmPrintFactOptions.PrintFactOption.BL
                skipGridPrint = False

            Case FrmPrintFactOptions.PrintFactOption.Model
                skipGridPrint = True

            Case FrmPrintFactOptions.PrintFactOption.Article
                skipGridPrint = True

                FillArtGrid()

        End Select

        Return LastPrintFactOptions
    End Function

    ''' <summary>
    ''' The logo goes in the header for client and internal invoices, not for commercial ones.
    ''' </summary>
    Protected Overrides Function IncludeLogoInHeader() As Boolean
        Return modeDeBon = ModeBon.Client OrElse modeDeBon = ModeBon.Interne
    End Function

    ''' <summary>
    ''' When a summary grid replaces the slip grid, supplier columns are hidden for printing;
    ''' EndProcessPrintGrid shows them again. Pages are always printed in portrait.
    ''' </summary>
    Protected Overrides Sub PrepareGridForPrint()
        If skipGridPrint Then
            'masquer les fournisseurs le temps de l'impression; EndProcessPrintGrid rétablit l'état du mode.
            fgCumulModel.Cols.Item(ColDefModel.Fourn).Visible = False
            fgDetail.Cols.Item(ColDefBonDetail.NomFourn).Visible = False

        End If

        printOptions.orientation = EPrintMode.Portrait

        MyBase.PrepareGridForPrint()
    End Sub

    ''' <summary>
    ''' Restores supplier visibility to the mode rule: hidden for commercial invoices, shown for the
    ''' others.
    ''' </summary>
    Protected Overrides Sub EndProcessPrintGrid()
        If skipGridPrint Then
            'retablir l'état des colonnes affiché (masquées en mode commercial).
            fgCumulModel.Cols.Item(ColDefModel.Fourn).Visible = modeDeBon <> ModeBon.Commercial
            fgDetail.Cols.Item(ColDefBonDetail.NomFourn).Visible = modeDeBon <> ModeBon.Commercial

        End If

        MyBase.EndProcessPrintGrid()
    End Sub


    ''' <summary>
    ''' Returns an empty text header; PrintHeader builds the address header instead.
    ''' </summary>
    Protected Overrides Function GetTextReportHeader() As String
        Return ""
    End Function

    ''' <summary>
    ''' Builds the address block of the header. The order depends on the mode and on the invoice
    ''' direction. When a logo is printed, the number and date go at row 6 after both addresses;
    ''' otherwise they go first.
    ''' </summary>
    Protected Overrides Sub PrintHeader()
        Dim t As C1.C1Preview.RenderTable

        Select Case modeDeBon
            Case ModeBon.Commercial
                t = cp.PrepareAdressHeader
                destInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Left)
                AddHeaderInfo(t)
                sourceInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Right)

                cp.AddElement(t)

            Case ModeBon.Interne
                t = cp.PrepareAdressHeader()

                ''L'emetteur de BR sera toujours fourn+mag.
                If TypeFacture = TypeFact.FactInt Then
                    ' Internal invoices place their issuer on the left.
                    sourceInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Left)

                    If gGlobalOptions.LogoPosition <> cGlobalOptions.PositionLogo.Absent Then
                        ' When source and destination are the same, the recipient's name, company
                        ' and address are asked for in a dialog. If the dialog is cancelled, no
                        ' recipient address is printed.
                        If idDest = idSource Then
                            Using fSS As New frmFactSortieStock
                                If fSS.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                    cFournMagInfo.FillSimpleAdressTable(t, fSS.Nom, fSS.Societe & vbCrLf & fSS.Adresse)
                                End If
                            End Using
                        Else
                            destInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Right)
                        End If

                        AddHeaderInfo(t, 6)
                    Else

                        AddHeaderInfo(t)

                        If idDest = idSource Then
                            Using fSS As New frmFactSortieStock
                                If fSS.ShowDialog() = Windows.Forms.DialogResult.OK Then
                                    cFournMagInfo.FillSimpleAdressTable(t, fSS.Nom, fSS.Societe & vbCrLf & fSS.Adresse)
                                End If
                            End Using
                        Else
                            destInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Right)
                        End If

                    End If
                Else
                    ' Internal credit notes put the destination on the left and the source on the
                    ' right.
                    destInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Left)

                    If gGlobalOptions.LogoPosition <> cGlobalOptions.PositionLogo.Absent Then
                        sourceInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Right)
                        AddHeaderInfo(t, 6)
                    Else
                        AddHeaderInfo(t)
                        sourceInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Right)
                    End If
                End If

                cp.AddElement(t)

            Case ModeBon.Client
                t = cp.PrepareAdressHeader

                ' Client invoices put the depot on the left and the client on the right, then add
                ' the client's invoicing information.
                sourceInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Left)

                If gGlobalOptions.LogoPosition <> cGlobalOptions.PositionLogo.Absent Then
                    destInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Right)
                    AddHeaderInfo(t, 6)
                Else
                    AddHeaderInfo(t)
                    destInfo.FillAdressTable(t, cFournMagInfo.FillAddressTablePosition.Right)
                End If

                destInfo.AddClientFactInfo(t)

                cp.AddElement(t)
        End Select

        MyBase.PrintHeader()
    End Sub

    ''' <summary>
    ''' Email goes to the billing address of the party receiving the document: destination for
    ''' internal invoices and client documents, source for internal credit notes. Commercial
    ''' invoices have none.
    ''' </summary>
    Protected Overrides Function GetEmailDestination() As String
        Select Case modeDeBon
            Case ModeBon.Interne
                If TypeFacture = TypeFact.FactInt Then
                    Return destInfo.eMailFacturation
                Else
                    Return sourceInfo.eMailFacturation
                End If

            Case ModeBon.Client
                Return destInfo.eMailFacturation

            Case Else
                Return ""

        End Select

    End Function

    ''' <summary>
    ''' Writes the number and date rows of the header table starting at row r, and pads with blank
    ''' rows when starting near the top.
    ''' </summary>
    Private Sub AddHeaderInfo(adressTable As C1.C1Preview.RenderTable, Optional r As Integer = 0)
        With adressTable
            .Cells(r, 1).Text = cTools.SubstringBeforeFirst(typeBonText, " ") & " N°"
            .Cells(r, 2).Text = tbNum.Text

            r += 1
            .Cells(r, 1).Text = "Date:"

            ' In entry mode the date comes from the picker; otherwise it comes from the label.
            If _modeSaisie Then
                .Cells(r, 2).Text = CDate(dtpDate.Value).ToShortDateString
            Else
                .Cells(r, 2).Text = CStr(lblDate.Value)
            End If

            r += 1
            ' Starting at 0, rows 0 and 1 get the number and date and rows 2 to 5 are blanked.
            ' Starting at 6, the date is on row 7 and no padding is added.
            If r < 6 Then
                .Cells(r, 1).Text = " "
                r += 1
                .Cells(r, 1).Text = " "
                r += 1
                .Cells(r, 1).Text = " "
                r += 1
                .Cells(r, 1).Text = " "
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds the summary or article grid when the slip grid was skipped, then the weight,
    ''' observations and the invoice footer with mention, payment terms, due dates, payments and
    ''' totals.
    ''' </summary>
    Protected Overrides Sub PostPrintGrid()
        If Not _isAtypique AndAlso skipGridPrint Then
            ''forcer l'ajout de la grille du bon, suivant si on a demandé a etre "resumer ou non."
            cp.NewLine(6)

            ' The grid printed matches the layout: articles for the article layout, model summary
            ' for the others.
            If printingDetail Then
                cp.AddGrid(fgDetail, CGridPrinter.PrintGridPosition.CurrentPrint)
            Else
                cp.AddGrid(fgCumulModel, CGridPrinter.PrintGridPosition.CurrentPrint)
            End If

        End If
        Dim t As C1.C1Preview.RenderTable

        ''Afficher le poids total si besoin
        If _printPoids Then
            ' Total weight is read from the last row of the model grid, where FillModelGrid places
            ' the grand total.
            Dim poidsTot As Double = CDbl(fgCumulModel.Item(fgCumulModel.Rows.Count - 1, ColDefModel.Poids))

            cp.NewLine(3)
            ' Weights of 1000 g or more print in kilograms: 2500 prints as 2.50 Kg, while 800
            ' prints as 800 g.
            If poidsTot >= 1000 Then
                cp.AddText(String.Format("Poids total: {0:#,##0.00} Kg", poidsTot / 1000))
            Else
                cp.AddText(String.Format("Poids total: {0:#,##0} g", poidsTot))
            End If

        End If

        ''Imprimer les observations si besoin
        If _printObsMod AndAlso fgObs.Rows.Count > 1 Then
            ' Observations print only when fgObs has rows besides its header.
            cp.NewLine(3)
            cp.AddText("Observations", CGridPrinter.PrintStyleEnum.rsTitre2)
            cp.AddGrid(fgObs, CGridPrinter.PrintGridPosition.CurrentPrint)
        End If

        If _printObsBL AndAlso _obsBL.Length <> 0 Then
            cp.NewLine(3)
            cp.AddText(_obsBL)
        End If

        ''Préparer le pied de facture.
        t = cp.PrepareBasFacture()
        ' Non-commercial footers start with the mention, using the edited one when set and the
        ' default otherwise.
        If modeDeBon <> ModeBon.Commercial Then
            t.Cells(0, 0).Text = If(_mention Is Nothing, _mentionDefaut, _mention)
            t.Cells(1, 0).Text = " "

        End If

        Dim str As String = ""
        ' No payment line for a null mode or for the mode "Aucun".
        If lblModeRegl.Value IsNot DBNull.Value AndAlso CStr(lblModeRegl.Value) <> "Aucun" Then
            str = "Règlement en " & CStr(lblModeRegl.Value) & vbCrLf
        End If

        ' Every due date is listed with its date and amount on one line.
        If dvEchFact.Count <> 0 Then
            str &= "Echéance(s): "
            Dim i As Integer

            For i = 0 To dvEchFact.Count - 1
                str &= String.Format("{0:dd/MM/yy}: {1:c}; ", CDate(dvEchFact.Item(i)("dateEch")), dvEchFact.Item(i)("montant"))
            Next

        End If

        If str.Length <> 0 Then
            ' Lines are appended after the table's current last row, followed by a blank row.
            t.Cells(t.Rows.Count(), 0).Text = str
            t.Cells(t.Rows.Count() + 1, 0).Text = " "

        End If

        If lstRegl.ListCount <> 0 Then
            ''Imprimer les montants de reglements si besoin.
            Dim tex As String = "Règlements:" & vbCrLf, tot As Decimal
            Dim i As Integer
            For i = 0 To lstRegl.ListCount - 1
                tex &= String.Format("Date: {0} - Montant règlement: {1} - Montant utilisé: {2}" & vbCrLf, _
                                     lstRegl.GetItemText(i, 0), lstRegl.GetItemText(i, 1), lstRegl.GetItemText(i, 2))
                ' The used amount is read back from the payment list text with the euro sign
                ' removed, so the printed balance matches the one shown on screen.
                tot += CDec(lstRegl.GetItemText(i, 2).Replace("€", "").Trim)
            Next


            t.Cells(t.Rows.Count(), 0).Text = tex
            t.Cells(t.Rows.Count() + 1, 0).Text = String.Format("Solde facture: {0:c}", (UcBF.TotalTTC - tot))
            t.Cells(t.Rows.Count() + 2, 0).Text = " "

        End If

        ' Adds the totals grid of UcBF next to the footer text, keeping them on the same page.
        cp.AddTableGridWithoutBreak(t, t.Rows.Count(), 0, UcBF.Grid)
        t.Cells(t.Rows.Count() - 1, 0).Style.Borders.All = C1.C1Preview.LineDef.Default

        cp.AddElementToBottom(t)

        ' Internal credit notes take the footer details from their destination; other
        ' non-commercial documents take them from their source.
        If modeDeBon <> ModeBon.Commercial Then
            If TypeFacture = TypeFact.AvoirInt Then
                destInfo.AddInfoToFooter(cp)
            Else
                sourceInfo.AddInfoToFooter(cp)
            End If
        End If
    End Sub


#End Region

#Region "Evenements"
    Private Sub btDispatch_Click(sender As Object, e As EventArgs) Handles btDispatch.Click
        DispatchFact()
    End Sub

    ''' <summary>
    ''' Refilled only once the form is visible, so that restoring the option while the form loads
    ''' does not build the grid twice.
    ''' </summary>
    Private Sub chkCumulModel_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCumulModel.CheckedChanged
        If Me.Visible Then
            FillModelGrid()
        End If
    End Sub

    ''' <summary>
    ''' Switching colours changes the source view and shows or hides the colour column to match.
    ''' </summary>
    Private Sub chkShowColors_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowColors.CheckedChanged
        If Me.Visible Then
            FillModelGrid()

            fgCumulModel.Cols.Item(ColDefModel.Couleur).Visible = chkShowColors.Checked
        End If
    End Sub

    Private Sub btChange_Click(sender As Object, e As EventArgs) Handles btChange.Click
        ChangeFactTot()
    End Sub


    ''' <summary>
    ''' Picker changes made while the form initialises are ignored; later ones go straight into the
    ''' invoice row.
    ''' </summary>
    Private Sub dtpDate_ValueChanged(sender As Object, e As EventArgs) Handles dtpDate.ValueChanged
        If Not initializingForm Then
            ChangeDate()
        End If
    End Sub

    Private Sub lblDate_DoubleClick(sender As Object, e As EventArgs) Handles lblDate.DoubleClick
        ChangeDateConsult()
    End Sub

    ''' <summary>
    ''' Syncs the state combo from the label, skipping null values and changes caused by the combo
    ''' handler.
    ''' </summary>
    Private Sub lblEtat_ValueChanged(sender As Object, e As EventArgs) Handles lblEtat.ValueChanged
        ''Modification du comboEtat à partir du label.
        If Not (Changing Or lblEtat.Value Is DBNull.Value) Then
            Changing = True
            cbEtat.SelectedValue = CInt(lblEtat.Value)
            Changing = False
        End If

    End Sub

    ''' <summary>
    ''' Syncs the label from the combo when the user picks a state, except during initialisation.
    ''' </summary>
    Private Sub cbEtat_SelectedValueChanged(sender As Object, e As EventArgs) Handles cbEtat.SelectedValueChanged
        If Not (Changing Or initializingForm) Then
            Changing = True
            'Mise a jour dynamique du label en cas de modif par combo
            lblEtat.Value = cbEtat.SelectedValue
            Changing = False
        End If

    End Sub

    ''' <summary>
    ''' Syncs the payment combo by text from the label, skipping null values.
    ''' </summary>
    Private Sub lblModeRegl_ValueChanged(sender As Object, e As EventArgs) Handles lblModeRegl.ValueChanged
        If Not (Changing Or lblModeRegl.Value Is DBNull.Value) Then
            Changing = True
            'Mise a jour dynamique du combo en cas de modif par label
            cbModeRegl.Text = lblModeRegl.Value.ToString
            Changing = False
        End If

    End Sub

    ''' <summary>
    ''' Copies the combo text into the label when the user picks a payment mode.
    ''' </summary>
    Private Sub cbModeRegl_SelectedValueChanged(sender As Object, e As EventArgs) Handles cbModeRegl.SelectedValueChanged
        If Not (Changing Or initializingForm) Then
            Changing = True
            'Mise a jour dynamique du label en cas de modif par combo
            lblModeRegl.Value = cbModeRegl.Text
            Changing = False
        End If
    End Sub

    Private Sub btChangeNum_Click(sender As Object, e As EventArgs) Handles btChangeNum.Click
        ChangeFactNumber()
    End Sub


    Private Sub btMention_Click(sender As Object, e As EventArgs) Handles btMention.Click
        ChangeMentionFacture()
    End Sub

    ''' <summary>
    ''' Limits slips to this invoice when the slip view is part of the fill. The due dates filter is
    ''' always added.
    ''' </summary>
    Private Sub DSDetailFA_BeforeFill(sender As Object, e As C1.Data.FillEventArgs) Handles DSDetailFA.BeforeFill
        If e.TableViewNames.Contains(dvDetFactBL.TableViewName) Then
            e.Filter.Add(New C1.Data.FilterCondition(DSDetailFA, dvDetFactBL.TableViewName, "idFact = " & IdBon))
        End If

        e.Filter.Add(New C1.Data.FilterCondition(DSDetailFA, dvEchFact.TableViewName, "idFact = " & IdBon))

    End Sub

    ''' <summary>
    ''' Filters whichever view _currentDv points to on this invoice, so callers must set it before
    ''' calling Fill.
    ''' </summary>
    Private Sub DSDetailFA2_BeforeFill(sender As Object, e As C1.Data.FillEventArgs) Handles DSDetailFA2.BeforeFill
        e.Filter.Add(New C1.Data.FilterCondition(DSDetailFA2, _currentDv.TableViewName, "idFact = " & IdBon))
    End Sub
#End Region

    ''' <summary>
    ''' Saves the print switches, the last layout and the three checkbox states. A cancelled layout
    ''' is saved as the model layout, so the next print does not start from a cancel.
    ''' </summary>
    Protected Overrides Sub SaveDialogOptions()
        MyBase.SaveDialogOptions()

        If LastPrintFactOptions = FrmPrintFactOptions.PrintFactOption.CancelPrint Then
            LastPrintFactOptions = FrmPrintFactOptions.PrintFactOption.Model
        End If

        gDialogOptMgr.SetOption(Me, "PrintObs", _printObsMod.ToString)
        gDialogOptMgr.SetOption(Me, "PrintPoids", _printPoids.ToString)
        gDialogOptMgr.SetOption(Me, "PrintObsBL", _printObsBL.ToString)
        gDialogOptMgr.SetOption(Me, "LastPrintFactOpt", CStr(CInt(LastPrintFactOptions)))

        gDialogOptMgr.SetOption(Me, chkPrint)
        gDialogOptMgr.SetOption(Me, chkShowColors)
        gDialogOptMgr.SetOption(Me, chkCumulModel)
    End Sub

    Protected Overrides Sub LoadDialogOptions()
        MyBase.LoadDialogOptions()

        _printObsMod = CBool(gDialogOptMgr.GetOption(Me, "PrintObs", "False"))
        _printPoids = CBool(gDialogOptMgr.GetOption(Me, "PrintPoids", "False"))
        _printObsBL = CBool(gDialogOptMgr.GetOption(Me, "PrintObsBL", "False"))
        ' The layout is stored as its integer value and cast back to the enum; the stored default
        ' applies when no value exists yet.
        LastPrintFactOptions = CType(CInt(gDialogOptMgr.GetOption(Me, "LastPrintFactOpt", "2")), FrmPrintFactOptions.PrintFactOption)

        gDialogOptMgr.GetOption(Me, chkPrint, True)
        gDialogOptMgr.GetOption(Me, chkShowColors, False)
        gDialogOptMgr.GetOption(Me, chkCumulModel, False)
    End Sub

End Class
