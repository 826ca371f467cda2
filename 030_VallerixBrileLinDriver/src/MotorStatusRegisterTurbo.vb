''' <summary>
''' A class that defines a response to the #n? command.
''' </summary>
Public Class MotorStatusRegisterTurbo
    Implements IMotorStatusRegister
    ''' <summary>
    ''' The cleaned reply, kept for ToString.
    ''' </summary>
    Private _rhex As String
    Private _rxbit23 As Boolean
    Private _rxbit19 As Boolean
    Private _rybit9 As Boolean
    Private _rybit8 As Boolean
    Private _rybit3 As Boolean
    Private _rybit2 As Boolean

    ''' <summary>
    ''' Parsing happens at construction, so a reply that is not hex throws before the object exists.
    ''' </summary>
    Sub New(ByVal rhex As String)
        _rhex = rhex
        Call Parse()
    End Sub

    Private Sub Parse()
        ' Reads the reply as two 24-bit words: the first in bits 24 to 47 and the second in bits 0
        ' to 23. The rx fields are bits 23 and 19 of the first word, and the ry fields are bits of
        ' the second. "800000000000" sets only bit 47, so MotorActivated is true and every other
        ' flag is false.
        Dim dwell As Long = Convert.ToUInt64(_rhex, 16)
        _rxbit23 = CBool(dwell And 2 ^ 47)
        _rxbit19 = CBool(dwell And 2 ^ 43)
        _rybit9 = CBool(dwell And 2 ^ 9)
        _rybit8 = CBool(dwell And 2 ^ 8)
        _rybit3 = CBool(dwell And 2 ^ 3)
        _rybit2 = CBool(dwell And 2 ^ 2)
    End Sub

    Public ReadOnly Property MotorActivated() As Boolean Implements IMotorStatusRegister.MotorActivated
        Get
            Return _rxbit23
        End Get
    End Property

    Public ReadOnly Property AmplifierEnabled() As Boolean Implements IMotorStatusRegister.AmplifierEnabled
        Get
            Return _rxbit19
        End Get
    End Property

    Public ReadOnly Property FatalFollowingError() As Boolean Implements IMotorStatusRegister.FatalFollowingError
        Get
            Return _rybit2
        End Get
    End Property

    Public ReadOnly Property AmplifierFaultError() As Boolean Implements IMotorStatusRegister.AmplifierFaultError
        Get
            Return _rybit3
        End Get
    End Property

    Public ReadOnly Property PhasingSearchActive() As Boolean Implements IMotorStatusRegister.PhasingSearchActive
        Get
            ' Unlike the PPMAC class, the phasing search state here comes from bit 9 of the second
            ' status word.
            Return _rybit9
        End Get
    End Property

    Public ReadOnly Property PhasingReferenceError() As Boolean Implements IMotorStatusRegister.PhasingReferenceError
        Get
            Return _rybit8
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _rhex
    End Function


End Class
