' Searches invoices and credit notes and lists them in a grid, on top of the shared search form it
' inherits from. The constructor tells the base form which columns hold the id, number, atypical
' flag and balance amounts, and binds the state combo. The plain ShowDialog opens the general
' "RechFacture" view. The overload opens "RechFactureEch" for one store and a third of a month,
' with the filter controls locked. Each search adds its filters in DSRechFA_BeforeFill, and
' FillGrid then copies the loaded rows into fgResult.
Imports Syvoza.slCommun
Imports Syvoza.slBaseGrid
Imports Syvoza.slTools
Imports Syvoza.slBase

Public Class frmRechFA
    Inherits slBons.frmRechBon

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        Me.szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.Grid

        ' These settings are column indexes from colDef, so the base form reads the id, number,
        ' amounts and label from the grid columns declared below.
        typeBon = slBase.TypeBon.clientFact
        modeBon = ModeBon.detail
        Me.colId = colDef.id
        Me.colNumBon = colDef.numero
        Me.colAtypique = colDef.isAty
        Me.fgAllowEdit = True
        soldeColPlus = colDef.totalFact
        soldeColMoins = colDef.totalAvoir
        totalLabelCol = colDef.dateFact

        Me.ColList = myColList

        Me.tbObs.Visible = False
        Me.lblObs.Visible = False

        Me.RequiredAccess = UserAccess.admin

        ' DisplayMember and ValueMember are set before DataSource, so SelectedValue returns the ID
        ' (-1, 0 or 2) that DSRechFA_BeforeFill turns into a filter.
        Me.cbEtat.DisplayMember = "Value"
        Me.cbEtat.ValueMember = "ID"
        Me.cbEtat.DataSource = listEtatFactureClient

    End Sub

