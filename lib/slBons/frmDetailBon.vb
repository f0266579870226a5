' Framework part written from its callers in src/: base of the
' detail dialogs of one document (invoice, delivery note, order) read from the data set DSBon.
Imports Syvoza.slBase
Imports Syvoza.slBaseGrid.defs
Imports Syvoza.slCommun
Imports Syvoza.slConnect
Imports Syvoza.slTools

Namespace slBons
    ''' <summary>
    ''' One document (row 0 of dvBon, filtered on IdBon) with its info group (number, date, source, destination) above
    ''' its lines in fgResult. ShowDialog(id, printMode) loads it, builds and fills the grid, then shows it, prints it
    ''' or writes it as PDF. The derived designers set dvBon.TableViewName and lay out their own controls.
    ''' </summary>
    Public Class frmDetailBon
        Inherits Syvoza.slBaseGrid.frmBaseGrid

#Region "Contrôles"
        Protected Friend WithEvents lblDate As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTDate As Label
        Protected Friend WithEvents gbInfo As GroupBox
        Protected Friend WithEvents lblDest As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTDest As Label
        Protected Friend WithEvents lblSource As C1.Win.C1Input.C1Label
        Protected Friend WithEvents lblTSource As Label
        Protected Friend WithEvents DSBon As C1.Data.C1DataSet
        Protected Friend WithEvents dvBon As C1.Data.C1DataView
        Protected Friend WithEvents tbNum As C1.Win.C1Input.C1TextBox
        Protected Friend WithEvents lblNum As Label
        Protected Friend WithEvents pbColis As PictureBox
        Protected Friend WithEvents btOK As Button
        Protected Friend WithEvents btPrintEtiq As Button
        Protected Friend WithEvents chkShowCoul As CheckBox
#End Region

#Region "Champs"
        Protected IdBon As Integer
        Protected idDest As Integer
        Protected idSource As Integer
        ''' <summary>True from construction until the dialog is loaded: change handlers then do nothing.</summary>
        Protected initializingForm As Boolean = True
        Protected initialTotal As Double
        Protected initialQtt As Decimal
        Protected modeDeBon As ModeBon
        Protected typeDeBon As TypeBon
        Protected typeBonText As String = ""
        Public PrintCanceled As Boolean
        Protected printingDetail As Boolean
        ''' <summary>PDF written in pdfoutput mode; Nothing = a temporary file, whose name is written back here.</summary>
        Public OutputFile As String
        Protected ReadOnlyMode As Boolean
        Protected modeSaisieCB As Boolean
        Protected destInfo As cFournMagInfo
        Protected sourceInfo As cFournMagInfo
        Protected printOpt As cPrintOpt
        ''' <summary>Set once the close question has been answered (or OK saved), so that closing asks only once.</summary>
        Private _closeChecked As Boolean
