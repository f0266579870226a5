' Framework part written from its callers in src/: base of the
' delivery-note detail dialogs (a LivraisonRetour row in DSBon, its lines in DSDetailBL).
Imports Syvoza.slBase
Imports Syvoza.slCommun
Imports Syvoza.slConnect
Imports Syvoza.slTools

Namespace slBons
    ''' <summary>
    ''' A delivery note: its lines with purchase and resale prices (resale = purchase x coefRemiseMarge), the global
    ''' margin and gain, its observations and date. An unnumbered note (numero "-1") is validated on OK: number,
    ''' stock movements, statistics and log in one transaction.
    ''' </summary>
    Public Class frmDetailBaseBL
        Inherits frmDetailBon

        ''' <summary>Columns of fgResult (two header rows; row 0 groups "Prix Revente" over Coef to Total).</summary>
        Private Enum ColBL
            Id = 0
            IdArt
            Stock
            Fourn
            Cat
            Modele
            Couleur
            Taille
            Longueur
            Qte
            PVConseille
            PAExp
            Coef
            PU
            Total
            TotalPA
            Poids
        End Enum

#Region "Contrôles"
        Protected Friend WithEvents lblMargeGlobale As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblGainGlobal As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTMargeGlobale As Label
        Protected Friend WithEvents lblTGainGlobal As Label
        Protected Friend WithEvents tbObs As C1.Win.C1Input.C1TextBox
        Protected Friend WithEvents lblTObs As Label
        Protected Friend WithEvents DSDetailBL As C1.Data.C1DataSet
        Protected Friend WithEvents dvDetailBL As C1.Data.C1DataView
        Protected Friend WithEvents dtpDate As C1.Win.C1Input.C1DateEdit
        Protected Friend WithEvents chkAffichageDesPrixDachatExpediteur As CheckBox
        Protected Friend WithEvents chkEtiq As CheckBox
        Protected Friend WithEvents chkPrint As CheckBox
