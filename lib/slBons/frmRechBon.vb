' Framework part written from its callers in src/: the invoice and
' note search base. Filters (date range on the view's dateRech column, supplier, store), balance of the found rows,
' deletion of the ticked invoices (DeleteFacture, then WriteDeleteLog) for users holding RequiredAccess, and the
' detail form opened by a double-click.
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports Syvoza.slCommun
Imports Syvoza.slTools

Namespace slBons
    ''' <summary>
    ''' Search form for invoices and notes. PreProcessSearch stores the supplier and store choices
    ''' in idDest and idMag, then calls the base search. AddSearchFilters adds the date condition,
    ''' and ComputeTotal turns the total row into the balance shown.
    ''' </summary>
    Public Class frmRechBon
        Inherits Syvoza.slBaseGrid.frmBaseRech

        Protected Friend WithEvents gbFilter As GroupBox
        Protected Friend WithEvents ucDateSel As ucDateRange
        Protected Friend WithEvents cbFournMag As ComboBox
        Protected Friend WithEvents rbFournMag As RadioButton
        Protected Friend WithEvents rbAllFournMag As RadioButton
        Protected Friend WithEvents lblObs As Label
        Protected Friend WithEvents tbObs As TextBox
        Protected Friend WithEvents Label1 As Label
        Protected Friend WithEvents lblSolde As C1.Win.C1Input.C1Label
        Protected Friend WithEvents pnlSolde As Panel
        Protected Friend WithEvents btDelete As Button
        Protected Friend WithEvents chkAllMag As CheckBox
        Protected typeBon As Syvoza.slBase.TypeBon
        Protected modeBon As Syvoza.slBase.ModeBon
        ''' <summary>Grid columns: document id, number, atypical flag; balance = Σ soldeColPlus − Σ soldeColMoins.</summary>
        Protected colId As Integer
        Protected colNumBon As Integer
        Protected colAtypique As Integer
        ''' <summary>
        ''' Both must point at columns whose total-row cells convert with CDbl, because ComputeTotal
        ''' subtracts them.
        ''' </summary>
        Protected soldeColPlus As Integer
        Protected soldeColMoins As Integer
        ''' <summary>Right needed to delete.</summary>
        Protected RequiredAccess As Syvoza.slBase.UserAccess
        ''' <summary>Chosen supplier and store of the search (-1 = all), set by PreProcessSearch.</summary>
        Protected idDest As Integer = -1
        Protected idMag As Integer = -1
        Private Const DateField As String = "dateRech"
        ''' <summary>
        ''' The typeFM value that limits the combo's list to suppliers in FournMag.
        ''' </summary>
        Private Const TypeFournisseur As Integer = 1

        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            gbFilter = New GroupBox()
            ucDateSel = New ucDateRange()
            cbFournMag = New ComboBox()
            rbFournMag = New RadioButton()
            rbAllFournMag = New RadioButton()
            lblObs = New Label()
            tbObs = New TextBox()
            Label1 = New Label()
            lblSolde = New C1.Win.C1Input.C1Label()
            pnlSolde = New Panel()
            btDelete = New Button()
            chkAllMag = New CheckBox()
            szDialog.SuspendLayout()
            gbFilter.Name = "gbFilter"
            gbFilter.Text = "Critères"
            gbFilter.SetBounds(8, 4, 595, 104)
            gbFilter.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            ucDateSel.Name = "ucDateSel"
            ucDateSel.Location = New Point(8, 16)
            rbFournMag.Name = "rbFournMag"
            rbFournMag.Text = "Fournisseur :"
            rbFournMag.AutoSize = True
            rbFournMag.Location = New Point(290, 18)
            rbAllFournMag.Name = "rbAllFournMag"
            rbAllFournMag.Text = "Tous"
            rbAllFournMag.AutoSize = True
            rbAllFournMag.Location = New Point(290, 44)
            rbAllFournMag.Checked = True
            cbFournMag.Name = "cbFournMag"
            cbFournMag.DropDownStyle = ComboBoxStyle.DropDownList
            cbFournMag.SetBounds(390, 16, 195, 21)
            cbFournMag.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            cbFournMag.Enabled = False
            lblObs.Name = "lblObs"
            lblObs.Text = "Observations :"
            lblObs.AutoSize = True
            lblObs.Location = New Point(290, 74)
            tbObs.Name = "tbObs"
            tbObs.SetBounds(390, 71, 195, 20)
            gbFilter.Controls.AddRange(New Control() {ucDateSel, rbFournMag, rbAllFournMag, cbFournMag, lblObs, tbObs})
            elemSel.Location = New Point(8, 114)
            chkAllMag.Name = "chkAllMag"
            chkAllMag.Text = "Tous les magasins"
            chkAllMag.AutoSize = True
            chkAllMag.Location = New Point(266, 116)
            gbResult.SetBounds(8, 140, 678, 282)
            Label1.Name = "Label1"
            Label1.Text = "Solde :"
            Label1.AutoSize = True
            Label1.Location = New Point(3, 7)
            lblSolde.Name = "lblSolde"
            lblSolde.CustomFormat = "C"
            lblSolde.Font = New Font(lblSolde.Font, FontStyle.Bold)
            lblSolde.SetBounds(50, 3, 150, 20)
            lblSolde.TextAlign = ContentAlignment.MiddleLeft
            pnlSolde.Name = "pnlSolde"
            pnlSolde.SetBounds(8, 428, 250, 28)
            pnlSolde.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            pnlSolde.Controls.AddRange(New Control() {Label1, lblSolde})
            btDelete.Name = "btDelete"
            btDelete.Text = "Supprimer"
            btDelete.SetBounds(449, 430, 75, 23)
            btDelete.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            szDialog.Controls.AddRange(New Control() {gbFilter, chkAllMag, pnlSolde, btDelete})
            szDialog.ResumeLayout(False)
        End Sub

        ''' <summary>Suppliers in cbFournMag; the delete button only for users holding RequiredAccess.</summary>
        Protected Overrides Sub InitializeDialog()
            ' The list is read into a local table and the connection closed before binding. With
            ' nom as DisplayMember and id as ValueMember, SelectedValue yields the supplier id
            ' that PreProcessSearch reads.
            Dim t As New DataTable()
            Using cn As New SqlConnection(Syvoza.slConnect.gDBConfigMgr.cxString),
                  da As New SqlDataAdapter("SELECT id, nom FROM FournMag WHERE typeFM = @type ORDER BY nom", cn)
                da.SelectCommand.Parameters.AddWithValue("@type", TypeFournisseur)
                da.Fill(t)
            End Using
            cbFournMag.DisplayMember = "nom"
            cbFournMag.ValueMember = "id"
            cbFournMag.DataSource = t
            ' A button already hidden by a derived form stays hidden; otherwise it shows only with
            ' the right. The click handler checks the right again.
            btDelete.Visible = btDelete.Visible AndAlso Syvoza.slBase.gAdminOptMgr.HasRight(RequiredAccess)
            MyBase.InitializeDialog()
        End Sub

        Private Sub rbFournMag_CheckedChanged(sender As Object, e As EventArgs) Handles rbFournMag.CheckedChanged
            ' rbAllFournMag starts checked, so the combo starts disabled.
            cbFournMag.Enabled = rbFournMag.Checked
        End Sub

        Private Sub chkAllMag_CheckedChanged(sender As Object, e As EventArgs) Handles chkAllMag.CheckedChanged
            ' While this is ticked, PreProcessSearch sets idMag to -1 whatever the selector holds.
            elemSel.Enabled = Not chkAllMag.Checked
        End Sub

        Protected Overrides Function PreProcessSearch() As Boolean
            If rbFournMag.Checked Then
                ' SelectedValue is Nothing when the supplier list is empty or nothing is chosen.
                ' Returning False stops the search before the base step.
                If cbFournMag.SelectedValue Is Nothing Then
                    SyvozaMessage.Show("Choisissez un fournisseur.", Text)
                    Return False
                End If
                idDest = CInt(cbFournMag.SelectedValue)
            Else
                idDest = -1
            End If
            ' -1 means all stores. For example, with chkAllMag ticked and store 5 selected, idMag
            ' is still -1.
            idMag = If(chkAllMag.Checked OrElse gMagSelector.AllElemSelected, -1, gMagSelector.SelectedElemId)
            Return MyBase.PreProcessSearch()
        End Function

        ''' <summary>The date range applies to the view's dateRech column (document date, or due date).</summary>
        Protected Overrides Sub AddSearchFilters(ds As C1.Data.C1DataSet, view As String, e As C1.Data.FillEventArgs)
            MyBase.AddSearchFilters(ds, view, e)
            ' An empty string from SearchInterval means no date bound, so no condition is added.
            Dim f As String = ucDateSel.SearchInterval(DateField)
            If Not String.IsNullOrEmpty(f) Then e.Filter.Add(New C1.Data.FilterCondition(ds, view, f))
        End Sub

        Protected Overrides Sub ComputeTotal()
            MyBase.ComputeTotal()
            ' Without a total row the label keeps its last value. For example, plus total 1200.50
            ' and minus total 200 show 1000.50 in currency format.
            If totalRow < 0 Then Return
            lblSolde.Value = CDbl(fgResult(totalRow, soldeColPlus)) - CDbl(fgResult(totalRow, soldeColMoins))
        End Sub

        ''' <summary>The detail form of a document (Nothing = none).</summary>
        Protected Overridable Function InitDetailForm() As frmDetailBon
            ' Returning Nothing makes ZoomGrid do nothing; derived forms override this to supply
            ' their detail form.
            Return Nothing
        End Function

        ''' <summary>Opens the row's document; the search runs again when it closes with OK.</summary>
        Protected Overrides Sub ZoomGrid(ByVal gridRow As Row)
            ' Using disposes the dialog after it closes, including on the early return when no
            ' form is given.
            Using f As frmDetailBon = InitDetailForm()
                If f Is Nothing Then Return
                If f.ShowDialog(CInt(gridRow(colId))) = DialogResult.OK Then ProcessStartSearch()
            End Using
        End Sub

        ''' <summary>Deletes the ticked documents (or the current row when none is ticked), logs each, searches again.</summary>
        Private Sub btDelete_Click(sender As Object, e As EventArgs) Handles btDelete.Click
            If Not Syvoza.slBase.gAdminOptMgr.HasRight(RequiredAccess) Then
                SyvozaMessage.Show("Vous n'avez pas le droit de supprimer.", "Suppression")
                Return
            End If
            Dim rows As List(Of Row) = CheckedRows()
            ' With nothing ticked, the current row is used only when it is a data row: not a fixed
            ' header row and not the total row.
            If rows.Count = 0 AndAlso fgResult.Row >= fgResult.Rows.Fixed AndAlso fgResult.Row <> totalRow Then rows.Add(fgResult.Rows(fgResult.Row))
            If rows.Count = 0 Then Return
            If SyvozaMessage.Show(String.Format("Supprimer {0} document(s) ?", rows.Count), "Suppression",
                                  SyvozaMessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            For Each r As Row In rows
                ' Each document is deleted by the stored procedure and then logged by its grid
                ' index. The grid is reloaded only after the loop, so the indexes still match.
                SqlUtils.ExecSimpleProc("DeleteFacture", "idBon", CInt(r(colId)))
                WriteDeleteLog(r.Index)
            Next
            ' Reloading removes the deleted rows and recomputes the balance.
            ProcessStartSearch()
        End Sub
    End Class
End Namespace
