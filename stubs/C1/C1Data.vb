' ComponentOne DataObjects stand-in (C1.Data), written from the callers in src/: data sets of named views
' filled from a schema class, bindable row lists, fill filters, and writing back updatable views.
' The schema class (SchemaClassName, found among the loaded assemblies) answers, as Public Shared functions:
'   ViewNames(dataSetDef) As String()                  every view of the data set (plain Fill)
'   ViewDef(dataSetDef, viewName) As String()           {SELECT text, base table, key, written columns "a,b,c"}
'                                                       (base table "" = read-only view); Nothing = unknown view
'   Transaction() As SqlTransaction                     the caller's open transaction, or Nothing
'   NewConnection() As SqlConnection                    a new, closed connection to the database
Option Strict Off
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.ExceptionServices

Namespace C1.Data
    Public Delegate Sub FillEventHandler(sender As Object, e As FillEventArgs)

    Public Class C1DataSet
        Inherits Component
        Implements ISupportInitialize
        ''' <summary>Raised before each fill; the conditions added to e.Filter apply to that fill.</summary>
        Public Event BeforeFill As FillEventHandler
        Public Property BindingContextCtrl As Control
        Public Property DataLibrary As String
        Public Property DataLibraryUrl As String
        Public Property DataSetDef As String
        ''' <summary>
        ''' FillOnRequest is stored but never read in this stub, so data is never fetched when a
        ''' bound control asks for it: a view stays empty until Fill is called, unlike
        ''' ComponentOne's C1DataSet, which fills automatically on request when this is True.
        ''' </summary>
        Public Property FillOnRequest As Boolean
        Public Property Locale As CultureInfo = CultureInfo.CurrentCulture
        Public Property Name As String
        Public Property SchemaClassName As String
        Public Property SchemaDef As Object
        Public Property EnforceConstraints As Boolean
        Public ReadOnly Property Filled As Boolean

        ' One table of rows per view (or table) name, kept for the life of the set so that bindings stay on it.
        Private ReadOnly _tables As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)

        Friend Function Table(name As String) As DataTable
            Dim t As DataTable = Nothing
            If Not _tables.TryGetValue(If(name, ""), t) Then
                t = New DataTable(If(name, "")) With {.Locale = Locale}
                _tables.Add(If(name, ""), t)
            End If
            Return t
        End Function

        ''' <summary>Fills every view of the set.</summary>
        Public Sub Fill()
            Fill(CType(CallSchema("ViewNames", DataSetDef), String()))
        End Sub

        ''' <summary>Fills the named views; a refill replaces their rows.</summary>
        Public Sub Fill(tableViewNames As String())
            Dim e As New FillEventArgs()
            e.TableViewNames.AddRange(tableViewNames)
            RaiseEvent BeforeFill(Me, e)
            Using db As New Session(Me, False)
                For Each viewName In tableViewNames
                    Dim conds = e.Filter.Where(Function(f) (f.DataSet Is Nothing OrElse f.DataSet Is Me) AndAlso
                                                    String.Equals(f.TableViewName, viewName, StringComparison.OrdinalIgnoreCase)).
                                         Select(Function(f) "(" & f.Condition & ")").ToArray()
                    Dim sql = "SELECT * FROM (" & ViewDef(viewName)(0) & ") AS v"
                    If conds.Length > 0 Then sql &= " WHERE " & String.Join(" AND ", conds)
                    Dim t = Table(viewName)
                    t.Locale = Locale
                    t.Clear()
                    Using da As New SqlDataAdapter(db.Command(sql))
                        da.Fill(t)
                    End Using
                Next
            End Using
            _Filled = True
        End Sub

        ''' <summary>Empties all views.</summary>
        Public Sub Clear()
            For Each t In _tables.Values
                t.Clear()
            Next
            _Filled = False
        End Sub

        ''' <summary>True when a row was added, deleted, or has a value that differs from the one read.</summary>
        Public Function HasChanges() As Boolean
            For Each t In _tables.Values
                For Each r As DataRow In t.Rows
                    Select Case r.RowState
                        Case DataRowState.Added, DataRowState.Deleted
                            Return True
                        Case DataRowState.Modified
                            If ChangedColumns(r, t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)).Any() Then Return True
                    End Select
                Next
            Next
            Return False
        End Function

        ''' <summary>Writes the added, changed and deleted rows of the updatable views back to their base
        ''' tables by key, inside the caller's open transaction (else in one of its own).</summary>
        Public Sub Update()
            Using db As New Session(Me, True)
                For Each kv In _tables
                    If kv.Value.GetChanges() Is Nothing Then Continue For
                    Dim def = ViewDef(kv.Key)
                    If def(1) = "" Then Continue For ' read-only view: its edits are saved by other means
                    Dim base = def(1), key = def(2), cols = def(3).Split(","c).Select(Function(c) c.Trim()).ToArray()
                    For Each r As DataRow In kv.Value.Rows.Cast(Of DataRow).ToArray()
                        Select Case r.RowState
                            Case DataRowState.Added
                                Dim cmd = db.Command(String.Format("INSERT INTO {0} ({1}) VALUES ({2})" & vbLf & vbLf &
                                    "SELECT CONVERT(Int,SCOPE_IDENTITY()) AS [value]", base, String.Join(", ", cols),
                                    String.Join(", ", cols.Select(Function(c, i) "@p" & i))))
                                For i = 0 To cols.Length - 1
                                    cmd.Parameters.AddWithValue("@p" & i, r(cols(i)))
                                Next
                                r(key) = cmd.ExecuteScalar()
                            Case DataRowState.Modified
                                Dim changed = ChangedColumns(r, cols).ToArray()
                                If changed.Length = 0 Then Continue For
                                Dim cmd = db.Command(String.Format("UPDATE {0} SET {1} WHERE {2} = @k", base,
                                    String.Join(", ", changed.Select(Function(c, i) c & " = @p" & i)), key))
                                For i = 0 To changed.Length - 1
                                    cmd.Parameters.AddWithValue("@p" & i, r(changed(i)))
                                Next
                                cmd.Parameters.AddWithValue("@k", r(key, DataRowVersion.Original))
                                cmd.ExecuteNonQuery()
                            Case DataRowState.Deleted
                                Dim cmd = db.Command(String.Format("DELETE FROM {0} WHERE {1} = @k", base, key))
                                cmd.Parameters.AddWithValue("@k", r(key, DataRowVersion.Original))
                                cmd.ExecuteNonQuery()
                        End Select
                    Next
                    kv.Value.AcceptChanges()
                Next
                db.Commit()
            End Using
        End Sub

        Private Shared Function ChangedColumns(r As DataRow, cols As IEnumerable(Of String)) As IEnumerable(Of String)
            Return cols.Where(Function(c) Not Object.Equals(r(c, DataRowVersion.Original), r(c, DataRowVersion.Current)))
        End Function

        Private Function ViewDef(name As String) As String()
            Dim def = CType(CallSchema("ViewDef", DataSetDef, name), String())
            If def Is Nothing Then Throw New ArgumentException(String.Format("Vue {0} inconnue dans {1}.", name, DataSetDef))
            Return def
        End Function

        Friend Function CallSchema(member As String, ParamArray args As Object()) As Object
            Dim schema As Type = Nothing
            For Each a In AppDomain.CurrentDomain.GetAssemblies()
                schema = a.GetType(SchemaClassName, False, True)
                If schema IsNot Nothing Then Exit For
            Next
            If schema Is Nothing Then Throw New InvalidOperationException("Classe de schéma introuvable : " & SchemaClassName)
            Try
                Return schema.InvokeMember(member, BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static,
                                           Nothing, Nothing, args)
            Catch ex As TargetInvocationException
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
        End Function

        ''' <summary>The caller's connection and transaction when one is open, else a connection of its own
        ''' (with its own transaction when writing).</summary>
        Private NotInheritable Class Session
            Implements IDisposable
            Private ReadOnly _cn As SqlConnection, _tx As SqlTransaction, _own As Boolean
            Public Sub New(ds As C1DataSet, write As Boolean)
                _tx = CType(ds.CallSchema("Transaction"), SqlTransaction)
                If _tx IsNot Nothing Then
                    _cn = _tx.Connection
                Else
                    _own = True
                    _cn = CType(ds.CallSchema("NewConnection"), SqlConnection)
                    _cn.Open()
                    If write Then _tx = _cn.BeginTransaction()
                End If
            End Sub
            Public Function Command(sql As String) As SqlCommand
                Return New SqlCommand(sql, _cn, _tx)
            End Function
            Public Sub Commit()
                If _own AndAlso _tx IsNot Nothing Then _tx.Commit()
            End Sub
            Public Sub Dispose() Implements IDisposable.Dispose
                If _own Then _cn.Dispose()
            End Sub
        End Class

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A bindable list of the rows of one view (TableViewName) or table (TableName) of a data set.</summary>
    Public Class C1DataView
        Inherits Component
        Implements ISupportInitialize, IBindingList, ITypedList, ICancelAddNew
        Public Property AllowAddNew As Boolean = True
        Public Property AllowDelete As Boolean = True
        Public Property BindingContextCtrl As Control
        Public Property DataSet As C1DataSet
        Public Property [ReadOnly] As Boolean
        Public Property TableName As String
        Public Property Sort As String

        Private _tableViewName As String
        Private _view As DataView
        Private ReadOnly _none As New DataTable()
        Private _sorted As Boolean
        Public Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged

        Public Property TableViewName As String
            Get
                Return _tableViewName
            End Get
            Set(value As String)
                _tableViewName = value
                If _view IsNot Nothing Then
                    View()
                    RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, -1))
                End If
            End Set
        End Property

        ' The rows of the current view, followed through a change of TableViewName.
        Private Function View() As DataView
            Dim t = If(DataSet Is Nothing, _none, DataSet.Table(If(String.IsNullOrEmpty(_tableViewName), TableName, _tableViewName)))
            If _view Is Nothing OrElse _view.Table IsNot t Then
                If _view IsNot Nothing Then RemoveHandler _view.ListChanged, AddressOf OnRowsChanged
                _view = New DataView(t)
                _sorted = False
                AddHandler _view.ListChanged, AddressOf OnRowsChanged
            End If
            If Not _sorted AndAlso t.Columns.Count > 0 Then
                _sorted = True
                If Not String.IsNullOrEmpty(Sort) Then _view.Sort = Sort
            End If
            Return _view
        End Function

        Private Sub OnRowsChanged(sender As Object, e As ListChangedEventArgs)
            RaiseEvent ListChanged(Me, e)
            ' Mono's CurrencyManager shows a changed current row in the bound controls only while it edits it (the .NET
            ' one always does, and the callers rely on it): show it.
            Dim m = Manager()
            If e.ListChangedType <> ListChangedType.ItemChanged OrElse m Is Nothing OrElse m.Position <> e.NewIndex Then Return
            For Each b As Binding In m.Bindings
                b.ReadValue()
            Next
        End Sub

        ''' <summary>The binding manager of this view on the form given by BindingContextCtrl, or Nothing.</summary>
        Private Function Manager() As BindingManagerBase
            Dim ctl = If(BindingContextCtrl, If(DataSet Is Nothing, Nothing, DataSet.BindingContextCtrl))
            Return If(ctl Is Nothing, Nothing, ctl.BindingContext(Me))
        End Function

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return View().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As C1DataRow
            Get
                Return New C1DataRow(View()(index).Row)
            End Get
        End Property

        ''' <summary>Adds an empty row to the view and returns it.</summary>
        Public Function AddNew() As C1DataRow
            Dim t = View().Table, r = t.NewRow()
            t.Rows.Add(r)
            Return New C1DataRow(r)
        End Function

#Region "Binding"
        Private Function GetItemProperties(listAccessors As PropertyDescriptor()) As PropertyDescriptorCollection Implements ITypedList.GetItemProperties
            Return CType(View(), ITypedList).GetItemProperties(listAccessors)
        End Function
        Private Function GetListName(listAccessors As PropertyDescriptor()) As String Implements ITypedList.GetListName
            Return View().Table.TableName
        End Function
        ' Mono's CurrencyManager.EndCurrentEdit ends here without first writing the bound controls' values into the
        ' current row (the .NET one does, and the callers rely on it): write them.
        Private Sub EndNew(itemIndex As Integer) Implements ICancelAddNew.EndNew
            Dim m = Manager()
            If m Is Nothing OrElse Count = 0 Then Return
            For Each b As Binding In m.Bindings
                b.WriteValue()
            Next
        End Sub
        Private Sub CancelNew(itemIndex As Integer) Implements ICancelAddNew.CancelNew
        End Sub
        Private Function AddNewItem() As Object Implements IBindingList.AddNew
            Return View().AddNew()
        End Function
        Private ReadOnly Property AllowEdit As Boolean Implements IBindingList.AllowEdit
            Get
                Return Not [ReadOnly]
            End Get
        End Property
        Private ReadOnly Property AllowNew As Boolean Implements IBindingList.AllowNew
            Get
                Return AllowAddNew AndAlso Not [ReadOnly]
            End Get
        End Property
        Private ReadOnly Property AllowRemove As Boolean Implements IBindingList.AllowRemove
            Get
                Return AllowDelete AndAlso Not [ReadOnly]
            End Get
        End Property
        Private ReadOnly Property IsSorted As Boolean Implements IBindingList.IsSorted
            Get
                Return CType(View(), IBindingList).IsSorted
            End Get
        End Property
        Private ReadOnly Property SortDirection As ListSortDirection Implements IBindingList.SortDirection
            Get
                Return CType(View(), IBindingList).SortDirection
            End Get
        End Property
        Private ReadOnly Property SortProperty As PropertyDescriptor Implements IBindingList.SortProperty
            Get
                Return CType(View(), IBindingList).SortProperty
            End Get
        End Property
        Private ReadOnly Property SupportsChangeNotification As Boolean Implements IBindingList.SupportsChangeNotification
            Get
                Return True
            End Get
        End Property
        Private ReadOnly Property SupportsSearching As Boolean Implements IBindingList.SupportsSearching
            Get
                Return True
            End Get
        End Property
        Private ReadOnly Property SupportsSorting As Boolean Implements IBindingList.SupportsSorting
            Get
                Return True
            End Get
        End Property
        Private Sub AddIndex([property] As PropertyDescriptor) Implements IBindingList.AddIndex
            CType(View(), IBindingList).AddIndex([property])
        End Sub
        Private Sub ApplySort([property] As PropertyDescriptor, direction As ListSortDirection) Implements IBindingList.ApplySort
            CType(View(), IBindingList).ApplySort([property], direction)
        End Sub
        Private Function Find([property] As PropertyDescriptor, key As Object) As Integer Implements IBindingList.Find
            Return CType(View(), IBindingList).Find([property], key)
        End Function
        Private Sub RemoveIndex([property] As PropertyDescriptor) Implements IBindingList.RemoveIndex
            CType(View(), IBindingList).RemoveIndex([property])
        End Sub
        Private Sub RemoveSort() Implements IBindingList.RemoveSort
            CType(View(), IBindingList).RemoveSort()
        End Sub
        Private Property ListItem(index As Integer) As Object Implements IList.Item
            Get
                Return View()(index)
            End Get
            Set(value As Object)
                CType(View(), IList)(index) = value
            End Set
        End Property
        Private ReadOnly Property IsReadOnly As Boolean Implements IList.IsReadOnly
            Get
                Return [ReadOnly]
            End Get
        End Property
        Private ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property
        Private ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property
        Private ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property
        Private Function Add(value As Object) As Integer Implements IList.Add
            Return CType(View(), IList).Add(value)
        End Function
        Private Sub ClearList() Implements IList.Clear
            CType(View(), IList).Clear()
        End Sub
        Private Function Contains(value As Object) As Boolean Implements IList.Contains
            Return CType(View(), IList).Contains(value)
        End Function
        Private Function IndexOf(value As Object) As Integer Implements IList.IndexOf
            Return CType(View(), IList).IndexOf(value)
        End Function
        Private Sub Insert(index As Integer, value As Object) Implements IList.Insert
            CType(View(), IList).Insert(index, value)
        End Sub
        Private Sub Remove(value As Object) Implements IList.Remove
            CType(View(), IList).Remove(value)
        End Sub
        Private Sub RemoveAt(index As Integer) Implements IList.RemoveAt
            View().Delete(index)
        End Sub
        Private Sub CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
            CType(View(), ICollection).CopyTo(array, index)
        End Sub
        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return View().GetEnumerator()
        End Function
#End Region

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>One row of a view; columns by name, any case; NULL reads DBNull.Value.</summary>
    Public Class C1DataRow
        Private ReadOnly _row As DataRow
        Friend Sub New(row As DataRow)
            _row = row
        End Sub
        Default Public Property Item(column As String) As Object
            Get
                Return _row(column)
            End Get
            Set(value As Object)
                _row(column) = If(value, DBNull.Value)
            End Set
        End Property
        Public Sub EndEdit()
            _row.EndEdit()
        End Sub
        Public Sub Delete()
            _row.Delete()
        End Sub
    End Class

    Public Class FillEventArgs
        Inherits EventArgs
        ''' <summary>Names of the views being filled.</summary>
        Public ReadOnly Property TableViewNames As New List(Of String)
        ''' <summary>Conditions to apply to this fill (ANDed per view).</summary>
        Public ReadOnly Property Filter As New List(Of FilterCondition)
    End Class

    ''' <summary>A WHERE condition (SQL Server text) on one view of a data set.</summary>
    Public Class FilterCondition
        Public ReadOnly Property DataSet As C1DataSet
        Public ReadOnly Property TableViewName As String
        Public ReadOnly Property Condition As String
        Public Sub New(dataSet As C1DataSet, tableViewName As String, condition As String)
            Me.DataSet = dataSet : Me.TableViewName = tableViewName : Me.Condition = condition
        End Sub
    End Class
End Namespace
