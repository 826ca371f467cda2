Friend NotInheritable Class ServiceSettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings()), ServiceSettings)

    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("835, 3")>  _
    Public Property ToolBoxAxesStatusLocation() As Global.System.Drawing.Point
        Get
            Return CType(Me("ToolBoxAxesStatusLocation"),Global.System.Drawing.Point)
        End Get
        Set
            Me("ToolBoxAxesStatusLocation") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("577, 256")>  _
    Public Property ToolBoxAxesStatusSize() As Global.System.Drawing.Size
        Get
            Return CType(Me("ToolBoxAxesStatusSize"),Global.System.Drawing.Size)
        End Get
        Set
            Me("ToolBoxAxesStatusSize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DefaultValueAttribute(1000),  _
     Global.System.ComponentModel.CategoryAttribute("Task"),  _
     Global.System.ComponentModel.DescriptionAttribute("Minimum delay time for status refresh [ms]"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default: 1000"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1000")>  _
    Public Property DispatchThreadTime() As Long
        Get
            Return CType(Me("DispatchThreadTime"),Long)
        End Get
        Set
            Me("DispatchThreadTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
    Public Property PositionDecimalPlaces() As Integer
        Get
            Return CType(Me("PositionDecimalPlaces"),Integer)
        End Get
        Set
            Me("PositionDecimalPlaces") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
    Public Property VelocityDecimalPlaces() As Integer
        Get
            Return CType(Me("VelocityDecimalPlaces"),Integer)
        End Get
        Set
            Me("VelocityDecimalPlaces") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("4")>  _
    Public Property FollowingErrorDecimalPlaces() As Integer
        Get
            Return CType(Me("FollowingErrorDecimalPlaces"),Integer)
        End Get
        Set
            Me("FollowingErrorDecimalPlaces") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DefaultValueAttribute(1024),  _
     Global.System.ComponentModel.DescriptionAttribute("Chart plot samples per curve (series)"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default: 1024"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"This value can be red"& _ 
        "uced wenn the memory for plot is not enough while doing repeated moves or for RS232 co"& _ 
        "mmunication uploads"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1024")>  _
    Public Property PlotSamples() As Double
        Get
            Return CType(Me("PlotSamples"),Double)
        End Get
        Set
            Me("PlotSamples") = value
        End Set
    End Property
End Class
