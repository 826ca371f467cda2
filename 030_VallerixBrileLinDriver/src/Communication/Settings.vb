' Top-level per-user connection settings with three link kinds. It records which kind is chosen
' and hands out the shared Default instances of the Rs232, Ethernet and OffLine sub-settings
' classes instead of owning copies. Save persists all three before its own ConnectionType, and
' ToString turns the chosen kind into a one-line summary.
Imports System.ComponentModel

Namespace Communication
Public NotInheritable Class Settings
    Inherits System.Configuration.ApplicationSettingsBase
    Private Shared defaultInstance As Settings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New Settings), Settings)

#Region "Enums"
    Public Enum ConnectionTypes
        Rs232
        Ethernet
        OffLine
    End Enum
#End Region

#Region "Properties"
    Public Shared ReadOnly Property [Default]() As Settings
        Get
            Return defaultInstance
        End Get
    End Property


    ''' <summary>
    ''' With no stored value, the provider converts "Rs232" into the enum member, so a new user
    ''' starts on the serial link.
    ''' </summary>
    <System.Configuration.UserScopedSetting(), _
     Description("CONNECTION"), _
     DefaultValueAttribute(ConnectionTypes.Rs232), _
     System.Configuration.DefaultSettingValue("Rs232"), _
     Browsable(False), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Property ConnectionType() As ConnectionTypes
        Get
            Return CType(Me("ConnectionType"), ConnectionTypes)
        End Get
        Set(ByVal value As ConnectionTypes)
            Me("ConnectionType") = value
        End Set
    End Property


    Public ReadOnly Property Rs232() As PmacRs232Settings
        Get
            Return PmacRs232Settings.Default
        End Get
    End Property

    Public ReadOnly Property Ethernet() As PmacEthernetSettings
        Get
            Return PmacEthernetSettings.Default
        End Get
    End Property

    Public ReadOnly Property OffLine() As PmacOffLineSettings
        Get
            Return PmacOffLineSettings.Default
        End Get
    End Property

#End Region

#Region ".ctor"
    Public Overloads Overrides Sub Save()
        ' Each sub-settings object is saved in turn, then MyBase.Save writes ConnectionType. If
        ' any step throws, the later steps, including saving ConnectionType, are skipped.
        Me.Rs232.Save()
        Ethernet.Save()
        OffLine.Save()
        MyBase.Save()
    End Sub

    Public Overrides Function ToString() As String
        Dim str As String = Nothing
        If Me.ConnectionType = ConnectionTypes.Rs232 Then
            str = "RS232: " & Rs232.ToString()
        ElseIf Me.ConnectionType = ConnectionTypes.Ethernet Then
            str = "Ethernet: " & Ethernet.ToString()
        ElseIf ConnectionType = ConnectionTypes.OffLine Then
            str = "Off-Line: " & OffLine.ToString
        Else
            ' This branch is reached only when ConnectionType holds none of the three named
            ' members, for example an integer such as 5 cast to the enum.
            str = "Unknown"
        End If
        Return str
    End Function
#End Region

End Class
End Namespace
