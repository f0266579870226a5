' Framework part written from its callers in src/: the grid base of
' the search and detail dialogs. It lays out szDialog (result group with fgResult, Imprimer, Fermer) above the status
' bar, builds fgResult from ColList, runs a search (ProcessStartSearch: FillGrid, PostFillGrid, total row, ComputeTotal)
' and the print pipeline (CGridPrinter: preview / print, PDF, mail).
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports Syvoza.slBase
Imports Syvoza.slCommun
Imports Syvoza.slTools

Namespace slBaseGrid
    Public Class frmBaseGrid
        Inherits Syvoza.slBase.frmBaseDlg

        Protected Friend WithEvents szDialog As C1.Win.C1Sizer.C1Sizer
        Protected Friend WithEvents C1StatusBar1 As C1.Win.C1Ribbon.C1StatusBar
        Protected Friend WithEvents gbResult As GroupBox
        Protected Friend WithEvents fgResult As C1FlexGrid
        Protected Friend WithEvents btClose As Button
        Protected Friend WithEvents btPrint As Button
        Private pbSearch As ToolStripProgressBar

        ''' <summary>Background of the dialog, applied by SetVisualStyle.</summary>
        Public Property BackgroundColor As Color
        ''' <summary>The check columns (flag 4) can be ticked.</summary>
        Protected fgAllowEdit As Boolean
        ''' <summary>A total row (sums of the flag-2 columns) follows the rows of each search.</summary>
        Protected hasTotalRow As Boolean = True
        Protected ColList As List(Of cGridColDesc)
        ''' <summary>Index of the total row (-1 = none); totalLabelCol receives "Total" (-1 = no label).</summary>
        Protected totalRow As Integer = -1
        Protected totalLabelCol As Integer = -1
        ''' <summary>Rows found by the last search (FillGrid's result).</summary>
        Protected resultCount As Integer
        Protected cp As CGridPrinter
        Protected printOptions As New cPrintOptions
        ''' <summary>automaticprint: ProcessPrintGrid prints NbrPrint copies without preview.</summary>
        Protected PrintMode As AutoPrintMode = AutoPrintMode.None
        Protected NbrPrint As Integer = 1
        ''' <summary>The print leaves fgResult out (PostPrintGrid adds other grids).</summary>
        Protected skipGridPrint As Boolean
        Private _initialized As Boolean
        Private ReadOnly _hiddenForPrint As New List(Of Column)

        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            szDialog = New C1.Win.C1Sizer.C1Sizer()
            C1StatusBar1 = New C1.Win.C1Ribbon.C1StatusBar()
            pbSearch = New ToolStripProgressBar() With {.Name = "pbSearch", .Maximum = 100, .Visible = False}
            gbResult = New GroupBox()
            fgResult = New C1FlexGrid()
            btClose = New Button()
            btPrint = New Button()
            SuspendLayout()
            ClientSize = New Size(694, 485)
            szDialog.Name = "szDialog"
            szDialog.Size = New Size(694, 462)
            gbResult.Name = "gbResult"
            gbResult.Text = "Résultat"
            gbResult.SetBounds(8, 8, 678, 414)
            gbResult.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            fgResult.Name = "fgResult"
            fgResult.Dock = DockStyle.Fill
            gbResult.Controls.Add(fgResult)
            btPrint.Name = "btPrint"
            btPrint.Text = "Imprimer"
            btPrint.SetBounds(530, 430, 75, 23)
            btPrint.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            ' the other outputs of the document: right click on Imprimer
            btPrint.ContextMenuStrip = New ContextMenuStrip()
            btPrint.ContextMenuStrip.Items.Add("Envoyer par e-mail", Nothing, Sub() EmailGrid())
            btPrint.ContextMenuStrip.Items.Add("Enregistrer en PDF", Nothing, Sub() SavePdfGrid())
            btClose.Name = "btClose"
            btClose.Text = "Fermer"
            btClose.SetBounds(611, 430, 75, 23)
            btClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            szDialog.Controls.AddRange(New Control() {gbResult, btPrint, btClose})
            szDialog.Dock = DockStyle.Fill
            C1StatusBar1.Name = "C1StatusBar1"
            C1StatusBar1.AutoSize = False
            C1StatusBar1.Size = New Size(694, 23)
            C1StatusBar1.Items.Add(pbSearch)
            Controls.Add(szDialog)
            Controls.Add(C1StatusBar1)
            ResumeLayout(False)
        End Sub

#Region "Dialog start"
        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ' the result group stays above and left of Fermer, whatever size the derived form gives the dialog
            gbResult.Width = Math.Min(gbResult.Width, btClose.Right - gbResult.Left)
            gbResult.Height = Math.Min(gbResult.Height, btClose.Top - 6 - gbResult.Top)
            If DesignMode OrElse _initialized Then Return
            InitializeDialog()
            PostInitializeDialog()
        End Sub

        ''' <summary>Visual style and grid columns; overrides prepare their controls first and call MyBase last.
        ''' Runs on load unless the form ran it before showing (detail forms).</summary>
        Protected Overridable Sub InitializeDialog()
            SetVisualStyle()
            PrepareGrid()
            _initialized = True
        End Sub

        Protected Overridable Sub PostInitializeDialog()
        End Sub

        Protected Overridable Sub SetVisualStyle()
            If Not BackgroundColor.IsEmpty Then szDialog.BackColor = BackgroundColor
            Utils.SetGridVisualStyle(fgResult)
        End Sub

        ''' <summary>Columns from ColList: caption in the fixed row 0, type and format, flag 1 hidden, flag 4 a check
        ''' column that can be ticked when fgAllowEdit (no other column is editable).</summary>
        Protected Overridable Sub PrepareGrid()
            If ColList Is Nothing Then Return
            fgResult.Rows.Fixed = 1
            fgResult.Rows.Count = 1
            fgResult.Cols.Count = ColList.Count
            fgResult.AllowEditing = fgAllowEdit
            For i As Integer = 0 To ColList.Count - 1
                Dim d As cGridColDesc = ColList(i), c As Column = fgResult.Cols(i)
                c.Caption = d.Caption
                SetColumnType(c, d.ColType)
                c.Visible = (d.Flags And 1) = 0
                c.AllowEditing = fgAllowEdit AndAlso (d.Flags And 4) <> 0
            Next
        End Sub

        Private Shared Sub SetColumnType(c As Column, t As cGridColDesc.gridColType)
            Select Case t
                Case cGridColDesc.gridColType.Money, cGridColDesc.gridColType.CTMoney, cGridColDesc.gridColType.dMoney
                    c.DataType = GetType(Double) : c.Format = "C"
                Case cGridColDesc.gridColType.double, cGridColDesc.gridColType.CTDecimal
                    c.DataType = GetType(Double) : c.Format = "#,##0.00"
                Case cGridColDesc.gridColType.CTQuantity
                    c.DataType = GetType(Decimal) : c.Format = "#,##0.##"
                Case cGridColDesc.gridColType.Num, cGridColDesc.gridColType.integer, cGridColDesc.gridColType.CTInteger, cGridColDesc.gridColType.ID
                    c.DataType = GetType(Integer)
                Case cGridColDesc.gridColType.Date, cGridColDesc.gridColType.dat, cGridColDesc.gridColType.CTDate, cGridColDesc.gridColType.dDate
                    c.DataType = GetType(Date) : c.Format = "dd/MM/yyyy"
                Case cGridColDesc.gridColType.CTDateTime
                    c.DataType = GetType(Date) : c.Format = "dd/MM/yyyy HH:mm"
                Case cGridColDesc.gridColType.Boolean, cGridColDesc.gridColType.bool, cGridColDesc.gridColType.CTBool,
                     cGridColDesc.gridColType.check, cGridColDesc.gridColType.Selection, cGridColDesc.gridColType.dBit,
                     cGridColDesc.gridColType.CTDecEch
                    c.DataType = GetType(Boolean)
                Case Else
                    c.DataType = GetType(String)
            End Select
        End Sub
#End Region

#Region "Search"
        ''' <summary>PreProcessSearch, clear, FillGrid, PostFillGrid, total row and ComputeTotal, EnableActionButtons.</summary>
        Protected Overridable Sub ProcessStartSearch()
            If Not PreProcessSearch() Then Return
            Try
                fgResult.Rows.Count = fgResult.Rows.Fixed
                totalRow = -1
                resultCount = FillGrid()
                PostFillGrid()
                If hasTotalRow Then AddTotalRow()
                ComputeTotal()
            Finally
                pbSearch.Visible = False
                Cursor = Cursors.Default
            End Try
            EnableActionButtons(resultCount > 0)
        End Sub

        ''' <summary>The total row, in bold, without check boxes.</summary>
        Private Sub AddTotalRow()
            totalRow = fgResult.Rows.Add().Index
            If fgResult.Styles("Total") Is Nothing Then
                fgResult.Styles.Add("Total").Font = New Font(fgResult.Font, FontStyle.Bold)
                fgResult.Styles.Add("TotalNoCheck").Format = ";"
            End If
            fgResult.Rows(totalRow).Style = fgResult.Styles("Total")
            For c As Integer = 0 To fgResult.Cols.Count - 1
                Dim cr As CellRange = fgResult.GetCellRange(totalRow, c)
                If fgResult.Cols(c).DataType Is GetType(Boolean) Then cr.Style = fgResult.Styles("TotalNoCheck")
            Next
        End Sub

        Protected Overridable Function PreProcessSearch() As Boolean
            Return True
        End Function

        ''' <summary>Adds the rows of the search; returns their number.</summary>
        Protected Overridable Function FillGrid() As Integer
            Return 0
        End Function

        Protected Overridable Sub PostFillGrid()
        End Sub

        ''' <summary>Writes in the total row the sums of the flag-2 columns over the data rows (not the subtotal
        ''' rows), and "Total" in totalLabelCol.</summary>
        Protected Overridable Sub ComputeTotal()
            If totalRow < 0 OrElse ColList Is Nothing Then Return
            For c As Integer = 0 To ColList.Count - 1
                If (ColList(c).Flags And 2) = 0 Then Continue For
                Dim sum As Double = 0
                For r As Integer = fgResult.Rows.Fixed To totalRow - 1
                    Dim v As Object = fgResult(r, c)
                    If Not fgResult.Rows(r).IsNode AndAlso v IsNot Nothing AndAlso IsNumeric(v) Then sum += CDbl(v)
                Next
                fgResult(totalRow, c) = sum
            Next
            If totalLabelCol >= 0 Then fgResult(totalRow, totalLabelCol) = "Total"
        End Sub

        Protected Overridable Sub EnableActionButtons(ByVal enable As Boolean)
            btPrint.Enabled = enable
        End Sub

        ''' <summary>The database query starts: wait cursor, progress bar at 0.</summary>
        Protected Sub BeginDatabaseSearch()
            Cursor = Cursors.WaitCursor
            pbSearch.Value = 0
            pbSearch.Visible = True
            C1StatusBar1.Update()
        End Sub

        ''' <summary>The query is done: the progress bar now follows the filling of the grid (StepProgressBar).
        ''' ProcessStartSearch hides it and restores the cursor at the end.</summary>
        Protected Sub EndDatabaseSearch()
            pbSearch.Value = 0
        End Sub

        ''' <summary>Progress of the filling, fraction from 0 to 1.</summary>
        Protected Sub StepProgressBar(d As Double)
            pbSearch.Value = CInt(Math.Max(0, Math.Min(1, d)) * 100)
            C1StatusBar1.Update()
        End Sub

        Protected Overridable Sub ZoomGrid(ByVal gridRow As Row)
        End Sub

        Private Sub fgResult_DoubleClick(sender As Object, e As EventArgs) Handles fgResult.DoubleClick
            Dim r As Integer = fgResult.Row
            If r < fgResult.Rows.Fixed OrElse r >= fgResult.Rows.Count OrElse r = totalRow Then Return
            ZoomGrid(fgResult.Rows(r))
        End Sub

        Private Sub btClose_Click(sender As Object, e As EventArgs) Handles btClose.Click
            Close()
        End Sub

        Private Sub btPrint_Click(sender As Object, e As EventArgs) Handles btPrint.Click
            ProcessPrintGrid()
        End Sub
