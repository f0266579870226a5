' A search dialog lists a client's open invoices so the user can spread a fixed payment amount
' over them by ticking rows. ShowDialog records the client and the amount available. FillGrid
' loads the invoices into the grid. ValidateEdit moves money between the remaining amount (Reste)
' and each row's Solde and Reglement cells whenever the selection box changes. After the dialog
' closes, ListNewFactRegl reports the ticked invoice ids with the amount applied to each. ZoomGrid
' opens an invoice's detail form.
Imports Syvoza.slCommun
Imports Syvoza.slTools
Imports Syvoza.slBaseGrid
Imports C1.Win.C1FlexGrid

Public Class frmReglRechFact
    Inherits frmBaseRech

    ''' <summary>
    ''' Grid column indexes in the same order as myColList, counting from sel = 0, so lastCol equals
    ''' 8, the number of columns.
    ''' </summary>
    Enum colDef
        sel = 0
        idFact
        num
        dateFact
        montant
        solde
        reglement
        libre
        lastCol
    End Enum

    Private idClient As Integer

    ''' <summary>
    ''' Amount of the payment not yet applied to any invoice. Setting it also refreshes lblReste,
    ''' formatted as currency for the current culture.
    ''' </summary>
    Private Property Reste() As Double
        Get
            Return _reste
        End Get
        Set(ByVal value As Double)
            _reste = value
            Me.lblReste.Text = value.ToString("c")
        End Set
    End Property
    Private _reste As Double

    ''' <summary>
    ''' Builds a fresh dictionary on each read from the ticked rows, mapping idFact to the Reglement
    ''' amount that ValidateEdit put on that row. Dictionary.Add throws if two ticked rows carry the
    ''' same idFact.
    ''' </summary>
    Public ReadOnly Property ListNewFactRegl() As Dictionary(Of Integer, Double)
        Get
            Dim d As New Dictionary(Of Integer, Double)
            For Each r As Row In Me.CheckedRows()
                d.Add(r.Item(colDef.idFact), r.Item(colDef.reglement))
            Next
            Return d
        End Get
    End Property

    Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.szDialog.AutoSizeMode = C1.Win.C1Sizer.AutoSizeEnum.Grid

        ' Enables grid editing so the selection box can be toggled, asks for a totals row, and
        ' hands over the column layout.
        Me.fgAllowEdit = True
        Me.hasTotalRow = True
        Me.ColList = myColList

    End Sub

    ''' <summary>
    ''' Field initializers run before the constructor body, so myColList is already filled when the
    ''' constructor assigns it to ColList.
    ''' </summary>
    Private myColList As New List(Of cGridColDesc) From {
            New cGridColDesc("sel", cGridColDesc.gridColType.Selection, 4),
            New cGridColDesc("idFact", cGridColDesc.gridColType.ID, 1),
            New cGridColDesc("Numéro"),
            New cGridColDesc("Date", cGridColDesc.gridColType.dDate),
            New cGridColDesc("Montant", cGridColDesc.gridColType.dMoney, 2),
            New cGridColDesc("Solde", cGridColDesc.gridColType.dMoney, 2),
            New cGridColDesc("Reglement", cGridColDesc.gridColType.dMoney, 1),
            New cGridColDesc("Libre", cGridColDesc.gridColType.dBit)
        }

    ''' <summary>
    ''' idClient and Reste must be set before the base ShowDialog runs, because FillGrid filters on
    ''' idClient and ValidateEdit spends Reste.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal idClient As Integer, ByVal max As Double) As DialogResult

        SetIcon(My.Resources.fact_Regl_16)

        Me.idClient = idClient
        Me.Reste = max

        Return MyBase.ShowDialog()

    End Function

    ''' <summary>
    ''' Liste des factures non incluses dans cette remise de chèque.
    ''' </summary>
    Public ListFactSkip As New List(Of Integer)

    ''' <summary>
    ''' The client's unpaid invoices with a balance left (view ReglFactureClient), oldest first,
    ''' except those of ListFactSkip. Nothing is ticked and nothing paid yet.
    ''' </summary>
    Protected Overrides Function FillGrid() As Integer
        ' n counts only the rows actually added, so invoices excluded by ListFactSkip are not
        ' included in the returned total.
        Dim n As Integer = 0
        BeginDatabaseSearch()
        Using cx As New SqlClient.SqlConnection(slConnect.gDBConfigMgr.cxString), _
              cmd As New SqlClient.SqlCommand("SELECT idFact, numero, dateFact, montant, solde, libre FROM ReglFactureClient " & _
                                              "WHERE idDest = @idClient AND solde > 0 ORDER BY dateFact, numero", cx)
            cmd.Parameters.AddWithValue("@idClient", idClient)
            cx.Open()
            Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                While rd.Read()
                    If ListFactSkip.Contains(CInt(rd("idFact"))) Then Continue While
                    ' EndDatabaseSearch is called once, when the first kept row arrives. If every
                    ' row is skipped or none match, this method never calls it.
                    If n = 0 Then EndDatabaseSearch()
                    n += 1
                    Dim gr As Row = fgResult.Rows.Add()
                    gr.Item(colDef.sel) = False
                    gr.Item(colDef.idFact) = rd("idFact")
                    gr.Item(colDef.num) = rd("numero")
                    gr.Item(colDef.dateFact) = rd("dateFact")
                    gr.Item(colDef.montant) = CDbl(rd("montant"))
                    gr.Item(colDef.solde) = CDbl(rd("solde"))
                    gr.Item(colDef.reglement) = 0.0
                    gr.Item(colDef.libre) = CBool(rd("libre"))
                End While
            End Using
        End Using
        Return n
    End Function

    Protected Overrides Function ValidateEdit(ByVal r As Integer, ByVal c As Integer, ByVal cbState As C1.Win.C1FlexGrid.CheckEnum) As Boolean

        If Not c = colDef.sel Then Return True

        Dim gr As Row = Me.fgResult.Rows(r)

        ' Ticking a row applies as much of Reste as the invoice balance allows. For example, with
        ' Reste 100 and Solde 150, Reglement becomes 100, Solde becomes 50 and Reste becomes 0.
        ' With Reste 100 and Solde 40, Reglement becomes 40, Solde becomes 0 and Reste becomes 60.
        If cbState = CheckEnum.Checked Then

            ' With nothing left to apply, it shows the message and returns False, leaving the row
            ' and Reste unchanged.
            If Me.Reste = 0 Then
                SyvozaMessage.Show("Le solde de ce règlement est à 0.", "Vous ne pouvez plus ajouter de facture.", "Règlement client")
                Return False
            End If

            ' Partial payment: the whole remaining amount goes to this invoice, and the rest of
            ' the invoice balance stays in Solde.
            If CDbl(gr.Item(colDef.solde)) > Reste Then

                SyvozaMessage.Show("Le solde de ce règlement est inférieur au solde de la facture.", "La facture n'est pas réglée en totalitée.", "Règlement client", SyvozaMessageBoxButtons.OK, MessageBoxIcon.Asterisk)

                gr.Item(colDef.reglement) = Reste
                gr.Item(colDef.solde) = CMoney(CDbl(gr.Item(colDef.solde)) - Reste)

                Reste = 0

            Else

                gr.Item(colDef.reglement) = CDbl(gr.Item(colDef.solde))

                Reste = CMoney(Reste - CDbl(gr.Item(colDef.solde)))

                gr.Item(colDef.solde) = 0

            End If

        Else

            ' Unticking reverses the tick exactly: the row's Reglement goes back into Reste and
            ' onto Solde. In the 150 example, Reste returns to 100 and Solde to 150.
            Reste += CDbl(gr.Item(colDef.reglement))

            gr.Item(colDef.solde) = CMoney(CDbl(gr.Item(colDef.solde)) + CDbl(gr.Item(colDef.reglement)))
            gr.Item(colDef.reglement) = 0
        End If

        Return True

    End Function

    Protected Overrides Sub ZoomGrid(ByVal gridRow As C1.Win.C1FlexGrid.Row)

        ' The libre flag chooses which detail form opens, FrmDetailFaLibre or FrmDetailFa, each
        ' given the invoice id. If that form closes with OK, ProcessStartSearch is called.
        If gridRow.Item(colDef.libre) Then
            Using frm As New FrmDetailFaLibre
                If frm.ShowDialog(gridRow.Item(colDef.idFact), Syvoza.slBaseGrid.defs.AutoPrintMode.None) = DialogResult.OK Then
                    ProcessStartSearch()
                End If
            End Using
        Else
            Using frm As New FrmDetailFa
                If frm.ShowDialog(gridRow.Item(colDef.idFact), Syvoza.slBaseGrid.defs.AutoPrintMode.None) = DialogResult.OK Then
                    ProcessStartSearch()
                End If
            End Using
        End If

    End Sub

End Class