#End Region

        ''' <summary>Resale price = purchase price x coefRemiseMarge (margin reduced by the discount).</summary>
        Protected coefRemiseMarge As Double = 1
        Protected coefChanged As Boolean
        ''' <summary>Column of the public price (0 = none; set, not read) and of the sender's purchase price.</summary>
        Protected colPVM As Integer
        Protected colPAExp As Integer = ColBL.PAExp
        Protected selectAllOnInit As Boolean
        ''' <summary>A pro-forma note is validated only when every line is in stock.</summary>
        Protected CheckStocks As Boolean = True
        ''' <summary>Table printed under the header: PrepareHeaders builds it (row 0 and more); Nothing prints none.</summary>
        Protected headerTable As C1.C1Preview.RenderTable

        Private ReadOnly _myColList As New List(Of cGridColDesc) From {
            New cGridColDesc("id", cGridColDesc.gridColType.Num, 1),
            New cGridColDesc("Réf.", cGridColDesc.gridColType.Num),
            New cGridColDesc("Stock", cGridColDesc.gridColType.Boolean, 1),
            New cGridColDesc("Fournisseur", cGridColDesc.gridColType.Text),
            New cGridColDesc("Catégorie", cGridColDesc.gridColType.Text),
            New cGridColDesc("Modèle", cGridColDesc.gridColType.Text),
            New cGridColDesc("Couleur", cGridColDesc.gridColType.Text),
            New cGridColDesc("Taille", cGridColDesc.gridColType.Text),
            New cGridColDesc("Long.", cGridColDesc.gridColType.Text),
            New cGridColDesc("Qté", cGridColDesc.gridColType.CTQuantity, 2),
            New cGridColDesc("P.V. conseillé", cGridColDesc.gridColType.Money),
            New cGridColDesc("P.A. exp.", cGridColDesc.gridColType.Money),
            New cGridColDesc("Coef.", cGridColDesc.gridColType.CTDecimal),
            New cGridColDesc("P.U.", cGridColDesc.gridColType.Money),
            New cGridColDesc("Total", cGridColDesc.gridColType.Money, 2),
            New cGridColDesc("Total P.A.", cGridColDesc.gridColType.Money, 2),
            New cGridColDesc("Poids (g)", cGridColDesc.gridColType.double, 2)
        }
        ''' <summary>Line-view column of each grid column (Nothing = computed).</summary>
        Private Shared ReadOnly _fields As String() = {"id", "idArt", Nothing, "nomFourn", "nomCat", "nomMod", "couleur", "taille",
                                                       "longueur", "qte", "prixVente", "prixAchat", Nothing, Nothing, Nothing, Nothing, "poids"}
        Private _obsInit As String = ""
        Private _dateInit As Date
        Private _totalPA As Double
        Private _totalPV As Double
        ''' <summary>The save under way validates the note (it had no number).</summary>
        Private _validating As Boolean

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ColList = _myColList
            totalLabelCol = ColBL.Modele
        End Sub

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.lblTObs = New Label()
            Me.tbObs = New C1.Win.C1Input.C1TextBox()
            Me.lblTMargeGlobale = New Label()
            Me.lblMargeGlobale = New C1.Win.C1Input.C1Label()
            Me.lblTGainGlobal = New Label()
            Me.lblGainGlobal = New C1.Win.C1Input.C1Label()
            Me.DSDetailBL = New C1.Data.C1DataSet()
            Me.dvDetailBL = New C1.Data.C1DataView()
            Me.dtpDate = New C1.Win.C1Input.C1DateEdit()
            Me.chkPrint = New CheckBox()
            Me.chkEtiq = New CheckBox()
            Me.chkAffichageDesPrixDachatExpediteur = New CheckBox()
            Me.gbInfo.SuspendLayout()
            Me.szDialog.SuspendLayout()
            Me.SuspendLayout()
            ' lblTObs
            Me.lblTObs.AutoSize = True
            Me.lblTObs.ForeColor = Color.Blue
            Me.lblTObs.Location = New Point(10, 47)
            Me.lblTObs.Name = "lblTObs"
            Me.lblTObs.Text = "Observations :"
            ' tbObs
            Me.tbObs.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.tbObs.Location = New Point(100, 44)
            Me.tbObs.Name = "tbObs"
            Me.tbObs.Size = New Size(222, 20)
            ' lblTMargeGlobale, lblMargeGlobale, lblTGainGlobal, lblGainGlobal
            Me.lblTMargeGlobale.AutoSize = True
            Me.lblTMargeGlobale.Location = New Point(10, 73)
            Me.lblTMargeGlobale.Name = "lblTMargeGlobale"
            Me.lblTMargeGlobale.Text = "Marge globale :"
            Me.lblMargeGlobale.Location = New Point(100, 70)
            Me.lblMargeGlobale.Name = "lblMargeGlobale"
            Me.lblMargeGlobale.Size = New Size(60, 20)
            Me.lblTGainGlobal.AutoSize = True
            Me.lblTGainGlobal.Location = New Point(170, 73)
            Me.lblTGainGlobal.Name = "lblTGainGlobal"
            Me.lblTGainGlobal.Text = "Gain global :"
            Me.lblGainGlobal.Location = New Point(245, 70)
            Me.lblGainGlobal.Name = "lblGainGlobal"
            Me.lblGainGlobal.Size = New Size(77, 20)
            ' gbInfo: number and remise/marge (derived) in row 1, observations, global figures, then the derived rows
            Me.gbInfo.Controls.Add(Me.lblTObs)
            Me.gbInfo.Controls.Add(Me.tbObs)
            Me.gbInfo.Controls.Add(Me.lblTMargeGlobale)
            Me.gbInfo.Controls.Add(Me.lblMargeGlobale)
            Me.gbInfo.Controls.Add(Me.lblTGainGlobal)
            Me.gbInfo.Controls.Add(Me.lblGainGlobal)
            Me.gbInfo.Size = New Size(332, 150)
            ' DSDetailBL, dvDetailBL
            Me.DSDetailBL.BindingContextCtrl = Me
            Me.DSDetailBL.DataLibrary = "slDataLibrary"
            Me.DSDetailBL.DataSetDef = "DSDetailBL"
            Me.DSDetailBL.Locale = New System.Globalization.CultureInfo("fr-FR")
            Me.DSDetailBL.Name = "DSDetailBL"
            Me.DSDetailBL.SchemaClassName = "Syvoza.slDataLibrary.DataClass"
            Me.dvDetailBL.BindingContextCtrl = Me
            Me.dvDetailBL.DataSet = Me.DSDetailBL
            Me.dvDetailBL.ReadOnly = True
            Me.dvDetailBL.TableViewName = "DetailBLClientLigne"
            Me.dvDetailBL.Sort = "id"
            ' dvBon: the note (every kind of LivraisonRetour)
            Me.dvBon.TableViewName = "DetailBLClient"
            ' dtpDate (in place of lblDate while the note is being validated)
            Me.dtpDate.Location = New Point(110, 10)
            Me.dtpDate.Name = "dtpDate"
            Me.dtpDate.Size = New Size(120, 20)
            Me.dtpDate.Visible = False
            ' chkPrint, chkEtiq, chkAffichageDesPrixDachatExpediteur
            Me.chkPrint.AutoSize = True
            Me.chkPrint.Location = New Point(12, 88)
            Me.chkPrint.Name = "chkPrint"
            Me.chkPrint.Text = "Imprimer le bon"
            Me.chkEtiq.AutoSize = True
            Me.chkEtiq.Location = New Point(12, 110)
            Me.chkEtiq.Name = "chkEtiq"
            Me.chkEtiq.Text = "Imprimer les étiquettes"
            Me.chkEtiq.Visible = False
            Me.chkAffichageDesPrixDachatExpediteur.AutoSize = True
            Me.chkAffichageDesPrixDachatExpediteur.Location = New Point(12, 132)
            Me.chkAffichageDesPrixDachatExpediteur.Name = "chkAffichageDesPrixDachatExpediteur"
            Me.chkAffichageDesPrixDachatExpediteur.Text = "Afficher les prix d'achat expéditeur"
            ' gbResult
            Me.gbResult.Location = New Point(12, 158)
            Me.gbResult.Size = New Size(670, 317)
            Me.gbResult.Text = "Articles"
            ' szDialog
            Me.szDialog.Controls.Add(Me.dtpDate)
            Me.szDialog.Controls.Add(Me.chkPrint)
            Me.szDialog.Controls.Add(Me.chkEtiq)
            Me.szDialog.Controls.Add(Me.chkAffichageDesPrixDachatExpediteur)
            Me.gbInfo.ResumeLayout(False)
            Me.gbInfo.PerformLayout()
            Me.szDialog.ResumeLayout(False)
            Me.szDialog.PerformLayout()
            Me.ResumeLayout(False)
        End Sub

        Private ReadOnly Property IsNewBon As Boolean
            Get
                Return CStr(dvBon(0)("numero")) = "-1"
            End Get
        End Property