#End Region

#Region "Printing"
        ''' <summary>Builds the document and shows its preview (prints NbrPrint copies in automaticprint mode,
        ''' unless forcePreview).</summary>
        Protected Overridable Sub ProcessPrintGrid(Optional ByVal forcePreview As Boolean = False)
            Try
                BuildDocument()
                If forcePreview OrElse PrintMode <> AutoPrintMode.automaticprint Then cp.Preview(Me) Else cp.Print()
            Finally
                EndProcessPrintGrid()
            End Try
        End Sub

        ''' <summary>Mails the document as a PDF file, titled printOptions.docTitle, to GetEmailDestination() (asked when unknown).</summary>
        Protected Overridable Sub EmailGrid()
            Dim dest As String = GetEmailDestination()
            If String.IsNullOrEmpty(dest) AndAlso Not frmInput.Ask("Adresse e-mail de destination :", dest, False, 100) Then Return
            Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Try
                Try
                    BuildDocument()
                Finally
                    EndProcessPrintGrid()
                End Try
                Dim file As String = Path.Combine(dir, PdfName() & ".pdf")
                cp.SavePdf(file)
                Dim err As String = cMailSend.SendMailsWithAttachements(
                    New Dictionary(Of String, List(Of String)) From {{dest, New List(Of String) From {file}}},
                    (printOptions.docTitle), printOptions.docTitle & " en pièce jointe.")
                If Not String.IsNullOrEmpty(err) Then SyvozaMessage.Show(err, "Envoi par e-mail")
            Finally
                Directory.Delete(dir, True)
            End Try
        End Sub

        ''' <summary>Writes the document as a PDF file; without a name, asks for one (Nothing = cancel).</summary>
        Protected Overridable Sub SavePdfGrid(Optional fileName As String = Nothing)
            If fileName Is Nothing Then fileName = cTools.GetSaveFileName("Fichier PDF (*.pdf)|*.pdf", "Fichier de destination")
            If fileName Is Nothing Then Return
            Try
                BuildDocument()
            Finally
                EndProcessPrintGrid()
            End Try
            cp.SavePdf(fileName)
        End Sub

        Private Function PdfName() As String
            Dim n As String = printOptions.docTitle
            For Each ch As Char In Path.GetInvalidFileNameChars()
                n = n.Replace(ch, "_"c)
            Next
            Return n
        End Function

        ''' <summary>PrepareGridForPrint, title, PrintHeader, fgResult (unless skipGridPrint), PostPrintGrid.</summary>
        Private Sub BuildDocument()
            PrepareGridForPrint()
            Dim title As String = GetTextReportHeader()
            If String.IsNullOrEmpty(printOptions.docTitle) Then printOptions.docTitle = If(String.IsNullOrEmpty(title), Text, title)
            printOptions.NbrPrint = Math.Max(1, NbrPrint)
            cp = New CGridPrinter(printOptions)
            cp.SetTitle(title)
            If IncludeLogoInHeader() AndAlso gGlobalOptions.LogoPosition <> cGlobalOptions.PositionLogo.Absent AndAlso gGlobalOptions.LogoFile.Length > 0 Then
                cp.AddImage(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, gGlobalOptions.LogoFile), gGlobalOptions.LogoPosition = cGlobalOptions.PositionLogo.Droite)
            End If
            PrintHeader()
            If Not skipGridPrint Then cp.AddGrid(fgResult, CGridPrinter.PrintGridPosition.CurrentPrint)
            PostPrintGrid()
        End Sub

        ''' <summary>Hides the check columns (flag 4) for the print; overrides set printOptions.orientation.</summary>
        Protected Overridable Sub PrepareGridForPrint()
            _hiddenForPrint.Clear()
            If ColList Is Nothing Then Return
            For i As Integer = 0 To Math.Min(ColList.Count, fgResult.Cols.Count) - 1
                If (ColList(i).Flags And 4) <> 0 AndAlso fgResult.Cols(i).Visible Then
                    fgResult.Cols(i).Visible = False
                    _hiddenForPrint.Add(fgResult.Cols(i))
                End If
            Next
        End Sub

        ''' <summary>Shows again the columns hidden by PrepareGridForPrint.</summary>
        Protected Overridable Sub EndProcessPrintGrid()
            For Each c As Column In _hiddenForPrint
                c.Visible = True
            Next
            _hiddenForPrint.Clear()
        End Sub

        ''' <summary>The header holds the company logo (gGlobalOptions.LogoFile at LogoPosition, unless Absent).</summary>
        Protected Overridable Function IncludeLogoInHeader() As Boolean
            Return False
        End Function

        ''' <summary>Title of the printed document ("" = none).</summary>
        Protected Overridable Function GetTextReportHeader() As String
            Return Text
        End Function

        ''' <summary>Adds the tables printed above the grid (overrides add theirs, then call MyBase).</summary>
        Protected Overridable Sub PrintHeader()
        End Sub

        ''' <summary>Adds what is printed after the grid.</summary>
        Protected Overridable Sub PostPrintGrid()
        End Sub

        ''' <summary>Address EmailGrid sends to ("" = none known).</summary>
        Protected Overridable Function GetEmailDestination() As String
            Return ""
        End Function
#End Region
    End Class
End Namespace
