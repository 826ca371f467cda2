' Top-level per-user settings for a second device. It holds a configured flag and the chosen link
' type, and it reaches the serial and network sub-settings through their shared Default instances.
' Because those properties return shared objects, edits made through them and through the classes'
' own Default properties are the same edits. Save writes the sub-settings before its own values,
' and ToString prefixes the chosen link's summary with its kind.
Imports System.ComponentModel

Namespace Communication
Public NotInheritable Class PH10Settings
    Inherits System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As PH10Settings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New PH10Settings), PH10Settings)

#Region "Enums"
    Public Enum ConnectionTypes
        Rs232
        Ethernet
    End Enum
#End Region

#Region "Properties"
    Public Shared ReadOnly Property [Default]() As PH10Settings
        Get
            Return defaultInstance
        End Get
    End Property

    <System.Configuration.UserScopedSetting(), _
    System.ComponentModel.Browsable(False), _
    DefaultValue(False), _
    System.Configuration.DefaultSettingValue("False"), _
    System.ComponentModel.Description("Availability of a probe head system"), _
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
    ''' Defaults to Rs232, converted from the DefaultSettingValue string, whereas HT400Settings
    ''' defaults to Ethernet. A value stored earlier for this user overrides that default.
    ''' </summary>
    <System.Configuration.UserScopedSetting(), _
         Browsable(False), _
     DefaultValueAttribute(ConnectionTypes.Rs232), _
     System.Configuration.DefaultSettingValue("Rs232"), _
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

    ReadOnly Property Rs232() As PH10Rs232Settings
        Get
            Return PH10Rs232Settings.Default
        End Get
    End Property

    ReadOnly Property Ethernet() As PH10EthernetSettings
        Get
            Return PH10EthernetSettings.Default
        End Get
    End Property

#End Region

#Region ".ctor"

    Public Overloads Overrides Sub Save()
        ' The sub-settings are saved before MyBase.Save. An exception from either of the first two
        ' calls stops the sequence, so IsConfigured and ConnectionType stay unsaved.
        Me.Rs232.Save()
        Ethernet.Save()
        MyBase.Save()
    End Sub

    Public Overrides Function ToString() As String
        Dim str As String = Nothing
        ' Only Rs232 takes this branch. Any other enum value, including one cast from an integer
        ' outside the two members, is reported as Ethernet.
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
