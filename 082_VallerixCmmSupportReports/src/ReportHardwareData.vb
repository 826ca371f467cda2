' Holds the values read for the hardware report: supply voltages, temperatures and derived
' frequencies as Double, plus joystick, current and velocity ADC offsets as Integer. Setters store
' the raw value. The Double getters round on the way out: they format the value with a pattern
' built from the ServiceSettings decimal-place settings and convert the text back to Double.
' ReportHardware fills the object and lists its public properties through TypeDescriptor, so
' adding or renaming a public property changes the displayed report.
Imports System.ComponentModel

Public Class ReportHardwareData
    ''' <summary>
    ''' Raw values exactly as set; rounding happens only in the getters, so these fields keep full
    ''' precision.
    ''' </summary>
    Private pPower5V2 As Double
    Private pPower24V As Double
    Private pPowerVDC As Double
    Private pTempBasic As Double
    Private pTempPRO As Double
    Private pTempPHS As Double
    Private pPwmFrequency As Double
    Private pPhaseFrequency As Double
    Private pVelocityLoopFrequency As Double
    Private pPositionLoopFrequency As Double
    Private pRealtimeInterrupt As Double
    ''' <summary>
    ''' Offsets are stored and returned unchanged, with no formatting pattern applied.
    ''' </summary>
    Private pADCOffsetJoystickX As Integer
    Private pADCOffsetJoystickY As Integer
    Private pADCOffsetJoystickZ As Integer
    Private pADCOffsetJoystickR As Integer
    Private pADCOffsetCurrentX As Integer
    Private pADCOffsetCurrentY As Integer
    Private pADCOffsetCurrentZ As Integer
    Private pADCOffsetCurrentR As Integer
    Private pADCOffsetVelocityX As Integer
    Private pADCOffsetVelocityY As Integer
    Private pADCOffsetVelocityZ As Integer
    Private pADCOffsetVelocityR As Integer

    ''' <summary>
    ''' The pattern is "#0." followed by one 0 per decimal place, and Math.Max turns a negative
    ''' setting into zero places. For example, a setting of 2 gives "#0.00".
    ''' </summary>
    Private ReadOnly Property FormatPowerSupply() As String
        Get
            Return "#0." & New String(CChar("0"), System.Math.Max(0, ServiceSettings.Default.DecimalPlacesPowerSupply))
        End Get
    End Property

    ''' <summary>
    ''' Same construction as FormatPowerSupply, sized by the temperature setting. The setting is
    ''' read on every get, so a changed setting affects the next read.
    ''' </summary>
    Private ReadOnly Property FormatTemperature() As String
        Get
            Return "#0." & New String(CChar("0"), System.Math.Max(0, ServiceSettings.Default.DecimalPlacesTemperature))
        End Get
    End Property

    ''' <summary>
    ''' Used by the five getters from PwmFrequency through RealtimeInterrupt.
    ''' </summary>
    Private ReadOnly Property FormatFrequency() As String
        Get
            Return "#0." & New String(CChar("0"), System.Math.Max(0, ServiceSettings.Default.DecimalPlacesFrequency))
        End Get
    End Property

    Public Property Power5V2() As Double
        Get
            ' With two places, 5.1234 formats as "5.12" and converts back to 5.12, so callers get
            ' the rounded number, not the stored one.
            Return Format(pPower5V2, FormatPowerSupply)
        End Get
        Set(ByVal Value As Double)
            pPower5V2 = Value
        End Set
    End Property

    Public Property Power24V() As Double
        Get
            Return Format(pPower24V, FormatPowerSupply)
        End Get
        Set(ByVal Value As Double)
            pPower24V = Value
        End Set
    End Property

    Public Property PowerVDC() As Double
        Get
            Return Format(pPowerVDC, FormatPowerSupply)
        End Get
        Set(ByVal Value As Double)
            pPowerVDC = Value
        End Set
    End Property

    Public Property TempBasic() As Double
        Get
            ' Temperatures use their own decimal-place setting, independent of the supply values.
            Return Format(pTempBasic, FormatTemperature)
        End Get
        Set(ByVal Value As Double)
            pTempBasic = Value
        End Set
    End Property

    Public Property TempPRO() As Double
        Get
            Return Format(pTempPRO, FormatTemperature)
        End Get
        Set(ByVal Value As Double)
            pTempPRO = Value
        End Set
    End Property

    Public Property TempPHS() As Double
        Get
            Return Format(pTempPHS, FormatTemperature)
        End Get
        Set(ByVal Value As Double)
            pTempPHS = Value
        End Set
    End Property

    Public Property PwmFrequency() As Double
        Get
            ' Frequencies computed in ReportHardware are rounded here; for example, 3932.16 with
            ' one decimal place reads back as 3932.2.
            Return Format(pPwmFrequency, FormatFrequency)
        End Get
        Set(ByVal Value As Double)
            pPwmFrequency = Value
        End Set
    End Property

    Public Property PhaseFrequency() As Double
        Get
            Return Format(pPhaseFrequency, FormatFrequency)
        End Get
        Set(ByVal Value As Double)
            pPhaseFrequency = Value
        End Set
    End Property

    Public Property VelocityLoopFrequency() As Double
        Get
            Return Format(pVelocityLoopFrequency, FormatFrequency)
        End Get
        Set(ByVal Value As Double)
            pVelocityLoopFrequency = Value
        End Set
    End Property

    Public Property PositionLoopFrequency() As Double
        Get
            Return Format(pPositionLoopFrequency, FormatFrequency)
        End Get
        Set(ByVal Value As Double)
            pPositionLoopFrequency = Value
        End Set
    End Property

    Public Property RealtimeInterrupt() As Double
        Get
            ' Uses the frequency pattern, the same as the four loop and PWM rates.
            Return Format(pRealtimeInterrupt, FormatFrequency)
        End Get
        Set(ByVal Value As Double)
            pRealtimeInterrupt = Value
        End Set
    End Property

    Public Property ADCOffsetJoystickX() As Integer
        Get
            Return pADCOffsetJoystickX
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetJoystickX = Value
        End Set
    End Property

    Public Property ADCOffsetJoystickY() As Integer
        Get
            Return pADCOffsetJoystickY
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetJoystickY = Value
        End Set
    End Property

    Public Property ADCOffsetJoystickZ() As Integer
        Get
            Return pADCOffsetJoystickZ
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetJoystickZ = Value
        End Set
    End Property

    Public Property ADCOffsetJoystickR() As Integer
        Get
            Return pADCOffsetJoystickR
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetJoystickR = Value
        End Set
    End Property

    ''' <summary>
    ''' Current offsets come from I-variable queries, joystick offsets from P queries and velocity
    ''' offsets from M queries; all are held as Integer here.
    ''' </summary>
    Public Property ADCOffsetCurrentX() As Integer
        Get
            Return pADCOffsetCurrentX
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetCurrentX = Value
        End Set
    End Property

    Public Property ADCOffsetCurrentY() As Integer
        Get
            Return pADCOffsetCurrentY
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetCurrentY = Value
        End Set
    End Property

    Public Property ADCOffsetCurrentZ() As Integer
        Get
            Return pADCOffsetCurrentZ
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetCurrentZ = Value
        End Set
    End Property

    Public Property ADCOffsetCurrentR() As Integer
        Get
            Return pADCOffsetCurrentR
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetCurrentR = Value
        End Set
    End Property

    Public Property ADCOffsetVelocityX() As Integer
        Get
            Return pADCOffsetVelocityX
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetVelocityX = Value
        End Set
    End Property

    Public Property ADCOffsetVelocityY() As Integer
        Get
            Return pADCOffsetVelocityY
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetVelocityY = Value
        End Set
    End Property

    Public Property ADCOffsetVelocityZ() As Integer
        Get
            Return pADCOffsetVelocityZ
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetVelocityZ = Value
        End Set
    End Property

    ''' <summary>
    ''' Last of the twelve offsets, which ReportHardware fills in X, Y, Z, R order for the joystick,
    ''' current and velocity groups.
    ''' </summary>
    Public Property ADCOffsetVelocityR() As Integer
        Get
            Return pADCOffsetVelocityR
        End Get
        Set(ByVal Value As Integer)
            pADCOffsetVelocityR = Value
        End Set
    End Property

End Class
