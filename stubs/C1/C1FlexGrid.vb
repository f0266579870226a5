' Stand-in for the data grid control the forms use, written from its callers in src/: an unbound cell grid with
' fixed rows, typed and formatted columns, cell/row styles, free and custom merging, subtotal node rows, stable
' sorting, check-box and text editing, selection, scroll bars and GDI+ painting.
Option Strict Off
Imports System.ComponentModel
Imports System.Globalization

Namespace C1.Win.C1FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum
        None
        FixedSingle
        Fixed3D
    End Enum
End Namespace

Namespace C1.Win.C1FlexGrid
    Public Enum AllowDraggingEnum
        None
        Columns
    End Enum
    Public Enum AllowMergingEnum
        None
        Free
        Custom
    End Enum
    Public Enum AllowResizingEnum
        None
        Columns
    End Enum
    Public Enum AllowSortingEnum
        None
        SingleColumn
    End Enum
    Public Enum FocusRectEnum
        None
        Light
    End Enum
    Public Enum HighLightEnum
        Never
        Always
        WithFocus
    End Enum
    Public Enum SelectionModeEnum
        [Default]
        Cell
        Row
    End Enum
    Public Enum SubtotalPositionEnum
        AboveData
        BelowData
    End Enum
    Public Enum KeyActionEnum
        None
        MoveDown
        MoveAcross
    End Enum
    <Flags> Public Enum TreeStyleFlags
        None = 0
        Lines = 1
    End Enum
    Public Enum TextAlignEnum
        LeftTop
        LeftCenter
        LeftBottom
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
        RightBottom
        GeneralTop
        GeneralCenter
        GeneralBottom
    End Enum
    Public Enum AggregateEnum
        None
        Clear
        Sum
    End Enum
    <Flags> Public Enum SortFlags
        None = 0
        Ascending = 1
        Descending = 2
    End Enum
    Public Enum CheckEnum
        None
        Checked
        Unchecked
    End Enum

    ''' <summary>Raised before an edit is stored: Checkbox is the new state of a Boolean cell (None for text).</summary>
    Public Class ValidateEditEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Row As Integer, Col As Integer, Checkbox As CheckEnum
        Public Sub New(r As Integer, c As Integer, state As CheckEnum)
            Row = r : Col = c : Checkbox = state
        End Sub
    End Class
    Public Delegate Sub ValidateEditEventHandler(sender As Object, e As ValidateEditEventArgs)
    Public Class RowColEventArgs
        Inherits EventArgs
        Public ReadOnly Row As Integer, Col As Integer
        Public Sub New(r As Integer, c As Integer)
            Row = r : Col = c
        End Sub
    End Class
    Public Delegate Sub RowColEventHandler(sender As Object, e As RowColEventArgs)

    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Cols As ColumnCollection
        Public ReadOnly Property Styles As New CellStyleCollection
        Public ReadOnly Property MergedRanges As CellRangeCollection
        ''' <summary>Tree.Column is the column receiving the subtotal captions.</summary>
        Public ReadOnly Property Tree As GridTree
        Private ReadOnly _vs As New VScrollBar, _hs As New HScrollBar
        Private _update As Integer, _row As Integer = -1, _col As Integer = -1, _rowSel As Integer = -1, _colSel As Integer = -1
        Private _editor As TextBox, _editR As Integer, _editC As Integer, _bold As Font

        ''' <summary>Before a cell edit (check-box toggle or typed text) is stored; set Cancel to refuse it.</summary>
        Public Event ValidateEdit As ValidateEditEventHandler
        ''' <summary>After an edit was stored.</summary>
        Public Event AfterEdit As RowColEventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            _Rows = New RowCollection(Me)
            _Cols = New ColumnCollection(Me)
            _MergedRanges = New CellRangeCollection(Me)
            _Tree = New GridTree()
            BackColor = SystemColors.Window
            ' The grid starts with only its fixed row and no data rows. The library's grid starts
            ' with 50 rows, so callers must set Rows.Count (or add rows) before writing any data
            ' cell.
            _Rows.Count = 1
            _Cols.Count = 10
            _vs.Visible = False : _hs.Visible = False
            Controls.Add(_vs) : Controls.Add(_hs)
            AddHandler _vs.ValueChanged, Sub() Invalidate()
            AddHandler _hs.ValueChanged, Sub() Invalidate()
        End Sub

#Region "Store-only settings"
        Public Property AllowDragging As AllowDraggingEnum
        Public Property AllowEditing As Boolean = True
        Public Property AllowResizing As AllowResizingEnum
        ''' <summary>
        ''' Header clicks never sort, whatever AllowSorting holds, and AllowDragging and
        ''' AllowResizing never let the user move or resize columns. In the library, these settings
        ''' make the grid respond to the mouse.
        ''' </summary>
        Public Property AllowSorting As AllowSortingEnum
        Public Property FocusRect As FocusRectEnum
        Public Property HighLight As HighLightEnum = HighLightEnum.Always
        Public Property KeyActionEnter As KeyActionEnum = KeyActionEnum.MoveDown
        Public Property SelectionMode As SelectionModeEnum
        ''' <summary>
        ''' The text is kept but never parsed, so styles described here never reach Styles or the
        ''' painting. The library builds its named styles from this text.
        ''' </summary>
        Public Property StyleInfo As String
        ''' <summary>The columns kept in a form's resources; here their count and, when given, their width ("7,104").</summary>
        Public Property ColumnInfo As String
            Get
                Return _Cols.Count & "," & _Cols.DefaultSize
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then Return
                Dim v = value.Split(","c)
                _Cols.Count = CInt(v(0))
                If v.Length > 1 Then _Cols.DefaultSize = CInt(v(1))
            End Set
        End Property
        Public Property SubtotalPosition As SubtotalPositionEnum = SubtotalPositionEnum.BelowData