#Region "Chargement et grille"
        ''' <summary>Runs last in the derived InitializeDialog (coefRemiseMarge, captions and modes are set).</summary>
        Protected Overrides Sub InitializeDialog()
            lblDate.Value = dvBon(0)("dateLivr")
            _dateInit = CDate(dvBon(0)("dateLivr"))
            dtpDate.Value = _dateInit
            _obsInit = If(IsDBNull(dvBon(0)("obs")), "", CStr(dvBon(0)("obs")))
            tbObs.Value = _obsInit
            ' An unnumbered note is validated here: its date can still change and its number is hidden.
            If IsNewBon Then
                tbNum.Visible = False
                lblNum.Visible = False
                If Not ReadOnlyMode Then
                    lblDate.Visible = False
                    dtpDate.Visible = True
                End If
            End If
            If ReadOnlyMode Then
                tbObs.ReadOnly = True
                chkPrint.Visible = False
                chkEtiq.Visible = False
            End If
            MyBase.InitializeDialog()
        End Sub

        ''' <summary>Two header rows: the column captions in row 1, the groups (or the same caption) in row 0.</summary>
        Protected Overrides Sub PrepareGrid()
            MyBase.PrepareGrid()
            fgResult.Rows.Fixed = 2
            fgResult.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            fgResult.MergedRanges.Clear()
            For c As Integer = 0 To fgResult.Cols.Count - 1
                fgResult(1, c) = fgResult(0, c)
                If c < ColBL.Coef OrElse c > ColBL.Total Then fgResult.MergedRanges.Add(fgResult.GetCellRange(0, c, 1, c))
            Next
            Dim cr As C1.Win.C1FlexGrid.CellRange = fgResult.GetCellRange(0, ColBL.Coef, 0, ColBL.Total)
            cr.Data = "Prix Revente"
            fgResult.MergedRanges.Add(cr)
            fgResult.Cols(ColBL.Fourn).Visible = Utils.CanShowFourn()
            fgResult.Cols(ColBL.Longueur).Visible = gGlobalOptions.UseLongueur
            fgResult.Cols(ColBL.TotalPA).Visible = Utils.CanViewPA()
        End Sub

        Protected Overrides Function FillGrid() As Integer
            Dim withStock As Boolean = CheckStocks AndAlso typeDeBon = TypeBon.bonLivratClProforma
            DSDetailBL.Fill(New String() {dvDetailBL.TableViewName})
            For i As Integer = 0 To dvDetailBL.Count - 1
                Dim d As C1.Data.C1DataRow = dvDetailBL(i)
                Dim r As Integer = fgResult.Rows.Add().Index
                For c As Integer = 0 To _fields.Length - 1
                    If _fields(c) IsNot Nothing Then fgResult(r, c) = d(_fields(c))
                Next
                If withStock Then fgResult(r, ColBL.Stock) = CDec(d("stock")) >= CDec(d("qte"))
                fgResult(r, ColBL.TotalPA) = CDbl(d("qte")) * CDbl(d("prixAchat"))
            Next
            SetPriceCols()
            Return dvDetailBL.Count
        End Function

        Private Sub DSDetailBL_BeforeFill(sender As Object, e As C1.Data.FillEventArgs) Handles DSDetailBL.BeforeFill
            e.Filter.Add(New C1.Data.FilterCondition(DSDetailBL, dvDetailBL.TableViewName, "idLivr = " & IdBon))
        End Sub

        ''' <summary>Resale columns from coefRemiseMarge, then the global margin (resale / purchase) and gain.</summary>
        Private Sub SetPriceCols()
            _totalPA = 0 : _totalPV = 0
            For r As Integer = fgResult.Rows.Fixed To fgResult.Rows.Count - 1
                If r = totalRow OrElse fgResult(r, ColBL.Id) Is Nothing Then Continue For
                Dim pu As Double = Math.Round(CDbl(fgResult(r, ColBL.PAExp)) * coefRemiseMarge, 2)
                fgResult(r, ColBL.Coef) = coefRemiseMarge
                fgResult(r, ColBL.PU) = pu
                fgResult(r, ColBL.Total) = pu * CDbl(fgResult(r, ColBL.Qte))
                _totalPA += CDbl(fgResult(r, ColBL.TotalPA))
                _totalPV += CDbl(fgResult(r, ColBL.Total))
            Next
            lblMargeGlobale.Value = If(_totalPA = 0, 0, Math.Round(_totalPV / _totalPA, 2))
            lblGainGlobal.Value = String.Format("{0:c}", _totalPV - _totalPA)
        End Sub

        ''' <summary>The starting total (logged changes are differences from it) is taken before the dialog shows.</summary>
        Protected Overrides Sub PostFillGrid()
            If Not Visible Then
                initialTotal = _totalPV
                initialQtt = 0
                For r As Integer = fgResult.Rows.Fixed To fgResult.Rows.Count - 1
                    initialQtt += CDec(fgResult(r, ColBL.Qte))
                Next
            End If
            fgResult.AutoSizeCols()
            ChangeVisualisation()
            If selectAllOnInit AndAlso Not Visible AndAlso fgResult.Rows.Count > fgResult.Rows.Fixed Then
                ' All the lines start selected.
                fgResult.Row = fgResult.Rows.Fixed
                fgResult.RowSel = fgResult.Rows.Count - 1
            End If
            MyBase.PostFillGrid()
        End Sub

        ''' <summary>Purchase columns only with the option and the right to see them; colours with chkShowCoul.</summary>
        Private Sub ChangeVisualisation()
            Dim showPA As Boolean = chkAffichageDesPrixDachatExpediteur.Checked AndAlso Utils.CanViewPA()
            fgResult.Cols(colPAExp).Visible = showPA
            fgResult.Cols(ColBL.Couleur).Visible = chkShowCoul.Checked
        End Sub

        Private Sub chkVisualisation_CheckedChanged(sender As Object, e As EventArgs) Handles chkAffichageDesPrixDachatExpediteur.CheckedChanged, chkShowCoul.CheckedChanged
            If Not initializingForm Then ChangeVisualisation()
        End Sub

        ''' <summary>The margin figures and purchase prices are printed when they are shown.</summary>
        Protected Overrides Sub PrepareGridForPrint()
            printOpt = New cPrintOpt With {.printPABrut = fgResult.Cols(colPAExp).Visible}
            MyBase.PrepareGridForPrint()
        End Sub

        Protected Overrides Sub EndProcessPrintGrid()
            MyBase.EndProcessPrintGrid()
            ChangeVisualisation()
        End Sub
