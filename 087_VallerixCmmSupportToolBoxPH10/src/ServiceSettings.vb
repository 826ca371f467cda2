''' <summary>
''' User settings of the PH10 toolbox: the window position.
''' </summary>
Partial Friend NotInheritable Class ServiceSettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Synchronized wraps the one instance that Default returns, so every part of the application
    ''' shares it and goes through a thread-safe wrapper.
    ''' </summary>
    Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings()), ServiceSettings)

    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get
            Return defaultInstance
        End Get
    End Property

    ''' <summary>
    ''' Browsable(False) keeps the position out of property grids; until a value is saved, the
    ''' user-scoped setting yields the default 0, 0.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.ComponentModel.Browsable(False),
     Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
    Public Property Location() As Global.System.Drawing.Point
        Get
            Return CType(Me("Location"), Global.System.Drawing.Point)
        End Get
        Set(ByVal value As Global.System.Drawing.Point)
            Me("Location") = value
        End Set
    End Property
End Class
