' Adds a carriage-return flag and read and write timeouts to the inherited host and port for one
' device's network link. Its own shared field and Default property hide the base ones, so
' HT400EthernetSettings.Default is a separate object from EthernetSettings.Default and loads its
' own values. HT400Settings hands out this instance through its Ethernet property and saves it
' from its Save override.
Imports System.ComponentModel

Namespace Communication
Public NotInheritable Class HT400EthernetSettings
    Inherits EthernetSettings

    Private Shared defaultInstance As HT400EthernetSettings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New HT400EthernetSettings), HT400EthernetSettings)

#Region "Properties"
    Public Shared ReadOnly Property [Default]() As HT400EthernetSettings
        Get
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' When nothing is stored, the getter returns the value parsed from the DefaultSettingValue
    ''' string. The DefaultValue attribute only informs designers and plays no part in loading.
    ''' </summary>
    <System.Configuration.UserScopedSetting(), _
    System.ComponentModel.Browsable(False), _
    DefaultValue(False), _
    System.Configuration.DefaultSettingValue("TRUE"), _
    System.ComponentModel.Description("Carriage Return enabled protocol"), _
    System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property CrEnabled() As Boolean
        Get
            Return CType(Me("CrEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("CrEnabled") = value
        End Set
    End Property

    ''' <summary>
    ''' No range is enforced here, so zero or negative timeouts are stored and returned exactly as
    ''' set.
    ''' </summary>
    <System.Configuration.UserScopedSetting(), _
     System.ComponentModel.Browsable(False), _
     DefaultValue(2000), _
     System.Configuration.DefaultSettingValue("2000"), _
     System.ComponentModel.Description("READ_TIMEOUT"), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property ReadTimeout() As Integer
        Get
            Return CType(Me("ReadTimeout"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ReadTimeout") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(), _
     System.ComponentModel.Browsable(False), _
     DefaultValue(2000), _
     System.Configuration.DefaultSettingValue("2000"), _
     System.ComponentModel.Description("WRITE_TIMEOUT"), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property WriteTimeout() As Integer
        Get
            Return CType(Me("WriteTimeout"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("WriteTimeout") = value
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