#End Region

#Region "Enregistrement"
        Protected Overrides Function DataHasChanged() As Boolean
            If ReadOnlyMode Then Return False
            Return IsNewBon OrElse tbObs.Text <> _obsInit OrElse MyBase.DataHasChanged()
        End Function

        ''' <summary>
        ''' One transaction: the note's row (observations, date, number given to an unnumbered note), then for a note
        ''' being validated its stock movements and statistics, and the log. Prints it afterwards if asked.
        ''' </summary>
        Protected Overrides Function SaveDataChanges() As Boolean
            _validating = IsNewBon
            If _validating AndAlso Not StocksAvailable() Then Return False
            Try
                gTxMgr.StartTransaction()
                If tbObs.Text <> _obsInit Then dvBon(0)("obs") = tbObs.Text
                If _validating Then
                    If CDate(dtpDate.Value).Date <> _dateInit.Date Then dvBon(0)("dateLivr") = CDate(dtpDate.Value).Date
                    dvBon(0)("numero") = GetNumBon()
                End If
                dvBon(0).EndEdit()
                DSBon.Update()
                If _validating Then
                    UpdateStocks()
                    UpdateStats()
                End If
                WriteLog()
                gTxMgr.CommitTransaction()
            Catch ex As Exception
                gTxMgr.RollbackTransaction()
                Throw New cTools.SyvozaException("Erreur lors de l'enregistrement du bon de livraison.", ex)
            End Try
            tbNum.Value = dvBon(0)("numero")
            lblDate.Value = dvBon(0)("dateLivr")
            If chkPrint.Visible AndAlso chkPrint.Checked Then ProcessPrintGrid()
            Return True
        End Function

        ''' <summary>With CheckStocks, a pro-forma note is refused while a line is out of stock (column Stock).</summary>
        Private Function StocksAvailable() As Boolean
            If Not CheckStocks OrElse typeDeBon <> TypeBon.bonLivratClProforma Then Return True
            For r As Integer = fgResult.Rows.Fixed To fgResult.Rows.Count - 1
                If r <> totalRow AndAlso fgResult(r, ColBL.Stock) IsNot Nothing AndAlso Not CBool(fgResult(r, ColBL.Stock)) Then
                    SyvozaMessage.Show(String.Format("Stock insuffisant pour l'article {0} ({1}).", fgResult(r, ColBL.IdArt), fgResult(r, ColBL.Modele)),
                                       Text, SyvozaMessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>Number given to the note when it is validated (the store's delivery-note numbering).</summary>
        Protected Overridable Function GetNumBon() As String
            Return CStr(CalculateNumBon(TypeNumerotationBon.ClientLivraison, idSource))
        End Function

        ''' <summary>Stock movements of a validated note; the derived forms know their direction.</summary>
        Protected Overridable Sub UpdateStocks()
        End Sub

        ''' <summary>Statistics of a validated note; the derived forms know which apply.</summary>
        Protected Overridable Sub UpdateStats()
        End Sub

        Protected Overrides Sub WriteLog()
            ' A validation logs the whole note, a modification the change of its total.
            LogOperation(idSource, String.Format("{0} du bon de {1} n° {2} vers {3} du {4:dd/MM/yy}",
                                                 If(_validating, "Validation", "Modification"), typeBonText, dvBon(0)("numero"), lblDest.Text, dvBon(0)("dateLivr")),
                         If(_validating, _totalPV, _totalPV - initialTotal), If(_validating, initialQtt, 0D),
                         TypeOperation.Modification, IdBon, False, False)
        End Sub
#End Region

#Region "Impression"
        ''' <summary>After the address tables of the derived forms: headerTable, then the observations.</summary>
        Protected Overrides Sub PrintHeader()
            MyBase.PrintHeader()
            PrepareHeaders()
            If headerTable IsNot Nothing Then cp.AddElement(headerTable)
            If tbObs.Text.Trim().Length > 0 Then cp.AddText("Observations : " & tbObs.Text.Trim())
            cp.NewLine(2)
        End Sub

        ''' <summary>Creates headerTable with an empty first row (two cells) that the derived forms fill.</summary>
        Protected Overridable Sub PrepareHeaders()
            headerTable = cp.PrepareHeaderTable()
            headerTable.Cells(0, 0).Text = ""
            headerTable.Cells(0, 1).Text = ""
        End Sub
#End Region
    End Class
End Namespace
