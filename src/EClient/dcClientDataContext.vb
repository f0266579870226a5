Imports System.Data.Linq
Imports System.Data.Linq.Mapping

Namespace EClient
''' <summary>
''' LINQ to SQL context for the customer side of the Detail database: agents, orders, customers
''' and delivery notes.
''' </summary>
<Database(Name:="Detail")> _
Public Class dcClientDataContext
    Inherits DataContext

    Private Shared mappingSource As MappingSource = New AttributeMappingSource

    Public Sub New(ByVal connection As String)
        MyBase.New(connection, mappingSource)
    End Sub

    Public ReadOnly Property Agent() As Table(Of Agent)
        Get
            Return Me.GetTable(Of Agent)
        End Get
    End Property

    Public ReadOnly Property Commandes() As Table(Of Commande)
        Get
            Return Me.GetTable(Of Commande)
        End Get
    End Property

    Public ReadOnly Property Clients() As Table(Of Client)
        Get
            Return Me.GetTable(Of Client)
        End Get
    End Property

    Public ReadOnly Property LivraisonRetours() As Table(Of ERegl.LivraisonRetour)
        Get
            Return Me.GetTable(Of ERegl.LivraisonRetour)
        End Get
    End Property
End Class

''' <summary>
''' A sales agent; the search lists them by name.
''' </summary>
<Table(Name:="dbo.Agent")> _
Public Class Agent
    <Column(DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id As Integer

    <Column(DbType:="VarChar(50) NOT NULL", CanBeNull:=False)> _
    Public Property nom As String
End Class

''' <summary>
''' A customer order; only the columns that the order dialog changes.
''' </summary>
<Table(Name:="dbo.Commande")> _
Public Class Commande
    <Column(DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id As Integer

    <Column(DbType:="Decimal(5,2)")> _
    Public Property comRetro As Decimal?

    <Column(DbType:="Bit")> _
    Public Property prioritaire As Boolean?
End Class

''' <summary>
''' A customer (keyed by its FournMag id) and its transport zone.
''' </summary>
<Table(Name:="dbo.Client")> _
Public Class Client
    <Column(DbType:="Int NOT NULL", IsPrimaryKey:=True)> _
    Public Property idFournMag As Integer

    <Column(DbType:="Int")> _
    Public Property idZone As Integer?
End Class
End Namespace
