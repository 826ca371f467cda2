''' <summary>
''' Parses a hexadecimal status word into four flags, two from the upper 24 bits and two from the
''' lower 24. The original text is kept for ToString, and text that is not valid hex makes Convert
''' throw a FormatException inside the constructor.
''' </summary>
Public Class MotorStatusRegister

    Private _rhex As String

    Private _rxbit23 As Boolean
    Private _rxbit19 As Boolean

    Private _rybit3 As Boolean
    Private _rybit2 As Boolean

    Sub New(ByVal rhex As String)
        _rhex = rhex
        Me.Parse()
    End Sub

    Private Sub Parse()
        Dim l As Long = Convert.ToUInt64(Me._rhex, 16)

        ' The masks select bits 47 and 43, which are bits 23 and 19 of the upper 24-bit half. The
        ' masks in the next step select bits 3 and 2 of the lower half, so a short input such as
        ' "C" sets only those two flags.
        Me._rxbit23 = (l And &H800000000000) = &H800000000000
        Me._rxbit19 = (l And &H80000000000) = &H80000000000

        Me._rybit3 = (l And &H8) = &H8
        Me._rybit2 = (l And &H4) = &H4

    End Sub

    ReadOnly Property MotorActivated() As Boolean
        Get
            Return Me._rxbit23
        End Get
    End Property


    ReadOnly Property AmplifierEnabled() As Boolean
        Get
            Return _rxbit19
        End Get
    End Property

    ReadOnly Property FatalFollowingError() As Boolean
        Get
            Return _rybit2
        End Get
    End Property

    ReadOnly Property AmplifierFaultError() As Boolean
        Get
            Return Me._rybit3
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _rhex
    End Function

End Class
