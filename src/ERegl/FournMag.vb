Imports System.Data.Linq
Imports System.Data.Linq.Mapping

Namespace ERegl
''' <summary>
''' A supplier, store or customer (dbo.FournMag); here only its id and its payments, through the
''' FournMag_Reglement association that Reglement.FournMag keeps in step.
''' </summary>
<Table(Name:="dbo.FournMag")> _
Public Class FournMag
    Private _Reglement As New EntitySet(Of Reglement)(Sub(r) r.FournMag = Me, Sub(r) r.FournMag = Nothing)

    <Column(DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id As Integer

    <Association(Name:="FournMag_Reglement", Storage:="_Reglement", ThisKey:="id", OtherKey:="idClient")> _
    Public Property Reglement() As EntitySet(Of Reglement)
        Get
            Return Me._Reglement
        End Get
        Set(value As EntitySet(Of Reglement))
            Me._Reglement.Assign(value)
        End Set
    End Property
End Class
End Namespace
