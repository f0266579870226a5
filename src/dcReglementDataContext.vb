' Provides a LINQ to SQL DataContext for the database named "Detail". It exposes six ERegl entity
' types as queryable tables and wraps the stored procedure dbo.UpdateFactRelance as a method.
' Every constructor passes a mapping source to the base DataContext: the shared attribute-based
' one, unless a caller supplies its own. The parameterless constructor takes its connection string
' from application settings. The other constructors accept a connection string or an already
' created IDbConnection.
Option Strict On
Option Explicit On

Imports System.Reflection

<Global.System.Data.Linq.Mapping.DatabaseAttribute(Name:="Detail")>  _
Public Class dcReglementDataContext
    Inherits Global.System.Data.Linq.DataContext
    
    ''' <summary>
    ''' Created once and shared by every context built without an explicit mapping source.
    ''' AttributeMappingSource reads table and column mappings from the attributes on the entity
    ''' classes, so the model is not rebuilt for each context.
    ''' </summary>
    Private Shared mappingSource As Global.System.Data.Linq.Mapping.MappingSource = New Global.System.Data.Linq.Mapping.AttributeMappingSource
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        ' Uses DetailConnectionString from My.Settings, so the target database is set in
        ' configuration rather than by the caller.
        MyBase.New(My.MySettings.Default.DetailConnectionString, mappingSource)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New(ByVal connection As String)
        MyBase.New(connection, mappingSource)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New(ByVal connection As Global.System.Data.IDbConnection)
        MyBase.New(connection, mappingSource)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New(ByVal connection As String, ByVal mappingSource As Global.System.Data.Linq.Mapping.MappingSource)
        MyBase.New(connection, mappingSource)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New(ByVal connection As Global.System.Data.IDbConnection, ByVal mappingSource As Global.System.Data.Linq.Mapping.MappingSource)
        MyBase.New(connection, mappingSource)
    End Sub
    
    ''' <summary>
    ''' Each table property calls GetTable on this context. No query runs here: SQL is sent only
    ''' when the returned table is queried or enumerated.
    ''' </summary>
    Public ReadOnly Property FournMags() As Global.System.Data.Linq.Table(Of ERegl.FournMag)
        Get
            Return Me.GetTable(Of ERegl.FournMag)
        End Get
    End Property
    
    Public ReadOnly Property ModeReglClients() As Global.System.Data.Linq.Table(Of ERegl.ModeReglClient)
        Get
            Return Me.GetTable(Of ERegl.ModeReglClient)
        End Get
    End Property
    
    Public ReadOnly Property Regl_Facts() As Global.System.Data.Linq.Table(Of ERegl.Regl_Fact)
        Get
            Return Me.GetTable(Of ERegl.Regl_Fact)
        End Get
    End Property
    
    Public ReadOnly Property LivraisonRetours() As Global.System.Data.Linq.Table(Of ERegl.LivraisonRetour)
        Get
            Return Me.GetTable(Of ERegl.LivraisonRetour)
        End Get
    End Property
    
    Public ReadOnly Property FactureAvoir() As Global.System.Data.Linq.Table(Of ERegl.FactureAvoir)
        Get
            Return Me.GetTable(Of ERegl.FactureAvoir)
        End Get
    End Property
    
    Public ReadOnly Property Reglement() As Global.System.Data.Linq.Table(Of ERegl.Reglement)
        Get
            Return Me.GetTable(Of ERegl.Reglement)
        End Get
    End Property
    
    <Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.UpdateFactRelance")>  _
    Public Function UpdateFactRelance(<Global.System.Data.Linq.Mapping.ParameterAttribute(DbType:="Int")> ByVal id As Global.System.Nullable(Of Integer)) As Integer
        ' ExecuteMethodCall reflects on this method's FunctionAttribute and ParameterAttribute to
        ' build the call to dbo.UpdateFactRelance. A Nothing id is passed to the procedure as SQL
        ' NULL.
        Dim result As Global.System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod,MethodInfo), id)
        ' ReturnValue carries the procedure's integer return code, cast back to Integer for the
        ' caller.
        Return CType(result.ReturnValue,Integer)
    End Function
End Class
