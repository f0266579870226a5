Imports System.Reflection

''' <summary>
''' Drives modal dialogs as a user would: an action runs inside the dialog's own message loop
''' once it shows, message boxes are answered, keys and double-clicks reach controls.
''' </summary>
Public Module Dialogs
    Private failure As Exception
    ''' <summary>The answer given to every message box (OK, Yes...), and the texts they showed.</summary>
    Public MessageAnswer As DialogResult = DialogResult.OK
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly answerer As New Timer With {.Interval = 100}
    Private ReadOnly shownSince As New Dictionary(Of Form, Date)

    Sub New()
        AddHandler answerer.Tick, Sub()
                                      For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                          If f.GetType().Name.Contains("MessageBox") Then
                                              Messages.Add(String.Join(" | ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                              f.DialogResult = MessageAnswer
                                          ElseIf Not shownSince.ContainsKey(f) Then
                                              shownSince(f) = Now
                                          ElseIf Now - shownSince(f) > TimeSpan.FromSeconds(30) Then
                                              ' a dialog nobody answers would block the run
                                              failure = If(failure, New TimeoutException(f.GetType().Name & " left open"))
                                              f.Close()
                                          End If
                                      Next
                                  End Sub
    End Sub

    ''' <summary>Runs action on the first shown form of type T (and class name typeName when given) inside its modal loop, then closes it unless the action did.</summary>
    Public Sub OnShown(Of T As Form)(action As Action(Of T), Optional typeName As String = Nothing)
        answerer.Start()
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso (typeName Is Nothing OrElse x.GetType().Name = typeName))
                                If f Is Nothing Then Return
                                tm.Stop()
                                Try
                                    action(f)
                                Catch ex As Exception
                                    failure = ex
                                End Try
                                If Not f.IsDisposed AndAlso f.Visible Then f.Close()
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>Rethrows what an OnShown action raised.</summary>
    Public Sub Check()
        Dim ex = failure
        failure = Nothing
        If ex IsNot Nothing Then Throw New Exception("in the dialog: " & ex.Message, ex)
    End Sub

    Public Function Find(Of C As Control)(f As Control, name As String) As C
        Return CType(f.Controls.Find(name, True).First(), C)
    End Function

    ''' <summary>Clicks the button of that name (or, failing that, of that text).</summary>
    Public Sub Click(f As Control, name As String)
        Dim b = f.Controls.Find(name, True).OfType(Of Button)().FirstOrDefault()
        If b Is Nothing Then b = f.Controls.OfType(Of Button)().First(Function(x) x.Text = name)
        b.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The key as the user presses it on the control.</summary>
    Public Sub PressKey(c As Control, key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>A double-click on the control.</summary>
    Public Sub DoubleClick(c As Control)
        Raise(c, "OnDoubleClick")
    End Sub

    ''' <summary>A click on the control (a check box toggles).</summary>
    Public Sub UserClick(c As Control)
        Raise(c, "OnClick")
    End Sub

    Private Sub Raise(c As Control, method As String)
        c.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(EventArgs)}, Nothing).Invoke(c, {EventArgs.Empty})
    End Sub
End Module
