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
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
    Public Property Location() As Global.System.Drawing.Point
        Get
            Return CType(Me("Location"),Global.System.Drawing.Point)
        End Get
        Set
            Me("Location") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("Normal")>  _
    Public Property WindowState() As Global.System.Windows.Forms.FormWindowState
        Get
            Return CType(Me("WindowState"),Global.System.Windows.Forms.FormWindowState)
        End Get
        Set
            Me("WindowState") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("716, 648")>  _
    Public Property Size() As Global.System.Drawing.Size
        Get
            Return CType(Me("Size"),Global.System.Drawing.Size)
        End Get
        Set
            Me("Size") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DefaultValueAttribute(500),  _
     Global.System.Configuration.DefaultSettingValueAttribute("500"),  _
     Global.System.ComponentModel.DescriptionAttribute("Minimum delay time for status refresh [ms]"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default: 500"),  _
     Global.System.ComponentModel.CategoryAttribute("Task")>  _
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
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property S1x() As Global.System.Double
        Get
            Return CType(Me("S1x"),Global.System.Double)
        End Get
        Set
            Me("S1x") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property S1y() As Global.System.Double
        Get
            Return CType(Me("S1y"),Global.System.Double)
        End Get
        Set
            Me("S1y") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property S1z() As Global.System.Double
        Get
            Return CType(Me("S1z"),Global.System.Double)
        End Get
        Set
            Me("S1z") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property S2x() As Global.System.Double
        Get
            Return CType(Me("S2x"),Global.System.Double)
        End Get
        Set
            Me("S2x") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property S2y() As Global.System.Double
        Get
            Return CType(Me("S2y"),Global.System.Double)
        End Get
        Set
            Me("S2y") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property S2z() As Global.System.Double
        Get
            Return CType(Me("S2z"),Global.System.Double)
        End Get
        Set
            Me("S2z") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Sx() As Global.System.Double
        Get
            Return CType(Me("Sx"),Global.System.Double)
        End Get
        Set
            Me("Sx") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Sy() As Global.System.Double
        Get
            Return CType(Me("Sy"),Global.System.Double)
        End Get
        Set
            Me("Sy") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Sz() As Global.System.Double
        Get
            Return CType(Me("Sz"),Global.System.Double)
        End Get
        Set
            Me("Sz") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Ex() As Global.System.Double
        Get
            Return CType(Me("Ex"),Global.System.Double)
        End Get
        Set
            Me("Ex") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Ey() As Global.System.Double
        Get
            Return CType(Me("Ey"),Global.System.Double)
        End Get
        Set
            Me("Ey") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Ez() As Global.System.Double
        Get
            Return CType(Me("Ez"),Global.System.Double)
        End Get
        Set
            Me("Ez") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Epx() As Global.System.Double
        Get
            Return CType(Me("Epx"),Global.System.Double)
        End Get
        Set
            Me("Epx") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Epy() As Global.System.Double
        Get
            Return CType(Me("Epy"),Global.System.Double)
        End Get
        Set
            Me("Epy") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property Epz() As Global.System.Double
        Get
            Return CType(Me("Epz"),Global.System.Double)
        End Get
        Set
            Me("Epz") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property ScanType() As Global.System.String
        Get
            Return CType(Me("ScanType"),Global.System.String)
        End Get
        Set
            Me("ScanType") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property PathDistance() As Global.System.Double
        Get
            Return CType(Me("PathDistance"),Global.System.Double)
        End Get
        Set
            Me("PathDistance") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property VectorLength() As Global.System.Double
        Get
            Return CType(Me("VectorLength"),Global.System.Double)
        End Get
        Set
            Me("VectorLength") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property PunctureCount() As Global.System.Double
        Get
            Return CType(Me("PunctureCount"),Global.System.Double)
        End Get
        Set
            Me("PunctureCount") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DefaultValueAttribute(true),  _
     Global.System.Configuration.DefaultSettingValueAttribute("TRUE"),  _
     Global.System.ComponentModel.DescriptionAttribute("Chart plot enabled (automatic gathering)"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default: TRUE"&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"This enabl"& _
        "es / disables the automatic gathering for the tuning moves")>  _
    Public Property PlotEnabled() As Global.System.Boolean
        Get
            Return CType(Me("PlotEnabled"),Global.System.Boolean)
        End Get
        Set
            Me("PlotEnabled") = value
        End Set
    End Property
End Class