#End Region

    ''' <summary>
    ''' Each value is a grid column index and must follow the order of myColList. There are 15
    ''' entries, so lastCol equals 15, the column count.
    ''' </summary>
    Enum colDef
        selection = 0
        numero
        id
        nomMagasin
        dateFact
        nomFourn
        totalFact
        totalAvoir
        withEch
        isAty
        isReglee
        isInt
        idFourn
        idMag
        type
        lastCol
    End Enum

    ''' <summary>
    ''' The entries must keep the colDef order, because FillGrid writes cells through colDef
    ''' indexes.
    ''' </summary>
    Private myColList As New List(Of cGridColDesc) From { _
            New cGridColDesc("Sel", cGridColDesc.gridColType.check, 4), _
            New cGridColDesc("Numéro", cGridColDesc.gridColType.string), _
            New cGridColDesc("idFA", cGridColDesc.gridColType.integer, 1), _
            New cGridColDesc("Magasin", cGridColDesc.gridColType.string, 1), _
            New cGridColDesc("Date", cGridColDesc.gridColType.dat), _
            New cGridColDesc("Fournisseur", cGridColDesc.gridColType.string), _
            New cGridColDesc("Montant Fact.", cGridColDesc.gridColType.double, 2), _
            New cGridColDesc("Montant Avoir", cGridColDesc.gridColType.double, 2), _
            New cGridColDesc("Ech.", cGridColDesc.gridColType.bool), _
            New cGridColDesc("Atyp.", cGridColDesc.gridColType.bool), _
            New cGridColDesc("Réglée", cGridColDesc.gridColType.bool), _
            New cGridColDesc("Interne", cGridColDesc.gridColType.bool), _
            New cGridColDesc("idFourn", cGridColDesc.gridColType.integer, 1), _
            New cGridColDesc("idMag", cGridColDesc.gridColType.integer, 1), _
            New cGridColDesc("type", cGridColDesc.gridColType.integer, 1) _
        }

    ''' <summary>
    ''' -1 means the normal search. Any other value is the store passed to the due-date overload of
    ''' ShowDialog, and PostInitializeDialog, FillGrid and GetTextReportHeader all check it.
    ''' </summary>
    Private _idMagEch As Integer = -1

    ''' <summary>
    ''' -1 adds no state filter. 0 and 2 are compared with the etat field, and FillGrid shows every
    ''' nonzero etat as paid.
    ''' </summary>
    Private listEtatFactureClient() As ListItem = {New ListItem("<Tous>", -1), _
                                        New ListItem("Non réglée", 0), _
                                        New ListItem("Réglée", 2)}


    Public Overloads Function ShowDialog() As DialogResult
        MyBase.SetIcon(My.Resources.Fact_Rech_16)
        Me.dvFact.TableViewName = "RechFacture"
        Return MyBase.ShowDialog()
    End Function

    ''' <summary>
    ''' periode picks one third of the month that holds dateEch. For example, with 15 March and
    ''' periode 2 the range is 11 to 20 March, and periode 3 runs from the 21st to the month's end.
    ''' Any other value leaves the dates as they were.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal idMagasin As Integer, ByVal dateEch As Date, ByVal periode As Integer) As DialogResult
        MyBase.SetIcon(My.Resources.Fact_Rech_16)

        Me.dvFact.TableViewName = "RechFactureEch"

        Me._idMagEch = idMagasin
        ' The store, dates and search button are locked or hidden, so the result stays tied to the
        ' store and period passed in.
        Me.autoSearch = True
        Me.elemSel.Enabled = False
        Me.rbFournMag.Enabled = False
        Me.btDelete.Visible = False
        Me.ucDateSel.Enabled = False
        Me.btSearch.Visible = False
        Me.btSearch.Enabled = False
        Me.chkAllMag.Visible = False

        Select Case periode
            Case 1
                Me.ucDateSel.StartDate(cTools.FirstDayOfMonth(dateEch))
                Me.ucDateSel.EndDate(cTools.FirstDayOfMonth(dateEch).AddDays(9))
            Case 2
                Me.ucDateSel.StartDate(cTools.FirstDayOfMonth(dateEch).AddDays(10))
                Me.ucDateSel.EndDate(cTools.FirstDayOfMonth(dateEch).AddDays(19))
            Case 3
                Me.ucDateSel.StartDate(cTools.FirstDayOfMonth(dateEch).AddDays(20))
                Me.ucDateSel.EndDate(cTools.LastDayOfMonth(dateEch))
        End Select

        ' The title reads back the range set above, and GetTextReportHeader reuses it as the
        ' report header.
        Me.Text = String.Format("Liste des factures/avoirs qui ont une échéance entre le {0} et le {1}", ucDateSel.StartDateStr, ucDateSel.EndDateStr)

        Return MyBase.ShowDialog()
    End Function

    Protected Overrides Sub PostInitializeDialog()
        ' The store preset is applied before the base initialisation runs.
        If Me._idMagEch <> -1 Then
            Me.elemSel.MonoSelectionId = Me._idMagEch
        End If

        MyBase.PostInitializeDialog()
    End Sub

    Protected Overrides Sub EnableActionButtons(ByVal enable As Boolean)
        MyBase.EnableActionButtons(enable)

        Me.btDelete.Enabled = enable

    End Sub

    Protected Overrides Function PreProcessSearch() As Boolean

        ' The store column is shown only when all stores are searched, since a single-store result
        ' would repeat the same name.
        Me.elemSel.StoreMonoSelection()

        fgResult.Cols(colDef.nomMagasin).Visible = Me.chkAllMag.Checked

        Return MyBase.PreProcessSearch()
    End Function

    ''' <summary>
    ''' Returns the number of rows loaded. On an empty result it returns 0 before changing any
    ''' column or adding any row.
    ''' </summary>
    Protected Overrides Function FillGrid() As Integer
        Dim vTables() As String = New String() {Me.dvFact.TableViewName}
        Dim i As Integer
        Dim monRow As C1.Data.C1DataRow

        BeginDatabaseSearch()

        Me.DSRechFA.Clear()
        Me.DSRechFA.Fill(vTables)

        If Me.dvFact.Count = 0 Then
            Return 0
        Else

            EndDatabaseSearch()

            ' In due-date mode the Ech. column is hidden and Interne is shown. Otherwise Interne
            ' is hidden.
            If Me._idMagEch <> -1 Then
                Me.fgResult.Cols(colDef.withEch).Visible = False
                Me.fgResult.Cols(colDef.isInt).Visible = True
            Else
                Me.fgResult.Cols(colDef.isInt).Visible = False
            End If

            For i = 0 To Me.dvFact.Count - 1
                ' The fraction climbs toward 1. For 4 rows it takes the values 0, 0.25, 0.5 and
                ' 0.75.
                StepProgressBar(i / Me.dvFact.Count)
                monRow = Me.dvFact.Item(i)

                With Me.fgResult.Rows.Add
                    .Item(colDef.selection) = False
                    .Item(colDef.id) = monRow.Item("id")
                    .Item(colDef.numero) = monRow.Item("numero")

                    .Item(colDef.dateFact) = monRow.Item("dateFacture")
                    .Item(colDef.nomFourn) = monRow.Item("nomFourn")
                    .Item(colDef.type) = monRow.Item("type")
                    .Item(colDef.isReglee) = CInt(monRow.Item("etat")) <> 0
                    .Item(colDef.isAty) = CDbl(monRow.Item("totAtypique")) <> 0

                    ' The amount goes in only one of the two amount columns, chosen by type, and
                    ' the other cell stays empty. WriteDeleteLog relies on that empty cell to pick
                    ' the amount.
                    Select Case CType(.Item(colDef.type), TypeFact)
                        Case TypeFact.facture
                            .Item(colDef.totalFact) = monRow.Item("montant")
                            .Item(colDef.isInt) = False

                        Case TypeFact.avoir
                            .Item(colDef.totalAvoir) = monRow.Item("montant")
                            .Item(colDef.isInt) = False

                    End Select

                    .Item(colDef.withEch) = monRow.Item("echeance")
                    .Item(colDef.idFourn) = monRow.Item("idFourn")
                    .Item(colDef.idMag) = monRow.Item("idMag")
                    .Item(colDef.nomMagasin) = monRow.Item("nomMag")
                End With

            Next i

            Return Me.dvFact.Count

        End If
    End Function

    Protected Overrides Sub ZoomGrid(ByVal gridRow As C1.Win.C1FlexGrid.Row)
        ' The search is rerun only when the detail form returns OK, so that any changes show up in
        ' the grid.
        Using detailView As New FrmDetailFa()
            If detailView.ShowDialog(CInt(gridRow.Item(colDef.id)), slBaseGrid.defs.AutoPrintMode.none) = DialogResult.OK Then
                ProcessStartSearch()
            End If
        End Using
    End Sub

    Protected Overrides Sub WriteDeleteLog(ByVal row As Integer)
        Dim myRow As C1.Win.C1FlexGrid.Row = Me.fgResult.Rows(row)
        Dim mySolde As Double

        ' An empty credit-note cell means the row is an invoice, so the invoice amount is logged.
        If myRow.Item(colDef.totalAvoir) Is Nothing Then
            mySolde = CDbl(myRow.Item(colDef.totalFact))
        Else
            mySolde = CDbl(myRow.Item(colDef.totalAvoir))
        End If

        ' The log entry records the type text, number, date, supplier name, amount and id of the
        ' deleted row.
        Utils.LogOperation(slCommun.defs.gMagSelector.SelectedElemId, _
                               String.Format("Effacement {0} N°{1} du {2:dd/MM/yy} ({3})", _
                                             CV.TypeBonText(CType(myRow.Item(colDef.type), TypeFact)), myRow.Item(colDef.numero), myRow.Item(colDef.dateFact), myRow.Item(colDef.nomFourn)), _
                               mySolde, _
                               0, _
                               TypeOperation.deletion, _
                               CInt(myRow.Item(colDef.id)), _
                               False, _
                               False)

    End Sub

    Protected Overrides Function GetTextReportHeader() As String
        If Me._idMagEch <> -1 Then
            Return Me.Text
        Else
            Return "Liste des factures et avoirs"
        End If
    End Function

    Protected Overrides Function InitDetailForm() As slBons.frmDetailBon
        Return New FrmDetailFa()
    End Function

    Private Sub DSRechFA_BeforeFill(ByVal sender As Object, ByVal e As C1.Data.FillEventArgs) Handles DSRechFA.BeforeFill
        ' -1 on each field means no filter on it. Note that the store filter uses the global
        ' selector's id, not the value of idMag.
        If Me.idDest <> -1 Then
            e.Filter.Add(New C1.Data.FilterCondition(Me.DSRechFA, Me.dvFact.TableViewName, "[idFourn]=" & Me.idDest))
        End If
        If Me.idMag <> -1 Then
            e.Filter.Add(New C1.Data.FilterCondition(Me.DSRechFA, Me.dvFact.TableViewName, "idmag=" & slCommun.defs.gMagSelector.SelectedElemId))
        End If
        If CInt(Me.cbEtat.SelectedValue) <> -1 Then
            e.Filter.Add(New C1.Data.FilterCondition(Me.DSRechFA, Me.dvFact.TableViewName, "etat = " & CInt(Me.cbEtat.SelectedValue)))
        End If

        ' This filter is always added, so only invoices and credit notes load. The {0:d} format
        ' writes each enum as its integer value.
        e.Filter.Add(New C1.Data.FilterCondition(Me.DSRechFA, Me.dvFact.TableViewName, String.Format("type={0:d} or type={1:d}", TypeFact.avoir, TypeFact.facture)))


    End Sub


End Class
