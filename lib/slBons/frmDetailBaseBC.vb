' Framework part written from its callers in src/: base of the
' order detail dialogs (a Commande row in DSBon, its lines in DSDetailBC).
Imports Syvoza.slBase
Imports Syvoza.slCommun
Imports Syvoza.slConnect
Imports Syvoza.slTools

Namespace slBons
    ''' <summary>
    ''' An order: its lines with purchase and resale prices (resale = purchase x coefRemiseMarge), the global margin and
    ''' gain, its discount (changed through DoChangeRemise), delivery date and observations.
    ''' </summary>
    Public Class frmDetailBaseBC
        Inherits frmDetailBon

        ''' <summary>Columns of fgResult.</summary>
        Private Enum ColBC
            ''' <summary>
            ''' The enum values are the grid column indexes, in the same order as _myColList;
            ''' FillGrid copies _fields(c) into column c, so the first eight values must stay
            ''' aligned with _fields.
            ''' </summary>
            Id = 0
            IdArt
            Fourn
            Modele
            Couleur
            Taille
            Qte
            PAExp
            Coef
            PU
            Total
            TotalPA
        End Enum

#Region "Contrôles"
        Protected Friend WithEvents tbRemise As C1.Win.C1Input.C1NumericEdit
        Protected Friend WithEvents lblRemise As Label
        Protected Friend WithEvents btChangeRemise As Button
        Protected Friend WithEvents lblMargeGlobale As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblGainGlobal As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTMargeGlobale As Label
        Protected Friend WithEvents lblTGainGlobal As Label
        Protected Friend WithEvents tbObs As C1.Win.C1Input.C1TextBox
        Protected Friend WithEvents lblTObs As Label
        Protected Friend WithEvents DSDetailBC As C1.Data.C1DataSet
        Protected Friend WithEvents dvDetailBC As C1.Data.C1DataView
        Protected Friend WithEvents dtpLivraison As C1.Win.C1Input.C1DateEdit
        Protected Friend WithEvents lblTDateLiv As Label
        Protected Friend WithEvents chkAffichageDesPrixDachatExpediteur As CheckBox
        Protected Friend WithEvents chkProForma As CheckBox
