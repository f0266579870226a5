Imports System.Data.Linq.Mapping

Namespace ERegl
''' <summary>
''' A customer payment mode (dbo.ModeReglClient), listed by name in the combos.
''' </summary>
<Table(Name:="dbo.ModeReglClient")> _
Public Class ModeReglClient
    <Column(DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id As Integer

    <Column(DbType:="VarChar(50) NOT NULL", CanBeNull:=False)> _
    Public Property nom As String
End Class
End Namespace
