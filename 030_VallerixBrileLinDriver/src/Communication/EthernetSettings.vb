' Stores a per-user host and port for a network link. Each value is read and written through the
' settings indexer and persisted by the Save inherited from ApplicationSettingsBase.
' Device-specific classes derive from it and add their own values, so each of them also exposes
' Host and Port. ToString returns the host, which the top-level settings classes place after an
' "Ethernet: " prefix in their summaries.
Imports System.ComponentModel

Namespace Communication
Public Class EthernetSettings
    Inherits System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Built once, when the class is first used, and wrapped by Synchronized so that property
    ''' access on this shared instance from several threads is serialized.
    ''' </summary>
    Private Shared defaultInstance As EthernetSettings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New EthernetSettings), EthernetSettings)

    Public Shared ReadOnly Property [Default]() As EthernetSettings
        Get
            Return defaultInstance
        End Get
    End Property

    <System.Configuration.UserScopedSetting(), _
     System.ComponentModel.Browsable(False), _
     DefaultValue(1027), _
     System.Configuration.DefaultSettingValue("1027"), _
     System.ComponentModel.Description("PORT"), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property Port() As Integer
        Get
            Return CType(Me("Port"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Port") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(), _
    System.ComponentModel.Browsable(False), _
     DefaultValue("192.168.237.232"), _
     System.Configuration.DefaultSettingValue("192.168.237.232"), _
     System.ComponentModel.Description("HOST"), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property Host() As String
        Get
            Return CType(Me("Host"), String)
        End Get
        Set(ByVal value As String)
            Me("Host") = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Me.Host
    End Function

End Class
End Namespace