#End Region

        ''' <summary>
        ''' Resale price = purchase price x coefRemiseMarge (margin reduced by the discount); a change once the grid is
        ''' filled recomputes the resale columns and totals.
        ''' </summary>
        Protected Property coefRemiseMarge As Double
            Get
                Return _coefRemiseMarge
            End Get
            Set(value As Double)
                _coefRemiseMarge = value
                If Not initializingForm Then SetTotalCols()
            End Set
        End Property
        ''' <summary>
        ''' Starts at 1, so resale equals purchase until InitializeDialog derives the coefficient
        ''' from the order's comRetro and remise.
        ''' </summary>
        Private _coefRemiseMarge As Double = 1
        Protected coefChanged As Boolean
        ''' <summary>Column of the public price (0 = none; set, not read) and of the sender's purchase price.</summary>
        Protected colPVM As Integer
        ''' <summary>
        ''' ChangeVisualisation and PrepareGridForPrint read this index rather than ColBC.PAExp, so
        ''' it decides which column the purchase-price option hides and prints.
        ''' </summary>
        Protected colPAExp As Integer = ColBC.PAExp

        ''' <summary>
        ''' The third argument is the column's flags; no entry carries flag 4, so CheckedRows of the
        ''' search base finds no check column in this grid.
        ''' </summary>
        Private ReadOnly _myColList As New List(Of cGridColDesc) From {
            New cGridColDesc("id", cGridColDesc.gridColType.Num, 1),
            New cGridColDesc("Réf.", cGridColDesc.gridColType.Num),
            New cGridColDesc("Fournisseur", cGridColDesc.gridColType.Text),
            New cGridColDesc("Modèle", cGridColDesc.gridColType.Text),
            New cGridColDesc("Couleur", cGridColDesc.gridColType.Text),
            New cGridColDesc("Taille", cGridColDesc.gridColType.Text),
            New cGridColDesc("Qté", cGridColDesc.gridColType.CTQuantity, 2),
            New cGridColDesc("P.A. exp.", cGridColDesc.gridColType.Money),
            New cGridColDesc("Coef.", cGridColDesc.gridColType.CTDecimal),
            New cGridColDesc("P.U.", cGridColDesc.gridColType.Money),
            New cGridColDesc("Total", cGridColDesc.gridColType.Money, 2),
            New cGridColDesc("Total P.A.", cGridColDesc.gridColType.Money, 3)
        }
        ''' <summary>Line-view column of each grid column (Nothing = computed).</summary>
        Private Shared ReadOnly _fields As String() = {"id", "idArt", "nomFourn", "nomMod", "couleur", "taille", "qte", "prixAchat"}
        ''' <summary>
        ''' Loaded values of the observations and delivery date, kept so DataHasChanged can compare
        ''' the controls against them.
        ''' </summary>
        Private _obsInit As String = ""
        Private _livInit As Object

        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' Each instance gets its own column list; the total row's label is placed in the
            ' Modèle column.
            ColList = _myColList
            totalLabelCol = ColBC.Modele
        End Sub

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.lblTDateLiv = New Label()
            Me.dtpLivraison = New C1.Win.C1Input.C1DateEdit()
            Me.lblRemise = New Label()
            Me.tbRemise = New C1.Win.C1Input.C1NumericEdit()
            Me.btChangeRemise = New Button()
            Me.lblTObs = New Label()
            Me.tbObs = New C1.Win.C1Input.C1TextBox()
            Me.lblTMargeGlobale = New Label()
            Me.lblMargeGlobale = New C1.Win.C1Input.C1Label()
            Me.lblTGainGlobal = New Label()
            Me.lblGainGlobal = New C1.Win.C1Input.C1Label()
            Me.DSDetailBC = New C1.Data.C1DataSet()
            Me.dvDetailBC = New C1.Data.C1DataView()
            Me.chkAffichageDesPrixDachatExpediteur = New CheckBox()
            Me.chkProForma = New CheckBox()
            Me.gbInfo.SuspendLayout()
            Me.szDialog.SuspendLayout()
            Me.SuspendLayout()
            ' lblTDateLiv, dtpLivraison
            Me.lblTDateLiv.AutoSize = True
            Me.lblTDateLiv.Location = New Point(160, 21)
            Me.lblTDateLiv.Name = "lblTDateLiv"
            Me.lblTDateLiv.Text = "Livraison :"
            Me.dtpLivraison.Location = New Point(225, 18)
            Me.dtpLivraison.Name = "dtpLivraison"
            Me.dtpLivraison.Size = New Size(97, 20)
            ' lblRemise, tbRemise, btChangeRemise
            Me.lblRemise.AutoSize = True
            Me.lblRemise.ForeColor = Color.Blue
            Me.lblRemise.Location = New Point(10, 47)
            Me.lblRemise.Name = "lblRemise"
            Me.lblRemise.Text = "Remise :"
            Me.tbRemise.Location = New Point(100, 44)
            Me.tbRemise.Name = "tbRemise"
            Me.tbRemise.ReadOnly = True
            Me.tbRemise.Size = New Size(60, 20)
            Me.btChangeRemise.Location = New Point(164, 43)
            Me.btChangeRemise.Name = "btChangeRemise"
            Me.btChangeRemise.Size = New Size(26, 22)
            Me.btChangeRemise.Text = "..."
            Me.btChangeRemise.UseVisualStyleBackColor = True
            ' lblTObs, tbObs
            Me.lblTObs.AutoSize = True
            Me.lblTObs.ForeColor = Color.Blue
            Me.lblTObs.Location = New Point(10, 73)
            Me.lblTObs.Name = "lblTObs"
            Me.lblTObs.Text = "Observations :"
            Me.tbObs.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.tbObs.Location = New Point(100, 70)
            Me.tbObs.Name = "tbObs"
            Me.tbObs.Size = New Size(222, 20)
            ' lblTMargeGlobale, lblMargeGlobale, lblTGainGlobal, lblGainGlobal
            Me.lblTMargeGlobale.AutoSize = True
            Me.lblTMargeGlobale.Location = New Point(10, 99)
            Me.lblTMargeGlobale.Name = "lblTMargeGlobale"
            Me.lblTMargeGlobale.Text = "Marge globale :"
            Me.lblMargeGlobale.Location = New Point(100, 96)
            Me.lblMargeGlobale.Name = "lblMargeGlobale"
            Me.lblMargeGlobale.Size = New Size(60, 20)
            Me.lblTGainGlobal.AutoSize = True
            Me.lblTGainGlobal.Location = New Point(170, 99)
            Me.lblTGainGlobal.Name = "lblTGainGlobal"
            Me.lblTGainGlobal.Text = "Gain global :"
            Me.lblGainGlobal.Location = New Point(245, 96)
            Me.lblGainGlobal.Name = "lblGainGlobal"
            Me.lblGainGlobal.Size = New Size(77, 20)
            ' gbInfo: number and delivery date, discount, observations, global figures, then the derived row (margin)
            Me.gbInfo.Controls.Add(Me.lblTDateLiv)
            Me.gbInfo.Controls.Add(Me.dtpLivraison)
            Me.gbInfo.Controls.Add(Me.lblRemise)
            Me.gbInfo.Controls.Add(Me.tbRemise)
            Me.gbInfo.Controls.Add(Me.btChangeRemise)
            Me.gbInfo.Controls.Add(Me.lblTObs)
            Me.gbInfo.Controls.Add(Me.tbObs)
            Me.gbInfo.Controls.Add(Me.lblTMargeGlobale)
            Me.gbInfo.Controls.Add(Me.lblMargeGlobale)
            Me.gbInfo.Controls.Add(Me.lblTGainGlobal)
            Me.gbInfo.Controls.Add(Me.lblGainGlobal)
            Me.gbInfo.Size = New Size(332, 150)
            ' DSDetailBC, dvDetailBC, dvBon
            Me.DSDetailBC.BindingContextCtrl = Me
            Me.DSDetailBC.DataLibrary = "slDataLibrary"
            Me.DSDetailBC.DataSetDef = "DSDetailBC"
            Me.DSDetailBC.Locale = New System.Globalization.CultureInfo("fr-FR")
            Me.DSDetailBC.Name = "DSDetailBC"
            Me.DSDetailBC.SchemaClassName = "Syvoza.slDataLibrary.DataClass"
            Me.dvDetailBC.BindingContextCtrl = Me
            Me.dvDetailBC.DataSet = Me.DSDetailBC
            Me.dvDetailBC.ReadOnly = True
            Me.dvDetailBC.TableViewName = "DetailBCClientLigne"
            Me.dvDetailBC.Sort = "id"
            Me.dvBon.TableViewName = "DetailBCClient"
            ' chkAffichageDesPrixDachatExpediteur
            Me.chkAffichageDesPrixDachatExpediteur.AutoSize = True
            Me.chkAffichageDesPrixDachatExpediteur.Location = New Point(12, 88)
            Me.chkAffichageDesPrixDachatExpediteur.Name = "chkAffichageDesPrixDachatExpediteur"
            Me.chkAffichageDesPrixDachatExpediteur.Text = "Afficher les prix d'achat expéditeur"
            ' chkProForma: the print shows the invoice addresses instead of the delivery header
            Me.chkProForma.AutoSize = True
            Me.chkProForma.Location = New Point(12, 111)
            Me.chkProForma.Name = "chkProForma"
            Me.chkProForma.Text = "Pro forma"
            ' gbResult
            Me.gbResult.Location = New Point(12, 158)
            Me.gbResult.Size = New Size(670, 317)
            Me.gbResult.Text = "Articles"
            Me.szDialog.Controls.Add(Me.chkAffichageDesPrixDachatExpediteur)
            Me.szDialog.Controls.Add(Me.chkProForma)
            Me.gbInfo.ResumeLayout(False)
            Me.gbInfo.PerformLayout()
            Me.szDialog.ResumeLayout(False)
            Me.szDialog.PerformLayout()
            Me.ResumeLayout(False)
        End Sub

