''' <summary>
''' Keeps one per-user license file path, reached through a single shared, synchronized instance
''' that reads and writes it by name in the inherited settings store.
''' </summary>
Friend NotInheritable Class ServiceSettings

    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Synchronized returns a wrapper that serializes access to the settings, so it is cast back to
    ''' ServiceSettings.
    ''' </summary>
    Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings()),ServiceSettings)

    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' Being user-scoped, the value is writable at run time and stored per user.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Browsable(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LicenseFilePath() As String
        Get
            Return CType(Me("LicenseFilePath"), String)
        End Get
        Set(ByVal value As String)
            ' The key must equal the property name, as in the getter.
            Me("LicenseFilePath") = CStr(value)
        End Set
    End Property
End Class
