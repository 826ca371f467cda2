Option Strict On
Option Explicit On


Friend NotInheritable Class ServiceSettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings()),ServiceSettings)
    
    Public Sub New()
    End Sub
    
    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.BrowsableAttribute(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("649, 277")>  _
    Public Property ToolBoxViewWatchLocation() As Global.System.Drawing.Point
        Get
            Return CType(Me("ToolBoxViewWatchLocation"),Global.System.Drawing.Point)
        End Get
        Set
            Me("ToolBoxViewWatchLocation") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.BrowsableAttribute(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("270, 100")>  _
    Public Property ToolBoxViewWatchSize() As Global.System.Drawing.Size
        Get
            Return CType(Me("ToolBoxViewWatchSize"),Global.System.Drawing.Size)
        End Get
        Set
            Me("ToolBoxViewWatchSize") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.BrowsableAttribute(false),  _
     Global.System.ComponentModel.Description("Watch Data file paths"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default: nothing")>  _
    Public Property DataPath() As String()
        Get
            Return CType(Me("DataPath"),String())
        End Get
        Set
            Me("DataPath") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("500"),  _
     Global.System.ComponentModel.Description("Minimum delay time for status refresh [ms]"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default: 500"),  _
     Global.System.ComponentModel.DefaultValueAttribute(500),  _
     Global.System.ComponentModel.Category("Task")>  _
    Public Property DispatchThreadTime() As Long
        Get
            Return CType(Me("DispatchThreadTime"),Long)
        End Get
        Set
            Me("DispatchThreadTime") = value
        End Set
    End Property
End Class
