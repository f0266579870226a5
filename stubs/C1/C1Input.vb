' Stand-ins for the input controls the forms use, written from their callers in src/: a value label, text,
' numeric and date boxes holding Value As Object (DBNull when empty, from blank text only with EmptyAsNull,
' ValueChanged also on code-set values, two-way data binding on Value), drop-down items and a split button showing them.
Option Strict Off
Imports System.ComponentModel
Imports System.Globalization

Namespace C1.Win.C1Input
    ''' <summary>
    ''' These styles are only stored by the controls in this stub and never change how anything is
    ''' drawn, unlike ComponentOne, where the chosen visual style sets the controls' colors and
    ''' look.
    ''' </summary>
    Public Enum VisualStyle
        Custom
        System
        Office2007Blue
        OfficeXP
    End Enum
    <Flags> Public Enum NumericInputKeyFlags
        None = 0
        Common = 1
    End Enum

    ''' <summary>Accepted range of a value (bounds left Nothing are open).</summary>
    <Serializable> Public Class ValueInterval
        Public Property MinValue As Object
        Public Property MaxValue As Object
        Public Property IncludeMin As Boolean = True
        Public Property IncludeMax As Boolean = True
        Public Function Contains(v As Object) As Boolean
            If MinValue IsNot Nothing Then
                Dim d = Comparer.Default.Compare(v, Convert.ChangeType(MinValue, v.GetType()))
                If d < 0 OrElse (d = 0 AndAlso Not IncludeMin) Then Return False
            End If
            If MaxValue IsNot Nothing Then
                Dim d = Comparer.Default.Compare(v, Convert.ChangeType(MaxValue, v.GetType()))
                If d > 0 OrElse (d = 0 AndAlso Not IncludeMax) Then Return False
            End If
            Return True
        End Function
    End Class
    Public Class PostValidation
        ''' <summary>When some intervals are given, a typed value must fall in one of them.</summary>
        Public ReadOnly Property Intervals As New List(Of ValueInterval)
    End Class
    Public Class ErrorInfo
        Public Property ErrorMessage As String
        Public Property ErrorMessageCaption As String
    End Class
    Public Class DropDownStyle
        Public Property BackColor As Color
        Public Property Font As Font
        Public Property ShowClearButton As Boolean
        Public Property ShowToday As Boolean = True
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle
    End Class

    Friend Module ValueHelper
        ''' <summary>Converts v to t; Nothing and blank text become DBNull. False when the conversion fails.</summary>
        Function TryCoerce(v As Object, t As Type, ByRef result As Object) As Boolean
            result = v
            If v Is Nothing OrElse (TypeOf v Is String AndAlso t IsNot Nothing AndAlso t IsNot GetType(String) AndAlso CStr(v).Trim().Length = 0) Then
                result = DBNull.Value : Return True
            End If
            If v Is DBNull.Value OrElse t Is Nothing OrElse t Is GetType(Object) OrElse t.IsInstanceOfType(v) Then Return True
            Try
                If TypeOf v Is String AndAlso IsNumericType(t) Then
                    result = Convert.ChangeType(Double.Parse(CStr(v), NumberStyles.Any, CultureInfo.CurrentCulture), t)
                Else
                    result = Convert.ChangeType(v, t, CultureInfo.CurrentCulture)
                End If
                Return True
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return False
            End Try
        End Function

        Function IsNumericType(t As Type) As Boolean
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return True
            End Select
            Return False
        End Function

        Function Display(v As Object, fmt As String) As String
            If v Is Nothing OrElse v Is DBNull.Value Then Return ""
            If Not String.IsNullOrEmpty(fmt) AndAlso TypeOf v Is IFormattable Then
                Try
                    Return DirectCast(v, IFormattable).ToString(fmt, CultureInfo.CurrentCulture)
                Catch ex As FormatException
                End Try
            End If
            If TypeOf v Is Date AndAlso CDate(v).TimeOfDay = TimeSpan.Zero Then Return CDate(v).ToShortDateString()
            Return Convert.ToString(v, CultureInfo.CurrentCulture)
        End Function

        ''' <summary>Writes a Value changed by code or by the user back to the bound data field, unless it holds it already.</summary>
        Sub WriteBack(c As Control, value As Object)
            For Each b As Binding In c.DataBindings
                If Not String.Equals(b.PropertyName, "Value", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim m = b.BindingManagerBase
                If m Is Nothing OrElse m.Count = 0 OrElse m.Position < 0 Then Continue For
                Dim pd = m.GetItemProperties().Find(b.BindingMemberInfo.BindingField, True)
                If pd IsNot Nothing AndAlso Object.Equals(pd.GetValue(m.Current), value) Then Continue For
                b.WriteValue()
            Next
        End Sub
    End Module

    ''' <summary>A label showing a formatted Value.</summary>
    Public Class C1Label
        Inherits Label
        Implements ISupportInitialize
        Private _value As Object = DBNull.Value, _format As String
        Public Event ValueChanged As EventHandler

        Public Property DataType As Type
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle
        Public Property CustomFormat As String
            Get
                Return _format
            End Get
            Set(value As String)
                _format = value : MyBase.Text = Display(_value, _format)
            End Set
        End Property
        <Bindable(True)> Public Property Value As Object
            Get
                Return _value
            End Get
            Set(v As Object)
                Dim nv As Object = Nothing
                If Not TryCoerce(v, DataType, nv) Then nv = v
                If Object.Equals(nv, _value) Then Return
                _value = nv
                MyBase.Text = Display(nv, _format)
                OnValueChanged(EventArgs.Empty)
            End Set
        End Property
        Protected Overridable Sub OnValueChanged(e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
            WriteBack(Me, _value)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A text box holding a typed Value: shown with CustomFormat, edited as plain text, committed on validation or Enter once the user changed it.</summary>
    Public Class C1TextBox
        Inherits TextBox
        Implements ISupportInitialize
        Private _value As Object = DBNull.Value, _busy As Boolean, _format As String
        ''' <summary>The user changed the text since the box last showed its value: only then is the text committed.</summary>
        Private _typed As Boolean
        Public Event ValueChanged As EventHandler

        Public Property DataType As Type = GetType(String)
        ''' <summary>Blank text is committed as DBNull only when set; otherwise a number box takes 0, another box keeps its value.</summary>
        Public Property EmptyAsNull As Boolean
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle
        Public Property BorderColor As Color
        Public ReadOnly Property ErrorInfo As New ErrorInfo
        Public ReadOnly Property PostValidation As New PostValidation
        Public Property CustomFormat As String
            Get
                Return _format
            End Get
            Set(value As String)
                _format = value : ShowValue()
            End Set
        End Property

        <Bindable(True)> Public Property Value As Object
            Get
                Return _value
            End Get
            Set(v As Object)
                Dim nv As Object = Nothing
                If Not TryCoerce(v, DataType, nv) Then nv = v
                SetValue(nv, True)
            End Set
        End Property

        Private Sub SetValue(nv As Object, showIt As Boolean)
            Dim changed = Not Object.Equals(nv, _value)
            _value = nv
            If showIt Then ShowValue()
            If changed Then OnValueChanged(EventArgs.Empty)
        End Sub

        Private Sub ShowValue()
            ShowText(If(Focused AndAlso Not [ReadOnly], EditText(), Display(_value, DisplayFormat)))
        End Sub
        Private Sub ShowText(t As String)
            _busy = True : MyBase.Text = t : _busy = False
            _typed = False
        End Sub
        Protected Overridable ReadOnly Property DisplayFormat As String
            Get
                Return _format
            End Get
        End Property
        Private Function EditText() As String
            If TypeOf _value Is Date AndAlso CDate(_value).TimeOfDay = TimeSpan.Zero Then Return CDate(_value).ToShortDateString()
            Return Display(_value, Nothing)
        End Function

        Protected Overridable Sub OnValueChanged(e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
            WriteBack(Me, _value)
        End Sub

        ''' <summary>Parses the text the user changed; False (value unchanged) when it does not convert or lies outside PostValidation.Intervals.</summary>
        Private Function Commit() As Boolean
            If Not _typed Then Return True
            Dim nv As Object = Nothing
            If Not TryCoerce(Text, DataType, nv) Then Return False
            If nv Is DBNull.Value AndAlso Not EmptyAsNull Then nv = If(IsNumericType(DataType), Convert.ChangeType(0, DataType), _value)
            Dim ranges = PostValidation.Intervals.Where(Function(x) x IsNot Nothing).ToList()
            If nv IsNot DBNull.Value AndAlso ranges.Count > 0 AndAlso Not ranges.Any(Function(x) x.Contains(nv)) Then Return False
            SetValue(nv, False)
            Return True
        End Function

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            If Not _busy Then
                _typed = True
                If Not Focused Then Commit()
            End If
            MyBase.OnTextChanged(e)
        End Sub
        Protected Overrides Sub OnEnter(e As EventArgs)
            MyBase.OnEnter(e)
            If Not [ReadOnly] Then ShowEditText()
        End Sub
        Private Sub ShowEditText()
            ShowText(EditText())
            SelectAll()
        End Sub
        Protected Overrides Sub OnValidating(e As CancelEventArgs)
            If Not [ReadOnly] AndAlso Not Commit() Then
                If Not String.IsNullOrEmpty(ErrorInfo.ErrorMessage) Then MessageBox.Show(ErrorInfo.ErrorMessage, ErrorInfo.ErrorMessageCaption)
            End If
            MyBase.OnValidating(e)
        End Sub
        Protected Overrides Sub OnValidated(e As EventArgs)
            MyBase.OnValidated(e)
            ShowText(Display(_value, DisplayFormat))
        End Sub
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If e.KeyCode = Keys.Enter AndAlso Not [ReadOnly] Then
                If Commit() Then ShowEditText()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape AndAlso Not [ReadOnly] Then
                ShowEditText()
            End If
            MyBase.OnKeyDown(e)
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A numeric box (Value is a Double, 0 at start), right aligned, accepting digits, signs and separators.</summary>
    Public Class C1NumericEdit
        Inherits C1TextBox
        ''' <summary>
        ''' NumericInputKeys is stored but ignored in this stub: OnKeyPress accepts the same fixed
        ''' set of characters whatever flags are set, unlike ComponentOne, where the flags choose
        ''' which special keys the numeric box accepts.
        ''' </summary>
        Public Property NumericInputKeys As NumericInputKeyFlags
        ''' <summary>
        ''' The Calculator style is only stored: this stub has no drop-down button and never shows a
        ''' calculator, unlike ComponentOne's numeric box, which drops one down.
        ''' </summary>
        Public ReadOnly Property Calculator As New DropDownStyle
        Public Sub New()
            TextAlign = HorizontalAlignment.Right
            DataType = GetType(Double)
            Value = 0.0
        End Sub
        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If Not (Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) OrElse "+-.,% ".IndexOf(e.KeyChar) >= 0 OrElse
                    CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.Contains(e.KeyChar)) Then e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub
    End Class

    ''' <summary>A date box (Value is a Date or DBNull); F4 or Alt+Down opens a month calendar.</summary>
    Public Class C1DateEdit
        Inherits C1TextBox
        ''' <summary>
        ''' Of the Calendar style, ShowCalendar applies only Font, so the other settings have no
        ''' effect here. The calendar opens only from F4 or Alt+Down, because this stub draws no
        ''' drop-down button, unlike ComponentOne's date box, which shows one.
        ''' </summary>
        Public ReadOnly Property Calendar As New DropDownStyle
        Public Sub New()
            DataType = GetType(Date)
        End Sub
        Public Property AutoOpen As Boolean
        Public Property ImagePadding As Padding
        Protected Overrides ReadOnly Property DisplayFormat As String
            Get
                Return If(String.IsNullOrEmpty(CustomFormat), "d", CustomFormat)
            End Get
        End Property
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If e.KeyCode = Keys.F4 OrElse (e.Alt AndAlso e.KeyCode = Keys.Down) Then
                e.Handled = True
                ShowCalendar()
            End If
            MyBase.OnKeyDown(e)
        End Sub
        Private Sub ShowCalendar()
            Dim mc As New MonthCalendar With {.MaxSelectionCount = 1}
            If Calendar.Font IsNot Nothing Then mc.Font = Calendar.Font
            If TypeOf Value Is Date Then mc.SetDate(CDate(Value))
            Dim host As New ToolStripControlHost(mc) With {.Margin = Padding.Empty, .Padding = Padding.Empty}
            Dim dd As New ToolStripDropDown With {.Padding = Padding.Empty}
            dd.Items.Add(host)
            AddHandler mc.DateSelected, Sub(s, ev)
                                            dd.Close()
                                            Value = ev.Start.Date
                                        End Sub
            dd.Show(Me, New Point(0, Height))
        End Sub
    End Class

    ''' <summary>An entry of a split button's drop-down.</summary>
    Public Class DropDownItem
        Inherits Component
        Public Event Click As EventHandler
        Public Property Text As String
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Image As Image
        Public Sub PerformClick()
            If Enabled Then RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A button that raises Click, then drops down its Items; choosing one raises that item's Click.</summary>
    Public Class C1SplitButton
        Inherits Button
        Implements ISupportInitialize
        Public ReadOnly Property Items As New List(Of DropDownItem)
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle
        ''' <summary>
        ''' In this stub, a click anywhere on the button raises Click and then opens the list. In
        ''' ComponentOne's split button, the main part raises Click and only the arrow part drops
        ''' the items down.
        ''' </summary>
        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            Dim menu As New ContextMenuStrip
            For Each it In Items.Where(Function(x) x.Visible)
                Dim item = it
                Dim mi As New ToolStripMenuItem(item.Text, item.Image) With {.Enabled = item.Enabled}
                AddHandler mi.Click, Sub() item.PerformClick()
                menu.Items.Add(mi)
            Next
            If menu.Items.Count > 0 Then menu.Show(Me, New Point(0, Height))
        End Sub
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim x = Width - 12, y = Height \ 2 - 1
            e.Graphics.FillPolygon(If(Enabled, Brushes.Black, Brushes.Gray), {New Point(x, y), New Point(x + 7, y), New Point(x + 3, y + 4)})
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
