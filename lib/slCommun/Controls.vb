' Framework part written from its callers in src/: grid column descriptions,
' the date-range control and the store/client selector control.
Imports System.Globalization

Namespace slCommun
    ''' <summary>A column of a base-form grid: caption, type, flags 1 hidden / 2 summed in the total row / 4 editable check column.</summary>
    Public Class cGridColDesc
        Public Enum gridColType
            Text
            Money
            [Date]
            [Boolean]
            Num
            check
            [string]
            [integer]
            dat
            [double]
            bool
            CTBool
            CTString
            CTInteger
            CTMoney
            CTDateTime
            CTDecimal
            CTDecEch
            CTQuantity
            CTDate
            Selection
            ID
            dDate
            dMoney
            dBit
        End Enum

        Public ReadOnly Property Caption As String
        Public ReadOnly Property ColType As gridColType
        Public ReadOnly Property Flags As Integer

        ''' <summary>
        ''' Flags is a bit set, so 6 marks a column both summed in the total row (2) and an editable
        ''' check column (4). The constructor stores all three values unchecked, and Text is the
        ''' default type.
        ''' </summary>
        Public Sub New(caption As String, Optional type As gridColType = gridColType.Text, Optional flags As Integer = 0)
            _Caption = caption
            _ColType = type
            _Flags = flags
        End Sub
    End Class

    ''' <summary>A title and two dates (from, to), giving the SQL condition of the range.</summary>
    Public Class ucDateRange
        Inherits UserControl
        ''' <summary>
        ''' The title sits on the top row; the "du"/"au" labels and both pickers share the row below
        ''' it (y 20–23) inside the 244×42 control.
        ''' </summary>
        Private ReadOnly lblTitle As New Label() With {.AutoSize = True, .Location = New Point(0, 2)}
        Private ReadOnly dtpStart As New DateTimePicker() With {.Format = DateTimePickerFormat.Short}
        Private ReadOnly dtpEnd As New DateTimePicker() With {.Format = DateTimePickerFormat.Short}
        Private _readOnly As Boolean

        Public Sub New()
            Dim lblDu As New Label() With {.Text = "du", .AutoSize = True, .Location = New Point(0, 23)}
            Dim lblAu As New Label() With {.Text = "au", .AutoSize = True, .Location = New Point(122, 23)}
            dtpStart.SetBounds(20, 20, 98, 20)
            dtpEnd.SetBounds(142, 20, 98, 20)
            Dim today As Date = Date.Today
            ' The default range runs from the first day of the current month to today. On the
            ' 17th, for example, it covers the 1st to the 17th.
            dtpStart.Value = New Date(today.Year, today.Month, 1)
            dtpEnd.Value = today
            Controls.AddRange(New Control() {lblTitle, lblDu, dtpStart, lblAu, dtpEnd})
            Size = New Size(244, 42)
        End Sub

        Public Property TitleText As String
            Get
                Return lblTitle.Text
            End Get
            Set(value As String)
                lblTitle.Text = value
            End Set
        End Property

        Public Property TitleBold As Boolean
            Get
                Return lblTitle.Font.Bold
            End Get
            Set(value As Boolean)
                ' The new font is built from the control's own Font, not lblTitle's current one.
                ' Toggling bold therefore also resets any other style the label's font had.
                lblTitle.Font = New Font(Font, If(value, FontStyle.Bold, FontStyle.Regular))
            End Set
        End Property

        Public Property IsReadOnly As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                ' The pickers are disabled rather than hidden, so the chosen range stays visible
                ' while it can't be edited.
                _readOnly = value
                dtpStart.Enabled = Not value
                dtpEnd.Enabled = Not value
            End Set
        End Property

        Public Sub StartDate(d As Date)
            ' Dropping the time keeps the value on midnight, matching the defaults set in the
            ' constructor.
            dtpStart.Value = d.Date
        End Sub

        Public Sub EndDate(d As Date)
            dtpEnd.Value = d.Date
        End Sub

        Public ReadOnly Property StartDateStr As String
            Get
                ' The fixed pattern with InvariantCulture always yields day/month/year with "/"
                ' whatever the thread culture is, which is the layout SQL Server style 103 in
                ' SearchInterval parses.
                Return dtpStart.Value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property EndDateStr As String
            Get
                Return dtpEnd.Value.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>SQL Server condition "field within the range, both days included".</summary>
        Public Function SearchInterval(field As String) As String
            ' The upper bound is the day after the end date, compared with "<". With end day D,
            ' any time during D matches, while midnight of D+1 does not.
            Return String.Format("{0} >= CONVERT(DATETIME, '{1}', 103) AND {0} < CONVERT(DATETIME, '{2}', 103)", field,
                                 StartDateStr, dtpEnd.Value.Date.AddDays(1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
        End Function
    End Class

    ''' <summary>
    ''' The selector of a search form: lists the elements of its selector (gMagSelector unless set), "&lt;Tous&gt;"
    ''' first when there are several; the choice is written into the selector at once.
    ''' </summary>
    Public Class ucElemSel
        Inherits ComboBox
        ''' <summary>
        ''' While this stays Nothing, the Selector property falls back to the global gMagSelector.
        ''' </summary>
        Private _selector As cElemSelector
        ''' <summary>
        ''' Set while the list is rebuilt or its selection is shown from the selector.
        ''' OnSelectedIndexChanged then doesn't write the selector back into itself.
        ''' </summary>
        Private _filling As Boolean

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub

        Public Property Selector As cElemSelector
            Get
                Return If(_selector, gMagSelector)
            End Get
            Set(value As cElemSelector)
                _selector = value
                ' Before the handle exists, OnHandleCreated does the filling instead.
                If IsHandleCreated Then FillList()
            End Set
        End Property

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            FillList()
        End Sub

        Private Sub FillList()
            ' With no selector at all (neither set nor global), the list is left as it was.
            If Selector Is Nothing Then Return
            _filling = True
            Items.Clear()
            Dim rows As DataRowCollection = Selector.Elements.Rows
            ' "<Tous>" is only offered for two or more elements. A single element appears alone,
            ' and an empty table gives an empty list.
            If rows.Count > 1 Then Items.Add(New slTools.ListItem("<Tous>", -1))
            For Each r As DataRow In rows
                Items.Add(New slTools.ListItem(CStr(r("nom")), CInt(r("id"))))
            Next
            ShowSelection()
            _filling = False
        End Sub

        Private Sub ShowSelection()
            ' Items.Count > 1 holds only when "<Tous>" was added. For example, three stores all
            ' selected show "<Tous>", while one store that is fully selected shows its own id. If
            ' no item has the wanted id, SelectedIndex is left unchanged.
            Dim id As Integer = If(Selector.AllElemSelected AndAlso Items.Count > 1, -1, Selector.SelectedElemId)
            For i As Integer = 0 To Items.Count - 1
                If CType(Items(i), slTools.ListItem).ID = id Then SelectedIndex = i : Return
            Next
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            ' Only a choice made by the user reaches the selector; changes made during filling are
            ' skipped.
            If Not _filling Then StoreMonoSelection()
        End Sub

        ''' <summary>Id of the chosen element (-1 = all); setting it selects that one element in the selector.</summary>
        Public Property MonoSelectionId As Integer
            Get
                ' Before anything is chosen, the getter reports the selector's first selected id,
                ' or -1 when it has none.
                Return If(SelectedItem Is Nothing, Selector.SelectedElemId, CType(SelectedItem, slTools.ListItem).ID)
            End Get
            Set(value As Integer)
                ' The selector is updated first. Then the list mirrors it, with _filling set so
                ' that moving SelectedIndex doesn't call StoreMonoSelection again.
                Selector.SelectElems(value)
                If IsHandleCreated Then
                    _filling = True
                    ShowSelection()
                    _filling = False
                End If
            End Set
        End Property

        ''' <summary>Writes the element chosen in the list into the selector (&lt;Tous&gt; = all of them).</summary>
        Public Sub StoreMonoSelection()
            ' With no item chosen, the selector keeps its current selection.
            If SelectedItem Is Nothing Then Return
            Dim id As Integer = CType(SelectedItem, slTools.ListItem).ID
            If id = -1 Then Selector.SelectAll() Else Selector.SelectElems(id)
        End Sub
    End Class
End Namespace
