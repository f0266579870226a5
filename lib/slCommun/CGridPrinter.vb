' The framework's printer, written from the calls that src/ makes. A document is a list of blocks
' (tables, texts, grids, spaces) laid out once on A4 pages as drawing orders (texts and lines at x, y
' in points); the same pages feed the preview and the printer (System.Drawing.Printing) and the PDF
' file (PDFsharp, real text in DejaVu Sans).
'
' Use (the grid base's print pipeline), in this order:
'   cp = New CGridPrinter(printOptions)       ' docTitle = document/PDF title, orientation, NbrPrint
'   cp.SetTitle(GetTextReportHeader())        ' "" = no title
'   cp.AddImage(logo, right)                  ' the logo, when IncludeLogoInHeader and LogoPosition is not Absent
'   PrintHeader()                             ' the forms add tables: cp.PrepareAdressHeader ... cp.AddElement(t)
'   cp.AddElement(headerTable)                ' a table built by the base (PrepareHeaderTable), if any
'   cp.AddGrid(fgResult, CGridPrinter.PrintGridPosition.CurrentPrint)   ' unless skipGridPrint
'   PostPrintGrid()                           ' forms add texts, grids, AddElementToBottom, footer
'   then one or more outputs:
'   cp.Preview(owner)                         ' modal preview window of the pages as printed
'   cp.Print(NbrPrint)                        ' copies to the default printer (no argument: printOptions.NbrPrint)
'   cp.SavePdf(fileName)                      ' PDF file (the base mails it with cMailSend)
Imports System.Drawing.Printing
Imports C1.C1Preview
Imports C1.Win.C1FlexGrid
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace slCommun
    Public Class CGridPrinter
        Public Enum PrintGridPosition
            CurrentPrint
        End Enum

        Public Enum PrintStyleEnum
            rsNormal
            rsTitre
            rsTitre2
        End Enum

        Friend Const FontName As String = "DejaVu Sans"
        Private Const PageW As Double = 595.28, PageH As Double = 841.89, Margin As Double = 36, Pad As Double = 2.5
        Private Const TableSize As Single = 8.5, FooterSize As Double = 7
        Friend Shared ReadOnly BoldFont As New Font(FontName, TableSize, FontStyle.Bold, GraphicsUnit.Point)

        Private Class Block
            Public Table As RenderTable, Text As String, Style As PrintStyleEnum, Space As Double, HeaderRows As Integer
            Public Image As String, AlignRight As Boolean
        End Class

        ''' <summary>A drawing order: a text with its top-left corner at X, Y, an image file (Image, Width x Size), or a line.</summary>
        Private Class Op
            Public Text As String, Size As Double, Bold As Boolean, Image As String
            Public X As Double, Y As Double, X2 As Double, Y2 As Double, Width As Double   ' Width: a text's measured width, a line's thickness
        End Class

        ''' <summary>A table measured for the page: column edges, row heights, the cells that start a (merged) area.</summary>
        Private Class TableLayout
            Public X() As Double, H() As Double
            Public SpanR(,) As Integer, SpanC(,) As Integer   ' 0 = covered by another cell
            Public Lines As New Dictionary(Of Integer, List(Of String))
        End Class

        Private ReadOnly _opts As cPrintOptions
        Private ReadOnly _blocks As New List(Of Block)
        Private _bottom As Block
        Private ReadOnly _footer As New List(Of String)
        Private ReadOnly _shares As New Dictionary(Of RenderTable, Double())
        Private ReadOnly _whole As New HashSet(Of RenderTable)
        Private _title As String = ""
        Private ReadOnly _xfonts As New Dictionary(Of String, XFont)
        Private _measureDoc As PdfDocument, _measure As XGraphics
        ' layout state
        Private _pages As List(Of List(Of Op)), _pw As Double, _ph As Double, _y As Double, _bottomY As Double, _width As Double

        Public Sub New(options As cPrintOptions)
            _opts = If(options, New cPrintOptions())
        End Sub