#End Region

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            ' Sized first, outside SuspendLayout, so that szDialog (docked) has its final size when the children are placed.
            Me.ClientSize = New Size(694, 538)
            Me.lblTDate = New Label()
            Me.lblDate = New C1.Win.C1Input.C1Label()
            Me.lblTSource = New Label()
            Me.lblSource = New C1.Win.C1Input.C1Label()
            Me.lblTDest = New Label()
            Me.lblDest = New C1.Win.C1Input.C1Label()
            Me.gbInfo = New GroupBox()
            Me.lblNum = New Label()
            Me.tbNum = New C1.Win.C1Input.C1TextBox()
            Me.pbColis = New PictureBox()
            Me.DSBon = New C1.Data.C1DataSet()
            Me.dvBon = New C1.Data.C1DataView()
            Me.btOK = New Button()
            Me.btPrintEtiq = New Button()
            Me.chkShowCoul = New CheckBox()
            Me.gbInfo.SuspendLayout()
            Me.szDialog.SuspendLayout()
            Me.SuspendLayout()
            ' lblTDate
            Me.lblTDate.AutoSize = True
            Me.lblTDate.Location = New Point(12, 13)
            Me.lblTDate.Name = "lblTDate"
            Me.lblTDate.Text = "Date :"
            ' lblDate
            Me.lblDate.Location = New Point(110, 10)
            Me.lblDate.Name = "lblDate"
            Me.lblDate.Size = New Size(120, 20)
            Me.lblDate.CustomFormat = "dd/MM/yyyy"
            ' lblTSource
            Me.lblTSource.AutoSize = True
            Me.lblTSource.Location = New Point(12, 37)
            Me.lblTSource.Name = "lblTSource"
            Me.lblTSource.Text = "Emetteur :"
            ' lblSource
            Me.lblSource.Location = New Point(110, 34)
            Me.lblSource.Name = "lblSource"
            Me.lblSource.Size = New Size(230, 20)
            ' lblTDest
            Me.lblTDest.AutoSize = True
            Me.lblTDest.Location = New Point(12, 61)
            Me.lblTDest.Name = "lblTDest"
            Me.lblTDest.Text = "Destinataire :"
            ' lblDest
            Me.lblDest.Location = New Point(110, 58)
            Me.lblDest.Name = "lblDest"
            Me.lblDest.Size = New Size(230, 20)
            ' lblNum
            Me.lblNum.AutoSize = True
            Me.lblNum.ForeColor = Color.Blue
            Me.lblNum.Location = New Point(10, 21)
            Me.lblNum.Name = "lblNum"
            Me.lblNum.Text = "N° :"
            ' tbNum
            Me.tbNum.Location = New Point(50, 18)
            Me.tbNum.Name = "tbNum"
            Me.tbNum.Size = New Size(100, 20)
            Me.tbNum.DataBindings.Add(New Binding("Value", Me.dvBon, "numero", True))
            ' pbColis
            Me.pbColis.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            Me.pbColis.Location = New Point(302, 14)
            Me.pbColis.Name = "pbColis"
            Me.pbColis.Size = New Size(24, 24)
            Me.pbColis.Visible = False
            ' gbInfo
            Me.gbInfo.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.gbInfo.Controls.Add(Me.lblNum)
            Me.gbInfo.Controls.Add(Me.tbNum)
            Me.gbInfo.Controls.Add(Me.pbColis)
            Me.gbInfo.Location = New Point(350, 2)
            Me.gbInfo.Name = "gbInfo"
            Me.gbInfo.Size = New Size(332, 82)
            Me.gbInfo.Text = "Informations"
            ' DSBon
            Me.DSBon.BindingContextCtrl = Me
            Me.DSBon.DataLibrary = "slDataLibrary"
            Me.DSBon.DataSetDef = "DSBon"
            Me.DSBon.Locale = New System.Globalization.CultureInfo("fr-FR")
            Me.DSBon.Name = "DSBon"
            Me.DSBon.SchemaClassName = "Syvoza.slDataLibrary.DataClass"
            ' dvBon
            Me.dvBon.BindingContextCtrl = Me
            Me.dvBon.DataSet = Me.DSBon
            ' gbResult
            Me.gbResult.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Me.gbResult.Location = New Point(12, 90)
            Me.gbResult.Size = New Size(670, 385)
            ' chkShowCoul
            Me.chkShowCoul.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            Me.chkShowCoul.AutoSize = True
            Me.chkShowCoul.Location = New Point(12, 486)
            Me.chkShowCoul.Name = "chkShowCoul"
            Me.chkShowCoul.Text = "Couleurs"
            ' btPrintEtiq
            Me.btPrintEtiq.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.btPrintEtiq.Location = New Point(350, 482)
            Me.btPrintEtiq.Name = "btPrintEtiq"
            Me.btPrintEtiq.Size = New Size(80, 25)
            Me.btPrintEtiq.Text = "Étiquettes"
            Me.btPrintEtiq.Visible = False
            ' btPrint, btOK, btClose
            Me.btPrint.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.btPrint.Location = New Point(434, 482)
            Me.btPrint.Size = New Size(80, 25)
            Me.btPrint.Text = "Imprimer"
            Me.btOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.btOK.Location = New Point(518, 482)
            Me.btOK.Name = "btOK"
            Me.btOK.Size = New Size(80, 25)
            Me.btOK.Text = "Valider"
            Me.btClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.btClose.Location = New Point(602, 482)
            Me.btClose.Size = New Size(80, 25)
            Me.btClose.Text = "Fermer"
            ' szDialog
            Me.szDialog.Controls.Add(Me.lblTDate)
            Me.szDialog.Controls.Add(Me.lblDate)
            Me.szDialog.Controls.Add(Me.lblTSource)
            Me.szDialog.Controls.Add(Me.lblSource)
            Me.szDialog.Controls.Add(Me.lblTDest)
            Me.szDialog.Controls.Add(Me.lblDest)
            Me.szDialog.Controls.Add(Me.gbInfo)
            Me.szDialog.Controls.Add(Me.chkShowCoul)
            Me.szDialog.Controls.Add(Me.btPrintEtiq)
            Me.szDialog.Controls.Add(Me.btOK)
            ' frmDetailBon
            Me.Name = "frmDetailBon"
            Me.StartPosition = FormStartPosition.CenterParent
            Me.Text = "Détail"
            Me.gbInfo.ResumeLayout(False)
            Me.gbInfo.PerformLayout()
            Me.szDialog.ResumeLayout(False)
            Me.szDialog.PerformLayout()
            Me.ResumeLayout(False)
        End Sub