#End Region
        Public Property AllowMerging As AllowMergingEnum
        Public Shadows Property BorderStyle As Util.BaseControls.BorderStyleEnum = Util.BaseControls.BorderStyleEnum.Fixed3D
        Public Property ScrollBars As ScrollBars = ScrollBars.Both


        ''' <summary>Cell value by absolute indexes (fixed rows included); an empty cell reads Nothing.</summary>
        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                CheckCol(col)
                Dim v As Object = Nothing
                _Rows(row)._data.TryGetValue(col, v)
                Return v
            End Get
            Set(value As Object)
                SetCell(_Rows(row), col, value)
            End Set
        End Property

        Friend Sub SetCell(r As Row, col As Integer, value As Object)
            CheckCol(col)
            If r.Index >= _Rows.Fixed Then value = _Cols(col).Coerce(value)
            If value Is Nothing Then r._data.Remove(col) Else r._data(col) = value
            If _update = 0 Then Invalidate()
        End Sub

        Private Sub CheckCol(col As Integer)
            If col < 0 OrElse col >= _Cols.Count Then Throw New ArgumentOutOfRangeException("col")
        End Sub

        ''' <summary>Text shown in a cell, after the cell's, row's or column's Format.</summary>
        Public Function GetDataDisplay(row As Integer, col As Integer) As String
            Return FormatValue(Me(row, col), CellFormat(_Rows(row), col))
        End Function

        Public Function GetCellRange(row As Integer, col As Integer) As CellRange
            Return New CellRange(Me, row, col, row, col)
        End Function
        Public Function GetCellRange(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As CellRange
            Return New CellRange(Me, r1, c1, r2, c2)
        End Function

        Public Sub BeginUpdate()
            _update += 1
        End Sub
        Public Sub EndUpdate()
            If _update > 0 Then _update -= 1
            Changed()
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub

        Friend Sub Changed()
            If _update > 0 Then Return
            UpdateScrollBars()
            Invalidate()
        End Sub

#Region "Selection"
        Public Property Row As Integer
            Get
                Return _row
            End Get
            Set(value As Integer)
                _row = value : _rowSel = value : EnsureVisible(value) : Invalidate()
            End Set
        End Property
        Public Property Col As Integer
            Get
                Return _col
            End Get
            Set(value As Integer)
                _col = value : _colSel = value : Invalidate()
            End Set
        End Property
        Public Property RowSel As Integer
            Get
                Return _rowSel
            End Get
            Set(value As Integer)
                _rowSel = value : Invalidate()
            End Set
        End Property
        Public Property ColSel As Integer
            Get
                Return _colSel
            End Get
            Set(value As Integer)
                _colSel = value : Invalidate()
            End Set
        End Property
        ''' <summary>Row and column under the mouse (last move or press); -1 outside the cells.</summary>
        Public ReadOnly Property MouseRow As Integer = -1
        Public ReadOnly Property MouseCol As Integer = -1

        Private Function IsSelected(r As Integer, c As Integer) As Boolean
            If _row < _Rows.Fixed OrElse r < Math.Min(_row, _rowSel) OrElse r > Math.Max(_row, _rowSel) Then Return False
            If SelectionMode = SelectionModeEnum.Row Then Return True
            Return c >= Math.Min(_col, _colSel) AndAlso c <= Math.Max(_col, _colSel)
        End Function
#End Region

#Region "Subtotals and sorting"
        ''' <summary>Clear removes every node row.</summary>
        Public Sub Subtotal(fn As AggregateEnum)
            Subtotal(fn, 0, -1, -1, Nothing)
        End Sub

        ''' <summary>
        ''' Sum inserts one node row per run of equal groupOn values among the data rows (groupOn -1: one grand total),
        ''' below (SubtotalPosition BelowData) or above its group, holding the sum of totalOn and the caption, with "{0}"
        ''' replaced by the group value, in the Tree.Column cell. Node rows made earlier with the same level and groupOn
        ''' are reused, so several total columns share one node row.
        ''' </summary>
        Public Sub Subtotal(fn As AggregateEnum, level As Integer, groupOn As Integer, totalOn As Integer, Optional caption As String = Nothing)
            Dim list = _Rows._list
            If fn = AggregateEnum.Clear Then
                list.RemoveAll(Function(x) x._node)
                _Rows.Renumber() : Changed() : Return
            End If
            If fn <> AggregateEnum.Sum Then Throw New NotSupportedException(fn.ToString())
            Dim below = SubtotalPosition = SubtotalPositionEnum.BelowData
            Dim nf = Math.Min(_Rows.Fixed, list.Count)
            If Not list.Exists(Function(x) x._node AndAlso x._level = level AndAlso x._groupOn = groupOn) Then
                Dim res As New List(Of Row)(list.Take(nf))
                If groupOn < 0 Then
                    res.AddRange(list.Skip(nf))
                    res.Insert(If(below, res.Count, nf), NewNode(level, groupOn))
                Else
                    Dim run As New List(Of Row), prev As Object = Nothing
                    For i = nf To list.Count
                        Dim r = If(i < list.Count, list(i), Nothing)
                        If run.Count > 0 AndAlso (r Is Nothing OrElse r._node OrElse CompareValues(r.Value(groupOn), prev) <> 0) Then
                            If Not below Then res.Add(NewNode(level, groupOn))
                            res.AddRange(run)
                            If below Then res.Add(NewNode(level, groupOn))
                            run.Clear()
                        End If
                        If r Is Nothing Then Exit For
                        If r._node Then res.Add(r) Else run.Add(r) : prev = r.Value(groupOn)
                    Next
                End If
                list.Clear() : list.AddRange(res) : _Rows.Renumber()
            End If
            Dim tc = If(_Tree.Column >= 0, _Tree.Column, Math.Max(groupOn, 0))
            For i = nf To list.Count - 1
                Dim n = list(i)
                If Not (n._node AndAlso n._level = level AndAlso n._groupOn = groupOn) Then Continue For
                Dim sum As Double = 0, key As Object = Nothing, first = True
                Dim stp = If(below, -1, 1), j = i + stp
                While j >= nf AndAlso j < list.Count
                    Dim r = list(j)
                    If r._node Then
                        If groupOn >= 0 AndAlso (r._level <= level OrElse r._groupOn = groupOn) Then Exit While
                    Else
                        If groupOn >= 0 Then
                            If first Then key = r.Value(groupOn) Else If CompareValues(key, r.Value(groupOn)) <> 0 Then Exit While
                        End If
                        first = False
                        Dim v = r.Value(totalOn)
                        If v IsNot Nothing AndAlso IsNumeric(v) Then sum += CDbl(v)
                    End If
                    j += stp
                End While
                SetCell(n, totalOn, sum)
                If caption IsNot Nothing Then SetCell(n, tc, String.Format(caption, key))
            Next
            Changed()
        End Sub

        Private Function NewNode(level As Integer, groupOn As Integer) As Row
            Return New Row(Me) With {._node = True, ._level = level, ._groupOn = groupOn}
        End Function

        ''' <summary>Stable sort of the data rows on one column; node rows and the rows between them stay in place.</summary>
        Public Sub Sort(flags As SortFlags, col As Integer)
            SortBy(flags, {col})
        End Sub
        ''' <summary>Stable sort on col1, then col2 for equal col1 values.</summary>
        Public Sub Sort(flags As SortFlags, col1 As Integer, col2 As Integer)
            ' Only the two named columns are sort keys here. The library's overload takes col1 to
            ' col2 as a range of key columns. For example, Sort(Ascending, 1, 3) sorts on columns
            ' 1 and 3 here, but on columns 1, 2 and 3 in the library.
            SortBy(flags, {col1, col2})
        End Sub

        Private Sub SortBy(flags As SortFlags, keys As Integer())
            Dim list = _Rows._list, sign = If((flags And SortFlags.Descending) <> 0, -1, 1)
            Dim cmp As Comparison(Of Row) =
                Function(a, b)
                    For Each k In keys
                        Dim d = CompareValues(a.Value(k), b.Value(k))
                        If d <> 0 Then Return d * sign
                    Next
                    Return 0
                End Function
            Dim i = _Rows.Fixed
            While i < list.Count
                Dim j = i
                While j < list.Count AndAlso Not list(j)._node
                    j += 1
                End While
                If j - i > 1 Then
                    Dim seg = list.GetRange(i, j - i).OrderBy(Function(r) r, Comparer(Of Row).Create(cmp)).ToList()
                    For k = 0 To seg.Count - 1
                        list(i + k) = seg(k)
                    Next
                End If
                i = j + 1
            End While
            _Rows.Renumber() : Changed()
        End Sub

        Friend Shared Function CompareValues(a As Object, b As Object) As Integer
            If a Is Nothing OrElse b Is Nothing Then Return If(a Is Nothing, If(b Is Nothing, 0, -1), 1)
            If IsNumber(a) AndAlso IsNumber(b) Then Return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b))
            If a.GetType() Is b.GetType() AndAlso TypeOf a Is IComparable Then Return DirectCast(a, IComparable).CompareTo(b)
            Return String.Compare(Convert.ToString(a, CultureInfo.CurrentCulture), Convert.ToString(b, CultureInfo.CurrentCulture), StringComparison.CurrentCulture)
        End Function

        Private Shared Function IsNumber(v As Object) As Boolean
            Select Case Type.GetTypeCode(v.GetType())
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return True
            End Select
            Return False
        End Function
