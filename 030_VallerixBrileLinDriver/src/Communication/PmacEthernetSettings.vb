' Extends the shared host and port settings with two integer timeouts, HostTimeout defaulting to
' 5000 and MCTimeout to 500, both read and written through the settings indexer. Settings.Ethernet
' returns this class's Default instance, and Settings.Save persists it. ToString gives the
' inherited Host for the connection summary in Settings.
Imports System.ComponentModel

Namespace Communication
Public NotInheritable Class PmacEthernetSettings
    Inherits EthernetSettings

    ''' <summary>
    ''' This is a separate shared instance from EthernetSettings.Default. Synchronized wraps it so
    ''' that concurrent property access is serialized.
    ''' </summary>
    Private Shared defaultInstance As PmacEthernetSettings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New PmacEthernetSettings), PmacEthernetSettings)

#Region "Properties"
    Public Shared ReadOnly Property [Default]() As PmacEthernetSettings
        Get
            Return defaultInstance
        End Get
    End Property

    <System.Configuration.UserScopedSetting(), _
     Browsable(False), _
        DefaultValue(5000), _
        System.Configuration.DefaultSettingValue("5000"), _
        System.ComponentModel.Description("HOST_TIMEOUT"), _
        System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property HostTimeout() As Integer
        Get
            Return CType(Me("HostTimeout"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("HostTimeout") = value
        End Set
    End Property


    <System.Configuration.UserScopedSetting(), _
     Browsable(False), _
        DefaultValue(500), _
        System.Configuration.DefaultSettingValue("500"), _
        System.ComponentModel.Description("MC_TIMEOUT"), _
        System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property MCTimeout() As Integer
        Get
            Return CType(Me("MCTimeout"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("MCTimeout") = value
        End Set
    End Property
#End Region

#Region ".ctor"
    Public Overrides Function ToString() As String
        Return Me.Host
    End Function
#End Region

End Class
End Namespace
