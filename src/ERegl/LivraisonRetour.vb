' Maps one row of the dbo.LivraisonRetour table to an object for LINQ to SQL, with one property
' per column plus a link to the FactureAvoir row named by idFact. Every column setter follows the
' same order: skip when the value is unchanged, raise PropertyChanging, store the field, then
' raise PropertyChanged with the property name, so a listener sees each real edit before and after
' it happens. The idFact column and the FactureAvoir link share the _idFact field, and once the
' link has been loaded or assigned only the link may change that field.
Imports System.Data.Linq.Mapping
Imports System.Data.Linq
Imports System.ComponentModel

Namespace ERegl
' -----------------------------------------------------------
' TABLES DE LA BASE utilisées pour la factuaration.
' -----------------------------------------------------------
<Table(Name:="dbo.LivraisonRetour")> _
Public Class LivraisonRetour
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' One instance is reused for every PropertyChanging event; its property name is empty because
    ''' SendPropertyChanging is never told which property is changing, so listeners learn only that
    ''' some change is about to happen.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _id As Integer

    Private _type As Byte

    Private _idMag As Integer

    Private _idFourn As Nullable(Of Integer)

    Private _numero As String

    Private _dateLivr As Date

    Private _remise As Nullable(Of Decimal)

    Private _pointe As Nullable(Of Byte)

    Private _comRetro As Nullable(Of Decimal)

    Private _idFact As Nullable(Of Integer)

    Private _idCom As Nullable(Of Integer)

    Private _obs As String

    Private _totAtypique As Nullable(Of Decimal)

    Private _tempo As Boolean

    Private _etatChange As Nullable(Of Byte)

    Private _idZoneTransport As Nullable(Of Integer)

    ''' <summary>
    ''' Holds the FactureAvoir this row points to through _idFact; it is filled either by LINQ to
    ''' SQL when loading or through the FactureAvoir property.
    ''' </summary>
    Private _FactureAvoir As EntityRef(Of FactureAvoir)

    Public Sub New()
        ' Starts the reference in its default state, where HasLoadedOrAssignedValue is False, so
        ' idFact can still be set directly until the FactureAvoir link is loaded or assigned.
        Me._FactureAvoir = CType(Nothing, EntityRef(Of FactureAvoir))

    End Sub

    ''' <summary>
    ''' The database generates this key as an identity; AutoSync OnInsert makes LINQ to SQL copy the
    ''' new value back into _id after the row is inserted, so a new object holds 0 until then.
    ''' </summary>
    <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(value As Integer)
            ' An equal value returns early, so assigning the same id raises no change events.
            If ((Me._id = value) = False) Then
                Me.SendPropertyChanging()
                Me._id = value
                Me.SendPropertyChanged("id")
            End If

        End Set
    End Property

    <Column(Storage:="_type", DbType:="TinyInt NOT NULL")> _
    Public Property type() As Byte
        Get
            Return Me._type
        End Get
        Set(value As Byte)
            If ((Me._type = value) = False) Then
                Me.SendPropertyChanging()
                Me._type = value
                Me.SendPropertyChanged("type")
            End If
        End Set
    End Property

    <Column(Storage:="_idMag", DbType:="Int NOT NULL")> _
    Public Property idMag() As Integer
        Get
            Return Me._idMag
        End Get
        Set(value As Integer)
            If ((Me._idMag = value) = False) Then
                Me.SendPropertyChanging()
                Me._idMag = value
                Me.SendPropertyChanged("idMag")
            End If

        End Set
    End Property

    <Column(Storage:="_idFourn", DbType:="Int")> _
    Public Property idFourn() As Nullable(Of Integer)
        Get
            Return Me._idFourn
        End Get
        Set(value As Nullable(Of Integer))
            ' Nullable Equals treats two empty values as equal and an empty value as different
            ' from any number, so going from Nothing to 5 or from 5 to Nothing both count as
            ' changes.
            If (Me._idFourn.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._idFourn = value
                Me.SendPropertyChanged("idFourn")
            End If

        End Set
    End Property

    <Column(Storage:="_numero", DbType:="VarChar(10)")> _
    Public Property numero() As String
        Get
            Return Me._numero
        End Get
        Set(value As String)
            ' String.Equals accepts Nothing on either side, so Nothing to Nothing is no change
            ' while Nothing to an empty string is one.
            If (String.Equals(Me._numero, value) = False) Then
                Me.SendPropertyChanging()
                Me._numero = value
                Me.SendPropertyChanged("numero")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A required column, so it uses a plain Date rather than a Nullable like the optional columns.
    ''' </summary>
    <Column(Storage:="_dateLivr", DbType:="DateTime NOT NULL")> _
    Public Property dateLivr() As Date
        Get
            Return Me._dateLivr
        End Get
        Set(value As Date)
            If ((Me._dateLivr = value) = False) Then
                Me.SendPropertyChanging()
                Me._dateLivr = value
                Me.SendPropertyChanged("dateLivr")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Decimal(5,2) keeps two decimal places and at most three digits before the point, so the
    ''' column holds values up to 999.99 in either sign.
    ''' </summary>
    <Column(Storage:="_remise", DbType:="Decimal(5,2)")> _
    Public Property remise() As Nullable(Of Decimal)
        Get
            Return Me._remise
        End Get
        Set(value As Nullable(Of Decimal))
            If (Me._remise.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._remise = value
                Me.SendPropertyChanged("remise")
            End If

        End Set
    End Property

    <Column(Storage:="_pointe", DbType:="TinyInt")> _
    Public Property pointe() As Nullable(Of Byte)
        Get
            Return Me._pointe
        End Get
        Set(value As Nullable(Of Byte))
            If (Me._pointe.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._pointe = value
                Me.SendPropertyChanged("pointe")
            End If

        End Set
    End Property

    <Column(Storage:="_comRetro", DbType:="Decimal(5,2)")> _
    Public Property comRetro() As Nullable(Of Decimal)
        Get
            Return Me._comRetro
        End Get
        Set(value As Nullable(Of Decimal))
            If (Me._comRetro.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._comRetro = value
                Me.SendPropertyChanged("comRetro")
            End If

        End Set
    End Property

    <Column(Storage:="_idFact", DbType:="Int")> _
    Public Property idFact() As Nullable(Of Integer)
        Get
            Return Me._idFact
        End Get
        Set(value As Nullable(Of Integer))
            If (Me._idFact.Equals(value) = False) Then
                ' Once the FactureAvoir link has been loaded or assigned, the key may change only
                ' through the FactureAvoir property, which keeps key and linked object in step; a
                ' direct change then throws ForeignKeyReferenceAlreadyHasValueException, and the
                ' check runs only when the value really differs.
                If Me._FactureAvoir.HasLoadedOrAssignedValue Then
                    Throw New ForeignKeyReferenceAlreadyHasValueException()
                End If
                Me.SendPropertyChanging()
                Me._idFact = value
                Me.SendPropertyChanged("idFact")
            End If

        End Set
    End Property

    <Column(Storage:="_idCom", DbType:="Int")> _
    Public Property idCom() As Nullable(Of Integer)
        Get
            Return Me._idCom
        End Get
        Set(value As Nullable(Of Integer))
            If (Me._idCom.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._idCom = value
                Me.SendPropertyChanged("idCom")
            End If

        End Set
    End Property

    ''' <summary>
    ''' The column allows up to 300 characters; the setter makes no length check.
    ''' </summary>
    <Column(Storage:="_obs", DbType:="VarChar(300)")> _
    Public Property obs() As String
        Get
            Return Me._obs
        End Get
        Set(value As String)
            If (String.Equals(Me._obs, value) = False) Then
                Me.SendPropertyChanging()
                Me._obs = value
                Me.SendPropertyChanged("obs")
            End If
        End Set
    End Property

    <Column(Storage:="_totAtypique", DbType:="Decimal(19,2)")> _
    Public Property totAtypique() As Nullable(Of Decimal)
        Get
            Return Me._totAtypique
        End Get
        Set(value As Nullable(Of Decimal))
            If (Me._totAtypique.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._totAtypique = value
                Me.SendPropertyChanged("totAtypique")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Required bit column mapped to a plain Boolean, which is False on a new object unless set.
    ''' </summary>
    <Column(Storage:="_tempo", DbType:="Bit NOT NULL")> _
    Public Property tempo() As Boolean
        Get
            Return Me._tempo
        End Get
        Set(value As Boolean)
            If ((Me._tempo = value) = False) Then
                Me.SendPropertyChanging()
                Me._tempo = value
                Me.SendPropertyChanged("tempo")
            End If
        End Set
    End Property

    <Column(Storage:="_etatChange", DbType:="TinyInt")> _
    Public Property etatChange() As Nullable(Of Byte)
        Get
            Return Me._etatChange
        End Get
        Set(value As Nullable(Of Byte))
            If (Me._etatChange.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._etatChange = value
                Me.SendPropertyChanged("etatChange")
            End If
        End Set
    End Property

    <Column(Storage:="_idZoneTransport", DbType:="Int")> _
    Public Property idZoneTransport() As Nullable(Of Integer)
        Get
            Return Me._idZoneTransport
        End Get
        Set(value As Nullable(Of Integer))
            If (Me._idZoneTransport.Equals(value) = False) Then
                Me.SendPropertyChanging()
                Me._idZoneTransport = value
                Me.SendPropertyChanged("idZoneTransport")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Joins idFact to FactureAvoir.id; IsForeignKey marks this row as the side that stores the
    ''' key.
    ''' </summary>
    <Association(Name:="FactureAvoir_LivraisonRetour", Storage:="_FactureAvoir", ThisKey:="idFact", OtherKey:="id", IsForeignKey:=True)> _
    Public Property FactureAvoir() As FactureAvoir
        Get
            Return Me._FactureAvoir.Entity
        End Get
        Set(value As FactureAvoir)
            Dim previousValue As FactureAvoir = Me._FactureAvoir.Entity
            ' Proceeds when the object differs, or when the reference was never loaded or
            ' assigned, so even a first assignment of Nothing goes through and marks the link as
            ' assigned, after which the idFact setter refuses changes.
            If ((Object.Equals(previousValue, value) = False) OrElse (Me._FactureAvoir.HasLoadedOrAssignedValue = False)) Then
                Me.SendPropertyChanging()
                ' The old parent's LivraisonRetour collection loses this row before the new
                ' parent's collection gains it, so the row is never listed under two parents at
                ' once.
                If (Not (previousValue) Is Nothing) Then
                    Me._FactureAvoir.Entity = Nothing
                    previousValue.LivraisonRetour.Remove(Me)
                End If
                Me._FactureAvoir.Entity = value
                If (Not (value) Is Nothing) Then
                    value.LivraisonRetour.Add(Me)
                    ' Writes the field directly rather than through idFact, whose setter would
                    ' throw now that the reference holds a value, so no separate idFact event is
                    ' raised. Example: assigning a FactureAvoir with id 42 sets _idFact to 42, and
                    ' assigning Nothing afterwards sets it back to Nothing.
                    Me._idFact = value.id
                Else
                    Me._idFact = CType(Nothing, Nullable(Of Integer))
                End If
                Me.SendPropertyChanged("FactureAvoir")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Raised before each real change with the shared empty argument, never for an assignment of an
    ''' equal value.
    ''' </summary>
    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Overridable so a derived class can add work before each change; nothing is raised when no
    ''' handler is attached.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, LivraisonRetour.emptyChangingEventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Builds a new argument carrying the property name only when a listener exists, so an
    ''' unobserved object allocates nothing here.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(propertyName As [String])
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If

    End Sub

End Class
End Namespace