#End Region

#Region "Sizing"
        Public Sub AutoSizeCols()
            For c = 0 To _Cols.Count - 1
                If Not _Cols(c).Visible Then Continue For
                Dim w = 20
                For r = 0 To _Rows.Count - 1
                    If Not _Rows(r).Visible OrElse (_MergedRanges.Count > 0 AndAlso GetMergedRange(r, c).c1 <> GetMergedRange(r, c).c2) Then Continue For
                    w = Math.Max(w, TextRenderer.MeasureText(GetDataDisplay(r, c), CellFont(_Rows(r), c)).Width + 8)
                Next
                _Cols(c)._width = w
            Next
            Changed()
        End Sub

        Public Sub AutoSizeRows()
            For Each r As Row In _Rows
                Dim h = _Rows.DefaultSize
                For c = 0 To _Cols.Count - 1
                    h = Math.Max(h, CellFont(r, c).Height + 4)
                Next
                r._height = h
            Next
            Changed()
        End Sub

        Private Function ColEdges() As Integer()
            Dim xs(_Cols.Count) As Integer
            For c = 0 To _Cols.Count - 1
                xs(c + 1) = xs(c) + _Cols(c).WidthDisplay
            Next
            Return xs
        End Function
        Private Function RowEdges() As Integer()
            Dim ys(_Rows.Count) As Integer
            For r = 0 To _Rows.Count - 1
                ys(r + 1) = ys(r) + _Rows(r).HeightDisplay
            Next
            Return ys
        End Function
        Private ReadOnly Property FixedCount As Integer
            Get
                Return Math.Min(_Rows.Fixed, _Rows.Count)
            End Get
        End Property

        Private Sub UpdateScrollBars()
            Dim xs = ColEdges(), ys = RowEdges(), fh = ys(FixedCount)
            Dim w = ClientSize.Width, h = ClientSize.Height
            Dim showV = (ScrollBars And ScrollBars.Vertical) <> 0 AndAlso ys(_Rows.Count) > h
            Dim showH = (ScrollBars And ScrollBars.Horizontal) <> 0 AndAlso xs(_Cols.Count) > w - If(showV, _vs.Width, 0)
            If showH AndAlso Not showV Then showV = (ScrollBars And ScrollBars.Vertical) <> 0 AndAlso ys(_Rows.Count) > h - _hs.Height
            Dim vw = w - If(showV, _vs.Width, 0), vh = h - If(showH, _hs.Height, 0)
            SetBar(_vs, showV, ys(_Rows.Count) - fh, vh - fh, _Rows.DefaultSize)
            SetBar(_hs, showH, xs(_Cols.Count), vw, 20)
            _vs.SetBounds(w - _vs.Width, 0, _vs.Width, vh)
            _hs.SetBounds(0, h - _hs.Height, vw, _hs.Height)
        End Sub

        Private Shared Sub SetBar(b As ScrollBar, show As Boolean, content As Integer, view As Integer, small As Integer)
            b.Visible = show
            If Not show Then b.Value = 0 : Return
            b.Minimum = 0 : b.Maximum = Math.Max(0, content - 1)
            b.LargeChange = Math.Max(1, view) : b.SmallChange = Math.Max(1, small)
            b.Value = Math.Max(0, Math.Min(b.Value, content - view))
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Changed()
        End Sub

        ''' <summary>Screen rectangle of a cell range (fixed rows do not scroll vertically).</summary>
        Private Function RangeRect(rg As CellRange, xs As Integer(), ys As Integer()) As Rectangle
            Dim nf = FixedCount, fh = ys(nf)
            Dim top = If(rg.r1 < nf, ys(rg.r1), ys(rg.r1) - _vs.Value)
            Dim bottom = If(rg.r2 < nf, ys(rg.r2 + 1), ys(rg.r2 + 1) - _vs.Value)
            Return New Rectangle(xs(rg.c1) - _hs.Value, top, xs(rg.c2 + 1) - xs(rg.c1), bottom - top)
        End Function

        Private Sub EnsureVisible(r As Integer)
            If r < FixedCount OrElse r >= _Rows.Count OrElse Not _vs.Visible Then Return
            Dim ys = RowEdges(), fh = ys(FixedCount), vh = _vs.Height - fh
            If ys(r) - fh < _vs.Value Then
                _vs.Value = ys(r) - fh
            ElseIf ys(r + 1) - fh > _vs.Value + vh Then
                _vs.Value = Math.Min(_vs.Maximum, ys(r + 1) - fh - vh)
            End If
        End Sub

        ''' <summary>Row and column at a client point, -1 when outside.</summary>
        Private Sub HitTest(x As Integer, y As Integer, ByRef r As Integer, ByRef c As Integer)
            Dim xs = ColEdges(), ys = RowEdges(), nf = FixedCount
            r = -1 : c = -1
            If (_vs.Visible AndAlso x >= _vs.Left) OrElse (_hs.Visible AndAlso y >= _hs.Top) Then Return
            For i = 0 To _Cols.Count - 1
                If xs(i + 1) > xs(i) AndAlso x + _hs.Value >= xs(i) AndAlso x + _hs.Value < xs(i + 1) Then c = i
            Next
            Dim yy = If(y < ys(nf), y, y + _vs.Value)
            For i = If(y < ys(nf), 0, nf) To If(y < ys(nf), nf, _Rows.Count) - 1
                If ys(i + 1) > ys(i) AndAlso yy >= ys(i) AndAlso yy < ys(i + 1) Then r = i : Exit For
            Next
            If c < 0 Then r = -1
        End Sub
