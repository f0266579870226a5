' Customer-order detail form built on a shared order-form base. The constructor fixes the order
' mode and type, and InitializeDialog loads the margin and priority flag from the first row of
' dvBon. In read-only mode or when modeSaisieCB is set, it locks those controls. The print hooks
' hide grid columns 2 and 7 and afterwards show column 2 again according to Utils.CanShowFourn.
' The margin (tbMarge) and discount (tbRemise) combine into coefRemiseMarge. Margin and priority
' changes are written at once to the Commandes row whose id is IdBon.
Imports Syvoza.slConnect
Imports Syvoza.slBase.defs
Imports Syvoza.slCommun
Imports Syvoza.slTools

Partial Public Class frmDetailBCClient : Inherits slBons.frmDetailBaseBC

Public Sub New()
    ' Cet appel est requis par le concepteur.
    InitializeComponent()

    ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
    Me.szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.Grid
    modeDeBon = slBase.ModeBon.BonCommClient
    typeBonText = "commande client"
    typeDeBon = slBase.TypeBon.TypeCmdClient
End Sub

Protected Overrides Sub RefreshPrintModeBoundControls()
    ' The margin is reloaded from the order row before the base refresh, so printed values match
    ' the stored order.
    tbMarge.Value = dvBon(0)("comRetro")
    MyBase.RefreshPrintModeBoundControls()
End Sub

Protected Overrides Sub InitializeDialog()
    tbMarge.Value = CDbl(dvBon(0)("comRetro"))
    ' DBNull is tested first because converting it to Boolean would throw. The box is only ever
    ' checked here, never cleared.
    If dvBon(0)("prioritaire") IsNot DBNull.Value AndAlso dvBon(0)("prioritaire") Then
        chkPrioritaire.Checked = True
    End If
    Me.tbNum.Enabled = False
    If ReadOnlyMode Or modeSaisieCB Then
        tbMarge.Enabled = False
        chkPrioritaire.Enabled = False
        tbRemise.Enabled = False
    End If

    Me.lblTSource.Text = "Dépot:"
    Me.lblTDest.Text = "Client:"

    colPVM = 0
    ' Column 7 is the one captioned "P.A." in PrepareGrid and hidden when printing.
    colPAExp = 7

    chkAffichageDesPrixDachatExpediteur.Text = "Affichage P.A."
    Me.btPrintEtiq.Visible = False

    MyBase.InitializeDialog()
End Sub

Protected Overrides Sub PrepareGrid()
    MyBase.PrepareGrid()
    Me.fgResult.Cols(7).Caption = "P.A."
End Sub
Protected Overrides Sub PrepareGridForPrint()
    MyBase.PrepareGridForPrint()
    Me.fgResult.Cols(2).Visible = False
    Me.fgResult.Cols(7).Visible = False
End Sub

Protected Overrides Sub EndProcessPrintGrid()
    Me.fgResult.Cols(2).Visible = Utils.CanShowFourn()
    MyBase.EndProcessPrintGrid()
End Sub

Protected Overrides Sub PrintHeader()
    Dim table As C1.C1Preview.RenderTable = cp.PrepareAdressHeader
    sourceInfo.FillAdressTable(table, cFournMagInfo.FillAddressTablePosition.Left)
    ' A pro-forma prints the full client address plus billing details on the right. Otherwise the
    ' delivery address table gets the order number, date and whether a logo takes space.
    If Not printOpt Is Nothing AndAlso printOpt.proFormat Then
        destInfo.FillAdressTable(table, cFournMagInfo.FillAddressTablePosition.Right)
        destInfo.AddClientFactInfo(table)
    Else
        destInfo.FillClientLivrAdressTable(table, Me.tbNum.Text, Me.lblDate.Value, gGlobalOptions.LogoPosition <> slBase.cGlobalOptions.PositionLogo.Absent)
    End If
    cp.AddElement(table)
    MyBase.PrintHeader()
End Sub

Private Sub tbRemise_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbRemise.Validated
    ' Discount 10 and margin 1.5 give (1 - 0.1) * 1.5 = 1.35.
    Me.coefRemiseMarge = (1 - CDbl(Me.tbRemise.Value) / 100) * CDbl(Me.tbMarge.Value)
    MyBase.SetTotalCols()
    ChangeVisualisation()
End Sub

Private Sub btChangeMarge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btChangeMarge.Click
    ChangeMarge()
End Sub

Protected Overrides Sub SaveDialogOptions()
    MyBase.SaveDialogOptions()
    gDialogOptMgr.SetOption(Me, chkAffichageDesPrixDachatExpediteur)
End Sub

Protected Overrides Sub LoadDialogOptions()
    MyBase.LoadDialogOptions()
    If Utils.CanViewPA Then
        gDialogOptMgr.GetOption(Me, chkAffichageDesPrixDachatExpediteur, chkAffichageDesPrixDachatExpediteur.Checked)
    Else
        chkAffichageDesPrixDachatExpediteur.Visible = False
    End If
End Sub

Private Sub ChangeMarge()
    Dim newMarge As Double = Me.tbMarge.Value
    Dim oldMarge As Double = newMarge
    ' Nothing happens if the entry is cancelled or equals the current margin. oldMarge keeps the
    ' prior value for the restore below.
    If cTools.EnterDoubleNumber(My.Resources.TxtEntrezLaNouvelleMarge, newMarge) AndAlso newMarge <> CDbl(Me.tbMarge.Value) Then
        Me.tbMarge.Value = newMarge
        Me.coefRemiseMarge = newMarge * (1 - CDbl(Me.tbRemise.Value) / 100)
        ' The flag makes ChangeRemise recompute the coefficient after later discount changes.
        Me.coefChanged = True
        Try
            Using dc As New dcClientDataContext(gDBConfigMgr.cxString)
                ' First throws if no order has IdBon, and that failure is rethrown wrapped in a
                ' SyvozaException.
                dc.Commandes.First(Function(f) f.id = IdBon).comRetro = newMarge
                dc.SubmitChanges()
            End Using
        Catch ex As Exception
            ' The margin was not saved: the form shows the stored one again.
            Me.tbMarge.Value = oldMarge
            ' The coefficient is rebuilt from the old margin so it stays consistent with the
            ' restored field.
            Me.coefRemiseMarge = oldMarge * (1 - CDbl(Me.tbRemise.Value) / 100)
            gTxMgr.RollbackTransaction()
            Throw New cTools.SyvozaException(My.Resources.ErrorErreurDeMiseAJourDuBonDeCommande, ex)
        End Try
    End If
End Sub

Protected Overrides Sub ChangeRemise()
    MyBase.DoChangeRemise()
    If Me.coefChanged Then
        ' The coefficient is only recomputed here once the margin has been changed on this form.
        Me.coefRemiseMarge = (1 - CDbl(Me.tbRemise.Value) / 100) * CDbl(Me.tbMarge.Value)
    End If
End Sub

Private Sub chkPrioritaire_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPrioritaire.Click
    Using dc As New dcClientDataContext(gDBConfigMgr.cxString)
        ' Saved on each click with no error handling: First throws if no order has IdBon.
        dc.Commandes.First(Function(f) f.id = IdBon).prioritaire = chkPrioritaire.Checked
        dc.SubmitChanges()
    End Using
End Sub
End Class
