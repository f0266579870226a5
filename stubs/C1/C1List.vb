' Stand-in for the list control the forms use, written from its callers in src/: a column list shown with a
' ListView, filled either by AddItem (text split on AddItemSeparator) or from a bound DataSource (any IList or
' IListSource; columns from ITypedList or the first item's properties), with per-column visibility.
Option Strict Off
Imports System.ComponentModel
Imports System.Drawing.Printing

Namespace C1.Win.C1List
    Public Enum DataModeEnum
        Normal
        AddItem
    End Enum
    Public Enum RowSizingEnum
        None
        AllRows
    End Enum
    Public Enum LineStyleEnum
        None
        [Single]
    End Enum

    Public Class DisplayColumn
        Private ReadOnly _owner As C1List
        Private _visible As Boolean = True
        Friend Sub New(owner As C1List)
            _owner = owner
        End Sub
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : _owner.Rebuild()
            End Set
        End Property
    End Class
    ''' <summary>Display columns by index; an index past the data columns is kept for when they come.</summary>
    Public Class DisplayColumnCollection
        Private ReadOnly _owner As C1List
        Friend ReadOnly _d As New Dictionary(Of Integer, DisplayColumn)
        Friend Sub New(owner As C1List)
            _owner = owner
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As DisplayColumn
            Get
                If Not _d.ContainsKey(index) Then _d(index) = New DisplayColumn(_owner)
                Return _d(index)
            End Get
        End Property
    End Class
    Public Class Split
        Public ReadOnly Property DisplayColumns As DisplayColumnCollection
        Friend Sub New(owner As C1List)
            DisplayColumns = New DisplayColumnCollection(owner)
        End Sub
    End Class
    Public Class SplitCollection
        Private ReadOnly _first As Split
        Friend Sub New(owner As C1List)
            _first = New Split(owner)
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Split
            Get
                ' This stub has only the first split, and any other index throws, unlike
                ' ComponentOne's list, where further splits can be added.
                If index <> 0 Then Throw New ArgumentOutOfRangeException("index")
                Return _first
            End Get
        End Property
    End Class
    Public Class PreviewInfo
        Public Property Location As Point
        Public Property Size As Size
        Public Property ZoomFactor As Double
    End Class
    Public Class PrintInfo
        Public Property PageSettings As PageSettings
    End Class
    Public Class RowDivider
        Public Property Color As Color
        Public Property Style As LineStyleEnum
    End Class

    Public Class C1List
        Inherits Control
        Implements ISupportInitialize
        Private ReadOnly _lv As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
            .MultiSelect = False, .HideSelection = False, .HeaderStyle = ColumnHeaderStyle.None}
        Private ReadOnly _items As New List(Of String())
        Private _captions As New List(Of String)
        Private _source As Object, _bound As IBindingList, _mode As DataModeEnum, _init As Boolean

        Public Sub New()
            Splits = New SplitCollection(Me)
            Controls.Add(_lv)
        End Sub

#Region "Store-only settings"
        Public Property AllowColMove As Boolean
        Public Property AllowColSelect As Boolean
        Public Property AllowRowSizing As RowSizingEnum
        Public Property AllowSort As Boolean
        Public Property AlternatingRows As Boolean
        Public Property DeadAreaBackColor As Color
        Public Property MatchEntryTimeout As Long
        Public Property RowSubDividerColor As Color
        Public Property ShowHeaderCheckBox As Boolean
        Public Property PropBag As String
        Public ReadOnly Property Images As New List(Of Image)
        Public ReadOnly Property PreviewInfo As New PreviewInfo
        Public ReadOnly Property PrintInfo As New PrintInfo
        Public ReadOnly Property RowDivider As New RowDivider
#End Region

        Public ReadOnly Property Splits As SplitCollection
        Public Property AddItemSeparator As Char = ";"c
        Public Property ColumnWidth As Integer = 70
        Public Property ExtendRightColumn As Boolean
        Public Property BorderStyle As BorderStyle
            Get
                Return _lv.BorderStyle
            End Get
            Set(value As BorderStyle)
                _lv.BorderStyle = value
            End Set
        End Property
        Public Property DataMode As DataModeEnum
            Get
                Return _mode
            End Get
            Set(value As DataModeEnum)
                _mode = value : Rebind()
            End Set
        End Property

        ''' <summary>Bound rows (any IList or IListSource); IBindingList changes refresh the list.</summary>
        <AttributeProvider(GetType(IListSource))> Public Property DataSource As Object
            Get
                Return _source
            End Get
            Set(value As Object)
                If _bound IsNot Nothing Then RemoveHandler _bound.ListChanged, AddressOf OnListChanged
                _source = value
                _bound = TryCast(If(TypeOf value Is IListSource, DirectCast(value, IListSource).GetList(), value), IBindingList)
                If _bound IsNot Nothing Then AddHandler _bound.ListChanged, AddressOf OnListChanged
                Rebind()
            End Set
        End Property

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            Rebind()
        End Sub

        Private Sub Rebind()
            If _mode = DataModeEnum.AddItem OrElse _init Then Rebuild() : Return
            _items.Clear() : _captions.Clear()
            Dim list = TryCast(If(TypeOf _source Is IListSource, DirectCast(_source, IListSource).GetList(), _source), IList)
            If list IsNot Nothing Then
                Dim props As PropertyDescriptorCollection = Nothing
                If TypeOf list Is ITypedList Then
                    props = DirectCast(list, ITypedList).GetItemProperties(Nothing)
                ElseIf list.Count > 0 Then
                    props = TypeDescriptor.GetProperties(list(0))
                End If
                If props IsNot Nothing Then
                    For Each pd As PropertyDescriptor In props
                        _captions.Add(pd.DisplayName)
                    Next
                    For Each item In list
                        _items.Add(props.Cast(Of PropertyDescriptor)().Select(Function(pd) CellText(pd.GetValue(item))).ToArray())
                    Next
                End If
            End If
            Rebuild()
        End Sub

        Private Shared Function CellText(v As Object) As String
            If v Is Nothing OrElse v Is DBNull.Value Then Return ""
            If TypeOf v Is Date AndAlso CDate(v).TimeOfDay = TimeSpan.Zero Then Return CDate(v).ToShortDateString()
            Return Convert.ToString(v, Globalization.CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Adds one row (AddItem mode): the text split on AddItemSeparator gives the columns.</summary>
        Public Sub AddItem(text As String)
            _items.Add(If(text, "").Split(AddItemSeparator))
            Rebuild()
        End Sub
        Public Sub ClearItems()
            _items.Clear()
            Rebuild()
        End Sub
        Public ReadOnly Property ListCount As Integer
            Get
                Return _items.Count
            End Get
        End Property
        ''' <summary>Text of a cell; "" past the row's columns.</summary>
        Public Function GetItemText(row As Integer, col As Integer) As String
            Dim cells = _items(row)
            Return If(col < cells.Length, cells(col), "")
        End Function

        Friend Sub Rebuild()
            If _init Then Return
            _lv.BeginUpdate()
            _lv.Items.Clear() : _lv.Columns.Clear()
            Dim n = Math.Max(_captions.Count, If(_items.Count = 0, 0, _items.Max(Function(x) x.Length)))
            Dim d = Splits(0).DisplayColumns._d, last = -1, shown = 0
            For c = 0 To n - 1
                Dim vis = Not d.ContainsKey(c) OrElse d(c).Visible
                If vis Then last = c : shown += 1
                _lv.Columns.Add(If(c < _captions.Count, _captions(c), ""), If(vis, ColumnWidth, 0))
            Next
            ' the last shown column fills the room the others leave, never narrower than ColumnWidth (the list scrolls sideways)
            If ExtendRightColumn AndAlso last >= 0 Then _lv.Columns(last).Width = Math.Max(ColumnWidth, _lv.ClientSize.Width - (shown - 1) * ColumnWidth)
            ' Mono's ListView scrolls sideways only under its header: shown too when the columns are wider than the list
            Dim wide = _lv.Columns.Cast(Of ColumnHeader)().Sum(Function(x) x.Width) > _lv.ClientSize.Width
            _lv.HeaderStyle = If(_captions.Count > 0 OrElse wide, ColumnHeaderStyle.Nonclickable, ColumnHeaderStyle.None)
            For Each cells In _items
                _lv.Items.Add(New ListViewItem(cells))
            Next
            _lv.EndUpdate()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _init = True
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _init = False
            Rebind()
        End Sub
    End Class
End Namespace