#Region "Building the document"
        ''' <summary>Title centred at the top of the first page ("" or Nothing = none).</summary>
        Public Sub SetTitle(title As String)
            _title = If(title, "")
        End Sub

        ''' <summary>Address block: column 0 left address, columns 1-2 document number and date, column 3 right address.</summary>
        Public Function PrepareAdressHeader() As RenderTable
            Dim t As New RenderTable()
            _shares(t) = {0.4, 0.13, 0.15, 0.32}
            Return t
        End Function

        ''' <summary>Invoice footer: full-width texts in column 0, then the totals grid (AddTableGridWithoutBreak).</summary>
        Public Function PrepareBasFacture() As RenderTable
            Return New RenderTable()
        End Function

        ''' <summary>A small table of figures; columns sized by their texts.</summary>
        Public Function PrepareHeaderTable() As RenderTable
            Return New RenderTable()
        End Function

        Public Sub AddElement(t As RenderTable)
            _blocks.Add(New Block With {.Table = t})
        End Sub

        ''' <summary>The table is kept whole and printed at the bottom of the last page.</summary>
        Public Sub AddElementToBottom(t As RenderTable)
            _whole.Add(t)
            _bottom = New Block With {.Table = t}
        End Sub

        ''' <summary>Vertical space of n small steps (4 points each).</summary>
        Public Sub NewLine(n As Integer)
            _blocks.Add(New Block With {.Space = n * 4})
        End Sub

        ''' <summary>An image file (the logo), 50 points high, at the left or the right of the page.</summary>
        Public Sub AddImage(file As String, alignRight As Boolean)
            _blocks.Add(New Block With {.Image = file, .AlignRight = alignRight})
        End Sub

        Public Sub AddText(text As String, Optional style As PrintStyleEnum = PrintStyleEnum.rsNormal)
            _blocks.Add(New Block With {.Text = If(text, ""), .Style = style})
        End Sub

        ''' <summary>The grid as shown: visible columns and rows, fixed rows repeated on each page, the cells'
        ''' formatted texts, subtotal rows in bold, merged cells.</summary>
        Public Sub AddGrid(grid As C1FlexGrid, position As PrintGridPosition)
            Dim t As New RenderTable()
            t.Style.Borders.All = LineDef.Default
            _blocks.Add(New Block With {.Table = t, .HeaderRows = CopyGrid(grid, t, 0, 0, False)})
        End Sub

        ''' <summary>Copies the grid into t from (row, col), each cell framed; t is then never split across pages.</summary>
        Public Sub AddTableGridWithoutBreak(t As RenderTable, row As Integer, col As Integer, grid As C1FlexGrid)
            _whole.Add(t)
            CopyGrid(grid, t, row, col, True)
        End Sub

        ''' <summary>A line printed at the foot of every page (cFournMagInfo.AddInfoToFooter).</summary>
        Public Sub AddFooter(text As String)
            If Not String.IsNullOrEmpty(text) Then _footer.Add(text)
        End Sub

        ''' <summary>Returns the number of fixed (header) rows copied.</summary>
        Private Function CopyGrid(g As C1FlexGrid, t As RenderTable, row0 As Integer, col0 As Integer, framed As Boolean) As Integer
            Dim cols As New List(Of Integer), rows As New List(Of Integer), nFixed As Integer
            For c As Integer = g.Cols.Fixed To g.Cols.Count - 1
                If g.Cols(c).Visible AndAlso g.Cols(c).Width <> 0 Then cols.Add(c)
            Next
            For r As Integer = 0 To g.Rows.Count - 1
                If g.Rows(r).Visible Then
                    rows.Add(r)
                    If r < g.Rows.Fixed Then nFixed += 1
                End If
            Next
            For i As Integer = 0 To rows.Count - 1
                Dim r As Integer = rows(i), gr As Row = g.Rows(r)
                Dim bold As Boolean = r < g.Rows.Fixed OrElse gr.IsNode OrElse
                    (gr.Style IsNot Nothing AndAlso gr.Style.Font IsNot Nothing AndAlso gr.Style.Font.Bold)
                For j As Integer = 0 To cols.Count - 1
                    Dim c As Integer = cols(j)
                    Dim cell As TableCell = t.Cells(row0 + i, col0 + j)
                    If framed Then cell.Style.Borders.All = LineDef.Default
                    Dim m As CellRange = g.GetMergedRange(r, c)
                    ' a merged area is printed by its first visible cell
                    If rows.FindIndex(Function(x) x >= m.r1) <> i OrElse cols.FindIndex(Function(x) x >= m.c1) <> j Then Continue For
                    cell.SpanRows = rows.FindAll(Function(x) x >= m.r1 AndAlso x <= m.r2).Count
                    cell.SpanCols = cols.FindAll(Function(x) x >= m.c1 AndAlso x <= m.c2).Count
                    Dim v As Object = g(r, c)
                    cell.Text = If(g.GetDataDisplay(r, c).Length = 0 AndAlso TypeOf v Is Boolean AndAlso CBool(v), "X", g.GetDataDisplay(r, c))
                    If bold Then cell.Style.Font = BoldFont
                    If r < g.Rows.Fixed OrElse TypeOf v Is Boolean OrElse cell.SpanRows > 1 Then
                        cell.Style.TextAlignHorz = AlignHorzEnum.Center
                    ElseIf v IsNot Nothing AndAlso Not TypeOf v Is String AndAlso IsNumeric(v) Then
                        cell.Style.TextAlignHorz = AlignHorzEnum.Right
                    End If
                Next
            Next
            Return nFixed
        End Function