#Region "Ouverture"
        ''' <summary>Called before ShowDialog: nothing can be changed or saved.</summary>
        Public Sub SetReadOnlyMode()
            ReadOnlyMode = True
        End Sub

        ''' <summary>True for the invoice forms (the documents grouping notes).</summary>
        Protected Overridable ReadOnly Property TypeBonFacture As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Loads the document idDuBon, builds and fills the grid before anything is shown, then: None shows the
        ''' dialog; automaticprint prints it without preview; pdfoutput writes it to OutputFile (a temporary file
        ''' when Nothing, its name written back). The print modes return Cancel when the print was cancelled.
        ''' </summary>
        Public Overloads Function ShowDialog(idDuBon As Integer, Optional aPrintMode As AutoPrintMode = AutoPrintMode.None) As DialogResult
            IdBon = idDuBon
            PrintMode = aPrintMode
            ' a shown dialog's bound controls get their values once it is initialized (OnLoad)
            If PrintMode = AutoPrintMode.None Then BindingContext(dvBon).SuspendBinding()
            LoadBon()
            If PrintMode = AutoPrintMode.None Then LoadDialogOptions()
            InitializeDialog()
            If PrintMode <> AutoPrintMode.None Then
                LoadDialog()
                initializingForm = False
            End If

            Select Case PrintMode
                Case AutoPrintMode.automaticprint
                    RefreshPrintModeBoundControls()
                    ProcessPrintGrid(False)
                Case AutoPrintMode.pdfoutput
                    RefreshPrintModeBoundControls()
                    If String.IsNullOrEmpty(OutputFile) Then
                        OutputFile = IO.Path.Combine(IO.Path.GetTempPath(), "bon_" & IdBon & "_" & Guid.NewGuid().ToString("N") & ".pdf")
                    End If
                    SavePdfGrid(OutputFile)
                Case Else
                    Return MyBase.ShowDialog()
            End Select
            Return If(PrintCanceled, DialogResult.Cancel, DialogResult.OK)
        End Function

        ''' <summary>Fills dvBon with the row of IdBon; sets idSource/idDest, sourceInfo/destInfo and the info group.</summary>
        Private Sub LoadBon()
            DSBon.Fill(New String() {dvBon.TableViewName})
            If dvBon.Count = 0 Then
                Throw New cTools.SyvozaException(String.Format("Bon introuvable (n° interne {0}).", IdBon))
            End If
            Dim row As C1.Data.C1DataRow = dvBon(0)
            If Not IsDBNull(row("idSource")) Then
                idSource = CInt(row("idSource"))
                sourceInfo = New cFournMagInfo(idSource)
            End If
            If Not IsDBNull(row("idDest")) Then
                idDest = CInt(row("idDest"))
                destInfo = New cFournMagInfo(idDest)
            End If
            ShowBonInfo()
        End Sub

        ''' <summary>Number, source and destination from row 0 (the date is shown by the derived level knowing its column).</summary>
        Private Sub ShowBonInfo()
            Dim row As C1.Data.C1DataRow = dvBon(0)
            tbNum.Value = row("numero")
            lblSource.Value = row("nomSource")
            lblDest.Value = row("nomDest")
        End Sub

        Private Sub DSBon_BeforeFill(sender As Object, e As C1.Data.FillEventArgs) Handles DSBon.BeforeFill
            e.Filter.Add(New C1.Data.FilterCondition(DSBon, dvBon.TableViewName, "id = " & IdBon))
        End Sub

        ''' <summary>Runs last in the derived InitializeDialog: read-only state, then the grid is built and filled.</summary>
        Protected Overrides Sub InitializeDialog()
            If ReadOnlyMode Then
                btOK.Visible = False
                tbNum.ReadOnly = True
            End If
            If typeBonText.Length > 0 AndAlso Text = "Détail" Then Text = "Détail " & typeBonText
            MyBase.InitializeDialog()
            ProcessStartSearch()
        End Sub

        ''' <summary>A document can always be printed, even without lines.</summary>
        Protected Overrides Sub EnableActionButtons(ByVal enable As Boolean)
        End Sub

        ''' <summary>A shown dialog: the bound controls take the row's values, then LoadDialog runs.</summary>
        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            BindingContext(dvBon).ResumeBinding()
            CType(BindingContext(dvBon), CurrencyManager).Refresh()
            LoadDialog()
            initializingForm = False
        End Sub

        ''' <summary>Runs once the grid is filled, when the dialog loads or before it is printed.</summary>
        Protected Overridable Sub LoadDialog()
        End Sub

        ''' <summary>Bindings stay empty on a form that is never shown: the print modes copy the row's values here.</summary>
        Protected Overridable Sub RefreshPrintModeBoundControls()
            ShowBonInfo()
        End Sub

        ''' <summary>The document is mailed to the destination's billing address.</summary>
        Protected Overrides Function GetEmailDestination() As String
            Return If(destInfo Is Nothing, "", destInfo.eMailFacturation)
        End Function

        Protected Overrides Sub LoadDialogOptions()
            MyBase.LoadDialogOptions()
            gDialogOptMgr.GetOption(Me, chkShowCoul, chkShowCoul.Checked)
        End Sub

        Protected Overrides Sub SaveDialogOptions()
            MyBase.SaveDialogOptions()
            gDialogOptMgr.SetOption(Me, chkShowCoul)
        End Sub
#End Region

#Region "Enregistrement"
        ''' <summary>True when the document has unsaved changes (the base: edits of dvBon).</summary>
        Protected Overridable Function DataHasChanged() As Boolean
            BindingContext(dvBon).EndCurrentEdit()
            Return DSBon.HasChanges()
        End Function

        ''' <summary>Saves the changes in one transaction, then logs them. True = saved (the dialog closes with OK).</summary>
        Protected Overridable Function SaveDataChanges() As Boolean
            Try
                gTxMgr.StartTransaction()
                DSBon.Update()
                gTxMgr.CommitTransaction()
            Catch ex As Exception
                gTxMgr.RollbackTransaction()
                Throw New cTools.SyvozaException("Erreur lors de l'enregistrement du bon.", ex)
            End Try
            WriteLog()
            Return True
        End Function

        ''' <summary>Closing without saving: the base has nothing to undo (the rows go with the form).</summary>
        Protected Overridable Sub CancelDataChanges()
        End Sub

        ''' <summary>Writes the operation log of a save; the derived forms know its text.</summary>
        Protected Overridable Sub WriteLog()
        End Sub

        ''' <summary>Saves, showing the error instead of closing when the save fails.</summary>
        Private Function TrySave() As Boolean
            Try
                Return SaveDataChanges()
            Catch ex As Exception
                Dim msg As String = ex.Message
                If ex.InnerException IsNot Nothing Then msg &= vbCrLf & ex.InnerException.Message
                SyvozaMessage.Show(msg, Text, SyvozaMessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
            Dim saved As Boolean = False
            If DataHasChanged() Then
                If Not TrySave() Then Exit Sub
                saved = True
            End If
            _closeChecked = True
            DialogResult = If(saved, DialogResult.OK, DialogResult.Cancel)
        End Sub

        ''' <summary>Closing with unsaved changes asks whether to save them; "non" cancels them.</summary>
        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            If Not _closeChecked AndAlso Not ReadOnlyMode AndAlso DataHasChanged() Then
                If SyvozaMessage.Show("Voulez-vous enregistrer les modifications ?", Text, SyvozaMessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    If Not TrySave() Then
                        e.Cancel = True
                        Exit Sub
                    End If
                    DialogResult = DialogResult.OK
                Else
                    CancelDataChanges()
                End If
            End If
            _closeChecked = True
            MyBase.OnFormClosing(e)
        End Sub
#End Region
    End Class
End Namespace