#End Region

#Region "Merging and styles"
        ''' <summary>The merged range holding a cell: a custom range from MergedRanges, or with Free merging the
        ''' run of equal non-empty cells down a merging column or across a merging row.</summary>
        Public Function GetMergedRange(row As Integer, col As Integer) As CellRange
            If AllowMerging <> AllowMergingEnum.None Then
                For Each m As CellRange In _MergedRanges
                    If m.Contains(row, col) AndAlso m.r2 < _Rows.Count AndAlso m.c2 < _Cols.Count Then Return m
                Next
                If AllowMerging = AllowMergingEnum.Free Then
                    Dim t = GetDataDisplay(row, col)
                    If t.Length > 0 Then
                        If _Cols(col).AllowMerging Then
                            Dim a = row, b = row
                            While a > 0 AndAlso GetDataDisplay(a - 1, col) = t
                                a -= 1
                            End While
                            While b < _Rows.Count - 1 AndAlso GetDataDisplay(b + 1, col) = t
                                b += 1
                            End While
                            If b > a Then Return New CellRange(Me, a, col, b, col)
                        End If
                        If _Rows(row).AllowMerging Then
                            Dim a = col, b = col
                            While a > 0 AndAlso GetDataDisplay(row, a - 1) = t
                                a -= 1
                            End While
                            While b < _Cols.Count - 1 AndAlso GetDataDisplay(row, b + 1) = t
                                b += 1
                            End While
                            If b > a Then Return New CellRange(Me, row, a, row, b)
                        End If
                    End If
                End If
            End If
            Return New CellRange(Me, row, col, row, col)
        End Function

        Private Function StyleOf(r As Row, c As Integer, pick As Func(Of CellStyle, Boolean)) As CellStyle
            Dim s As CellStyle = Nothing
            If r._cellStyles IsNot Nothing AndAlso r._cellStyles.TryGetValue(c, s) AndAlso pick(s) Then Return s
            If r.Style IsNot Nothing AndAlso pick(r.Style) Then Return r.Style
            Return Nothing
        End Function
        Friend Function CellFormat(r As Row, c As Integer) As String
            Dim s = StyleOf(r, c, Function(x) x.Format IsNot Nothing)
            Return If(s IsNot Nothing, s.Format, _Cols(c).Format)
        End Function
        Private Function CellFont(r As Row, c As Integer) As Font
            Dim s = StyleOf(r, c, Function(x) x.Font IsNot Nothing)
            If s IsNot Nothing Then Return s.Font
            If r._node AndAlso _bold Is Nothing Then _bold = New Font(Font, FontStyle.Bold)
            Return If(r._node, _bold, Font)
        End Function
        Protected Overrides Sub OnFontChanged(e As EventArgs)
            _bold = Nothing
            MyBase.OnFontChanged(e)
        End Sub

        Friend Shared Function FormatValue(v As Object, fmt As String) As String
            If v Is Nothing OrElse v Is DBNull.Value Then Return ""
            If TypeOf v Is Boolean Then
                If fmt IsNot Nothing AndAlso fmt.Contains(";") Then Return fmt.Split(";"c)(If(CBool(v), 0, 1))
                Return ""
            End If
            If Not String.IsNullOrEmpty(fmt) AndAlso TypeOf v Is IFormattable AndAlso Not TypeOf v Is String Then
                Try
                    Return DirectCast(v, IFormattable).ToString(fmt, CultureInfo.CurrentCulture)
                Catch ex As FormatException
                End Try
            End If
            If TypeOf v Is Date AndAlso CDate(v).TimeOfDay = TimeSpan.Zero Then Return CDate(v).ToShortDateString()
            Return Convert.ToString(v, CultureInfo.CurrentCulture)
        End Function