#End Region

#Region "Outputs"
        ''' <summary>Shows the pages as printed in a modal preview window (its print button prints them).</summary>
        Public Sub Preview(Optional owner As IWin32Window = Nothing)
            Using doc As PrintDocument = CreatePrintDocument(), dlg As New PrintPreviewDialog()
                dlg.Document = doc
                dlg.Text = _opts.docTitle
                dlg.UseAntiAlias = True
                dlg.StartPosition = FormStartPosition.Manual
                dlg.Bounds = Screen.PrimaryScreen.WorkingArea
                ' Mono's preview window leaves its print button (tag 0 of its tool bar) without action: it prints here
                For Each bar In dlg.Controls.OfType(Of ToolBar)()
                    AddHandler bar.ButtonClick, Sub(s, e) If Equals(e.Button.Tag, 0) Then Print()
                Next
                dlg.ShowDialog(owner)
            End Using
        End Sub

        ''' <summary>Prints copies (0 = printOptions.NbrPrint, at least one) on the default printer.</summary>
        Public Sub Print(Optional copies As Integer = 0)
            For i As Integer = 1 To Math.Max(1, If(copies > 0, copies, _opts.NbrPrint))
                Using doc As PrintDocument = CreatePrintDocument()
                    doc.PrintController = New StandardPrintController()
                    doc.Print()
                End Using
            Next
        End Sub

        ''' <summary>Writes the document as a PDF file.</summary>
        Public Sub SavePdf(fileName As String)
            Dim pages = Layout()
            Using pdf As New PdfDocument()
                pdf.Info.Title = If(_opts.docTitle, "")
                For Each ops In pages
                    Dim page As PdfPage = pdf.AddPage()
                    page.Width = XUnit.FromPoint(_pw)
                    page.Height = XUnit.FromPoint(_ph)
                    Using gfx As XGraphics = XGraphics.FromPdfPage(page)
                        For Each o In ops
                            If o.Image IsNot Nothing Then
                                Using img As XImage = XImage.FromFile(o.Image)
                                    gfx.DrawImage(img, o.X, o.Y, o.Width, o.Size)
                                End Using
                            ElseIf o.Text IsNot Nothing Then
                                gfx.DrawString(o.Text, GetXFont(o.Size, o.Bold), XBrushes.Black, o.X, o.Y, XStringFormats.TopLeft)
                            Else
                                gfx.DrawLine(New XPen(XColors.Black, o.Width), o.X, o.Y, o.X2, o.Y2)
                            End If
                        Next
                    End Using
                Next
                pdf.Save(fileName)
            End Using
        End Sub

        Private Function CreatePrintDocument() As PrintDocument
            Dim pages = Layout()
            Dim doc As New PrintDocument()
            doc.DocumentName = _opts.docTitle
            For Each ps As PaperSize In doc.PrinterSettings.PaperSizes
                If ps.Kind = PaperKind.A4 Then doc.DefaultPageSettings.PaperSize = ps : Exit For
            Next
            doc.DefaultPageSettings.Landscape = (_opts.orientation = EPrintMode.Landscape)
            Dim idx As Integer
            AddHandler doc.BeginPrint, Sub() idx = 0
            AddHandler doc.PrintPage,
                Sub(s As Object, e As PrintPageEventArgs)
                    DrawPage(e.Graphics, pages(idx), e.PageSettings)
                    idx += 1
                    e.HasMorePages = idx < pages.Count
                End Sub
            Return doc
        End Function

        Private Shared Sub DrawPage(g As Graphics, ops As List(Of Op), ps As PageSettings)
            g.PageUnit = GraphicsUnit.Point
            ' the origin is the printable area's corner on printers with hard margins (hundredths of an inch)
            g.TranslateTransform(-ps.HardMarginX * 0.72F, -ps.HardMarginY * 0.72F)
            Dim fonts As New Dictionary(Of String, Font)
            For Each o In ops
                If o.Image IsNot Nothing Then
                    Using img As Image = Image.FromFile(o.Image)
                        g.DrawImage(img, CSng(o.X), CSng(o.Y), CSng(o.Width), CSng(o.Size))
                    End Using
                ElseIf o.Text IsNot Nothing Then
                    Dim key As String = o.Size & "|" & o.Bold
                    If Not fonts.ContainsKey(key) Then fonts(key) = New Font(FontName, CSng(o.Size), If(o.Bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point)
                    ' the text is scaled to the width measured at layout, so that it fits as in the PDF
                    Dim gw As Single = g.MeasureString(o.Text, fonts(key), PointF.Empty, StringFormat.GenericTypographic).Width
                    Dim st = g.Save()
                    g.TranslateTransform(CSng(o.X), CSng(o.Y))
                    If gw > 0 Then g.ScaleTransform(CSng(o.Width) / gw, CSng(o.Width) / gw)
                    g.DrawString(o.Text, fonts(key), Brushes.Black, 0, 0, StringFormat.GenericTypographic)
                    g.Restore(st)
                Else
                    Using p As New Pen(Color.Black, CSng(o.Width))
                        g.DrawLine(p, CSng(o.X), CSng(o.Y), CSng(o.X2), CSng(o.Y2))
                    End Using
                End If
            Next
            For Each f In fonts.Values
                f.Dispose()
            Next
        End Sub
#End Region

#Region "Layout"
        Private Function Layout() As List(Of List(Of Op))
            Dim landscape As Boolean = _opts.orientation = EPrintMode.Landscape
            _pw = If(landscape, PageH, PageW) : _ph = If(landscape, PageW, PageH)
            _width = _pw - 2 * Margin
            Dim foot As New List(Of String)
            For Each f In _footer
                foot.AddRange(Wrap(f, _width, FooterSize, False))
            Next
            Dim footY As Double = _ph - Margin - (foot.Count + 1) * LineH(FooterSize)
            _bottomY = footY - 6
            _pages = New List(Of List(Of Op))
            NewPage()

            If _title.Length > 0 Then
                PlaceText(_title, PrintStyleEnum.rsTitre)
                _y += 10
            End If

            For Each b In _blocks
                PlaceBlock(b)
            Next
            If _bottom IsNot Nothing Then
                Dim tl As TableLayout = Measure(_bottom.Table)
                If _y + tl.H.Sum() > _bottomY AndAlso _y > Margin Then NewPage()
                _y = Math.Max(_y, _bottomY - tl.H.Sum())
                PlaceTable(_bottom, tl)
            End If

            ' foot of each page: the footer lines centred, the page number at the right
            For p As Integer = 0 To _pages.Count - 1
                Dim y As Double = footY
                For Each f In foot
                    AddTextOp(_pages(p), f, FooterSize, False, Margin, Margin + _width, y, AlignHorzEnum.Center)
                    y += LineH(FooterSize)
                Next
                AddTextOp(_pages(p), String.Format("Page {0} / {1}", p + 1, _pages.Count), FooterSize, False, Margin, Margin + _width, y, AlignHorzEnum.Right)
            Next
            Return _pages
        End Function

        Private ReadOnly Property Page As List(Of Op)
            Get
                Return _pages(_pages.Count - 1)
            End Get
        End Property

        Private Sub NewPage()
            _pages.Add(New List(Of Op))
            _y = Margin
        End Sub

        Private Sub PlaceBlock(b As Block)
            If b.Table IsNot Nothing Then
                PlaceTable(b, Measure(b.Table))
            ElseIf b.Text IsNot Nothing Then
                PlaceText(b.Text, b.Style)
            ElseIf b.Image IsNot Nothing Then
                Dim h As Double = 50, w As Double
                Using img As Image = Image.FromFile(b.Image)
                    w = h * img.Width / img.Height
                End Using
                Page.Add(New Op With {.Image = b.Image, .X = If(b.AlignRight, Margin + _width - w, Margin), .Y = _y, .Width = w, .Size = h})
                _y += h + 6
            Else
                _y += b.Space
                If _y > _bottomY Then NewPage()
            End If
        End Sub

        Private Sub PlaceText(text As String, style As PrintStyleEnum)
            Dim size As Double = If(style = PrintStyleEnum.rsTitre, 16, If(style = PrintStyleEnum.rsTitre2, 12, 10))
            Dim bold As Boolean = style <> PrintStyleEnum.rsNormal
            For Each l In Wrap(text, _width, size, bold)
                If _y + LineH(size) > _bottomY Then NewPage()
                AddTextOp(Page, l, size, bold, Margin, Margin + _width, _y, If(style = PrintStyleEnum.rsTitre, AlignHorzEnum.Center, AlignHorzEnum.Left))
                _y += LineH(size)
            Next
        End Sub

        Private Sub AddTextOp(ops As List(Of Op), text As String, size As Double, bold As Boolean, x0 As Double, x1 As Double, y As Double, align As AlignHorzEnum)
            If text.Trim().Length = 0 Then Return
            Dim w As Double = MeasureText(text, size, bold), x As Double = x0
            If align <> AlignHorzEnum.Left Then x = If(align = AlignHorzEnum.Right, x1 - w, (x0 + x1 - w) / 2)
            ops.Add(New Op With {.Text = text, .Size = size, .Bold = bold, .X = x, .Y = y, .Width = w})
        End Sub

        Private Shared Function LineH(size As Double) As Double
            Return size * 1.25
        End Function

        Private Shared Sub CellFont(c As TableCell, ByRef size As Double, ByRef bold As Boolean)
            size = TableSize : bold = False
            If c IsNot Nothing AndAlso c.Style.Font IsNot Nothing Then size = c.Style.Font.SizeInPoints : bold = c.Style.Font.Bold
        End Sub

        Private Function Measure(t As RenderTable) As TableLayout
            Dim nR As Integer = t.Rows.Count, nC As Integer = Math.Max(1, t.Cols.Count)
            Dim tl As New TableLayout With {.SpanR = New Integer(nR, nC) {}, .SpanC = New Integer(nR, nC) {}, .H = New Double(nR - 1) {}, .X = New Double(nC) {}}
            For r As Integer = 0 To nR - 1
                For c As Integer = 0 To nC - 1
                    tl.SpanR(r, c) = 1 : tl.SpanC(r, c) = 1
                Next
            Next
            ' merged cells cover their neighbours; without table borders, a row with text only in column 0 spans the width
            For r As Integer = 0 To nR - 1
                For c As Integer = 0 To nC - 1
                    Dim cell = t.GetCell(r, c)
                    If tl.SpanR(r, c) = 0 OrElse cell Is Nothing Then Continue For
                    Dim sr As Integer = Math.Min(Math.Max(1, cell.SpanRows), nR - r), sc As Integer = Math.Min(Math.Max(1, cell.SpanCols), nC - c)
                    If c = 0 AndAlso sc = 1 AndAlso t.Style.Borders.All Is Nothing AndAlso cell.Text.Length > 0 AndAlso
                        Enumerable.Range(1, nC - 1).All(Function(k) t.GetCell(r, k) Is Nothing OrElse (t.GetCell(r, k).Text.Length = 0 AndAlso
                            t.GetCell(r, k).Style.Borders.All Is Nothing AndAlso tl.SpanR(r, k) = 1)) Then sc = nC
                    For i As Integer = r To r + sr - 1
                        For j As Integer = c To c + sc - 1
                            tl.SpanR(i, j) = 0 : tl.SpanC(i, j) = 0
                        Next
                    Next
                    tl.SpanR(r, c) = sr : tl.SpanC(r, c) = sc
                Next
            Next
            ' column widths: the table's shares, or the widest single-column texts, fitted to the page width
            Dim w(nC - 1) As Double
            If _shares.ContainsKey(t) AndAlso nC <= _shares(t).Length Then
                w = _shares(t).Take(nC).Select(Function(s) s * _width).ToArray()
            Else
                For r As Integer = 0 To nR - 1
                    For c As Integer = 0 To nC - 1
                        Dim cell = t.GetCell(r, c)
                        If cell Is Nothing OrElse tl.SpanC(r, c) <> 1 Then Continue For
                        Dim size As Double, bold As Boolean
                        CellFont(cell, size, bold)
                        For Each l In cell.Text.Replace(vbCr, "").Split(ChrW(10))
                            w(c) = Math.Max(w(c), Math.Min(MeasureText(l, size, bold), _width * 0.45) + 2 * Pad)
                        Next
                    Next
                Next
                Dim tot As Double = 0
                For c As Integer = 0 To nC - 1
                    w(c) = Math.Max(w(c), 12) : tot += w(c)
                Next
                For c As Integer = 0 To nC - 1
                    w(c) *= _width / tot
                Next
            End If
            tl.X(0) = Margin
            For c As Integer = 0 To nC - 1
                tl.X(c + 1) = tl.X(c) + w(c)
            Next
            ' row heights from the wrapped texts
            For r As Integer = 0 To nR - 1
                tl.H(r) = LineH(TableSize) + 2 * Pad
            Next
            For pass As Integer = 1 To 2   ' single rows first, then merged areas grow their last row
                For r As Integer = 0 To nR - 1
                    For c As Integer = 0 To nC - 1
                        Dim sr As Integer = tl.SpanR(r, c)
                        If sr = 0 OrElse (sr = 1) <> (pass = 1) Then Continue For
                        Dim cell = t.GetCell(r, c)
                        Dim size As Double, bold As Boolean
                        CellFont(cell, size, bold)
                        Dim lines = Wrap(If(cell Is Nothing, "", cell.Text), tl.X(c + tl.SpanC(r, c)) - tl.X(c) - 2 * Pad, size, bold)
                        tl.Lines(r * nC + c) = lines
                        Dim need As Double = lines.Count * LineH(size) + 2 * Pad, have As Double = 0
                        For i As Integer = r To r + sr - 1
                            have += tl.H(i)
                        Next
                        If need > have Then tl.H(r + sr - 1) += need - have
                    Next
                Next
            Next
            Return tl
        End Function

        Private Sub PlaceTable(b As Block, tl As TableLayout)
            Dim t As RenderTable = b.Table
            Dim nR As Integer = tl.H.Length
            If nR = 0 Then Return
            If _whole.Contains(t) AndAlso _y + tl.H.Sum() > _bottomY AndAlso _y > Margin Then NewPage()
            For r As Integer = 0 To nR - 1
                If _y + tl.H(r) > _bottomY AndAlso _y > Margin Then
                    NewPage()
                    If r >= b.HeaderRows Then
                        For hr As Integer = 0 To b.HeaderRows - 1
                            DrawRow(t, tl, hr)
                        Next
                    End If
                End If
                DrawRow(t, tl, r)
            Next
        End Sub

        Private Sub DrawRow(t As RenderTable, tl As TableLayout, r As Integer)
            Dim nC As Integer = tl.X.Length - 1
            For c As Integer = 0 To nC - 1
                If tl.SpanR(r, c) = 0 Then Continue For
                Dim cell = t.GetCell(r, c)
                Dim x0 As Double = tl.X(c), x1 As Double = tl.X(c + tl.SpanC(r, c)), h As Double = 0
                For i As Integer = r To r + tl.SpanR(r, c) - 1
                    h += tl.H(i)
                Next
                Dim size As Double, bold As Boolean
                CellFont(cell, size, bold)
                Dim lines = tl.Lines(r * nC + c)
                Dim y As Double = _y + (h - lines.Count * LineH(size)) / 2
                Dim align As AlignHorzEnum = If(cell Is Nothing, AlignHorzEnum.Left, cell.Style.TextAlignHorz)
                For Each l In lines
                    AddTextOp(Page, l, size, bold, x0 + Pad, x1 - Pad, y, align)
                    y += LineH(size)
                Next
                Dim ld As LineDef = If(cell IsNot Nothing AndAlso cell.Style.Borders.All IsNot Nothing, cell.Style.Borders.All, t.Style.Borders.All)
                If ld IsNot Nothing Then
                    For Each e In {({x0, _y, x1, _y}), ({x0, _y + h, x1, _y + h}), ({x0, _y, x0, _y + h}), ({x1, _y, x1, _y + h})}
                        Page.Add(New Op With {.X = e(0), .Y = e(1), .X2 = e(2), .Y2 = e(3), .Width = ld.Width})
                    Next
                End If
            Next
            _y += tl.H(r)
        End Sub

        ''' <summary>Splits a text into lines that fit the width (a word longer than the width stays whole).</summary>
        Private Function Wrap(text As String, width As Double, size As Double, bold As Boolean) As List(Of String)
            Dim res As New List(Of String)
            For Each para In text.Replace(vbCr, "").TrimEnd(ChrW(10)).Split(ChrW(10))
                Dim line As String = ""
                For Each word In para.Split(" "c)
                    Dim cand As String = If(line.Length = 0, word, line & " " & word)
                    If line.Length > 0 AndAlso MeasureText(cand, size, bold) > width Then
                        res.Add(line) : line = word
                    Else
                        line = cand
                    End If
                Next
                res.Add(line)
            Next
            Return res
        End Function

        Private Function MeasureText(s As String, size As Double, bold As Boolean) As Double
            If _measure Is Nothing Then
                Syvoza.slTools.cPDFTools.InitFonts()
                _measureDoc = New PdfDocument()
                _measure = XGraphics.FromPdfPage(_measureDoc.AddPage())
            End If
            Return _measure.MeasureString(s, GetXFont(size, bold)).Width
        End Function

        Private Function GetXFont(size As Double, bold As Boolean) As XFont
            Syvoza.slTools.cPDFTools.InitFonts()
            Dim key As String = size & "|" & bold
            If Not _xfonts.ContainsKey(key) Then _xfonts(key) = New XFont(FontName, size, If(bold, XFontStyleEx.Bold, XFontStyleEx.Regular))
            Return _xfonts(key)
        End Function
#End Region
    End Class
End Namespace
