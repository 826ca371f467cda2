' Holds a motor status reply as hex text and decodes three flag bits from it once, during
' construction. The flags are exposed as read-only properties, and ToString returns the text
' unchanged.
Imports System.Runtime.InteropServices
Namespace Vallerix.BrileLin.Driver
<ComClass(MotorStatusRegister.ClassId, MotorStatusRegister.InterfaceId, MotorStatusRegister.EventsId)> _
Public Class MotorStatusRegister

#Region "Constants"
    Public Const ClassId As String = "FC91E578-7DBE-43d5-968D-B588D7CCA803"
    Public Const InterfaceId As String = "06DB5318-4E09-4edf-BA42-405EF01B0709"
    Public Const EventsId As String = "AE7B244E-EA0C-4955-A36B-73BF1D6F6FAE"

#End Region

#Region "Fields"

    Private _rhex As String

    Private _rxbit23 As Boolean
    Private _rybit3 As Boolean
    Private _rybit2 As Boolean

#End Region

#Region "Constructor"

    Public Sub New(ByVal rhex As String)
        _rhex = rhex
        Parse()
    End Sub

#End Region

#Region "Parse"

    Private Sub Parse()
        Dim hex As Int64

        ' The text is read as a 64-bit value, so a 16-digit reply starting with a digit of 8 or
        ' above parses as negative; masking still tests the same bits. Text that is not hex makes
        ' the constructor throw.
        hex = Convert.ToInt64(_rhex, 16) 'eg, reply B000041000000000

        ' The masks are bit 47 for _rxbit23 and bits 3 and 2 for the others. In the example reply
        ' B000041000000000, bit 47 is the top bit of the fifth digit, which is 0, and the last
        ' digit is 0, so all three flags are False.
        _rxbit23 = ((hex And CLng((2 ^ 47))) = CLng((2 ^ 47)))
        _rybit3 = ((hex And CLng((2 ^ 3))) = CLng((2 ^ 3)))
        _rybit2 = ((hex And CLng((2 ^ 2))) = CLng((2 ^ 2)))
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property MotorActivated() As Boolean
        Get
            Return _rxbit23
        End Get
    End Property

    Public ReadOnly Property FatalFollowingError() As Boolean
        Get
            Return _rybit2
        End Get
    End Property

    Public ReadOnly Property AmplifierFaultError() As Boolean
        Get
            Return _rybit3
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _rhex
    End Function

#End Region

End Class
End Namespace
