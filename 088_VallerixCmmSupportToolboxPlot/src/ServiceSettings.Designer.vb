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

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.Browsable(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("0, 0")> _
    Public Property Location() As Global.System.Drawing.Point
        Get
            Return CType(Me("Location"), Global.System.Drawing.Point)
        End Get
        Set(ByVal value As Global.System.Drawing.Point)
            Me("Location") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.Browsable(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("790, 453")> _
    Public Property Size() As Global.System.Drawing.Size
        Get
            Return CType(Me("Size"), Global.System.Drawing.Size)
        End Get
        Set(ByVal value As Global.System.Drawing.Size)
            Me("Size") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.Browsable(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("Normal")> _
    Public Property WindowState() As Global.System.Windows.Forms.FormWindowState
        Get
            Return CType(Me("WindowState"), Global.System.Windows.Forms.FormWindowState)
        End Get
        Set(ByVal value As Global.System.Windows.Forms.FormWindowState)
            Me("WindowState") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.Browsable(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfDataBaseItem xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><DataBaseItem /></ArrayOfDataBaseItem>")> _
    Public Property DataItems() As Global.Vallerix.BrileLin.Driver.DataBaseItem()
        Get
            Return CType(Me("DataItems"), Global.Vallerix.BrileLin.Driver.DataBaseItem())
        End Get
        Set(ByVal value As Global.Vallerix.BrileLin.Driver.DataBaseItem())
            Me("DataItems") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.Browsable(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("<?xml version=""1.0"" encoding=""utf-16""?><ArrayOfDataBaseSource xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><DataBaseItem /></ArrayOfDataBaseSource>")> _
    Public Property DataSources() As Global.Vallerix.BrileLin.Driver.DataBaseSource()
        Get
            Return CType(Me("DataSources"), Global.Vallerix.BrileLin.Driver.DataBaseSource())
        End Get
        Set(ByVal value As Global.Vallerix.BrileLin.Driver.DataBaseSource())
            Me("DataSources") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.Browsable(False)> _
    Public Property DataItemSets() As Global.Vallerix.Cmm.Support.Toolbox.Plot.DataItemSet()
        Get
            Return CType(Me("DataItemSets"), Global.Vallerix.Cmm.Support.Toolbox.Plot.DataItemSet())
        End Get
        Set(ByVal value As Global.Vallerix.Cmm.Support.Toolbox.Plot.DataItemSet())
            Me("DataItemSets") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.Browsable(False)> _
    Public Property DataItemSet() As String
        Get
            Return CType(Me("DataItemSet"), String)
        End Get
        Set(ByVal value As String)
            Me("DataItemSet") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("0"), _
     Global.System.ComponentModel.DefaultValueAttribute(0), _
     Global.System.ComponentModel.DescriptionAttribute("Minimum delay time for status refresh [ms]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: " & _
            "0"), _
     Global.System.ComponentModel.CategoryAttribute("Task")> _
    Public Property DispatchThreadTime() As Long
        Get
            Return CType(Me("DispatchThreadTime"), Long)
        End Get
        Set(ByVal value As Long)
            Me("DispatchThreadTime") = value
        End Set
    End Property
End Class
