Partial Friend NotInheritable Class ServiceSettings
	Inherits Global.System.Configuration.ApplicationSettingsBase
	
	Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings()),ServiceSettings)
	
	Public Shared ReadOnly Property [Default]() As ServiceSettings
		Get
			Return defaultInstance
		End Get
	End Property

	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.ComponentModel.Browsable(false),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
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
	 Global.System.ComponentModel.Browsable(false),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
	 Global.System.Configuration.DefaultSettingValueAttribute("903, 399")>  _
	Public Property Size() As Global.System.Drawing.Size
		Get
			Return CType(Me("Size"),Global.System.Drawing.Size)
		End Get
		Set
			Me("Size") = value
		End Set
	End Property

	<Global.System.Configuration.UserScopedSettingAttribute(),  _
	 Global.System.ComponentModel.Browsable(false),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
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
	 Global.System.Configuration.DefaultSettingValueAttribute("1000"),  _
	 Global.System.ComponentModel.Description("Minimum delay time for status refresh [ms]" &Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Default: 1000"),  _
	 Global.System.ComponentModel.Category("Task"),  _
	 Global.System.ComponentModel.DefaultValue(1000)>  _
	Public Property DispatchThreadTime() As Long
		Get
			Return CType(Me("DispatchThreadTime"),Long)
		End Get
		Set
			Me("DispatchThreadTime") = value
		End Set
	End Property
End Class
