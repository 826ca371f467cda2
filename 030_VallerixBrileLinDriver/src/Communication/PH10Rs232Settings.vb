Imports System.ComponentModel

Namespace Communication
Public Class PH10Rs232Settings
    Inherits Rs232Settings

    ''' <summary>
    ''' The instance is wrapped by Synchronized once, when the class is first used, so every caller
    ''' of Default shares one thread-synchronized object and sees each other's changes.
    ''' </summary>
    Private Shared defaultInstance As PH10Rs232Settings = CType(System.Configuration.ApplicationSettingsBase.Synchronized(New PH10Rs232Settings), PH10Rs232Settings)

#Region "Properties"
    Public Shared ReadOnly Property [Default]() As PH10Rs232Settings
        Get
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' A separate setting from PH10EthernetSettings.LfEnabled, so changing one transport leaves the
    ''' other unchanged.
    ''' </summary>
    <System.ComponentModel.DefaultValue(False), _
    System.Diagnostics.DebuggerNonUserCodeAttribute(), _
    System.Configuration.UserScopedSetting(), _
    System.Configuration.DefaultSettingValue("FALSE"), _
    System.ComponentModel.Description("Line Feed enabled protocol"), _
     System.ComponentModel.Browsable(False)> _
    Public Property LfEnabled() As Boolean
        Get
            ' The value comes back as Object and CType turns it into a Boolean, which is False
            ' when nothing has been saved for the user.
            Return CType(Me("LfEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("LfEnabled") = value
        End Set
    End Property


#End Region

#Region ".ctor"
    ''' <summary>
    ''' For example, port "COM2" at 9600 gives "COM2,9600".
    ''' </summary>
    Public Overrides Function ToString() As String
        ' PH10 declares no Baudrate of its own, so Me.Baudrate here reads the Rs232Settings
        ' property and its default.
        Return Me.PortName & "," & Me.Baudrate
    End Function
#End Region

End Class
End Namespace
