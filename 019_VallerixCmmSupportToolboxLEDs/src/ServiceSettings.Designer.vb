Option Strict On
Option Explicit On


Friend NotInheritable Class ServiceSettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings), ServiceSettings)

    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0, 0"), _
     Global.System.ComponentModel.Browsable(False)> _
    Public Property LEDsSettingsLocation() As Global.System.Drawing.Point
        Get
            Return CType(Me("LEDsSettingsLocation"), Global.System.Drawing.Point)
        End Get
        Set(ByVal value As Global.System.Drawing.Point)
            Me("LEDsSettingsLocation") = value
        End Set
    End Property

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("Task"), _
     Global.System.ComponentModel.DefaultValue(1000), _
     Global.System.ComponentModel.Description("Minimum delay time for status refresh [ms]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: " & "1000"), _
     Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("1000")> _
    Public Property DispatchThreadTime() As Long
        Get
            Return CType(Me("DispatchThreadTime"), Long)
        End Get
        Set(ByVal value As Long)
            Me("DispatchThreadTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Normal"), _
     Global.System.ComponentModel.Browsable(False)> _
    Public Property LEDsSettingsWindowState() As Global.System.Windows.Forms.FormWindowState
        Get
            Return CType(Me("LEDsSettingsWindowState"), Global.System.Windows.Forms.FormWindowState)
        End Get
        Set(ByVal value As Global.System.Windows.Forms.FormWindowState)
            Me("LEDsSettingsWindowState") = value
        End Set
    End Property
End Class
