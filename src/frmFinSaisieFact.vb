' Ends an invoice entry: the ShowDialog overload fills in the totals fields from the caller's net
' amount and discount, then shows the form modally. SaveFact writes the invoice header through the
' AddFact procedure and keeps the new id. If the payment schedule was edited, it then replaces
' that invoice's schedule rows. F3 or the dispatch button opens frmFactDispatch with the current
' total and the schedule view, filling the dataset first. idFact and MontantTTC give the caller
' the results once the form is closed.
Option Strict Off
Option Explicit On
Imports Syvoza.slBase
Imports Syvoza.slConnect
Imports Syvoza.slCommun
Imports Syvoza.slCommun.defs
Imports Syvoza.slCommun.SqlUtils

Public Class frmFinSaisieFact
    Inherits Syvoza.Detail.dtBons2.frmTotFact

    ReadOnly Property idFact() As Integer
        Get
            idFact = myIdFact
        End Get
    End Property
    ReadOnly Property MontantTTC() As Double
        Get
            MontantTTC = CDbl(lblTTC.Value)
        End Get
    End Property


    Private dateStr As String
    ''' <summary>
    ''' Stays -1 when the caller omits it, and is passed unchanged to AddFact.
    ''' </summary>
    Private qtt As Decimal

    Public Overloads Function ShowDialog(ByVal numFact As String, ByVal typeFact As TypeFact, _
                                         ByVal totalHT As Double, ByVal pRemise As Double, _
                                         ByVal dateStr As String, Optional ByVal qtt As Decimal = -1) As System.Windows.Forms.DialogResult
        Me.numFact = numFact
        Me.typeFact = typeFact
        Me.dateStr = dateStr
        Me.qtt = qtt

        ' totalHT arrives already discounted, so the gross amount is rebuilt from it: 900 with a
        ' discount of 0.1 gives 900 / 0.9 = 1000.
        montant = totalHT / (1 - pRemise)
        lblHT.Value = montant
        tbPRemise.Value = pRemise
        tbPEscompte.Value = 0
        tbPTP.Value = 0
        tbPTransport.Value = gTVAMgr.GetBaseTVA
        lblMRemise.Value = 0
        lblMEscompte.Value = 0
        lblMTP.Value = 0
        tbMTransport.Value = 0
        ' Runs only after every field is set, so it works from this call's values and not those
        ' left from an earlier showing.
        ComputeValues()
        ShowDialog = Me.ShowDialog()
    End Function

    Private Sub DispatchFact()
        ' The dataset is filled only once, and BeforeFill limits its EchFact table to rows with
        ' idFact -1.
        If Not DSSaisieFact.Filled Then DSSaisieFact.Fill()
        Using frmB As New frmFactDispatch
            frmB.ShowDialog(-1, numFact, typeFact, CDbl(lblTTC.Value), dvEchFact)
        End Using
    End Sub

    Public Sub AllowChangeRemise()
        tbPRemise.ReadOnly = False
    End Sub

    Protected Overrides Sub SaveFact()
        Dim k As Integer = 0
        Using p As New cProcExec("AddFact")
            p.AddParam("type", typeFact)
            p.AddParam("numero", numFact)
            p.AddParam("date", dateStr)
            p.AddParam("montant", lblTTC.Value)
            p.AddParam("montantht", lblHT.Value)
            ' Flag is 1 as soon as the schedule has at least one row.
            p.AddParam("ech", If(dvEchFact.Count = 0, 0, 1))
            ' The VAT amounts become tva1, tva2 and so on. The loop below pads with zeros up to
            ' tva5, so three amounts give tva4 = 0 and tva5 = 0.
            For Each d As Double In gTVAMgr.GetAmounts
                k += 1
                p.AddParam("tva" & k, d)
            Next
            Do While k < 5
                k += 1
                p.AddParam("tva" & k, 0)
            Loop
            ' The rates are kept as fractions but sent as percentages, so 0.05 is sent as 5.
            p.AddParam("remise", CDbl(tbPRemise.Value) * 100)
            p.AddParam("escompte", CDbl(tbPEscompte.Value) * 100)
            p.AddParam("taxePara", CDbl(tbPTP.Value) * 100)
            p.AddParam("transportHT", tbMTransport.Value)
            p.AddParam("transportTVA", CDbl(tbPTransport.Value) * 100)
            p.AddParam("tvaFixe", If(skipTVACalc, 1, 0))
            p.AddParam("qtt", qtt)
            p.AddParam("id", 0, ParameterDirection.Output)
            p.Exec()
            ' The output id is read only after Exec. The schedule rows and the idFact property
            ' both depend on it.
            myIdFact = p.IntParamValue("id")
        End Using
        ' If the dataset has no changes, the schedule rows already stored for this invoice are
        ' left as they are.
        If DSSaisieFact.HasChanges() Then

            ' vidage table EchFact
            ExecSimpleProc("CleanEchFact", "idFact", myIdFact)
            If dvEchFact.Count <> 0 Then
                Using p As New cProcExec("AddEchFact")
                    p.AddParam("idFact", myIdFact)
                    ' One command is reused for every row. Only the date, passed as a string of
                    ' length 10, and the amount change before each Exec.
                    p.AddParam("dateEch", "", 10, ParameterDirection.Input)
                    p.AddParam("montant", Decimal.Zero)
                    For k = 0 To dvEchFact.Count - 1
                        p.ChangeParamValue("dateEch", dvEchFact(k).Item("dateEch"))
                        p.ChangeParamValue("montant", dvEchFact(k).Item("montant"))
                        p.Exec()
                    Next
                End Using
            End If
        End If

        ' This line is reached only if every procedure call above returned without an exception.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub frmFinSaisieFact_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F3
                DispatchFact()
                e.Handled = True
        End Select
    End Sub

    Private Sub btDispatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDispatch.Click
        DispatchFact()
    End Sub

    Private Sub DSSaisieFact_BeforeFill(ByVal sender As Object, ByVal e As C1.Data.FillEventArgs) Handles DSSaisieFact.BeforeFill
        ' Uses the same -1 id that DispatchFact passes to frmFactDispatch.
        e.Filter.Add(New C1.Data.FilterCondition(DSSaisieFact, dvEchFact.TableName, "idFact=-1"))
    End Sub

End Class
