' Top-level per-user settings for one device. It records whether the device is configured and
' which link it uses, and it reaches the serial and network sub-settings. Rs232 and Ethernet
' return those classes' shared Default instances rather than owning copies, so changes made
' through them are seen by all other code using the same Default. Save persists the sub-settings
' and then this object's own values, and ToString builds a one-line summary from the chosen
' connection type.
Imports System.ComponentModel

Namespace Communication
Public NotInheritable Class HT400Settings
    Inherits System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As HT400Settings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New HT400Settings), HT400Settings)

#Region "Enums"
    Public Enum ConnectionTypes
        Rs232
        Ethernet
    End Enum
#End Region

#Region "Properties"
    Public Shared ReadOnly Property [Default]() As HT400Settings
        Get
            Return defaultInstance
        End Get
    End Property

    <System.Configuration.UserScopedSetting(), _
    System.ComponentModel.Browsable(False), _
    DefaultValue(False), _
    System.Configuration.DefaultSettingValue("False"), _
    System.ComponentModel.Description("Availability of a hand terminal"), _
    System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property IsConfigured() As Boolean
        Get
            Return CType(Me("IsConfigured"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("IsConfigured") = value
        End Set
    End Property

    ''' <summary>
    ''' With no stored value, the settings provider converts the DefaultSettingValue string
    ''' "Ethernet" into the enum member, so a new user starts on the network link. PH10Settings and
    ''' Settings start on Rs232 instead.
    ''' </summary>
    <System.Configuration.UserScopedSetting(), _
     Browsable(False), _
     DefaultValueAttribute(ConnectionTypes.Ethernet), _
     System.Configuration.DefaultSettingValue("Ethernet"), _
     Description("CONNECTION"), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property ConnectionType() As ConnectionTypes
        Get
            Return CType(Me("ConnectionType"), ConnectionTypes)
        End Get
        Set(ByVal value As ConnectionTypes)
            Me("ConnectionType") = value
        End Set
    End Property

    ReadOnly Property Rs232() As HT400Rs232Settings
        Get
            Return HT400Rs232Settings.Default
        End Get
    End Property

    ReadOnly Property Ethernet() As HT400EthernetSettings
        Get
            Return HT400EthernetSettings.Default
        End Get
    End Property
#End Region

#Region ".ctor"
    Public Overloads Overrides Sub Save()
        ' The sub-settings are saved first. If any of these Save calls throws, the rest and
        ' MyBase.Save are skipped, which leaves IsConfigured and ConnectionType unsaved.
        Me.Rs232.Save()
        Ethernet.Save()
        MyBase.Save()
    End Sub

    Public Overrides Function ToString() As String
        Dim str As String = Nothing
        If Me.ConnectionType = ConnectionTypes.Rs232 Then
            str = "RS232: " & Rs232.ToString()
        Else
            str = "Ethernet: " & Ethernet.ToString()
        End If
        Return str
    End Function
#End Region

End Class
End Namespace
