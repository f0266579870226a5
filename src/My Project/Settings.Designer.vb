Option Strict On
Option Explicit On
Namespace My
    ' Application settings of the library (written by hand: no settings generator on this build).
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
        ' The Detail database, reached through the SQL Server stand-in on this machine.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString), _
         Global.System.Configuration.DefaultSettingValueAttribute("Data Source=127.0.0.1,14330;Initial Catalog=Detail;User ID=detail;Password=detail;Pooling=False")> _
        Public ReadOnly Property DetailConnectionString() As String
            Get
                Return CType(Me("DetailConnectionString"), String)
            End Get
        End Property
    End Class
End Namespace
