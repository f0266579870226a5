' Maps one row of dbo.Regl_Fact for LINQ to SQL, pairing a Reglement with a FactureAvoir and
' recording a montant between them. Each column setter skips equal values, raises
' PropertyChanging, stores the field and raises PropertyChanged with its name. Both idRegl and
' idFact are required keys that the Reglement and FactureAvoir links also write, and once a link
' is loaded or assigned only that link may change its key.
Imports System.Data.Linq.Mapping
Imports System.Data.Linq
Imports System.ComponentModel

Namespace ERegl
<Table(Name:="dbo.Regl_Fact")> _
Public Class Regl_Fact
	Implements INotifyPropertyChanging, INotifyPropertyChanged

	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _id As Integer

    Private _idRegl As Integer

    Private _idFact As Integer

    Private _montant As Decimal

    Private _FactureAvoir As EntityRef(Of FactureAvoir)

    Private _Reglement As EntityRef(Of Reglement)

    Public Sub New()
        ' Both references start neither loaded nor assigned, so idRegl and idFact can be set
        ' directly on a new object until either link is used.
        Me._FactureAvoir = CType(Nothing, EntityRef(Of FactureAvoir))
        Me._Reglement = CType(Nothing, EntityRef(Of Reglement))

    End Sub

    <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(value As Integer)
            If ((Me._id = value) = False) Then
                Me.SendPropertyChanging()
                Me._id = value
                Me.SendPropertyChanged("id")
            End If

        End Set
    End Property

    <Column(Storage:="_idRegl", DbType:="Int NOT NULL")> _
    Public Property idRegl() As Integer
        Get
            Return Me._idRegl
        End Get
        Set(value As Integer)
            If ((Me._idRegl = value) = False) Then
                ' Throws ForeignKeyReferenceAlreadyHasValueException when the Reglement link
                ' already holds a value, since changing the key alone would leave it naming a
                ' different row than the linked object.
                If Me._Reglement.HasLoadedOrAssignedValue Then
                    Throw New ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._idRegl = value
                Me.SendPropertyChanged("idRegl")
            End If

        End Set
    End Property

    <Column(Storage:="_idFact", DbType:="Int NOT NULL")> _
    Public Property idFact() As Integer
        Get
            Return Me._idFact
        End Get
        Set(value As Integer)
            If ((Me._idFact = value) = False) Then
                If Me._FactureAvoir.HasLoadedOrAssignedValue Then
                    Throw New ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._idFact = value
                Me.SendPropertyChanged("idFact")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Decimal(19,2) NOT NULL: stored with two decimals and never empty, so a new object writes 0
    ''' unless montant is set.
    ''' </summary>
    <Column(Storage:="_montant", DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montant() As Decimal
        Get
            Return Me._montant
        End Get
        Set(value As Decimal)
            If ((Me._montant = value) = False) Then
                Me.SendPropertyChanging()
                Me._montant = value
                Me.SendPropertyChanged("montant")
            End If

        End Set
    End Property

    <Association(Name:="FactureAvoir_Regl_Fact", Storage:="_FactureAvoir", ThisKey:="idFact", OtherKey:="id", IsForeignKey:=True)> _
    Public Property FactureAvoir() As FactureAvoir
        Get
            Return Me._FactureAvoir.Entity
        End Get
        Set(value As FactureAvoir)
            Dim previousValue As FactureAvoir = Me._FactureAvoir.Entity
            ' Also enters when the link was never loaded or assigned, so assigning Nothing to a
            ' fresh object still marks the link as assigned and locks idFact.
            If ((Object.Equals(previousValue, value) = False) OrElse (Me._FactureAvoir.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                If (Not (previousValue) Is Nothing) Then
                    Me._FactureAvoir.Entity = Nothing
                    previousValue.Regl_Fact.Remove(Me)
                End If
                Me._FactureAvoir.Entity = value
                If (Not (value) Is Nothing) Then
                    value.Regl_Fact.Add(Me)
                    Me._idFact = value.id
                Else
                    ' The key cannot be Nothing, so clearing the link sets _idFact to 0, and the
                    ' row then names an id of 0.
                    Me._idFact = CType(Nothing, Integer)
                End If
                Me.SendPropertyChanged("FactureAvoir")
            End If
        End Set
    End Property

    <Association(Name:="Reglement_Regl_Fact", Storage:="_Reglement", ThisKey:="idRegl", OtherKey:="id", IsForeignKey:=True)> _
    Public Property Reglement() As Reglement
        Get
            Return Me._Reglement.Entity
        End Get
        Set(value As Reglement)
            Dim previousValue As Reglement = Me._Reglement.Entity
            If ((Object.Equals(previousValue, value) = False) OrElse (Me._Reglement.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                If (Not (previousValue) Is Nothing) Then
                    Me._Reglement.Entity = Nothing
                    previousValue.Regl_Fact.Remove(Me)
                End If
                Me._Reglement.Entity = value
                If (Not (value) Is Nothing) Then
                    value.Regl_Fact.Add(Me)
                    ' Copies the id straight into the field, bypassing idRegl, whose setter would
                    ' throw now that the link holds a value. Example: assigning a Reglement with
                    ' id 7 makes idRegl read 7 at once, without an idRegl change event.
                    Me._idRegl = value.id
                Else
                    ' As with idFact, clearing the link leaves the required key at 0 rather than
                    ' empty.
                    Me._idRegl = CType(Nothing, Integer)
                End If
                Me.SendPropertyChanged("Reglement")
            End If
        End Set
    End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Shares one empty-name argument across all changing events and raises nothing when no handler
    ''' is attached.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, Regl_Fact.emptyChangingEventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Creates a named argument per call, only when a listener exists.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(propertyName As [String])
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If

    End Sub

End Class
End Namespace
