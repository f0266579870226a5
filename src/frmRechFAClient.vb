' Searches the client invoices and credit notes of the current depot and acts on the rows the user
' checks. A search runs DSRechFactureClient_BeforeFill, which turns the combo boxes, client
' selector and due-date range into filter conditions on the two views dvFactureClient and
' dvFactureClientLibre. FillGrid copies both views into one grid through FilldvGrid, which also
' accumulates the cost and net totals that ComputeTotal later turns into a margin, a gain and a
' balance reduced by unallocated payments. The action buttons work on the checked rows: creating
' payments, printing, mailing PDFs, exporting one merged PDF and sending due-date reminders.
#Region "Imports"
Imports Syvoza.slCommun
Imports Syvoza.slCommun.defs
Imports Syvoza.slTools
Imports Syvoza.slTools.cTools
Imports Syvoza.slBase
Imports Syvoza.slBase.defs
Imports Syvoza.slConnect.defs
Imports Syvoza.slTools.SyvozaMessage
Imports Syvoza.Detail.dtBons2.ERegl
Imports Syvoza.Detail.dtBons2.EClient
Imports C1.Win.C1FlexGrid
Imports Syvoza.slBaseGrid.defs
#End Region
Public Class frmRechFAClient

#Region "Déclaration Constructeur"
	''' <summary>
	''' Each member is paired by position with the entry at the same index in myColList, and code
	''' reads and writes grid cells and columns by these values, so a column added or moved must
	''' change both lists together.
	''' </summary>
	Enum colDef
		sel
		nomClient
		numero
		id
		PAExp
		dateFact
		MntFact
		MntAvoir
		MntHT
		marge
		withEch
        etat
        reglement
        soldeReglement
        libre
        idClient
        mailClient
        type
        qte
        modeRegl
        idModeRegl
        dateEch
        montantEch
        nbrRelances
        derniereRelance
        lastCol
    End Enum
    ''' <summary>
    ''' Column descriptors handed to the base class as ColList at the end of the constructor; the
    ''' order follows colDef member for member, and each entry gives the header text and the value
    ''' type the grid column uses.
    ''' </summary>
    Private myColList As New List(Of cGridColDesc) From { _
     New cGridColDesc("Sel", _
                      cGridColDesc.gridColType.CTBool, 4), _
     New cGridColDesc("Client", _
                      cGridColDesc.gridColType.CTString), _
     New cGridColDesc("Numéro", _
                      cGridColDesc.gridColType.CTString), _
     New cGridColDesc("idFact", _
                      cGridColDesc.gridColType.CTInteger, 1), _
     New cGridColDesc("PAExp", _
                      cGridColDesc.gridColType.CTMoney, 3), _
     New cGridColDesc("Date", _
                      cGridColDesc.gridColType.CTDateTime), _
     New cGridColDesc("Mt. Fact.", _
                      cGridColDesc.gridColType.CTMoney, 2), _
     New cGridColDesc("Mt. Avoir", _
                      cGridColDesc.gridColType.CTMoney, 2), _
     New cGridColDesc("Mt. HT", _
                      cGridColDesc.gridColType.CTMoney, 2), _
     New cGridColDesc("Marge", _
                      cGridColDesc.gridColType.CTDecimal, 1), _
     New cGridColDesc("Ech.", _
                      cGridColDesc.gridColType.CTDecEch), _
     New cGridColDesc("Etat", _
                      cGridColDesc.gridColType.CTString), _
     New cGridColDesc("Réglé", _
                      cGridColDesc.gridColType.CTMoney, 2), _
     New cGridColDesc("Solde", _
                      cGridColDesc.gridColType.CTMoney, 2), _
     New cGridColDesc("Libre", _
                      cGridColDesc.gridColType.CTDecEch), _
     New cGridColDesc("idClient", _
                      cGridColDesc.gridColType.CTInteger, 1), _
     New cGridColDesc("mailClient", _
                      cGridColDesc.gridColType.CTString, 1), _
     New cGridColDesc("type", _
                      cGridColDesc.gridColType.CTInteger, 1), _
     New cGridColDesc("Qte", _
                      cGridColDesc.gridColType.CTQuantity, 3), _
     New cGridColDesc("Mode Regl.", _
                      cGridColDesc.gridColType.CTString), _
     New cGridColDesc("id Mode Regl.", _
                      cGridColDesc.gridColType.CTInteger, 1), _
     New cGridColDesc("Date ech.", _
                      cGridColDesc.gridColType.CTDate, 1), _
     New cGridColDesc("Montant", _
                      cGridColDesc.gridColType.CTMoney, 3), _
     New cGridColDesc("Nbr relances", _
                      cGridColDesc.gridColType.CTInteger, 1), _
     New cGridColDesc("Dernière relance", _
                      cGridColDesc.gridColType.CTDate, 1)}
    ''' <summary>
    ''' Binds the two filter combos and sets the base-class settings for document type, editing and
    ''' the balance columns: invoice amounts count as plus and credit-note amounts as minus.
    ''' lstModesRegl must be filled here because FilldvGrid looks up mode names in it for every row.
    ''' </summary>
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.Grid
        Me.typeBon = TypeBon.facture
        Me.fgAllowEdit = True
        Me.soldeColPlus = colDef.MntFact
        Me.soldeColMoins = colDef.MntAvoir
        Me.totalLabelCol = colDef.dateFact

        cbEtat.DisplayMember = "Value"
        cbEtat.ValueMember = "ID"
        cbEtat.DataSource = listEtatFactureClient

        ' ToDictionary throws if two payment modes share an id; the context is disposed right
        ' after, so the dictionary holds plain copies of id and name.
        Using myDc As New dcReglementDataContext(gDBConfigMgr.cxString)
            lstModesRegl = ( _
             From m In myDc.ModeReglClients _
             Select m.nom, m.id _
            ).ToDictionary(Function(i) i.id, Function(y) y.nom)
        End Using
        ' The -1 entry stands for no filter; DSRechFactureClient_BeforeFill skips the payment-mode
        ' condition when this value is selected.
        lstModesRegl.Add(-1, "<Tous>")
        ' The combo is bound to the ordered key/value pairs, so it shows the Value (name) and
        ' returns the Key (id) as SelectedValue.
        Me.cbModeRegl.DataSource = New BindingSource(lstModesRegl.OrderBy(Function(x) x.Value).ToList(), Nothing)
        Me.cbModeRegl.DisplayMember = "Value"
        Me.cbModeRegl.ValueMember = "Key"
        Me.cbModeRegl.SelectedValue = -1
        Me.tbObs.Visible = False
        Me.lblObs.Visible = False

        MyBase.ColList = myColList
    End Sub
#End Region

    ''' <summary>
    ''' Also switches the split button, so it follows the same enabled state as the base-class
    ''' action buttons.
    ''' </summary>
    Protected Overrides Sub EnableActionButtons(enable As Boolean)
        MyBase.EnableActionButtons(enable)
        btSelectionSplit.Enabled = enable
    End Sub

    ''' <summary>
    ''' Shadows instead of Overrides: the icon is set only when the call is made through a
    ''' frmRechFAClient reference, not through a base-class reference.
    ''' </summary>
    Public Shadows Function ShowDialog() As DialogResult
        SetIcon(My.Resources.Fact_Rech_16)
        Return MyBase.ShowDialog
    End Function

#Region "Override frmRechBase"
    ''' <summary>
    ''' Fills the agent combo before calling the base initialization. The cost-and-margin panel
    ''' starts hidden and its checkbox is shown only to users allowed to see purchase prices.
    ''' </summary>
    Protected Overrides Sub InitializeDialog()
        chkDisplayCA.Visible = Utils.CanViewPA
        chkDisplayCA.Checked = False
        pnlCA.Visible = False
        Dim myAgentList As List(Of Detail.dtBons2.EClient.Agent)
        Using myDc As New EClient.dcClientDataContext(gDBConfigMgr.cxString)
            myAgentList = ( _
             From a As EClient.Agent In myDc.Agent _
              Order By a.nom
            ).ToList
            ' An agent with id -1 goes first as the no-filter choice that the BeforeFill handler
            ' checks for.
            myAgentList.Insert(0, New EClient.Agent With {.id = -1, .nom = "<Tous>"})
        End Using
        cbAgent.DisplayMember = "nom"
        cbAgent.ValueMember = "id"
        cbAgent.DataSource = myAgentList
        MyBase.InitializeDialog()
    End Sub

    Protected Overrides Sub PostInitializeDialog()
        MyBase.PostInitializeDialog()
    End Sub

    ''' <summary>
    ''' The due-date and due-amount columns are shown only when the due-date filter is on; their
    ''' values are still filled on every search.
    ''' </summary>
    Protected Overrides Function PreProcessSearch() As Boolean
        fgResult.Cols(colDef.dateEch).Visible = chkFilterEch.Checked
        fgResult.Cols(colDef.montantEch).Visible = chkFilterEch.Checked
        Return MyBase.PreProcessSearch()
    End Function
    ''' <summary>
    ''' Signed totals for the last search: FillGrid resets them, FilldvGrid adds every row,
    ''' including rows whose own cost and margin cells stay empty, and ComputeTotal reads them.
    ''' Credit notes subtract because they are added with sign -1.
    ''' </summary>
    Dim totalPAExp, totalMontantHT As Double
    ''' <summary>
    ''' Clearing and refilling the dataset raises BeforeFill, which rebuilds all filter conditions
    ''' from the current controls. The result is the number of source rows in both views; when the
    ''' due-date filter is off, FilldvGrid skips repeated invoice ids, so the grid may hold fewer
    ''' rows than this.
    ''' </summary>
    Protected Overrides Function FillGrid() As Integer
        totalPAExp = 0.0
        totalMontantHT = 0.0
        BeginDatabaseSearch()
        DSRechFactureClient.Clear()
        DSRechFactureClient.Fill()
        If dvFactureClient.Count + dvFactureClientLibre.Count = 0 Then
            Return 0
        Else
            EndDatabaseSearch()
            FilldvGrid(dvFactureClient)
            FilldvGrid(dvFactureClientLibre)
            ' The grid holds the rows of both views, so it is sorted by date and then number to
            ' merge them into one sequence.
            fgResult.Sort(SortFlags.Ascending, colDef.dateFact, colDef.numero)
            Return dvFactureClient.Count + dvFactureClientLibre.Count
        End If
    End Function

    ''' <summary>
    ''' Appends one grid row per source row of the view and adds to the running totals. checkedIds
    ''' is local to each call, so repeated ids are only detected within one view. The context opened
    ''' here serves the payment lookups for unpaid rows, one query per such row.
    ''' </summary>
    Private Sub FilldvGrid(dv As C1.Data.C1DataView)
        Dim i As Integer
        Dim newRow As Row
        Dim exp, mont, montHT As Double
        Dim isLibre As Boolean
        Dim sign As Integer = 1
        Dim checkedIds As New List(Of Integer)
        Dim myDc = New dcReglementDataContext(gDBConfigMgr.cxString)
        For i = 0 To dv.Count - 1
            ' i / dv.Count is a floating-point division in VB, so the fraction runs from 0 up to
            ' just below 1.
            StepProgressBar(i / dv.Count)
            With dv(i)
                Dim idFact = CInt(.Item("id"))
                ' Without the due-date filter, an invoice that comes back once per due date keeps
                ' only its first row; with the filter on, every due-date row stays so each
                ' instalment can be paid or reminded on its own.
                If Not chkFilterEch.Checked And checkedIds.Contains(idFact) Then Continue For
                checkedIds.Add(idFact)
                newRow = fgResult.Rows.Add()
                ' A row is treated as the regular kind only when qtt is exactly -1; every other
                ' quantity marks it with the libre flag, which selects FrmDetailFaLibre later.
                isLibre = CDec(.Item("qtt")) <> -1
                newRow(colDef.sel) = False
                newRow(colDef.id) = idFact
                newRow(colDef.numero) = .Item("numero")
                newRow(colDef.dateFact) = .Item("dateFact")
                newRow(colDef.nomClient) = .Item("nomDest")
                newRow(colDef.type) = .Item("type")
                ' An unknown or null mode id throws here and is ignored, leaving both payment-mode
                ' cells empty for that row.
                Try
                    newRow(colDef.modeRegl) = lstModesRegl(CInt(.Item("modeRegl")))
                    newRow(colDef.idModeRegl) = .Item("modeRegl")
                Catch e As Exception

                End Try
                newRow(colDef.dateEch) = .Item("dateEch")
                newRow(colDef.montantEch) = .Item("montantEch")
                exp = .Item("totalPAExpediteur")
                mont = .Item("montant")
                montHT = .Item("montantHT")

                ' Invoices put their amount in MntFact with sign 1; any other type is a credit
                ' note whose unsigned amount goes in MntAvoir with sign -1. MntHT and PAExp are
                ' stored signed, so the totals subtract credit notes.
                If CInt(.Item("type")) = TypeFact.facture Then
                    newRow(colDef.MntFact) = mont
                    sign = 1
                Else
                    newRow(colDef.MntAvoir) = mont
                    sign = -1
                End If
                newRow(colDef.MntHT) = montHT * sign
                If Not isLibre Then
                    newRow(colDef.PAExp) = exp * sign
                    ' Margin is the ratio net amount over cost, computed from unsigned values, so
                    ' a credit note shows a positive margin. Example: montHT 150 and exp 100 give
                    ' 1.5; a cost of 0 gives 0 instead of dividing by zero.
                    newRow(colDef.marge) = CV.CMoney(If(exp = 0, 0.0, CV.CMoney(montHT / exp)))
                End If
                totalMontantHT += montHT * sign
                totalPAExp += exp * sign
                ' A paid document counts its whole signed amount as settled and leaves no balance.
                If CByte(.Item("etat")) = EtatFactureClient.payee Then ' Facture réglée
                    newRow(colDef.reglement) = mont * sign
                    newRow(colDef.soldeReglement) = 0
                Else
                    ' Sums the allocations recorded against this invoice; the cast to Double? lets
                    ' an empty set sum to Nothing, which becomes 0. Example: an invoice of 1000
                    ' with 400 allocated shows 400 settled and 600 due; a credit note of 200 with
                    ' 50 allocated shows 50 settled and -150 due.
                    Dim allocated = myDc.Regl_Facts.Where(Function(x) x.idFact = idFact).Sum(Function(x) CType(x.montant, Double?)).GetValueOrDefault()
                    newRow(colDef.reglement) = allocated
                    newRow(colDef.soldeReglement) = (mont - allocated) * sign
                End If
                newRow(colDef.idClient) = .Item("idDest")
                newRow(colDef.mailClient) = .Item("emailFacturation")
                newRow(colDef.qte) = .Item("quantite")
                newRow(colDef.withEch) = .Item("ech")
                newRow(colDef.libre) = isLibre
                ' States outside the three listed ones leave the Etat cell empty;
                ' SendRelanceSelection treats any cell other than "N" as settled.
                Select Case CByte(.Item("etat"))
                    Case EtatFactureClient.nonAffectee
                        newRow(colDef.etat) = "N"
                    Case EtatFactureClient.payee
                        newRow(colDef.etat) = "R"
                    Case EtatFactureClient.enPortefeuille
                        newRow(colDef.etat) = "P"
                End Select
                newRow(colDef.nbrRelances) = .Item("nbrRelances")
                newRow(colDef.derniereRelance) = .Item("dateDerniereRelance")
            End With
        Next
        myDc.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the base totals first, then replaces the margin total with the ratio of the summed
    ''' totals rather than a sum of row ratios. Example: totals of 3000 net and 2000 cost give a
    ''' margin of 1.5 and a gain of 1000.
    ''' </summary>
    Protected Overrides Sub ComputeTotal()
        MyBase.ComputeTotal()
        fgResult(totalRow, colDef.marge) = If(totalPAExp = 0, 0.0, totalMontantHT / totalPAExp)
        Me.lblSoldeHT.Text = String.Format("Montant H.T.: {0:C} ", totalMontantHT)
        Me.lblGain.Text = String.Format("Gain: {0:C} ", totalMontantHT - totalPAExp)
        lblSolde.Value = CDbl(fgResult(totalRow, colDef.soldeReglement))
        'On prend en compte le surplus de règlements en avoir (payés par des dépots pour ce client)
        Me.tTip.SetToolTip(lblSolde, "")
        Using myDc = New dcReglementDataContext(gDBConfigMgr.cxString)
            ' Left join of payments to their allocations: a payment with n allocations gives n
            ' rows that all carry the same allocated sum, and Distinct folds them into one.
            ' Example: a payment of 500 allocated 200 and 100 gives one row with 300 allocated, so
            ' 200 is unallocated. Payments with no allocation count as 0 allocated.
            Dim groupedPayments = (From r In myDc.Reglement
                                  Group Join f In myDc.Regl_Facts On r.id Equals f.idRegl Into reglFact = Group
                                  From ff In reglFact.DefaultIfEmpty
                                  Select r.id,
                                         r.idClient,
                                         r.montant,
                                         allocated = If(ff Is Nothing,
                                                   0D,
                                                   reglFact.Sum(Function(x) CDec(x.montant)))).Distinct

            ' Only the client selection narrows these payments; the state, agent, mode, date and
            ' depot filters of the search are not applied to them.
            If Not gClientSelector.AllElemSelected Then
                Dim ids As New List(Of Integer)
                For i = 0 To gClientSelector.SelectedElemList().Count - 1
                    ids.Add(CInt(gClientSelector.SelectedElemList().Item(i)("id")))
                Next
                groupedPayments = From g In groupedPayments Where ids.Contains(g.idClient)
            End If
            ' Count() is used as a Boolean, so any non-zero count adjusts the balance.
            If groupedPayments.Count() Then
                Dim unallocated = groupedPayments.Sum(Function(r) r.montant) - groupedPayments.Sum(Function(r) r.allocated)
                Me.tTip.SetToolTip(lblSolde, String.Format("Inclus le solde des règlements: {0:c}", unallocated))
                ' Money already paid but not yet allocated to an invoice lowers the displayed
                ' balance; the tooltip shows the amount taken off.
                lblSolde.Value = CDbl(lblSolde.Value) - unallocated
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Group node rows in tree mode do not open a document. The detail form is chosen by the libre
    ''' flag, and an OK result reruns the search so edited amounts and states show.
    ''' </summary>
    Protected Overrides Sub ZoomGrid(ByVal gridRow As Row)
        If isTreeMode AndAlso gridRow.IsNode Then Exit Sub
        If CBool(gridRow(colDef.libre)) = True Then
            Using newFrm As New FrmDetailFaLibre()
                If newFrm.ShowDialog(gridRow(colDef.id), AutoPrintMode.none) = DialogResult.OK Then ProcessStartSearch()
            End Using
        Else
            Using newFrm As New FrmDetailFa()
                If newFrm.ShowDialog(gridRow(colDef.id), AutoPrintMode.none) = DialogResult.OK Then ProcessStartSearch()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Credit-note rows have MntFact empty, so the logged amount falls back to MntAvoir; it is
    ''' unsigned in both cases.
    ''' </summary>
    Protected Overrides Sub WriteDeleteLog(ByVal row As Integer)
        Dim gridRow As Row = fgResult.Rows(row)
        Dim mont As Double
        If gridRow(colDef.MntFact) Is Nothing Then
            mont = CDbl(gridRow(colDef.MntAvoir))
        Else
            mont = CDbl(gridRow(colDef.MntFact))
        End If
        Utils.LogOperation(gIdDepot, String.Format("Effacement {0} N°{1} du {2:dd/MM/yy} ({3})",
              CV.TypeBonText(CInt(gridRow(colDef.type))),
              gridRow(colDef.numero), gridRow(colDef.dateFact),
              gridRow(colDef.nomClient)), mont,
              CDec(gridRow(colDef.qte)), TypeOperation.Deletion, gridRow(colDef.id), False, False)
    End Sub

    ''' <summary>
    ''' After the base regroups, each node row's margin is recomputed from that node's own MntHT and
    ''' PAExp cells; an empty cell converts to 0 through CDbl, and a zero cost gives a margin of 0.
    ''' </summary>
    Protected Overrides Sub ChangeGrouping()
        MyBase.ChangeGrouping()
        If chkGroup.Checked Then
            Dim i As Integer

            For i = firstDataRow To lastDataRow
                If fgResult.Rows(i).IsNode Then
                    fgResult(i, colDef.marge) = CV.CMoney(If(CDbl(fgResult(i, colDef.PAExp)) = 0, 0.0, CDbl(fgResult(i, colDef.MntHT)) / CDbl(fgResult(i, colDef.PAExp))))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The panel and the margin column need both the checkbox and the purchase-price permission.
    ''' </summary>
    Private Sub DisplayCAInfo(ByVal show As Boolean)
        Me.pnlCA.Visible = show AndAlso Utils.CanViewPA()
        Me.fgResult.Cols(colDef.marge).Visible = show AndAlso Utils.CanViewPA()
    End Sub

#End Region

#Region "Règlement"
    ''' <summary>
    ''' Creates one payment per distinct checked invoice: the amount and cash-in date are the due
    ''' amount and due date of the first checked row for that invoice, and a single allocation links
    ''' the whole amount to it. When that amount equals the row's remaining balance the invoice is
    ''' marked paid, e.g. a balance of 600 and a due amount of 600; with 300 it stays unpaid.
    ''' </summary>
    Private Sub GenerateReglement()
        If Not HasRowChecked() Then
            SyvozaMessage.Show("Vous devez au moins sélectionner un bon.", "Règlements")
            Return
        End If
        Dim checkedIds As New List(Of Integer)
        Dim addCount As Integer = 0
        Using myDc As New dcReglementDataContext(gDBConfigMgr.cxString)
            For Each bon As Row In CheckedRows()
                Dim idBon = CInt(bon.Item(colDef.id))
                ' Several due-date rows of one invoice can be checked; only the first creates a
                ' payment.
                If checkedIds.Contains(idBon) Then
                    Continue For
                End If
                checkedIds.Add(idBon)
                Dim newReglement As New Syvoza.Detail.dtBons2.ERegl.Reglement
                With newReglement
                    .dateSaisie = Now.Date
                    .idClient = bon.Item(colDef.idClient)
                    .montant = bon.Item(colDef.montantEch)
                    .idModeRegl = bon.Item(colDef.idModeRegl)
                    .dateEncaissement = bon.Item(colDef.dateEch)
                    .Regl_Fact.Add(New Syvoza.Detail.dtBons2.ERegl.Regl_Fact With {.idFact = idBon,
                                                                                   .montant = bon.Item(colDef.montantEch)})
                    myDc.Reglement.InsertOnSubmit(newReglement)
                    addCount += 1
                    If CDec(bon.Item(colDef.montantEch)) = CDec(bon.Item(colDef.soldeReglement)) Then
                        myDc.FactureAvoir.First(Function(x) x.id = CInt(bon.Item(colDef.id))).etat = EtatFactureClient.payee
                    End If
                End With
            Next
            ' All payments and state changes are sent in this one SubmitChanges call, after the
            ' loop; the search then reruns to show the new settled amounts.
            myDc.SubmitChanges()
        End Using
        SyvozaMessage.Show(String.Format("{0} règlements ont été créés", addCount), "Règlements")
        ProcessStartSearch()
    End Sub

    ''' <summary>
    ''' Each row is rendered to StartupPath\Data\{client}_{number}.pdf, the characters that a file
    ''' name cannot hold in {client} made "_". Files are grouped by address, so each address gets
    ''' one mail with all its attachments.
    ''' </summary>
    Private Sub SendMailSelection()
        ' Maps each recipient address, compared as an exact string, to the PDF paths to attach for
        ' it.
        Dim ls As New Dictionary(Of String, List(Of String))

        For Each bon As Row In CheckedRows()
            Dim psMailFileName As String
            psMailFileName = String.Format("{0}\Data\{1}_{2}.pdf",
                                           Application.StartupPath,
                                           String.Join("_", CStr(bon.Item(colDef.nomClient)).Split(IO.Path.GetInvalidFileNameChars().Concat("\").ToArray())),
                                           bon.Item(colDef.numero))

            Dim destinataire As String = bon.Item(colDef.mailClient).ToString()
            If ls.ContainsKey(destinataire) Then
                ls(destinataire).Add(psMailFileName)
            Else
                ls.Add(destinataire, New List(Of String) From {psMailFileName})
            End If

            ' Each document is rendered through its detail form in PDF mode; regular invoices use
            ' the Model print option so no options dialog is needed per row.
            If CBool(bon.Item(colDef.libre)) Then
                Using newFrm As New FrmDetailFaLibre
                    newFrm.OutputFile = psMailFileName
                    newFrm.SkipPrintOpt = True
                    newFrm.ShowDialog(bon.Item(colDef.id), AutoPrintMode.pdfoutput)
                End Using
            Else
                Using newFrm As New FrmDetailFa()
                    newFrm.LastPrintFactOptions = FrmPrintFactOptions.PrintFactOption.Model
                    newFrm.OutputFile = psMailFileName
                    newFrm.ShowDialog(bon.Item(colDef.id), AutoPrintMode.pdfoutput)
                End Using
            End If
        Next
        ' Nothing from SendMailsWithAttachements leads to no message at all, an empty string means
        ' every mail went out, and any other text is shown as the error details.
        Dim errorString = cMailSend.SendMailsWithAttachements(ls, _defaultMailSubject, _defaultMailMessage)
        If Not errorString Is Nothing Then
            If errorString.Length = 0 Then
                SyvozaMessage.Show("Les factures ont été envoyées avec succès", "Envoi des factures", SyvozaMessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Using frm As New frmExtendedMessage
                    frm.AddLine(errorString, frmExtendedMessage.MessageLevel.ErrorLevel)
                    frm.ShowDialog("Envoi des factures", "Erreur lors de l'envoi de factures")
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prints every checked row. The options chosen on one regular invoice are handed to the next,
    ''' so the user's choice on the first one is reused; starting from CancelPrint and getting
    ''' CancelPrint back after any form stops the whole run. Rows with the libre flag print without
    ''' an options step.
    ''' </summary>
    Private Sub PrintSelection()
        Dim nextPrintOpts As FrmPrintFactOptions.PrintFactOption = FrmPrintFactOptions.PrintFactOption.CancelPrint
        For Each bon As Row In CheckedRows()
            If CBool(bon.Item(colDef.libre)) Then
                Using newFrm As New FrmDetailFaLibre
                    newFrm.SkipPrintOpt = True
                    newFrm.ShowDialog(bon.Item(colDef.id), AutoPrintMode.automaticprint)
                End Using
            Else
                Using newFrm As New FrmDetailFa()
                    newFrm.LastPrintFactOptions = nextPrintOpts
                    newFrm.ShowDialog(bon.Item(colDef.id), AutoPrintMode.automaticprint)

                    nextPrintOpts = newFrm.LastPrintFactOptions
                    If nextPrintOpts = FrmPrintFactOptions.PrintFactOption.CancelPrint Then
                        Return
                    End If
                End Using
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends one reminder mail per recipient address, each listing all of that recipient's checked
    ''' rows, then raises the reminder count of each invoice whose mail went out.
    ''' </summary>
    Private Sub SendRelanceSelection()
        ' The due-date filter is required because the reminder table reads each row's due date and
        ' due amount.
        If Not chkFilterEch.Checked Then
            SyvozaMessage.Show("Vous devez filtrer par échéance afin de faire apparaître les dates d'échéances", "Relances factures clients")
            Return
        End If
        If CountCheckedRows() = 0 Then
            SyvozaMessage.Show("Vous devez cocher au moins une facture", "Relances factures clients")
            Return
        End If
        ' On the first row whose state is not "N" the user is asked once; any answer other than No
        ' goes on with every checked row, and No cancels the whole send.
        For Each bon As Row In CheckedRows()
            If CStr(bon.Item(colDef.etat)) <> "N" Then
                If SyvozaMessage.Show("Il y a au moins une facture réglée parmi les factures sélectionnées.",
                                  "Êtes-vous sur de vouloir effectuer une relance ?", "Relance facture",
                                  SyvozaMessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.No Then
                    Exit For
                Else
                    Return
                End If
            End If
        Next
        Using frm = New frmMailContent
            frm.Subject = _defaultRelanceSubject
            frm.Message = _defaultRelanceMessage
            ' The dialog reopens until the message holds the [tableau] marker or the user cancels.
            ' Subject and message are kept only once valid, and SaveDialogOptions persists them.
            Do
                If frm.ShowDialog() = DialogResult.Cancel Then Return
                If frm.Message.Contains("[tableau]") Then
                    _defaultRelanceSubject = frm.Subject
                    _defaultRelanceMessage = frm.Message
                    Exit Do
                Else
                    SyvozaMessage.Show("Vous devez entrer le mot clé [tableau] dans votre message à l'emplacement des données de relance.", "Message de relance")
                End If
            Loop
        End Using
        ' Groups grid row indices by mail address and collects each invoice id once; an id stays
        ' in ids only while no mail carrying it has failed.
        Dim mails = New Dictionary(Of String, List(Of Integer))
        Dim ids = New List(Of Integer)
        For Each bon As Row In CheckedRows()
            Dim mail = bon.Item(colDef.mailClient).ToString()
            If mails.ContainsKey(mail) Then
                mails(mail).Add(bon.Index)
            Else
                mails.Add(mail, New List(Of Integer) From {bon.Index})
            End If
            Dim id = CInt(bon.Item(colDef.id))
            If Not ids.Contains(id) Then ids.Add(id)
        Next
        Dim s = ""
        For Each mail In mails.Keys
            Dim ind = mails(mail).First()
            Dim cl = CStr(fgResult.Item(ind, colDef.nomClient))
            Dim hasError = False
            If Not IsEmail(mail) Then
                s += String.Format("Envoi du mail à {0} : mail invalide ({1})", cl, mail) + vbCrLf
                hasError = True
            Else

                'Tableau
                Dim tableauRelance = New System.Text.StringBuilder()
                For Each indFac In mails(mail)
                    Dim fact = fgResult.Rows(indFac)
                    ' Days since the due date: a date due 10 days ago gives 10, and a date still
                    ' to come gives a negative count.
                    Dim nbrEch As Integer = (Now.Date - CDate(fact.Item(colDef.dateEch))).Days
                    ' A negative net amount marks a credit note, so the block is titled Avoir
                    ' instead of Facture.
                    If CDbl(fact.Item(colDef.MntHT)) >= 0.0 Then
                        tableauRelance.AppendLine(String.Format("<u>Facture {0} N° {1} du {2:d}</u>:", fact.Item(colDef.nomClient), fact.Item(colDef.numero), fact.Item(colDef.dateFact)))
                    Else
                        tableauRelance.AppendLine(String.Format("<u>Avoir {0} N° {1} du {2:d}</u>:", fact.Item(colDef.nomClient), fact.Item(colDef.numero), fact.Item(colDef.dateFact)))
                    End If
                    tableauRelance.AppendLine(String.Format("&nbsp;&nbsp;Échue le {0:d} ({1} jours)", fact.Item(colDef.dateEch), nbrEch))
                    tableauRelance.AppendLine(String.Format("&nbsp;&nbsp;Montant TTC: <b>{0:c}</b>", fact.Item(colDef.montantEch)))
                    tableauRelance.AppendLine()
                Next
                ' Line breaks are turned into <br> after the table is inserted, so both the
                ' template lines and the table lines break in the HTML body; CrLf is replaced
                ' before Lf so a Windows line break becomes one tag, not two.
                Dim msgFull As String = _defaultRelanceMessage.Replace("[tableau]", tableauRelance.ToString()).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>")
                ' A non-Nothing result is an error whose Message goes into the report; Nothing
                ' means the mail was sent.
                Dim r = cMailSend.SendMail(mail, _defaultRelanceSubject, msgFull, Nothing, "", True)
                If Not r Is Nothing Then
                    s += String.Format("Envoi du mail à {0} échoué:", cl) + vbCrLf
                    s += r.Message + vbCrLf
                    hasError = True
                End If
            End If
            'Enregistrement du nombre de relances et de la date
            If hasError Then
                For Each ind In mails(mail)
                    Dim idF = CInt(fgResult(ind, colDef.id))
                    If ids.Contains(idF) Then ids.Remove(idF)
                Next
            End If
        Next
        If s.Length = 0 Then 'Pas d'erreur
            SyvozaMessage.Show("Les relances ont été envoyées avec succès", "Envoi des relances", SyvozaMessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Using frm = New frmExtendedMessage
                frm.AddLine(s, frmExtendedMessage.MessageLevel.ErrorLevel)
                frm.ShowDialog("Envoi des relances", "Erreur lors de l'envoi de relances")
            End Using
        End If
        ' Reminder counters are updated for the remaining ids after the report is shown, one
        ' stored-procedure call per invoice.
        Using dc = New dcReglementDataContext(gDBConfigMgr.cxString)
            For Each id In ids
                dc.UpdateFactRelance(id)
            Next
        End Using
    End Sub

    Protected Overrides Function GetTextReportHeader() As String
        Return "Liste des factures et avoirs clients"
    End Function

    ''' <summary>
    ''' With the cost view on, a header table with quantity, net amount, margin and gain is prepared
    ''' before the base class prints the grid.
    ''' </summary>
    Protected Overrides Sub PostPrintGrid()
        If Me.chkDisplayCA.Checked Then
            infoTable = cp.PrepareHeaderTable()
            infoTable.Cells(0, 0).Text = "Quantité: " & CInt(fgResult(totalRow, colDef.qte))
            infoTable.Cells(1, 0).Text = lblSoldeHT.Text
            infoTable.Cells(0, 1).Text = "Marge: " & CV.CMoney(fgResult(totalRow, colDef.marge))
            infoTable.Cells(1, 1).Text = lblGain.Text
        End If
        MyBase.PostPrintGrid()
    End Sub

    Private Sub chkDisplayCA_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDisplayCA.CheckedChanged
        DisplayCAInfo(chkDisplayCA.Checked)
    End Sub


    Private Sub chkDisplayRelance_CheckedChanged(sender As Object, e As EventArgs) Handles chkDisplayRelance.CheckedChanged
        Me.fgResult.Cols(colDef.nbrRelances).Visible = chkDisplayRelance.Checked
        Me.fgResult.Cols(colDef.derniereRelance).Visible = chkDisplayRelance.Checked
    End Sub

    ''' <summary>
    ''' Only enables the date range control; its interval becomes a filter condition at the next
    ''' search through BeforeFill.
    ''' </summary>
    Private Sub chkFilterEch_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilterEch.CheckedChanged
        Me.UcDateEcheance.Enabled = chkFilterEch.Checked
    End Sub

    ''' <summary>
    ''' A new payment-mode filter means the shown rows no longer match the criteria, so the action
    ''' buttons are switched off.
    ''' </summary>
    Private Sub cbModeRegl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbModeRegl.SelectedIndexChanged
        EnableActionButtons(False)
    End Sub

#End Region

    Private Sub btGenerateReglement_Click(sender As System.Object, e As System.EventArgs) Handles btGenerateReglement.Click
        GenerateReglement()
    End Sub

    Private Sub btSendMailSelection_Click(sender As Object, e As EventArgs) Handles btSendMailSelection.Click
        SendMailSelection()
    End Sub

    Private Sub btSendRelanceSelection_Click(sender As Object, e As EventArgs) Handles btSendRelanceSelection.Click
        SendRelanceSelection()
    End Sub

    Private Sub btPrintSelection_Click(sender As System.Object, e As System.EventArgs) Handles btPrintSelection.Click
        PrintSelection()
    End Sub

#Region "ExportToPdf"
    ''' <summary>
    ''' Renders each checked invoice once to a temporary PDF, merges them in grid order, then
    ''' deletes the temporary files in Finally. This also happens on cancel, since Exit Sub inside
    ''' Try still runs Finally.
    ''' </summary>
    Private Sub ExportSelectionToPdf()

        ' Counts every checked row, including repeated invoice ids that the loop skips, so the
        ' progress total can be larger than the last index shown.
        Dim nPrintedBons As Integer = CountCheckedRows()
        If nPrintedBons = 0 Then
            SyvozaMessage.Show("Vous devez au moins sélectionner un bons.", "Exportation de bons")
            Exit Sub
        End If

        Dim psOutputFile As String = GetSaveFileName("Fichier PDF (*.pdf)|*.pdf", "Fichier de destination")
        ' Nothing from the save dialog means the user cancelled.
        If psOutputFile Is Nothing Then Exit Sub

        Dim tmpFileList As New Dictionary(Of String, String)

        Dim idRow As String = ""
        Dim idx As Integer = 0
        Dim outputFile As String
        Dim myStatusFrm As New frmStatus
        Dim exportedIds As New HashSet(Of Integer)
        Try
            For R As Integer = firstDataRow To lastDataRow
                If CBool(fgResult(R, colDef.sel)) Then
                    ' The same invoice can appear on several due date rows; only the first checked
                    ' row is exported.
                    If Not exportedIds.Add(CInt(fgResult(R, colDef.id))) Then Continue For
                    idx += 1

                    If CBool(fgResult(R, colDef.libre)) Then
                        Using newFrm As New FrmDetailFaLibre
                            newFrm.SkipPrintOpt = True
                            ' Setting OutputFile to Nothing lets the detail form choose the
                            ' temporary file, whose path is read back after ShowDialog.
                            newFrm.OutputFile = Nothing
                            newFrm.ShowDialog(fgResult(R, colDef.id), AutoPrintMode.pdfoutput)
                            ' Exit Sub here still runs Finally, which disposes the status form and
                            ' deletes the files made so far.
                            If newFrm.PrintCanceled Then Exit Sub
                            outputFile = newFrm.OutputFile
                        End Using
                    Else
                        Using newFrm As New FrmDetailFa()
                            newFrm.LastPrintFactOptions = FrmPrintFactOptions.PrintFactOption.Model
                            newFrm.OutputFile = Nothing
                            newFrm.ShowDialog(fgResult(R, colDef.id), AutoPrintMode.pdfoutput)
                            If newFrm.PrintCanceled Then Exit Sub
                            outputFile = newFrm.OutputFile
                        End Using
                    End If
                    myStatusFrm.Show(String.Format("Impression en cours {0} / {1} ...", idx,
                                                   nPrintedBons))

                    ' The invoice number keys the merged parts; an empty number falls back to the
                    ' running index.
                    idRow = CStr(fgResult(R, colDef.numero))
                    If String.IsNullOrEmpty(idRow) Then
                        idRow = idx.ToString
                    End If

                    ' Two selected invoices with the same number make Add throw, which is rethrown
                    ' as a SyvozaException.
                    tmpFileList.Add(idRow, outputFile)
                End If
            Next

            myStatusFrm.Show("Création du fichier final ...")
            cPDFTools.MergeFiles(tmpFileList, psOutputFile)
        Catch ex As Exception
            myStatusFrm.Hide()
            Throw New cTools.SyvozaException("Erreur lors de la génération du pdf", ex)
        Finally
            myStatusFrm.Dispose()
            For Each file As String In tmpFileList.Values
                If IO.File.Exists(file) Then
                    IO.File.Delete(file)
                End If
            Next
        End Try
    End Sub

    ''' <summary>
    ''' The first custom menu entry of the base dialog runs the merged PDF export.
    ''' </summary>
    Protected Overrides Sub HandleCustomMenu1()
        ExportSelectionToPdf()
    End Sub

    ''' <summary>
    ''' Rebuilds all filter conditions at each fill, adding each one to both views so they stay in
    ''' step. A value of -1 in the state, agent or mode combo adds no condition.
    ''' </summary>
    Private Sub DSRechFactureClient_BeforeFill(sender As Object, e As C1.Data.FillEventArgs) Handles DSRechFactureClient.BeforeFill
        Dim elemQuery As String = gClientSelector.BuildElemFilter("idDest")
        ' The client filter text is used as a Boolean through its length, so an empty filter adds
        ' nothing.
        If elemQuery.Length Then
            e.Filter.Add(New C1.Data.FilterCondition(Me.DSRechFactureClient, Me.dvFactureClient.TableViewName, elemQuery))
            e.Filter.Add(New C1.Data.FilterCondition(Me.DSRechFactureClient, Me.dvFactureClientLibre.TableViewName, elemQuery))
        End If
        If CInt(Me.cbEtat.SelectedValue) <> -1 Then
            e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClient.TableViewName, "etat = " & CInt(Me.cbEtat.SelectedValue)))
            e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClientLibre.TableViewName, "etat = " & CInt(Me.cbEtat.SelectedValue)))

        End If

        If CInt(Me.cbAgent.SelectedValue) <> -1 Then
            e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClient.TableViewName, "idAgent = " & CInt(Me.cbAgent.SelectedValue)))
            e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClientLibre.TableViewName, "idAgent = " & CInt(Me.cbAgent.SelectedValue)))

        End If
        If CInt(Me.cbModeRegl.SelectedValue) <> -1 Then
            e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClient.TableViewName, "modeRegl = " & CInt(Me.cbModeRegl.SelectedValue)))
            e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClientLibre.TableViewName, "modeRegl = " & CInt(Me.cbModeRegl.SelectedValue)))

        End If
        If chkFilterEch.Checked Then
            e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClient.TableViewName, Me.UcDateEcheance.SearchInterval("dateEch")))
            e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClientLibre.TableViewName, Me.UcDateEcheance.SearchInterval("dateEch")))
        End If
        ' Every search is limited to the current depot, whatever the other filters.
        e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClient.TableViewName, "idMag = " & gIdDepot))
        e.Filter.Add(New C1.Data.FilterCondition(DSRechFactureClient, Me.dvFactureClientLibre.TableViewName, "idMag = " & gIdDepot))


    End Sub
