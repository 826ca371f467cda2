' Adds a line-feed flag and read and write timeouts to the inherited host and port for one
' device's network link. Its own shared field and Default property hide the base ones, so
' PH10EthernetSettings.Default is a separate object from EthernetSettings.Default and from the
' other subclasses' instances. PH10Settings returns this instance from its Ethernet property and
' includes it in its Save.
Imports System.ComponentModel

Namespace Communication
Public NotInheritable Class PH10EthernetSettings
    Inherits EthernetSettings

    Private Shared defaultInstance As PH10EthernetSettings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New PH10EthernetSettings), PH10EthernetSettings)

#Region "Properties"
    Public Shared ReadOnly Property [Default]() As PH10EthernetSettings
        Get
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' With no stored value, the getter yields False, parsed from the "FALSE" DefaultSettingValue
    ''' string. Boolean parsing ignores case, so "FALSE" and "False" give the same result.
    ''' </summary>
    <System.Configuration.UserScopedSetting(), _
        DefaultValue(False), _
        System.ComponentModel.Browsable(False), _
        System.Configuration.DefaultSettingValue("FALSE"), _
        System.ComponentModel.Description("Line Feed enabled protocol"), _
        System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property LfEnabled() As Boolean
        Get
            Return CType(Me("LfEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("LfEnabled") = value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer is accepted, including zero or a negative number, and no unit is enforced.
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
    ''' <summary>
    ''' Returns the inherited Host, so PH10Settings.ToString reads "Ethernet: " followed by the host
    ''' whenever the link is not Rs232.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Host
    End Function
#End Region

End Class
End Namespace