#Region "Chargement et grille"
        ''' <summary>Runs last in the derived InitializeDialog.</summary>
        Protected Overrides Sub InitializeDialog()
            lblDate.Value = dvBon(0)("dateCom")
            _livInit = dvBon(0)("dateLivraison")
            dtpLivraison.Value = _livInit
            _obsInit = If(IsDBNull(dvBon(0)("obs")), "", CStr(dvBon(0)("obs")))
            tbObs.Value = _obsInit
            tbRemise.Value = CDbl(dvBon(0)("remise"))
            ' Example: comRetro 1.5 and remise 10 give 1.5 x 0.9 = 1.35. The setter only
            ' recomputes when initializingForm is false; FillGrid calls SetTotalCols itself after
            ' filling.
            coefRemiseMarge = CDbl(dvBon(0)("comRetro")) * (1 - CDbl(dvBon(0)("remise")) / 100)
            ' Either mode locks the discount button, delivery date and observations, so the
            ' order's header cannot be edited.
            If ReadOnlyMode Or modeSaisieCB Then
                btChangeRemise.Enabled = False
                dtpLivraison.Enabled = False
                tbObs.ReadOnly = True
            End If
            MyBase.InitializeDialog()
        End Sub

        Protected Overrides Sub PrepareGrid()
            MyBase.PrepareGrid()
            ' The supplier column is shown only when Utils.CanShowFourn allows it.
            fgResult.Cols(ColBC.Fourn).Visible = Utils.CanShowFourn()
        End Sub

        Private Sub DSDetailBC_BeforeFill(sender As Object, e As C1.Data.FillEventArgs) Handles DSDetailBC.BeforeFill
            ' Limits the line fill to this order, e.g. IdBon 42 gives the condition "idCom = 42".
            e.Filter.Add(New C1.Data.FilterCondition(DSDetailBC, dvDetailBC.TableViewName, "idCom = " & IdBon))
        End Sub

        Protected Overrides Function FillGrid() As Integer
            ' The line view is refilled, then each row is appended to the grid; Coef, PU and Total
            ' stay empty until SetTotalCols.
            DSDetailBC.Fill(New String() {dvDetailBC.TableViewName})
            For i As Integer = 0 To dvDetailBC.Count - 1
                Dim d As C1.Data.C1DataRow = dvDetailBC(i)
                Dim r As Integer = fgResult.Rows.Add().Index
                For c As Integer = 0 To _fields.Length - 1
                    If _fields(c) IsNot Nothing Then fgResult(r, c) = d(_fields(c))
                Next
                ' Purchase total per line, e.g. qty 3 at 12.50 gives 37.50; it does not depend on
                ' the coefficient, so a discount change leaves it unchanged.
                fgResult(r, ColBC.TotalPA) = CDbl(d("qte")) * CDbl(d("prixAchat"))
            Next
            SetTotalCols()
            ' The result is the number of order lines read.
            Return dvDetailBC.Count
        End Function

        Protected Overrides Sub PostFillGrid()
            ' Taken only while the dialog is not yet visible, i.e. on the first fill, so later
            ' refills keep the original total.
            If Not Visible Then initialTotal = SumCol(ColBC.Total)
            fgResult.AutoSizeCols()
            ' Column visibility is reapplied after auto-sizing so the purchase and colour options
            ' take effect on the new rows.
            ChangeVisualisation()
            MyBase.PostFillGrid()
        End Sub

        Private Function SumCol(c As Integer) As Double
            Dim s As Double = 0
            For r As Integer = fgResult.Rows.Fixed To fgResult.Rows.Count - 1
                ' The total row and empty cells are skipped, so the sum covers only filled line
                ' rows.
                If r <> totalRow AndAlso fgResult(r, c) IsNot Nothing Then s += CDbl(fgResult(r, c))
            Next
            Return s
        End Function

        ''' <summary>Resale columns from coefRemiseMarge, the total row, the global margin (resale / purchase) and gain.</summary>
        Protected Sub SetTotalCols()
            For r As Integer = fgResult.Rows.Fixed To fgResult.Rows.Count - 1
                ' Rows without an id are not order lines and are left as they are.
                If r = totalRow OrElse fgResult(r, ColBC.Id) Is Nothing Then Continue For
                ' Unit price is rounded to cents before multiplying by the quantity: purchase
                ' 10.00 x 1.35 = 13.50, qty 4 gives a total of 54.00.
                Dim pu As Double = Math.Round(CDbl(fgResult(r, ColBC.PAExp)) * coefRemiseMarge, 2)
                fgResult(r, ColBC.Coef) = coefRemiseMarge
                fgResult(r, ColBC.PU) = pu
                fgResult(r, ColBC.Total) = pu * CDbl(fgResult(r, ColBC.Qte))
            Next
            Dim totalPA As Double = SumCol(ColBC.TotalPA), totalPV As Double = SumCol(ColBC.Total)
            ' The total cell is written only when a total row exists.
            If totalRow >= fgResult.Rows.Fixed Then fgResult(totalRow, ColBC.Total) = totalPV
            ' The margin is resale over purchase, e.g. 135 / 100 = 1.35, with 0 shown when there
            ' is no purchase total to divide by.
            lblMargeGlobale.Value = If(totalPA = 0, 0, Math.Round(totalPV / totalPA, 2))
            ' The gain is resale minus purchase, formatted as currency in the current culture.
            lblGainGlobal.Value = String.Format("{0:c}", totalPV - totalPA)
        End Sub

        ''' <summary>Purchase column only with the option and the right to see it; colours with chkShowCoul.</summary>
        Protected Sub ChangeVisualisation()
            fgResult.Cols(colPAExp).Visible = chkAffichageDesPrixDachatExpediteur.Checked AndAlso Utils.CanViewPA()
            fgResult.Cols(ColBC.Couleur).Visible = chkShowCoul.Checked
        End Sub

        Private Sub chkVisualisation_CheckedChanged(sender As Object, e As EventArgs) Handles chkAffichageDesPrixDachatExpediteur.CheckedChanged, chkShowCoul.CheckedChanged
            ' Skipped during initialization; PostFillGrid applies the visibility once the grid is
            ' filled.
            If Not initializingForm Then ChangeVisualisation()
        End Sub

        ''' <summary>The margin figures and purchase prices are printed when they are shown; pro forma when ticked.</summary>
        Protected Overrides Sub PrepareGridForPrint()
            ' Print options follow the screen: purchase prices are printed only if their column is
            ' currently visible.
            printOpt = New cPrintOpt With {.printPABrut = fgResult.Cols(colPAExp).Visible, .proFormat = chkProForma.Checked}
            MyBase.PrepareGridForPrint()
        End Sub

        Protected Overrides Sub EndProcessPrintGrid()
            MyBase.EndProcessPrintGrid()
            ' Reapplies the on-screen column visibility once printing is done.
            ChangeVisualisation()
        End Sub