#End Region

#Region "Options enregistrées"

    ''' <summary>
    ''' Templates kept between sessions through LoadDialogOptions and SaveDialogOptions; the mail
    ''' pair is only read here, while the reminder pair is also replaced by SendRelanceSelection
    ''' once a valid message is entered.
    ''' </summary>
    Dim _defaultMailSubject As String = ""
	Dim _defaultMailMessage As String = ""
	Dim _defaultRelanceSubject As String = ""
	Dim _defaultRelanceMessage As String = ""


	Protected Overrides Sub SaveDialogOptions()
		MyBase.SaveDialogOptions()
		gDialogOptMgr.SetOption(Me, "DefaultMailSubject", _defaultMailSubject)
		gDialogOptMgr.SetOption(Me, "DefaultMailMessage", _defaultMailMessage)
		gDialogOptMgr.SetOption(Me, "DefaultRelanceSubject", _defaultRelanceSubject)
		gDialogOptMgr.SetOption(Me, "DefaultRelanceMessage", _defaultRelanceMessage)
	End Sub

	Protected Overrides Sub LoadDialogOptions()
		MyBase.LoadDialogOptions()
		_defaultMailSubject = gDialogOptMgr.GetOption(Me, "DefaultMailSubject", "")
		_defaultMailMessage = gDialogOptMgr.GetOption(Me, "DefaultMailMessage", "")
		_defaultRelanceSubject = gDialogOptMgr.GetOption(Me, "DefaultRelanceSubject", "")
		_defaultRelanceMessage = gDialogOptMgr.GetOption(Me, "DefaultRelanceMessage", "")
	End Sub

#End Region

    ''' <summary>
    ''' Payment-mode names by id, filled in the constructor with an extra -1 entry for no filter.
    ''' </summary>
    Dim lstModesRegl As Dictionary(Of Integer, String)
 
    ''' <summary>
    ''' Choices for the state combo, bound in the constructor; field initializers run before the
    ''' constructor body, so the array already exists then. -1 means every state.
    ''' </summary>
    Private listEtatFactureClient As ListItem() = {
    New ListItem("<Tous>", -1),
    New ListItem("Non réglée", CInt(EtatFactureClient.nonAffectee)),
    New ListItem("Réglée", CInt(EtatFactureClient.payee)),
    New ListItem("En portefeuille", CInt(EtatFactureClient.enPortefeuille))
  }

End Class
