' Maps two database tables, FactureAvoir and Reglement, to LINQ to SQL entity classes that report
' their own edits. Each column property has a setter that does nothing when the new value equals
' the stored one. Otherwise it raises PropertyChanging, writes the backing field and then raises
' PropertyChanged with the property name. Child collections are EntitySet instances whose attach
' and detach callbacks set or clear the back-reference on each Regl_Fact or LivraisonRetour entity
' added or removed. Reglement also holds a foreign-key reference to FournMag through idClient, so
' the key and the reference must be changed in a set order.
Imports System
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Collections.Generic
Imports System.ComponentModel
Namespace ERegl
''' <summary>
''' Entity for dbo.FactureAvoir: scalar columns plus two child collections, Regl_Fact and
''' LivraisonRetour, both joined on this row's id against their idFact column.
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.FactureAvoir")> _
Public Class FactureAvoir
    Implements INotifyPropertyChanging, INotifyPropertyChanged
    ''' <summary>
    ''' One shared instance with an empty property name is passed on every PropertyChanging raise,
    ''' so listeners learn only that this object is about to change, not which property.
    ''' </summary>
    Private Shared emptyChangingEventArgs As New PropertyChangingEventArgs(String.Empty)
    Private _id As Integer
    Private _type As Byte
    Private _numero As String
    Private _dateFact As System.DateTime
    Private _montant As Decimal
    Private _montantHT As Decimal
    Private _ech As Boolean
    Private _montantTVA1 As Decimal
    ''' <summary>
    ''' Nullable fields back nullable columns; Nothing here is read and written as SQL NULL, while
    ''' the non-nullable fields above default to zero, False or the minimum date.
    ''' </summary>
    Private _montantTVA2 As System.Nullable(Of Decimal)
    Private _montantTVA3 As System.Nullable(Of Decimal)
    Private _montantTVA4 As System.Nullable(Of Decimal)
    Private _montantTVA5 As System.Nullable(Of Decimal)
    Private _remise As System.Nullable(Of Decimal)
    Private _escompte As System.Nullable(Of Decimal)
    Private _taxePara As System.Nullable(Of Decimal)
    Private _transportHT As System.Nullable(Of Decimal)
    Private _transportTVA As System.Nullable(Of Decimal)
    Private _tvaFixe As System.Nullable(Of Boolean)
    Private _etat As Byte
    Private _qtt As Integer
    Private _mention As String

    ''' <summary>
    ''' Holds the link rows whose idFact equals this id; it is built in the constructor so the
    ''' Regl_Fact getter never returns Nothing.
    ''' </summary>
    Private _Regl_Fact As EntitySet(Of Regl_Fact)

    Private _LivraisonRetour As EntitySet(Of LivraisonRetour)

    Public Sub New()
        MyBase.New()
        ' The two delegates run when an entity is added to or removed from the set, which keeps
        ' each child's FactureAvoir reference in step with the collection contents.
        Me._Regl_Fact = New EntitySet(Of Regl_Fact)(AddressOf Me.attach_Regl_Fact, AddressOf Me.detach_Regl_Fact)
        Me._LivraisonRetour = New EntitySet(Of LivraisonRetour)(AddressOf Me.attach_LivraisonRetour, AddressOf Me.detach_LivraisonRetour)
    End Sub

    ''' <summary>
    ''' Identity primary key filled by the database; AutoSync.OnInsert copies the generated value
    ''' back into _id after the insert, so a new object keeps its default of 0 until then.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(value As Integer)
            ' Equality guard used by every scalar setter: assigning montant 100.00 when it already
            ' holds 100.00 raises no events and leaves the entity unchanged, while assigning
            ' 120.00 raises PropertyChanging, stores the value, then raises
            ' PropertyChanged("montant").
            If ((Me._id = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._id = value
                Me.SendPropertyChanged("id")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_type", DbType:="TinyInt NOT NULL")> _
    Public Property type() As Byte
        Get
            Return Me._type
        End Get
        Set(value As Byte)
            If ((Me._type = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._type = value
                Me.SendPropertyChanged("type")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_numero", DbType:="VarChar(10)")> _
    Public Property numero() As String
        Get
            Return Me._numero
        End Get
        Set(value As String)
            ' Shared String.Equals accepts Nothing on either side: Nothing against Nothing counts
            ' as equal and raises nothing, but Nothing against an empty string counts as a change.
            If (String.Equals(Me._numero, value) = False) Then
                Me.SendPropertyChanging()
                Me._numero = value
                Me.SendPropertyChanged("numero")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_dateFact", DbType:="DateTime NOT NULL")> _
    Public Property dateFact() As System.DateTime
        Get
            Return Me._dateFact
        End Get
        Set(value As System.DateTime)
            If ((Me._dateFact = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._dateFact = value
                Me.SendPropertyChanged("dateFact")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The column keeps two decimal places, so digits beyond the second set here do not survive a
    ''' save and reload.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_montant", DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montant() As Decimal
        Get
            Return Me._montant
        End Get
        Set(value As Decimal)
            If ((Me._montant = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._montant = value
                Me.SendPropertyChanged("montant")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_montantHT", DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montantHT() As Decimal
        Get
            Return Me._montantHT
        End Get
        Set(value As Decimal)
            If ((Me._montantHT = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._montantHT = value
                Me.SendPropertyChanged("montantHT")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ech", DbType:="Bit NOT NULL")> _
    Public Property ech() As Boolean
        Get
            Return Me._ech
        End Get
        Set(value As Boolean)
            If ((Me._ech = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._ech = value
                Me.SendPropertyChanged("ech")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_montantTVA1", DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montantTVA1() As Decimal
        Get
            Return Me._montantTVA1
        End Get
        Set(value As Decimal)
            If ((Me._montantTVA1 = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._montantTVA1 = value
                Me.SendPropertyChanged("montantTVA1")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_montantTVA2", DbType:="Decimal(19,2)")> _
    Public Property montantTVA2() As System.Nullable(Of Decimal)
        Get
            Return Me._montantTVA2
        End Get
        Set(value As System.Nullable(Of Decimal))
            ' Nullable Equals treats two Nothing values as equal, but Nothing and 0 as different,
            ' so putting 0 into a NULL column raises both events.
            If (Me._montantTVA2.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._montantTVA2 = value
                Me.SendPropertyChanged("montantTVA2")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_montantTVA3", DbType:="Decimal(19,2)")> _
    Public Property montantTVA3() As System.Nullable(Of Decimal)
        Get
            Return Me._montantTVA3
        End Get
        Set(value As System.Nullable(Of Decimal))
            If (Me._montantTVA3.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._montantTVA3 = value
                Me.SendPropertyChanged("montantTVA3")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_montantTVA4", DbType:="Decimal(19,2)")> _
    Public Property montantTVA4() As System.Nullable(Of Decimal)
        Get
            Return Me._montantTVA4
        End Get
        Set(value As System.Nullable(Of Decimal))
            If (Me._montantTVA4.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._montantTVA4 = value
                Me.SendPropertyChanged("montantTVA4")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_montantTVA5", DbType:="Decimal(19,2)")> _
    Public Property montantTVA5() As System.Nullable(Of Decimal)
        Get
            Return Me._montantTVA5
        End Get
        Set(value As System.Nullable(Of Decimal))
            If (Me._montantTVA5.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._montantTVA5 = value
                Me.SendPropertyChanged("montantTVA5")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal(5,2) allows at most three integer digits, so values beyond 999.99 in either
    ''' direction do not fit the column, unlike the wider Decimal(19,2) amounts.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_remise", DbType:="Decimal(5,2)")> _
    Public Property remise() As System.Nullable(Of Decimal)
        Get
            Return Me._remise
        End Get
        Set(value As System.Nullable(Of Decimal))
            If (Me._remise.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._remise = value
                Me.SendPropertyChanged("remise")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_escompte", DbType:="Decimal(5,2)")> _
    Public Property escompte() As System.Nullable(Of Decimal)
        Get
            Return Me._escompte
        End Get
        Set(value As System.Nullable(Of Decimal))
            If (Me._escompte.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._escompte = value
                Me.SendPropertyChanged("escompte")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_taxePara", DbType:="Decimal(5,2)")> _
    Public Property taxePara() As System.Nullable(Of Decimal)
        Get
            Return Me._taxePara
        End Get
        Set(value As System.Nullable(Of Decimal))
            If (Me._taxePara.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._taxePara = value
                Me.SendPropertyChanged("taxePara")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_transportHT", DbType:="Decimal(19,2)")> _
    Public Property transportHT() As System.Nullable(Of Decimal)
        Get
            Return Me._transportHT
        End Get
        Set(value As System.Nullable(Of Decimal))
            If (Me._transportHT.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._transportHT = value
                Me.SendPropertyChanged("transportHT")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_transportTVA", DbType:="Decimal(19,2)")> _
    Public Property transportTVA() As System.Nullable(Of Decimal)
        Get
            Return Me._transportTVA
        End Get
        Set(value As System.Nullable(Of Decimal))
            If (Me._transportTVA.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._transportTVA = value
                Me.SendPropertyChanged("transportTVA")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Bit gives three states: True, False, or Nothing for NULL.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_tvaFixe", DbType:="Bit")> _
    Public Property tvaFixe() As System.Nullable(Of Boolean)
        Get
            Return Me._tvaFixe
        End Get
        Set(value As System.Nullable(Of Boolean))
            If (Me._tvaFixe.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._tvaFixe = value
                Me.SendPropertyChanged("tvaFixe")
            End If
        End Set
    End Property

    ''' <summary>
    ''' TinyInt maps to Byte, so the stored value lies between 0 and 255.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_etat", DbType:="TinyInt NOT NULL")> _
    Public Property etat() As Byte
        Get
            Return Me._etat
        End Get
        Set(value As Byte)
            If ((Me._etat = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._etat = value
                Me.SendPropertyChanged("etat")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_qtt", DbType:="Int NOT NULL")> _
    Public Property qtt() As Integer
        Get
            Return Me._qtt
        End Get
        Set(value As Integer)
            If ((Me._qtt = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._qtt = value
                Me.SendPropertyChanged("qtt")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_mention", DbType:="VarChar(500)")> _
    Public Property mention() As String
        Get
            Return Me._mention
        End Get
        Set(value As String)
            If (String.Equals(Me._mention, value) = False) Then
                Me.SendPropertyChanging()
                Me._mention = value
                Me.SendPropertyChanged("mention")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Associates this invoice with Regl_Fact rows where Regl_Fact.idFact = FactureAvoir.id; the
    ''' setter keeps the existing EntitySet, with its attach and detach delegates, and only replaces
    ''' its contents through Assign.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FactureAvoir_Regl_Fact", Storage:="_Regl_Fact", ThisKey:="id", OtherKey:="idFact")> _
    Public Property Regl_Fact() As EntitySet(Of Regl_Fact)
        Get
            Return Me._Regl_Fact
        End Get
        Set(value As EntitySet(Of Regl_Fact))
            ' Assign fills the field's own set rather than swapping in the passed object, so later
            ' adds and removes still reach attach_Regl_Fact and detach_Regl_Fact.
            Me._Regl_Fact.Assign(value)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Regl_Fact, for LivraisonRetour rows whose idFact equals this id.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FactureAvoir_LivraisonRetour", Storage:="_LivraisonRetour", ThisKey:="id", OtherKey:="idFact")> _
    Public Property LivraisonRetour() As EntitySet(Of LivraisonRetour)
        Get
            Return Me._LivraisonRetour
        End Get
        Set(value As EntitySet(Of LivraisonRetour))
            Me._LivraisonRetour.Assign(value)
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised before the backing field is written so a change tracker listening to this event can
    ''' take note of the entity while it still holds its old values.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
    End Sub

    ''' <summary>
    ''' A new PropertyChangedEventArgs is built per call because, unlike the changing event, this
    ''' one carries the name of the property that changed.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Called when a Regl_Fact is added to this invoice's set: the collection change is reported as
    ''' a change of this entity, then the child is pointed at this FactureAvoir.
    ''' </summary>
    Private Sub attach_Regl_Fact(entity As Regl_Fact)
        Me.SendPropertyChanging()
        entity.FactureAvoir = Me
    End Sub

    ''' <summary>
    ''' Called on removal from the set: reports the change, then clears the child's FactureAvoir
    ''' reference.
    ''' </summary>
    Private Sub detach_Regl_Fact(entity As Regl_Fact)
        Me.SendPropertyChanging()
        entity.FactureAvoir = Nothing
    End Sub

    ''' <summary>
    ''' Counterpart of attach_Regl_Fact for the LivraisonRetour collection.
    ''' </summary>
    Private Sub attach_LivraisonRetour(entity As LivraisonRetour)
        Me.SendPropertyChanging()
        entity.FactureAvoir = Me
    End Sub

    ''' <summary>
    ''' Counterpart of detach_Regl_Fact for the LivraisonRetour collection.
    ''' </summary>
    Private Sub detach_LivraisonRetour(entity As LivraisonRetour)
        Me.SendPropertyChanging()
        entity.FactureAvoir = Nothing
    End Sub
End Class

''' <summary>
''' Entity for dbo.Reglement: its own columns, a Regl_Fact child collection joined on idRegl, and a
''' FournMag parent reached through idClient.
''' </summary>
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.Reglement")> _
Public Class Reglement
    Implements INotifyPropertyChanging, INotifyPropertyChanged
    Private Shared emptyChangingEventArgs As New PropertyChangingEventArgs(String.Empty)
    Private _id As Integer
    Private _idClient As Integer
    Private _montant As Decimal
    Private _idModeRegl As Integer
    Private _dateSaisie As System.DateTime
    Private _dateEncaissement As System.DateTime
    Private _numRemise As Integer

    Private _Regl_Fact As EntitySet(Of Regl_Fact)

    ''' <summary>
    ''' Single-valued reference to the parent FournMag; its HasLoadedOrAssignedValue flag decides
    ''' whether idClient may still be set directly.
    ''' </summary>
    Private _FournMag As EntityRef(Of FournMag)

    Public Sub New()
        MyBase.New()
        Me._Regl_Fact = New EntitySet(Of Regl_Fact)(AddressOf Me.attach_Regl_Fact, AddressOf Me.detach_Regl_Fact)
        ' The default EntityRef holds no entity and reports HasLoadedOrAssignedValue as False, so
        ' idClient stays writable until FournMag is loaded or assigned.
        Me._FournMag = CType(Nothing, EntityRef(Of FournMag))
    End Sub

    ''' <summary>
    ''' Same identity key as FactureAvoir.id; the database generates it and syncs it back on insert.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(value As Integer)
            If ((Me._id = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._id = value
                Me.SendPropertyChanged("id")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Foreign key to FournMag.id; it can be set directly only while the FournMag reference is
    ''' untouched.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idClient", DbType:="Int NOT NULL")> _
    Public Property idClient() As Integer
        Get
            Return Me._idClient
        End Get
        Set(value As Integer)
            If ((Me._idClient = value) _
                        = False) Then
                ' Once the parent reference is loaded or assigned, a direct key change would leave
                ' idClient and FournMag disagreeing, so it is refused; change the parent through
                ' the FournMag property instead, or set idClient before FournMag is ever read or
                ' written.
                If Me._FournMag.HasLoadedOrAssignedValue Then
                    Throw New ForeignKeyReferenceAlreadyHasValueException
                End If
                Me.SendPropertyChanging()
                Me._idClient = value
                Me.SendPropertyChanged("idClient")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_montant", DbType:="Decimal(19,2) NOT NULL")> _
    Public Property montant() As Decimal
        Get
            Return Me._montant
        End Get
        Set(value As Decimal)
            If ((Me._montant = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._montant = value
                Me.SendPropertyChanged("montant")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idModeRegl", DbType:="Int NOT NULL")> _
    Public Property idModeRegl() As Integer
        Get
            Return Me._idModeRegl
        End Get
        Set(value As Integer)
            If ((Me._idModeRegl = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._idModeRegl = value
                Me.SendPropertyChanged("idModeRegl")
            End If
        End Set
    End Property

    ''' <summary>
    ''' SmallDateTime stores minutes only, so seconds and fractions set on this value are lost when
    ''' it is saved.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_dateSaisie", DbType:="SmallDateTime NOT NULL")> _
    Public Property dateSaisie() As System.DateTime
        Get
            Return Me._dateSaisie
        End Get
        Set(value As System.DateTime)
            If ((Me._dateSaisie = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._dateSaisie = value
                Me.SendPropertyChanged("dateSaisie")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same minute-level SmallDateTime storage as dateSaisie.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_dateEncaissement", DbType:="SmallDateTime NOT NULL")> _
    Public Property dateEncaissement() As System.DateTime
        Get
            Return Me._dateEncaissement
        End Get
        Set(value As System.DateTime)
            If ((Me._dateEncaissement = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._dateEncaissement = value
                Me.SendPropertyChanged("dateEncaissement")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_numRemise", DbType:="Int NOT NULL")> _
    Public Property numRemise() As Integer
        Get
            Return Me._numRemise
        End Get
        Set(value As Integer)
            If ((Me._numRemise = value) _
                        = False) Then
                Me.SendPropertyChanging()
                Me._numRemise = value
                Me.SendPropertyChanged("numRemise")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Associates this payment with Regl_Fact rows where Regl_Fact.idRegl = Reglement.id; like
    ''' FactureAvoir, the setter replaces contents through Assign.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="Reglement_Regl_Fact", Storage:="_Regl_Fact", ThisKey:="id", OtherKey:="idRegl")> _
    Public Property Regl_Fact() As EntitySet(Of Regl_Fact)
        Get
            Return Me._Regl_Fact
        End Get
        Set(value As EntitySet(Of Regl_Fact))
            Me._Regl_Fact.Assign(value)
        End Set
    End Property

    ''' <summary>
    ''' Parent side of idClient; getting it returns the referenced FournMag entity, and setting it
    ''' updates both the reference and the key.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FournMag_Reglement", Storage:="_FournMag", ThisKey:="idClient", OtherKey:="id", IsForeignKey:=True)> _
    Public Property FournMag() As FournMag
        Get
            Return Me._FournMag.Entity
        End Get
        Set(value As FournMag)
            Dim previousValue As FournMag = Me._FournMag.Entity
            ' Proceeds when the parent really changes, or when the reference has never been loaded
            ' or assigned, so a first assignment goes through even if it repeats the current value
            ' or is Nothing.
            If ((Object.Equals(previousValue, value) = False) _
                        OrElse (Me._FournMag.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                ' The reference is cleared before the removal from the old parent's Reglement
                ' collection, so anything reacting to that removal sees this payment already
                ' detached.
                If (Not (previousValue) Is Nothing) Then
                    Me._FournMag.Entity = Nothing
                    previousValue.Reglement.Remove(Me)
                End If
                Me._FournMag.Entity = value
                If (Not (value) Is Nothing) Then
                    ' Adding this payment to the new parent's collection keeps the parent side of
                    ' the relation matching the reference just stored.
                    value.Reglement.Add(Me)
                    ' The key is written straight to the field, so the guard in the idClient
                    ' setter is skipped and only a FournMag change is reported. For example, a
                    ' parent whose id is 42 sets _idClient to 42.
                    Me._idClient = value.id
                Else
                    ' With no parent the key becomes 0, which the Int NOT NULL column can still
                    ' hold.
                    Me._idClient = 0
                End If
                Me.SendPropertyChanged("FournMag")
            End If
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
    End Sub

    Protected Overridable Sub SendPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Called when a Regl_Fact is added to this payment's set: reports the change on this
    ''' Reglement, then points the child's Reglement reference here.
    ''' </summary>
    Private Sub attach_Regl_Fact(entity As Regl_Fact)
        Me.SendPropertyChanging()
        entity.Reglement = Me
    End Sub

    ''' <summary>
    ''' Called on removal from the set: reports the change, then clears the child's Reglement
    ''' reference.
    ''' </summary>
    Private Sub detach_Regl_Fact(entity As Regl_Fact)
        Me.SendPropertyChanging()
        entity.Reglement = Nothing
    End Sub
End Class
End Namespace
