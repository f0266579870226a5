' Framework part written from its callers in src/: the search base
' (selector, Rechercher button, "no result" label, check column) and the 12-month due-date grid per store.
Imports System.Reflection
Imports C1.Win.C1FlexGrid
Imports Syvoza.slCommun

Namespace slBaseGrid
    Public Class frmBaseRech
        Inherits frmBaseGrid

        Protected Friend WithEvents elemSel As ucElemSel
        Protected Friend WithEvents lblNoResult As Label
        Protected Friend WithEvents btSearch As Button
        ''' <summary>The search runs when the dialog opens.</summary>
        Public Property AutoSearch As Boolean
        Public Property ElemSelectorType As Syvoza.slBase.FilterTableType

        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            elemSel = New ucElemSel()
            lblNoResult = New Label()
            btSearch = New Button()
            szDialog.SuspendLayout()
            elemSel.Name = "elemSel"
            elemSel.SetBounds(8, 8, 250, 21)
            btSearch.Name = "btSearch"
            btSearch.Text = "Rechercher"
            btSearch.SetBounds(611, 8, 75, 23)
            btSearch.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            lblNoResult.Name = "lblNoResult"
            lblNoResult.Text = "Aucun résultat"
            lblNoResult.AutoSize = True
            lblNoResult.ForeColor = Color.Red
            lblNoResult.Font = New Font(lblNoResult.Font, FontStyle.Bold)
            lblNoResult.Location = New Point(270, 435)
            lblNoResult.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            lblNoResult.Visible = False
            gbResult.SetBounds(8, 37, 678, 385)
            szDialog.Controls.AddRange(New Control() {elemSel, btSearch, lblNoResult})
            szDialog.ResumeLayout(False)
        End Sub

        ''' <summary>Hooks the base's conditions (AddSearchFilters) to the fills of the form's data sets.</summary>
        Protected Overrides Sub InitializeDialog()
            Dim t As Type = Me.GetType()
            While t IsNot GetType(frmBaseRech)
                For Each f As FieldInfo In t.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
                    Dim ds As C1.Data.C1DataSet = TryCast(f.GetValue(Me), C1.Data.C1DataSet)
                    If ds IsNot Nothing Then AddHandler ds.BeforeFill, AddressOf DataSet_BeforeFill
                Next
                t = t.BaseType
            End While
            MyBase.InitializeDialog()
        End Sub

        Private Sub DataSet_BeforeFill(sender As Object, e As C1.Data.FillEventArgs)
            For Each view As String In e.TableViewNames
                AddSearchFilters(CType(sender, C1.Data.C1DataSet), view, e)
            Next
        End Sub

        ''' <summary>Conditions the base adds to each fill of a view (e.Filter), beside those of the form's BeforeFill.</summary>
        Protected Overridable Sub AddSearchFilters(ds As C1.Data.C1DataSet, view As String, e As C1.Data.FillEventArgs)
        End Sub

        Protected Overrides Sub PostInitializeDialog()
            MyBase.PostInitializeDialog()
            If AutoSearch Then ProcessStartSearch() Else EnableActionButtons(False)
        End Sub

        Protected Overrides Sub ProcessStartSearch()
            lblNoResult.Visible = False
            resultCount = -1
            MyBase.ProcessStartSearch()
            lblNoResult.Visible = resultCount = 0
        End Sub

        Private Sub btSearch_Click(sender As Object, e As EventArgs) Handles btSearch.Click
            ProcessStartSearch()
        End Sub

#Region "Check column"
        ''' <summary>A box of an editable column is ticked (cbState Checked) or unticked; False refuses the change.</summary>
        Protected Overridable Function ValidateEdit(ByVal r As Integer, ByVal c As Integer, ByVal cbState As CheckEnum) As Boolean
            Return True
        End Function

        Private Sub fgResult_ValidateEdit(sender As Object, e As ValidateEditEventArgs) Handles fgResult.ValidateEdit
            If e.Checkbox <> CheckEnum.None Then e.Cancel = Not ValidateEdit(e.Row, e.Col, e.Checkbox)
        End Sub

        ''' <summary>Data rows whose box is ticked in the check column (the first flag-4 column).</summary>
        Protected Function CheckedRows() As List(Of Row)
            Dim l As New List(Of Row)
            Dim c As Integer = If(ColList Is Nothing, -1, ColList.FindIndex(Function(d) (d.Flags And 4) <> 0))
            If c < 0 Then Return l
            For r As Integer = fgResult.Rows.Fixed To fgResult.Rows.Count - 1
                If r <> totalRow AndAlso Not fgResult.Rows(r).IsNode AndAlso TypeOf fgResult(r, c) Is Boolean AndAlso CBool(fgResult(r, c)) Then l.Add(fgResult.Rows(r))
            Next
            Return l
        End Function

        Protected Function CountCheckedRows() As Integer
            Return CheckedRows().Count
        End Function

        Protected Function HasRowChecked() As Boolean
            Return CountCheckedRows() > 0
        End Function
#End Region

        ''' <summary>Logs the deletion of a grid row (before the grid is searched again).</summary>
        Protected Overridable Sub WriteDeleteLog(ByVal row As Integer)
        End Sub
    End Class

    ''' <summary>
    ''' Due amounts per store over the 12 months from the month of dtpRef: 3 rows per selected store (days 1-10,
    ''' 11-20, 21-end), then 3 total rows when several stores are shown. Row 0 holds each month's first day;
    ''' col 0 the store, col 1 the period text, col 2 the store id (-1 = total), col 3 the period (1-3).
    ''' </summary>
    Public Class frmBaseEch
        Inherits frmBaseRech

        Protected Friend WithEvents dtpRef As C1.Win.C1Input.C1DateEdit
        Protected Friend WithEvents Label1 As Label
        Protected magCount As Integer
        Private ReadOnly _mags As New List(Of Integer)
        Private _firstMonth As Date
        Private Const FirstMonthCol As Integer = 4

        Public Sub New()
            InitializeComponent()
            hasTotalRow = False
        End Sub

        Private Sub InitializeComponent()
            dtpRef = New C1.Win.C1Input.C1DateEdit()
            Label1 = New Label()
            szDialog.SuspendLayout()
            Label1.Name = "Label1"
            Label1.Text = "Mois de référence :"
            Label1.AutoSize = True
            Label1.Location = New Point(8, 12)
            dtpRef.Name = "dtpRef"
            dtpRef.SetBounds(120, 8, 100, 21)
            dtpRef.Value = Date.Today
            elemSel.Location = New Point(230, 8)
            szDialog.Controls.AddRange(New Control() {Label1, dtpRef})
            szDialog.ResumeLayout(False)
        End Sub

        ''' <summary>Only the selected stores' due dates are read.</summary>
        Protected Overrides Sub AddSearchFilters(ds As C1.Data.C1DataSet, view As String, e As C1.Data.FillEventArgs)
            Dim f As String = gMagSelector.BuildElemFilter("idMag")
            If f <> "" Then e.Filter.Add(New C1.Data.FilterCondition(ds, view, f))
        End Sub

        ''' <summary>Lays the grid out for the months of dtpRef and the selected stores.</summary>
        Protected Sub SetGridDisplay()
            Dim d As Date = If(TypeOf dtpRef.Value Is Date, CDate(dtpRef.Value), Date.Today)
            _firstMonth = New Date(d.Year, d.Month, 1)
            _mags.Clear()
            Dim names As New List(Of String)
            For Each r As DataRow In gMagSelector.SelectedElemList()
                _mags.Add(CInt(r("id")))
                names.Add(Convert.ToString(If(r.Table.Columns.Contains("nom"), r("nom"), r("id"))))
            Next
            magCount = _mags.Count
            Dim blocks As Integer = magCount + If(magCount > 1, 1, 0)
            With fgResult
                .Rows.Fixed = 1
                .Rows.Count = 1 + blocks * 3
                .Cols.Count = FirstMonthCol + 12
                .AllowEditing = False
                .Rows(0).Style = If(.Styles("EchHeader"), .Styles.Add("EchHeader"))
                .Rows(0).Style.Format = "MMM yyyy"
                Dim totStyle As CellStyle = If(.Styles("EchTotal"), .Styles.Add("EchTotal"))
                If totStyle.Font Is Nothing Then totStyle.Font = New Font(.Font, FontStyle.Bold)
                .Item(0, 0) = "Magasin"
                .Item(0, 1) = "Période"
                .Cols(0).Width = 120
                .Cols(2).Visible = False
                .Cols(3).Visible = False
                For m As Integer = 0 To 11
                    .Cols(FirstMonthCol + m).DataType = GetType(Double)
                    .Cols(FirstMonthCol + m).Format = "#,##0.00"
                    .Item(0, FirstMonthCol + m) = _firstMonth.AddMonths(m)
                Next
                For b As Integer = 0 To blocks - 1
                    For p As Integer = 1 To 3
                        Dim r As Integer = 1 + b * 3 + p - 1
                        .Item(r, 0) = If(p > 1, "", If(b < magCount, names(b), "Total"))
                        .Item(r, 1) = Choose(p, "1 - 10", "11 - 20", "21 - fin")
                        .Item(r, 2) = If(b < magCount, _mags(b), -1)
                        .Item(r, 3) = p
                        .Rows(r).Style = If(b = magCount, totStyle, Nothing)
                    Next
                Next
            End With
        End Sub

        ''' <summary>Row of the store's period holding the date (days 1-10, 11-20, 21-end).</summary>
        Protected Function GetGridLine(d As Date, idMag As Integer) As Integer
            Dim b As Integer = _mags.IndexOf(idMag)
            If b < 0 Then Throw New ArgumentException("Magasin non sélectionné : " & idMag)
            Return 1 + b * 3 + If(d.Day <= 10, 0, If(d.Day <= 20, 1, 2))
        End Function

        ''' <summary>Column of the date's month.</summary>
        Protected Function GetGridCol(d As Date) As Integer
            Return FirstMonthCol + (d.Year - _firstMonth.Year) * 12 + d.Month - _firstMonth.Month
        End Function

        ''' <summary>With several stores, the total rows add up the stores' rows of the same period.</summary>
        Protected Overrides Sub ComputeTotal()
            MyBase.ComputeTotal()
            If magCount < 2 Then Return
            For p As Integer = 0 To 2
                Dim tr As Integer = 1 + magCount * 3 + p
                For c As Integer = FirstMonthCol To FirstMonthCol + 11
                    Dim s As Double = 0
                    For b As Integer = 0 To magCount - 1
                        s += CDbl(fgResult(1 + b * 3 + p, c))
                    Next
                    fgResult(tr, c) = If(s = 0, Nothing, CObj(s))
                Next
            Next
        End Sub
    End Class

    Public Module defs
        Public Enum AutoPrintMode
            None
            automaticprint
            pdfoutput
        End Enum
    End Module
End Namespace
