Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' LINQ to SQL context for the delivery notes of the Detail database.
''' </summary>
<Database(Name:="Detail")> _
Public Class dcBonsDataContext
    Inherits DataContext

    Private Shared mappingSource As MappingSource = New AttributeMappingSource

    Public Sub New(ByVal connection As String)
        MyBase.New(connection, mappingSource)
    End Sub

    Public ReadOnly Property LivraisonRetours() As Table(Of ERegl.LivraisonRetour)
        Get
            Return Me.GetTable(Of ERegl.LivraisonRetour)
        End Get
    End Property
End Class