#End Region

#Region "Painting"
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            g.Clear(BackColor)
            If _update > 0 Then Return
            Dim xs = ColEdges(), ys = RowEdges(), nf = FixedCount, fh = ys(nf)
            Dim vw = If(_vs.Visible, _vs.Left, ClientSize.Width), vh = If(_hs.Visible, _hs.Top, ClientSize.Height)
            Dim done As New HashSet(Of String)
            For pass = 0 To 1
                Dim clip = If(pass = 0, New Rectangle(0, fh, vw, Math.Max(0, vh - fh)), New Rectangle(0, 0, vw, Math.Min(fh, vh)))
                g.SetClip(clip)
                For r = If(pass = 0, nf, 0) To If(pass = 0, _Rows.Count, nf) - 1
                    Dim y0 = If(pass = 0, ys(r) - _vs.Value, ys(r))
                    If y0 >= clip.Bottom Then Exit For
                    If y0 + _Rows(r).HeightDisplay <= clip.Top OrElse _Rows(r).HeightDisplay = 0 Then Continue For
                    For c = 0 To _Cols.Count - 1
                        If xs(c + 1) = xs(c) OrElse xs(c + 1) - _hs.Value <= 0 OrElse xs(c) - _hs.Value >= vw Then Continue For
                        Dim rg = GetMergedRange(r, c)
                        If rg.r1 <> rg.r2 OrElse rg.c1 <> rg.c2 Then
                            If Not done.Add(rg.ToString()) Then Continue For
                        End If
                        DrawCell(g, rg.r1, rg.c1, RangeRect(rg, xs, ys))
                    Next
                Next
            Next
            g.ResetClip()
            ' Fixed3D and FixedSingle both draw the same flat one-pixel line here. The library
            ' draws a sunken three-dimensional edge for Fixed3D.
            If BorderStyle <> Util.BaseControls.BorderStyleEnum.None Then ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub

        Private Sub DrawCell(g As Graphics, r As Integer, c As Integer, rc As Rectangle)
            Dim row = _Rows(r), isFixed = r < _Rows.Fixed OrElse c < _Cols.Fixed
            ' Node rows take one fixed colour for level 0 and below and another for deeper levels.
            ' The library takes their look from the built-in Subtotal styles in Styles.
            Dim back = If(isFixed, SystemColors.Control, If(row._node, If(row._level <= 0, Color.FromArgb(255, 235, 205), Color.FromArgb(255, 250, 220)), BackColor))
            Dim fore = ForeColor
            Dim s = StyleOf(row, c, Function(x) Not x.BackColor.IsEmpty)
            If s IsNot Nothing Then back = s.BackColor
            s = StyleOf(row, c, Function(x) Not x.ForeColor.IsEmpty)
            If s IsNot Nothing Then fore = s.ForeColor
            If Not isFixed AndAlso HighLight <> HighLightEnum.Never AndAlso (HighLight = HighLightEnum.Always OrElse Focused) AndAlso IsSelected(r, c) Then
                back = SystemColors.Highlight : fore = SystemColors.HighlightText
            End If
            Using b As New SolidBrush(back)
                g.FillRectangle(b, rc)
            End Using
            Using p As New Pen(If(isFixed, SystemColors.ControlDark, Color.Silver))
                g.DrawLine(p, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1)
                g.DrawLine(p, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1)
            End Using
            Dim v = Me(r, c), fmt = CellFormat(row, c)
            If (TypeOf v Is Boolean OrElse (v Is Nothing AndAlso _Cols(c).DataType Is GetType(Boolean) AndAlso r >= _Rows.Fixed AndAlso Not row._node)) AndAlso
                    (fmt Is Nothing OrElse Not fmt.Contains(";")) Then
                ControlPaint.DrawCheckBox(g, New Rectangle(rc.Left + (rc.Width - 13) \ 2, rc.Top + (rc.Height - 13) \ 2, 13, 13),
                                          If(v IsNot Nothing AndAlso CBool(v), ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                Return
            End If
            Dim text = FormatValue(v, fmt)
            If text.Length = 0 Then Return
            Dim a = StyleOf(row, c, Function(x) x._align.HasValue)
            Dim al = If(a IsNot Nothing, a._align.Value, TextAlignEnum.GeneralCenter)
            Dim h = CInt(al) \ 3, vert = CInt(al) Mod 3
            If h = 3 Then h = If(v IsNot Nothing AndAlso IsNumber(v), 2, 0)
            Using sf As New StringFormat(StringFormatFlags.NoWrap), b As New SolidBrush(fore)
                sf.Alignment = CType(h, StringAlignment) : sf.LineAlignment = CType(vert, StringAlignment)
                sf.Trimming = StringTrimming.EllipsisCharacter
                g.DrawString(text, CellFont(row, c), b, New RectangleF(rc.Left + 2, rc.Top + 1, rc.Width - 5, rc.Height - 2), sf)
            End Using
        End Sub
#End Region

#Region "Mouse, keyboard and editing"
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            FinishEditing(True)
            Focus()
            HitTest(e.X, e.Y, _MouseRow, _MouseCol)
            If _MouseRow >= _Rows.Fixed Then
                _row = _MouseRow : _rowSel = _MouseRow : _col = _MouseCol : _colSel = _MouseCol
                Invalidate()
                If e.Button = MouseButtons.Left AndAlso e.Clicks = 1 Then ToggleCheck(_MouseRow, _MouseCol)
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            HitTest(e.X, e.Y, _MouseRow, _MouseCol)
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            If _vs.Visible Then _vs.Value = Math.Max(0, Math.Min(_vs.Maximum - _vs.LargeChange + 1, _vs.Value - Math.Sign(e.Delta) * 3 * _Rows.DefaultSize))
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e) : Invalidate()
        End Sub
        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e) : Invalidate()
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            Dim nf = _Rows.Fixed, r = Math.Max(_row, nf), c = Math.Max(_col, 0), page = Math.Max(1, (Height \ Math.Max(1, _Rows.DefaultSize)) - 2)
            Select Case e.KeyCode
                Case Keys.Up : r -= 1
                Case Keys.Down : r += 1
                Case Keys.PageUp : r -= page
                Case Keys.PageDown : r += page
                Case Keys.Home : r = nf
                Case Keys.End : r = _Rows.Count - 1
                Case Keys.Left : c -= 1
                Case Keys.Right : c += 1
                Case Keys.Space
                    ToggleCheck(_row, _col) : Return
                Case Keys.F2
                    StartEditing(_row, _col, Nothing) : Return
                Case Keys.Enter
                    If KeyActionEnter = KeyActionEnum.MoveAcross Then c += 1 Else If KeyActionEnter = KeyActionEnum.MoveDown Then r += 1
                Case Else
                    Return
            End Select
            If _Rows.Count <= nf Then Return
            Row = Math.Max(nf, Math.Min(_Rows.Count - 1, r))
            Col = Math.Max(0, Math.Min(_Cols.Count - 1, c))
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If Not e.Handled AndAlso Not Char.IsControl(e.KeyChar) AndAlso e.KeyChar <> " "c Then StartEditing(_row, _col, e.KeyChar.ToString())
        End Sub

        Private Function CanEdit(r As Integer, c As Integer) As Boolean
            Return AllowEditing AndAlso r >= _Rows.Fixed AndAlso r < _Rows.Count AndAlso c >= _Cols.Fixed AndAlso c < _Cols.Count AndAlso
                _Cols(c).AllowEditing AndAlso _Cols(c).Visible AndAlso Not _Rows(r)._node
        End Function

        Private Function IsCheckCell(r As Integer, c As Integer) As Boolean
            Return TypeOf Me(r, c) Is Boolean OrElse _Cols(c).DataType Is GetType(Boolean)
        End Function

        ''' <summary>Flips a Boolean cell of an editable column after ValidateEdit accepted the new state.</summary>
        Private Sub ToggleCheck(r As Integer, c As Integer)
            If Not CanEdit(r, c) OrElse Not IsCheckCell(r, c) Then Return
            Dim cur = Me(r, c) IsNot Nothing AndAlso CBool(Me(r, c))
            Dim e As New ValidateEditEventArgs(r, c, If(cur, CheckEnum.Unchecked, CheckEnum.Checked))
            RaiseEvent ValidateEdit(Me, e)
            If e.Cancel Then Return
            Me(r, c) = Not cur
            RaiseEvent AfterEdit(Me, New RowColEventArgs(r, c))
        End Sub

        ''' <summary>Opens a text box over an editable, non-Boolean cell.</summary>
        Public Sub StartEditing(r As Integer, c As Integer, text As String)
            If Not CanEdit(r, c) OrElse IsCheckCell(r, c) Then Return
            FinishEditing(True)
            EnsureVisible(r)
            _editR = r : _editC = c
            _editor = New TextBox With {.AutoSize = False, .BorderStyle = Windows.Forms.BorderStyle.None, .Font = Font,
                .Bounds = RangeRect(GetCellRange(r, c), ColEdges(), RowEdges()),
                .Text = If(text, Convert.ToString(Me(r, c), CultureInfo.CurrentCulture))}
            AddHandler _editor.KeyDown, Sub(s, ke)
                                            If ke.KeyCode = Keys.Enter OrElse ke.KeyCode = Keys.Escape Then FinishEditing(ke.KeyCode = Keys.Enter) : ke.Handled = True
                                        End Sub
            AddHandler _editor.LostFocus, Sub() FinishEditing(True)
            Controls.Add(_editor)
            _editor.Focus()
            _editor.SelectionStart = _editor.Text.Length
        End Sub

        Public Sub FinishEditing(commit As Boolean)
            Dim ed = _editor
            If ed Is Nothing Then Return
            _editor = Nothing
            If commit Then
                Dim e As New ValidateEditEventArgs(_editR, _editC, CheckEnum.None)
                RaiseEvent ValidateEdit(Me, e)
                If Not e.Cancel Then
                    Me(_editR, _editC) = ed.Text
                    RaiseEvent AfterEdit(Me, New RowColEventArgs(_editR, _editC))
                End If
            End If
            Controls.Remove(ed) : ed.Dispose()
            Focus()
        End Sub