#End Region

#Region "Remise"
        Private Sub btChangeRemise_Click(sender As Object, e As EventArgs) Handles btChangeRemise.Click
            ChangeRemise()
        End Sub

        ''' <summary>
        ''' Overridable entry point of the button, so a derived dialog can wrap or replace
        ''' DoChangeRemise.
        ''' </summary>
        Protected Overridable Sub ChangeRemise()
            DoChangeRemise()
        End Sub

        ''' <summary>
        ''' Asks the new discount (tbRemise holds a percentage, the prompt a fraction), writes it to the order, shows it
        ''' and recomputes the prices: the margin is kept, only its reduction changes (1.5 at 10 % gives 1.35).
        ''' </summary>
        Protected Sub DoChangeRemise()
            Dim oldPerc As Double = CDbl(tbRemise.Value)
            Dim perc As Double = oldPerc / 100
            ' EnterPercent works on a fraction and returns False on cancel, which leaves
            ' everything unchanged.
            If Not cTools.EnterPercent("Entrez la nouvelle remise :", perc) Then Exit Sub
            ' Back to a percentage rounded to two decimals; an unchanged value writes nothing.
            perc = Math.Round(perc * 100, 2)
            If perc = oldPerc Then Exit Sub
            Try
                ' The database is updated before the screen; on failure the exception is rethrown
                ' and tbRemise and the prices keep their old values.
                SqlUtils.ExecSimpleProc("UpdateBCRemise", "idBC", IdBon, "remise", perc)
            Catch ex As Exception
                Throw New cTools.SyvozaException("Erreur de mise à jour du bon de commande.", ex)
            End Try
            ' The old reduction is divided out to recover the margin: 1.35 / 0.9 = 1.5. At a 100 %
            ' discount that division is impossible, so the loaded comRetro is used instead.
            Dim marge As Double = If(oldPerc < 100, coefRemiseMarge / (1 - oldPerc / 100), CDbl(dvBon(0)("comRetro")))
            tbRemise.Value = perc
            ' The new coefficient, e.g. 1.5 x 0.8 = 1.2 at 20 %, goes through the property setter,
            ' which recomputes prices and totals.
            coefRemiseMarge = marge * (1 - perc / 100)
        End Sub
