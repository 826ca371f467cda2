''' <summary>
''' A class that defines a response to the #n? command.
''' </summary>
Public Class MotorStatusRegisterPpmac
    Implements IMotorStatusRegister
    ''' <summary>
    ''' The status reply as cleaned hex digits; ToString returns it unchanged.
    ''' </summary>
    Private _rhex As String
    Private _ixx00 As String
    Private _motor_activated As Integer
    Private _r0bit8 As Boolean
    Private _r0bit12 As Boolean
    Private _r0bit24 As Boolean
    Private _r0bit26 As Boolean
    Private _phaseFindingEnabled As Boolean

    ''' <summary>
    ''' Parsing happens at construction, so a status reply that is not hex, or an Ixx00 reply that
    ''' is not an integer, makes the constructor throw.
    ''' </summary>
    Sub New(ByVal rhex As String, ByVal Ixx00 As String, ByVal phaseFindingEnabled As Boolean)
        _rhex = rhex
        _ixx00 = Ixx00
        _phaseFindingEnabled = phaseFindingEnabled
        Call Parse()
    End Sub

    Private Sub Parse()
        Dim dwell As ULong = Convert.ToUInt64(_rhex, 16)
        ' Only the upper 32 bits are tested, meaning the digits before the last eight;
        ' "0000100000000000" puts 0x00001000 there, which sets bit 12 and AmplifierEnabled. A
        ' reply of eight or fewer digits leaves every flag clear except PhasingReferenceError.
        Dim status1 As UInteger = dwell >> 32
        _r0bit8 = CBool(status1 And 2 ^ 8)
        _r0bit12 = CBool(status1 And 2 ^ 12)
        _r0bit24 = CBool(status1 And 2 ^ 24)
        _r0bit26 = CBool(status1 And 2 ^ 26)
        ' The Ixx00 reply is read as decimal; MotorActivated is true only for exactly 1.
        _motor_activated = Convert.ToInt32(_ixx00)
    End Sub

    Public ReadOnly Property MotorActivated() As Boolean Implements IMotorStatusRegister.MotorActivated
        Get
            If _motor_activated = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property AmplifierEnabled() As Boolean Implements IMotorStatusRegister.AmplifierEnabled
        Get
            Return _r0bit12
        End Get
    End Property

    Public ReadOnly Property FatalFollowingError() As Boolean Implements IMotorStatusRegister.FatalFollowingError
        Get
            Return _r0bit26
        End Get
    End Property

    Public ReadOnly Property AmplifierFaultError() As Boolean Implements IMotorStatusRegister.AmplifierFaultError
        Get
            Return _r0bit24
        End Get
    End Property

    Public ReadOnly Property PhasingSearchActive() As Boolean Implements IMotorStatusRegister.PhasingSearchActive
        Get
            ' Comes from the PhaseFindingStep query made by the caller, not from the status word.
            Return _phaseFindingEnabled
        End Get
    End Property

    Public ReadOnly Property PhasingReferenceError() As Boolean Implements IMotorStatusRegister.PhasingReferenceError
        Get
            ' Inverted: a clear bit 8 is reported as a phasing reference error.
            Return Not _r0bit8
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _rhex
    End Function


End Class