#End Region
    End Class

    Public Class GridTree
        Public Property Column As Integer = -1
        ''' <summary>
        ''' This setting is stored only. No outline lines or expand and collapse buttons are drawn,
        ''' and node rows cannot be collapsed. The library draws an outline tree in Tree.Column.
        ''' </summary>
        Public Property Style As TreeStyleFlags
    End Class

    Public Class RowCollection
        Implements IEnumerable
        Friend ReadOnly _list As New List(Of Row)
        Private ReadOnly _g As C1FlexGrid
        Private _fixed As Integer = 1, _size As Integer = 20
        Friend _dirty As Boolean
        Friend Sub New(g As C1FlexGrid)
            _g = g
        End Sub
        Public Property Count As Integer
            Get
                Return _list.Count
            End Get
            Set(value As Integer)
                While _list.Count < value
                    _list.Add(New Row(_g))
                End While
                If _list.Count > value Then RemoveRange(value, _list.Count - value) : Return
                Renumber() : _g.Changed()
            End Set
        End Property
        Public Property Fixed As Integer
            Get
                Return _fixed
            End Get
            Set(value As Integer)
                _fixed = value
                If Count < value Then Count = value
                _g.Changed()
            End Set
        End Property
        Public Property DefaultSize As Integer
            Get
                Return _size
            End Get
            Set(value As Integer)
                _size = value : _g.Changed()
            End Set
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return _list(index)
            End Get
        End Property
        Public Function Add() As Row
            Return Insert(_list.Count)
        End Function
        Public Function Insert(index As Integer) As Row
            Dim r As New Row(_g)
            _list.Insert(index, r)
            Renumber() : _g.Changed()
            Return r
        End Function
        Public Sub Remove(index As Integer)
            RemoveRange(index, 1)
        End Sub
        ''' <summary>Removes rows; merged ranges over the removed or following rows are dropped.</summary>
        Public Sub RemoveRange(index As Integer, count As Integer)
            _list.RemoveRange(index, count)
            _g.MergedRanges._list.RemoveAll(Function(m) m.r2 >= index)
            Renumber() : _g.Changed()
        End Sub
        Friend Sub Renumber()
            _dirty = True
        End Sub
        Friend Sub CheckIndexes()
            If Not _dirty Then Return
            For i = 0 To _list.Count - 1
                _list(i)._index = i
            Next
            _dirty = False
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Row
        Private ReadOnly _g As C1FlexGrid
        Friend _index As Integer, _height As Integer = -1
        Friend ReadOnly _data As New Dictionary(Of Integer, Object)
        Friend _cellStyles As Dictionary(Of Integer, CellStyle)
        Friend _node As Boolean, _level As Integer, _groupOn As Integer
        Private _style As CellStyle, _visible As Boolean = True
        Friend Sub New(g As C1FlexGrid)
            _g = g
        End Sub
        Public ReadOnly Property Index As Integer
            Get
                _g.Rows.CheckIndexes()
                Return _index
            End Get
        End Property
        ''' <summary>True for rows made by Subtotal.</summary>
        Public ReadOnly Property IsNode As Boolean
            Get
                Return _node
            End Get
        End Property
        Public Property AllowMerging As Boolean
        Default Public Property Item(col As Integer) As Object
            Get
                Return _g(Index, col)
            End Get
            Set(value As Object)
                _g.SetCell(Me, col, value)
            End Set
        End Property
        Friend ReadOnly Property Value(col As Integer) As Object
            Get
                Dim v As Object = Nothing
                _data.TryGetValue(col, v)
                Return v
            End Get
        End Property
        Public Property Style As CellStyle
            Get
                Return _style
            End Get
            Set(value As CellStyle)
                _style = value : _g.Changed()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : _g.Changed()
            End Set
        End Property
        Public Property Height As Integer
            Get
                Return If(_height >= 0, _height, _g.Rows.DefaultSize)
            End Get
            Set(value As Integer)
                _height = value : _g.Changed()
            End Set
        End Property
        Friend ReadOnly Property HeightDisplay As Integer
            Get
                Return If(_visible, Height, 0)
            End Get
        End Property
        Friend Sub SetCellStyle(col As Integer, s As CellStyle)
            If _cellStyles Is Nothing Then _cellStyles = New Dictionary(Of Integer, CellStyle)
            If s Is Nothing Then _cellStyles.Remove(col) Else _cellStyles(col) = s
        End Sub
    End Class

    Public Class ColumnCollection
        Implements IEnumerable
        Private ReadOnly _list As New List(Of Column)
        Private ReadOnly _g As C1FlexGrid
        Friend Sub New(g As C1FlexGrid)
            _g = g
        End Sub
        Public Property Count As Integer
            Get
                Return _list.Count
            End Get
            Set(value As Integer)
                While _list.Count < value
                    _list.Add(New Column(_g, _list.Count))
                End While
                If _list.Count > value Then _list.RemoveRange(value, _list.Count - value)
                _g.Changed()
            End Set
        End Property
        ''' <summary>Leading header columns (0 by default: the forms use column 0 for data).</summary>
        Public Property Fixed As Integer
        Public Property DefaultSize As Integer = 75
        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return _list(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Column
        Private ReadOnly _g As C1FlexGrid
        Private _visible As Boolean = True, _format As String, _caption As String
        Friend _width As Integer = -1
        Friend Sub New(g As C1FlexGrid, i As Integer)
            _g = g : Index = i
        End Sub
        Public ReadOnly Property Index As Integer
        ''' <summary>Assigned cell values of the data rows are converted to this type.</summary>
        Public Property DataType As Type
        Public Property AllowMerging As Boolean
        Public Property AllowEditing As Boolean = True
        ''' <summary>Header text: the cell of row 0 when the grid has a fixed row.</summary>
        Public Property Caption As String
            Get
                If _g.Rows.Fixed > 0 AndAlso _g.Rows.Count > 0 Then Return FormatValueOf(_g(0, Index))
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                If _g.Rows.Fixed > 0 AndAlso _g.Rows.Count > 0 Then _g(0, Index) = value
            End Set
        End Property
        Private Shared Function FormatValueOf(v As Object) As String
            Return C1FlexGrid.FormatValue(v, Nothing)
        End Function
        Public Property Format As String
            Get
                Return _format
            End Get
            Set(value As String)
                _format = value : _g.Changed()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : _g.Changed()
            End Set
        End Property
        ''' <summary>Width in pixels (the collection's DefaultSize until set).</summary>
        Public Property Width As Integer
            Get
                Return If(_width >= 0, _width, _g.Cols.DefaultSize)
            End Get
            Set(value As Integer)
                _width = value : _g.Changed()
            End Set
        End Property
        Friend ReadOnly Property WidthDisplay As Integer
            Get
                Return If(_visible, Width, 0)
            End Get
        End Property
        Friend Function Coerce(v As Object) As Object
            If v Is Nothing OrElse v Is DBNull.Value OrElse DataType Is Nothing OrElse DataType Is GetType(Object) OrElse DataType.IsInstanceOfType(v) Then Return v
            If TypeOf v Is String AndAlso CStr(v).Trim().Length = 0 Then Return Nothing
            Try
                Return Convert.ChangeType(v, If(Nullable.GetUnderlyingType(DataType), DataType), CultureInfo.CurrentCulture)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return v
            End Try
        End Function
    End Class

    ''' <summary>A block of cells; Data and Style write through to the grid.</summary>
    Public Structure CellRange
        Private ReadOnly _g As C1FlexGrid
        Public ReadOnly r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer
        Friend Sub New(g As C1FlexGrid, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            _g = g
            r1 = Math.Min(row1, row2) : r2 = Math.Max(row1, row2) : c1 = Math.Min(col1, col2) : c2 = Math.Max(col1, col2)
        End Sub
        Public Function Contains(row As Integer, col As Integer) As Boolean
            Return row >= r1 AndAlso row <= r2 AndAlso col >= c1 AndAlso col <= c2
        End Function
        Public Property Data As Object
            Get
                Return _g(r1, c1)
            End Get
            Set(value As Object)
                For r = r1 To r2
                    For c = c1 To c2
                        _g(r, c) = value
                    Next
                Next
            End Set
        End Property
        Public Property Style As CellStyle
            Get
                Dim s As CellStyle = Nothing
                Dim d = _g.Rows(r1)._cellStyles
                If d IsNot Nothing Then d.TryGetValue(c1, s)
                Return s
            End Get
            Set(value As CellStyle)
                For r = r1 To r2
                    For c = c1 To c2
                        _g.Rows(r).SetCellStyle(c, value)
                    Next
                Next
                _g.Changed()
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return String.Format("{0},{1},{2},{3}", r1, c1, r2, c2)
        End Function
    End Structure

    Public Class CellRangeCollection
        Implements IEnumerable
        Friend ReadOnly _list As New List(Of CellRange)
        Private ReadOnly _g As C1FlexGrid
        Friend Sub New(g As C1FlexGrid)
            _g = g
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As CellRange
            Get
                Return _list(index)
            End Get
        End Property
        Public Function Add(rg As CellRange) As Integer
            _list.Add(rg) : _g.Changed()
            Return _list.Count - 1
        End Function
        Public Sub RemoveAt(index As Integer)
            _list.RemoveAt(index) : _g.Changed()
        End Sub
        Public Sub Clear()
            _list.Clear() : _g.Changed()
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class CellStyleCollection
        Private ReadOnly _d As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)
        Public Function Add(name As String) As CellStyle
            Dim s As New CellStyle(name)
            _d(name) = s
            Return s
        End Function
        Default Public ReadOnly Property Item(name As String) As CellStyle
            Get
                ' The collection starts empty, so a built-in style name such as "Normal" or
                ' "Highlight" gives Nothing here until Add creates it. The library provides its
                ' built-in named styles from the start.
                Dim s As CellStyle = Nothing
                _d.TryGetValue(name, s)
                Return s
            End Get
        End Property
    End Class

    ''' <summary>Display attributes; only the attributes that were set (not Nothing/Empty) override the defaults.</summary>
    Public Class CellStyle
        Friend _align As TextAlignEnum?
        Public ReadOnly Property Name As String
        Public Property Font As Font
        Public Property ForeColor As Color
        Public Property BackColor As Color
        Public Property Format As String
        Friend Sub New(n As String)
            Name = n
        End Sub
        Public Property TextAlign As TextAlignEnum
            Get
                Return If(_align, TextAlignEnum.GeneralCenter)
            End Get
            Set(value As TextAlignEnum)
                _align = value
            End Set
        End Property
        ''' <summary>Copies the attributes set on another style.</summary>
        Public Sub MergeWith(s As CellStyle)
            If s.Font IsNot Nothing Then Font = s.Font
            If Not s.ForeColor.IsEmpty Then ForeColor = s.ForeColor
            If Not s.BackColor.IsEmpty Then BackColor = s.BackColor
            If s._align.HasValue Then _align = s._align
            If s.Format IsNot Nothing Then Format = s.Format
        End Sub
    End Class
End Namespace
