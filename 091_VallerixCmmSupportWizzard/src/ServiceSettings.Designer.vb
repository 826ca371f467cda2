Public NotInheritable Class ServiceSettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings), ServiceSettings)

    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("0, 0")> _
    Public Property WizzardLocation() As Global.System.Drawing.Point
        Get
            Return CType(Me("WizzardLocation"), Global.System.Drawing.Point)
        End Get
        Set(ByVal value As Global.System.Drawing.Point)
            Me("WizzardLocation") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("Normal")> _
    Public Property WizzardWindowState() As Global.System.Windows.Forms.FormWindowState
        Get
            Return CType(Me("WizzardWindowState"), Global.System.Windows.Forms.FormWindowState)
        End Get
        Set(ByVal value As Global.System.Windows.Forms.FormWindowState)
            Me("WizzardWindowState") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("716, 644")> _
    Public Property WizzardSize() As Global.System.Drawing.Size
        Get
            Return CType(Me("WizzardSize"), Global.System.Drawing.Size)
        End Get
        Set(ByVal value As Global.System.Drawing.Size)
            Me("WizzardSize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Tacho constant [V/1000 rpm]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 7" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Voltage c" & _
        "onversion factor defined in voltage per 1000 rpm of the motor shaft")> _
    Public Property TachoConstant() As Double()
        Get
            Dim values As Double() = DirectCast(Me("TachoConstant"), Double())
            If values Is Nothing Then
                values = New Double(32) {}
                For i As Integer = 1 To 32
                    values(i) = 7
                Next
                Me("TachoConstant") = values
            End If
            Return values
        End Get
        Set(ByVal value As Double())
            Me("TachoConstant") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Mechanic Ratio [position units/motor rev]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 15" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Mechanical conversi" & _
        "on ratio defined in linear or rotary distance (encoder position units) per motor" & _
        " shaft revolutions")> _
    Public Property MechanicRatio() As Double()
        Get
            Dim values As Double() = DirectCast(Me("MechanicRatio"), Double())
            If values Is Nothing Then
                values = New Double(32) {}
                For i As Integer = 1 To 32
                    values(i) = 15
                Next
                Me("MechanicRatio") = values
            End If
            Return values
        End Get
        Set(ByVal value As Double())
            Me("MechanicRatio") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Current conversion factor [ADC cts/A]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1638.35" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converter " & _
        "conversion factor used for current loop defined in counts per Ampere"), _
     Global.System.Configuration.DefaultSettingValueAttribute("1638.35"), _
     Global.System.ComponentModel.DefaultValueAttribute(1638.35)> _
    Public Property FactorCurrent() As Double
        Get
            Return CType(Me("FactorCurrent"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorCurrent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Current conversion factor [ADC cts/A]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 7.9167" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converter " & _
        "conversion factor used for current loop defined in counts per Ampere"), _
     Global.System.Configuration.DefaultSettingValueAttribute("7.9167"), _
     Global.System.ComponentModel.DefaultValueAttribute(7.9167)> _
    Public Property FactorCurrentM11M12() As Double
        Get
            Return CType(Me("FactorCurrentM11M12"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorCurrentM11M12") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Velocity conversion factor [ADC cts/V]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1397.3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converter conv" & _
        "ersion factor used for velocity loop defined in counts per Volt"), _
     Global.System.Configuration.DefaultSettingValueAttribute("1397.3"), _
     Global.System.ComponentModel.DefaultValueAttribute(1397.3)> _
    Public Property FactorVelocity() As Double
        Get
            Return CType(Me("FactorVelocity"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorVelocity") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Velocity conversion factor [ADC cts/V]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 579.73" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converter conv" & _
        "ersion factor used for velocity loop defined in counts per Volt"), _
     Global.System.Configuration.DefaultSettingValueAttribute("579.73"), _
     Global.System.ComponentModel.DefaultValueAttribute(579.73)> _
    Public Property FactorVelocity53V() As Double
        Get
            Return CType(Me("FactorVelocity53V"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorVelocity53V") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Velocity conversion factor [ADC cts/V]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1310.72" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converter con" & _
        "version factor used for velocity loop defined in counts per Volt"), _
     Global.System.Configuration.DefaultSettingValueAttribute("1310.72"), _
     Global.System.ComponentModel.DefaultValueAttribute(1310.72)> _
    Public Property FactorVelocityTachoM11M12() As Double
        Get
            Return CType(Me("FactorVelocityTachoM11M12"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorVelocityTachoM11M12") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Velocity conversion factor [ADC cts/V]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 3.90625" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converter con" & _
        "version factor used for velocity loop defined in inc/sec"), _
     Global.System.Configuration.DefaultSettingValueAttribute("3.90625"), _
     Global.System.ComponentModel.DefaultValueAttribute(3.90625)> _
    Public Property FactorVelocityEncoderM11M12() As Double
        Get
            Return CType(Me("FactorVelocityEncoderM11M12"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorVelocityEncoderM11M12") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Velocity conversion factor [ADC cts/V]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 3.90625" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converter con" & _
        "version factor used for velocity loop defined in inc/sec"), _
     Global.System.Configuration.DefaultSettingValueAttribute("3.90625"), _
     Global.System.ComponentModel.DefaultValueAttribute(3.90625)> _
    Public Property FactorVelocityStepperEncoderM11M12Out() As Double
        Get
            Return CType(Me("FactorVelocityStepperEncoderM11M12Out"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorVelocityStepperEncoderM11M12Out") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Velocity conversion factor [ADC cts/V]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 0.003814697" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converte" & _
        "r conversion factor used for velocity loop defined in inc/sec"), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.003814697"), _
     Global.System.ComponentModel.DefaultValueAttribute(0.003814697)> _
    Public Property FactorVelocityStepperEncoderM11M12In() As Double
        Get
            Return CType(Me("FactorVelocityStepperEncoderM11M12In"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorVelocityStepperEncoderM11M12In") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Velocity conversion factor [ADC cts/V]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 625" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converter conv" & _
        "ersion factor used for velocity loop defined in steps/sec"), _
     Global.System.Configuration.DefaultSettingValueAttribute("625"), _
     Global.System.ComponentModel.DefaultValueAttribute(625)> _
    Public Property FactorVelocityStepperNcoM11M12Out() As Double
        Get
            Return CType(Me("FactorVelocityStepperNcoM11M12Out"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorVelocityStepperNcoM11M12Out") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Velocity conversion factor [ADC cts/V]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 2^18/100000" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Analog to digital converte" & _
        "r conversion factor used for velocity loop defined in steps/sec"), _
     Global.System.Configuration.DefaultSettingValueAttribute("2.62144"), _
     Global.System.ComponentModel.DefaultValueAttribute(2.62144)> _
    Public Property FactorVelocityStepperNcoM11M12In() As Double
        Get
            Return CType(Me("FactorVelocityStepperNcoM11M12In"), Double)
        End Get
        Set(ByVal value As Double)
            Me("FactorVelocityStepperNcoM11M12In") = value
        End Set
    End Property

    ReadOnly Property FactorTacho(ByVal axis As Integer) As Double
        Get
            Return (1000 * MechanicRatio(axis) / (TachoConstant(axis) * 60))
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.ComponentModel.Description("Brake output selection index" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 0" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Brake output selection index for each " & _
        "motor")> _
    Public Property BrakeSelection() As Integer()
        Get
            Dim values As Integer() = DirectCast(Me("BrakeSelection"), Integer())
            If values Is Nothing Then
                values = New Integer(32) {}
                Me("BrakeSelection") = values
            End If
            Return values
        End Get
        Set(ByVal value As Integer())
            Me("BrakeSelection") = value
        End Set
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.ComponentModel.Description("Brake outputs names" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: None" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Brake output" & _
        "s names")> _
    Public Property BrakeNames() As String()
        Get
            Dim values As String() = DirectCast(Me("BrakeNames"), String())
            If values Is Nothing Then
                values = New String(8) {}
                values(0) = "None"
                values(1) = "Output 1"
                values(2) = "Output 2"
                values(3) = "Output 3"
                values(4) = "Output 4"
                values(5) = "Brake 1"
                values(6) = "Brake 2"
                values(7) = "Brake 11"
                values(8) = "Brake 12"
                Me("BrakeNames") = values
            End If
            Return values
        End Get
        Set(ByVal value As String())
            Me("BrakeNames") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.ComponentModel.Description("Brake output delay [ms]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 0" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Brak" & _
        "e output delay for each motor in milliseconds")> _
    Public Property BrakeDelay() As Double()
        Get
            Dim values As Double() = DirectCast(Me("BrakeDelay"), Double())
            If values Is Nothing Then
                values = New Double(32) {}
                Me("BrakeDelay") = values
            End If
            Return values
        End Get
        Set(ByVal value As Double())
            Me("BrakeDelay") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.ComponentModel.Description("Start delay [ms]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 0" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Start delay for move in milliseconds")> _
    Public Property StartDelay() As Double
        Get
            Return CType(Me("StartDelay"), Double)
        End Get
        Set(ByVal value As Double)
            Me("StartDelay") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.ComponentModel.Description("Half way delay [ms]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 0" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Half way delay for move in millisecon" & _
        "ds")> _
    Public Property HalfWayDelay() As Double
        Get
            Return CType(Me("HalfWayDelay"), Double)
        End Get
        Set(ByVal value As Double)
            Me("HalfWayDelay") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.ComponentModel.Description("End delay [ms]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 0" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "End delay for move in milliseconds")> _
    Public Property EndDelay() As Double
        Get
            Return CType(Me("EndDelay"), Double)
        End Get
        Set(ByVal value As Double)
            Me("EndDelay") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.ComponentModel.DefaultValueAttribute(1), _
     Global.System.Configuration.DefaultSettingValueAttribute("1"), _
     Global.System.ComponentModel.Description("Recurrences" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Recurrences for move")> _
    Public Property Recurrences() As Integer
        Get
            Return CType(Me("Recurrences"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Recurrences") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.DefaultValueAttribute(""), _
     Global.System.Configuration.DefaultSettingValueAttribute(""), _
     Global.System.ComponentModel.Description("Current firmware path")> _
    Public Property WPSW() As String
        Get
            Return CType(Me("WPSW"), String)
        End Get
        Set(ByVal value As String)
            Me("WPSW") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.DefaultValueAttribute(""), _
     Global.System.Configuration.DefaultSettingValueAttribute(""), _
     Global.System.ComponentModel.Description("Current firmware path")> _
    Public Property WPDAT() As String
        Get
            Return CType(Me("WPDAT"), String)
        End Get
        Set(ByVal value As String)
            Me("WPDAT") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.DefaultValueAttribute(1024), _
     Global.System.Configuration.DefaultSettingValueAttribute("1024"), _
     Global.System.ComponentModel.Description("Chart plot samples per curve (series)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1024" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This value can be reduced" & _
        " wenn the memory for plot is not enough while doing repeated moves or for RS232 " & _
        "communication uploads")> _
    Public Property PlotSamples() As Double
        Get
            Return CType(Me("PlotSamples"), Double)
        End Get
        Set(ByVal value As Double)
            Me("PlotSamples") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Minimum delay time for status refresh [ms]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 500"), _
     Global.System.ComponentModel.Category("Task"), _
     Global.System.ComponentModel.DefaultValueAttribute(500), _
     Global.System.Configuration.DefaultSettingValueAttribute("500")> _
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
     Global.System.ComponentModel.DefaultValueAttribute(True), _
     Global.System.Configuration.DefaultSettingValueAttribute("TRUE"), _
     Global.System.ComponentModel.Description("Chart plot enabled (automatic gathering)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: TRUE" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "This enables / disables the automatic gathering for the tuning moves")> _
    Public Property PlotEnabled() As Boolean
        Get
            Return CType(Me("PlotEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("PlotEnabled") = value
        End Set
    End Property
End Class
