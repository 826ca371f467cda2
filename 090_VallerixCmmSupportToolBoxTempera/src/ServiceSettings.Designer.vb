Option Strict On
Option Explicit On



Friend NotInheritable Class ServiceSettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings()),ServiceSettings)
    
    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.BrowsableAttribute(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
    Public Property ToolBoxTemperaturSensorsLocation() As Global.System.Drawing.Point
        Get
            Return CType(Me("ToolBoxTemperaturSensorsLocation"),Global.System.Drawing.Point)
        End Get
        Set
            Me("ToolBoxTemperaturSensorsLocation") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.BrowsableAttribute(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("430, 560")>  _
    Public Property ToolBoxTemperaturSensorsSize() As Global.System.Drawing.Size
        Get
            Return CType(Me("ToolBoxTemperaturSensorsSize"),Global.System.Drawing.Size)
        End Get
        Set
            Me("ToolBoxTemperaturSensorsSize") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.BrowsableAttribute(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("Normal")>  _
    Public Property ToolBoxTemperaturSensorsWindowState() As Global.System.Windows.Forms.FormWindowState
        Get
            Return CType(Me("ToolBoxTemperaturSensorsWindowState"),Global.System.Windows.Forms.FormWindowState)
        End Get
        Set
            Me("ToolBoxTemperaturSensorsWindowState") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DefaultValueAttribute(1000),  _
     Global.System.ComponentModel.CategoryAttribute("Task"),  _
     Global.System.ComponentModel.DescriptionAttribute("Minimum delay time for status refresh [ms]"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default: 1000"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1000")>  _
    Public Property ToolBoxTemperaturSensorsDispatchThreadTime() As Long
        Get
            Return CType(Me("ToolBoxTemperaturSensorsDispatchThreadTime"),Long)
        End Get
        Set
            Me("ToolBoxTemperaturSensorsDispatchThreadTime") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DefaultValueAttribute(1024),  _
     Global.System.ComponentModel.DescriptionAttribute("Chart plot samples per curve (series)"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default"& _ 
        ": 1024"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"This value can be reduced when the memory for plot is not enough"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1024")>  _
    Public Property PlotSamples() As Double
        Get
            Return CType(Me("PlotSamples"),Double)
        End Get
        Set
            Me("PlotSamples") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DefaultValueAttribute(30000),  _
     Global.System.ComponentModel.DescriptionAttribute("Log polling time (ms/sample)"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default: 30000"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"This value"& _ 
        " can be increased to do logs for longer periods"),  _
     Global.System.Configuration.DefaultSettingValueAttribute("30000")>  _
    Public Property PlotPollingTime() As Long
        Get
            Return CType(Me("PlotPollingTime"),Long)
        End Get
        Set
            Me("PlotPollingTime") = value
        End Set
    End Property
End Class
