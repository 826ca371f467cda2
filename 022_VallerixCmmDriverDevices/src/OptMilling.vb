''' <summary>
''' Wraps the milling spindle parameters. P996 holds both the enabled state and the mode.
''' </summary>
Public Class OptMilling
    Inherits CmcHelper

    ''' <summary>
    ''' -1 marks a tacho scale that was never read or was below 1e-10.
    ''' </summary>
    Private _tachoFactorBuffered As Double = -1

    Public Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub

    ''' <summary>
    ''' Check whether milling option is enabled in controller.
    ''' </summary>
    Public ReadOnly Property Enabled() As Boolean
        Get
            ' Any positive mode value counts as enabled, whichever mode it is.
            If SendQuery("P996") > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Query milling mode from controller (see MillingModes).
    ''' </summary>
    Public Property Mode() As MillingModes
        Get
            Return SendQuery("P996")
        End Get
        Set(ByVal value As MillingModes)
            SendAssignment("P996", value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the following error state of the spindle.
    ''' </summary>
    Public Property SpindleFollowingErrorEnabled() As Boolean
        Get
            ' Any positive P2120 reads as enabled, and the setter writes 1 or 0.
            If SendQuery("P2120") > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SendAssignment("P2120", 1)
            Else
                SendAssignment("P2120", 0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or set the following error of the spindle.
    ''' </summary>
    Public Property SpindleFollowingError() As Double
        Get
            Return SendQuery("P2121")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P2121", value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the spindle debounce time.
    ''' </summary>
    Public Property SpindleDebounceTime() As Double
        Get
            Return SendQuery("P2122")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P2122", value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the milling axis' spindle nominal speed.
    ''' </summary>
    Public Property SpindleVelocity() As Double
        Get
            Return SendQuery("P1002")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P1002", value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the milling axis' spindle velocity factor.
    ''' </summary>
    Public Property SpindleVelocityFactor() As Double
        Get
            Return SendQuery("P1003")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P1003", value)
        End Set
    End Property

    Public ReadOnly Property SpindleTachoFactorBuffered() As Double
        Get
            ' A cached -1 triggers a fresh query. A scale below 1e-10 stores -1 again, so an
            ' unusable scale is queried on every call.
            If _tachoFactorBuffered = -1 Then
                Return SpindleTachoScale
            Else
                Return _tachoFactorBuffered
            End If

        End Get
    End Property

    Public ReadOnly Property SpindleTachoScale() As Double
        Get
            ' This read-only property also updates the cache used by SpindleTachoFactorBuffered.
            _tachoFactorBuffered = SendQuery("P3406")

            ' Zero, negative and near-zero scales are treated as unusable and return -1.
            If _tachoFactorBuffered < 1E-10 Then
                _tachoFactorBuffered = -1
            End If

            Return _tachoFactorBuffered
        End Get
    End Property

    Public ReadOnly Property SpindleTachoVoltage() As Double
        Get
            ' Raw M3406 divided by the scale, for example 500 / 50 = 10. With no usable scale the
            ' voltage is unknown and NaN is returned.
            Dim factor As Double = SpindleTachoFactorBuffered
            If factor = -1 Then
                Return Double.NaN
            End If
            Return SendQuery("M3406") / factor
        End Get
    End Property

    ''' <summary>
    ''' Get or set the milling axis' spindle acceleration.
    ''' </summary>
    Public Property SpindleAcceleration() As Double
        Get
            Return SendQuery("P985")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P985", value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the milling axis' spindle deceleration.
    ''' </summary>
    Public Property SpindleDeceleration() As Double
        Get
            Return SendQuery("P986")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P986", value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the milling axis' spindle emergency deceleration
    ''' </summary>
    Public Property SpindleDecelerationEmergency() As Double
        Get
            Return SendQuery("P984")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P984", value)
        End Set
    End Property

    ''' <summary>
    ''' Query the milling axis' spindle check ratio.
    ''' </summary>
    Public ReadOnly Property SpindleCheckRatio() As Double
        Get
            Return SendQuery("Q2220")
        End Get
    End Property

    ''' <summary>
    ''' Get or set the enable flag for the safety input of the milling option.
    ''' </summary>
    Public Property SafetyInputEnabled() As Boolean
        Get
            ' Any positive value reads as enabled, and the setter writes 1 or 0.
            If SendQuery("P1296") > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SendAssignment("P1296", 1)
            Else
                SendAssignment("P1296", 0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or set the inverted logic for the safety input of the milling option.
    ''' </summary>
    Public Property SafetyInputInverted() As Boolean
        Get
            If SendQuery("P1228") > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SendAssignment("P1228", 1)
            Else
                SendAssignment("P1228", 0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or set the enable flag for the look-ahead compensation of the milling option.
    ''' </summary>
    ''' <remarks>This will be delivered as enabled to the user.</remarks>
    Public Property LookAheadEnabled() As Boolean
        Get
            ' Any positive P77 reads as enabled, and the setter writes 1 or 0.
            If SendQuery("P77") > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                SendAssignment("P77", 1)
            Else
                SendAssignment("P77", 0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get or set the time for controller internal acceleration ramp for all kind of movements with milling enabled.
    ''' </summary>
    Public Property AccelerationTime() As Double
        Get
            Return SendQuery("P995")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P995", value)
        End Set
    End Property

End Class
