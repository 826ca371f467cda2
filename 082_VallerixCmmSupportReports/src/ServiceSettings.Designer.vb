Option Strict On
Option Explicit On


<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class ServiceSettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As ServiceSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New ServiceSettings), ServiceSettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region

    Public Shared ReadOnly Property [Default]() As ServiceSettings
        Get

#If _MyType = "WindowsForms" Then
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("0, 0")> _
    Public Property ReportLocation() As System.Drawing.Point
        Get
            Return CType(Me("ReportLocation"), System.Drawing.Point)
        End Get
        Set(ByVal value As System.Drawing.Point)
            Me("ReportLocation") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("Normal")> _
    Public Property ReportWindowState() As System.Windows.Forms.FormWindowState
        Get
            Return CType(Me("ReportWindowState"), System.Windows.Forms.FormWindowState)
        End Get
        Set(ByVal value As System.Windows.Forms.FormWindowState)
            Me("ReportWindowState") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.BrowsableAttribute(False), _
     Global.System.Configuration.DefaultSettingValueAttribute("708, 580")> _
    Public Property ReportSize() As System.Drawing.Size
        Get
            Return CType(Me("ReportSize"), System.Drawing.Size)
        End Get
        Set(ByVal value As System.Drawing.Size)
            Me("ReportSize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Minimum delay time for status refresh [ms]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1000"), _
     Global.System.ComponentModel.Category("Task"), _
     Global.System.ComponentModel.DefaultValueAttribute(1000), _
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
     Global.System.ComponentModel.Category("1.Report Format"), _
     Global.System.ComponentModel.Description("Number of decimal places used for the values in the power supply section" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 2"), _
     Global.System.ComponentModel.DefaultValueAttribute(2), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property DecimalPlacesPowerSupply() As Integer
        Get
            Return CType(Me("DecimalPlacesPowerSupply"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("DecimalPlacesPowerSupply") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("1.Report Format"), _
     Global.System.ComponentModel.Description("Number of decimal places used for the values in the temperature section" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1"), _
     Global.System.ComponentModel.DefaultValueAttribute(1), _
     Global.System.Configuration.DefaultSettingValueAttribute("1")> _
    Public Property DecimalPlacesTemperature() As Integer
        Get
            Return CType(Me("DecimalPlacesTemperature"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("DecimalPlacesTemperature") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("1.Report Format"), _
     Global.System.ComponentModel.Description("Number of decimal places used for the values in the frequency settings sec" & _
        "tion" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 0"), _
     Global.System.ComponentModel.DefaultValueAttribute(0), _
     Global.System.Configuration.DefaultSettingValueAttribute("0")> _
    Public Property DecimalPlacesFrequency() As Integer
        Get
            Return CType(Me("DecimalPlacesFrequency"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("DecimalPlacesFrequency") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("1.Report Format"), _
     Global.System.ComponentModel.Description("Number of decimal places used for the values in the time response section" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 4"), _
     Global.System.ComponentModel.DefaultValueAttribute(4), _
     Global.System.Configuration.DefaultSettingValueAttribute("4")> _
    Public Property DecimalPlacesTimeResponse() As Integer
        Get
            Return CType(Me("DecimalPlacesTimeResponse"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("DecimalPlacesTimeResponse") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("2.CNC Steady state"), _
     Global.System.ComponentModel.Description("Time in [sec] for the CNC steady state test" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 2"), _
     Global.System.ComponentModel.DefaultValueAttribute(2), _
     Global.System.Configuration.DefaultSettingValueAttribute("2")> _
    Public Property SteadyStateTime() As Double
        Get
            Return CType(Me("SteadyStateTime"), Double)
        End Get
        Set(ByVal value As Double)
            Me("SteadyStateTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("3.Position Step"), _
     Global.System.ComponentModel.Description("Tolerance band percent of step distance, for settling time detection [%]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1"), _
     Global.System.ComponentModel.DefaultValueAttribute(1), _
     Global.System.Configuration.DefaultSettingValueAttribute("1")> _
    Public Property PosStepSettlingTimeToleranceBandPercent() As Double
        Get
            Return CType(Me("PosStepSettlingTimeToleranceBandPercent"), Double)
        End Get
        Set(ByVal value As Double)
            Me("PosStepSettlingTimeToleranceBandPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("3.Position Step"), _
     Global.System.ComponentModel.Description("Distance for the position step, for linear motors [mm]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 0.5"), _
     Global.System.ComponentModel.DefaultValueAttribute(0.5R), _
     Global.System.Configuration.DefaultSettingValueAttribute("0.5")> _
    Public Property PosStepDistanceLinear() As Double
        Get
            Return CType(Me("PosStepDistanceLinear"), Double)
        End Get
        Set(ByVal value As Double)
            Me("PosStepDistanceLinear") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("3.Position Step"), _
     Global.System.ComponentModel.Description("Dwell time after each position step, for linear motors [ms]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 2000"), _
     Global.System.ComponentModel.DefaultValueAttribute(2000), _
     Global.System.Configuration.DefaultSettingValueAttribute("2000")> _
    Public Property PosStepDwellTimeLinear() As Double
        Get
            Return CType(Me("PosStepDwellTimeLinear"), Double)
        End Get
        Set(ByVal value As Double)
            Me("PosStepDwellTimeLinear") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("3.Position Step"), _
     Global.System.ComponentModel.Description("Velocity percent of max positioning velocity, used in the position step for" & _
        " linear motors [mm/s]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 10"), _
     Global.System.ComponentModel.DefaultValueAttribute(10), _
     Global.System.Configuration.DefaultSettingValueAttribute("10")> _
    Public Property PosStepVelocityLinearPercent() As Double
        Get
            Return CType(Me("PosStepVelocityLinearPercent"), Double)
        End Get
        Set(ByVal value As Double)
            Me("PosStepVelocityLinearPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("4.Moves Distance Range"), _
     Global.System.ComponentModel.Description("Maximum distance range for positioning and measuring moves, for linear motor" & _
        "s [mm]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 300"), _
     Global.System.ComponentModel.DefaultValueAttribute(300), _
     Global.System.Configuration.DefaultSettingValueAttribute("300")> _
    Public Property DistanceRangeLinear() As Double
        Get
            Return CType(Me("DistanceRangeLinear"), Double)
        End Get
        Set(ByVal value As Double)
            Me("DistanceRangeLinear") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("4.Moves Distance Range"), _
     Global.System.ComponentModel.Description("Maximum distance range for positioning moves, for rotary motors [rev]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1"), _
     Global.System.ComponentModel.DefaultValueAttribute(1), _
     Global.System.Configuration.DefaultSettingValueAttribute("1")> _
    Public Property DistanceRangeRotary() As Double
        Get
            Return CType(Me("DistanceRangeRotary"), Double)
        End Get
        Set(ByVal value As Double)
            Me("DistanceRangeRotary") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("5.Positioning Move 1"), _
     Global.System.ComponentModel.Description("Velocity percent of max positioning velocity, used for positioning Move 1 for " & _
        "linear motors [mm/s]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 70"), _
     Global.System.ComponentModel.DefaultValueAttribute(70), _
     Global.System.Configuration.DefaultSettingValueAttribute("70")> _
    Public Property Pos1VelocityLinearPercent() As Integer
        Get
            Return CType(Me("Pos1VelocityLinearPercent"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Pos1VelocityLinearPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("5.Positioning Move 1"), _
     Global.System.ComponentModel.Description("Velocity percent of max positioning velocity, used for positioning Move 1 for " & _
        "rotary motors [rev/s]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 70"), _
     Global.System.ComponentModel.DefaultValueAttribute(70), _
     Global.System.Configuration.DefaultSettingValueAttribute("70")> _
    Public Property Pos1VelocityRotaryPercent() As Integer
        Get
            Return CType(Me("Pos1VelocityRotaryPercent"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Pos1VelocityRotaryPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("5.Positioning Move 2"), _
     Global.System.ComponentModel.Description("Velocity percent of max positioning velocity, used for positioning Move 2 for " & _
        "linear motors [mm/s]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 50"), _
     Global.System.ComponentModel.DefaultValueAttribute(50), _
     Global.System.Configuration.DefaultSettingValueAttribute("50")> _
    Public Property Pos2VelocityLinearPercent() As Integer
        Get
            Return CType(Me("Pos2VelocityLinearPercent"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Pos2VelocityLinearPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("5.Positioning Move 2"), _
     Global.System.ComponentModel.Description("Velocity percent of max positioning velocity, used for positioning Move 2 for " & _
        "rotary motors [rev/s]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 50"), _
     Global.System.ComponentModel.DefaultValueAttribute(50), _
     Global.System.Configuration.DefaultSettingValueAttribute("50")> _
    Public Property Pos2VelocityRotaryPercent() As Integer
        Get
            Return CType(Me("Pos2VelocityRotaryPercent"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Pos2VelocityRotaryPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("6.Measuring Move 1"), _
     Global.System.ComponentModel.Description("Velocity percent of max measuring velocity, used for measuring Move 1 for line" & _
        "ar motors [mm/s]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 100"), _
     Global.System.ComponentModel.DefaultValueAttribute(100), _
     Global.System.Configuration.DefaultSettingValueAttribute("100")> _
    Public Property Mes1VelocityLinearPercent() As Integer
        Get
            Return CType(Me("Mes1VelocityLinearPercent"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Mes1VelocityLinearPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("7.Measuring Move 2"), _
     Global.System.ComponentModel.Description("Velocity percent of max measuring velocity, used for measuring Move 2 for line" & _
        "ar motors [mm/s]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 50"), _
     Global.System.ComponentModel.DefaultValueAttribute(50), _
     Global.System.Configuration.DefaultSettingValueAttribute("50")> _
    Public Property Mes2VelocityLinearPercent() As Integer
        Get
            Return CType(Me("Mes2VelocityLinearPercent"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("Mes2VelocityLinearPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("8.Positioning and Measuring Move"), _
     Global.System.ComponentModel.Description("Velocity percent of max positioning velocity, used for the positioning part of" & _
        " Positioning and Measuring Move for linear motors [mm/s]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 50"), _
     Global.System.ComponentModel.DefaultValueAttribute(50), _
     Global.System.Configuration.DefaultSettingValueAttribute("50")> _
    Public Property PosMesVelocityPosLinearPercent() As Integer
        Get
            Return CType(Me("PosMesVelocityPosLinearPercent"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("PosMesVelocityPosLinearPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Category("8.Positioning and Measuring Move"), _
     Global.System.ComponentModel.Description("Velocity percent of max measuring velocity, used for the measuring part of Po" & _
        "sitioning and Measuring Move for linear motors [mm/s]" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 100"), _
     Global.System.ComponentModel.DefaultValueAttribute(100), _
     Global.System.Configuration.DefaultSettingValueAttribute("100")> _
    Public Property PosMesVelocityMesLinearPercent() As Integer
        Get
            Return CType(Me("PosMesVelocityMesLinearPercent"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("PosMesVelocityMesLinearPercent") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.Description("Chart plot samples per curve (series)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Default: 1024" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "This value can be reduc" & _
        "ed wenn the memory for plot is not enough while doing repeated moves or for RS232" & _
        " communication uploads"), _
     Global.System.ComponentModel.DefaultValueAttribute(1024), _
     Global.System.Configuration.DefaultSettingValueAttribute("1024")> _
    Public Property PlotSamples() As Double
        Get
            Return CType(Me("PlotSamples"), Double)
        End Get
        Set(ByVal value As Double)
            Me("PlotSamples") = value
        End Set
    End Property
End Class