#End Region

#Region "Enregistrement et impression"
        Protected Overrides Function DataHasChanged() As Boolean
            ' A read-only dialog never reports changes, so nothing is saved.
            If ReadOnlyMode Then Return False
            ' Dates are compared by day through NormDate, so a time part or Nothing against DBNull
            ' does not count as a change.
            Return tbObs.Text <> _obsInit OrElse Not Equals(NormDate(dtpLivraison.Value), NormDate(_livInit)) OrElse MyBase.DataHasChanged()
        End Function

        Private Shared Function NormDate(v As Object) As Object
            ' Nothing and DBNull both become Nothing, and any date loses its time part.
            If v Is Nothing OrElse IsDBNull(v) Then Return Nothing
            Return CDate(v).Date
        End Function

        ''' <summary>Observations and delivery date are written to the order's row, saved by the base.</summary>
        Protected Overrides Function SaveDataChanges() As Boolean
            dvBon(0)("obs") = tbObs.Text
            Dim d As Object = NormDate(dtpLivraison.Value)
            ' A cleared delivery date is stored as DBNull.
            dvBon(0)("dateLivraison") = If(d Is Nothing, DBNull.Value, d)
            ' The row edit is committed before the base saves the data.
            dvBon(0).EndEdit()
            Return MyBase.SaveDataChanges()
        End Function

        Protected Overrides Sub WriteLog()
            ' The log line names the note type, its number and the destination shown on the form.
            LogOperation(idSource, String.Format("Modification de la {0} n° {1} ({2})", typeBonText, tbNum.Text, lblDest.Text),
                         0, 0D, TypeOperation.Modification, IdBon, False, False)
        End Sub

        ''' <summary>After the address tables: delivery date and observations.</summary>
        Protected Overrides Sub PrintHeader()
            MyBase.PrintHeader()
            Dim d As Object = NormDate(dtpLivraison.Value)
            ' Printed only when a delivery date is set; observations only when not blank after
            ' trimming, then two blank lines.
            If d IsNot Nothing Then cp.AddText(String.Format("Livraison prévue le {0:dd/MM/yyyy}", d))
            If tbObs.Text.Trim().Length > 0 Then cp.AddText("Observations : " & tbObs.Text.Trim())
            cp.NewLine(2)
        End Sub
#End Region
    End Class
End Namespace
