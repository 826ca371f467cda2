' Represents one numbered motor of a controller and reads its status on demand.
' MotorStatusRegister sends a query built from the motor number through the controller and cleans
' the reply of whitespace and byte 6. It then hands the hex text to MotorStatusRegister for bit
' decoding.
Imports System.Runtime.InteropServices

Namespace Vallerix.BrileLin.Driver
<ComClass(Motor.ClassId, Motor.InterfaceId, Motor.EventsId)> _
Public Class Motor

    Public Const ClassId As String = "005F1AD9-B76E-42f9-A311-E70A1768C409"
    Public Const InterfaceId As String = "590CABD0-B770-48a5-9A63-8B75B0F1A21F"
    Public Const EventsId As String = "AC659E2C-3711-4bd6-B71A-A9F4B8D9B257"
    ''' <summary>
    ''' Set once by the constructor; its integer value is the number used in commands and in
    ''' ToString.
    ''' </summary>
    Private n As MotorsEnum
    Private _controller As Controller

    Public Sub New(ByRef controller As Controller, ByVal motor As MotorsEnum)
        _controller = controller
        n = motor
    End Sub

    Public ReadOnly Property Number() As MotorsEnum
        Get
            Return n
        End Get
    End Property

    Public ReadOnly Property MotorStatusRegister() As MotorStatusRegister
        Get
            Dim response As String

            ' For motor 3 the query text is "#3?".
            response = _controller.Send("#" & CStr(CInt(n)) & "?")
            If response Is Nothing Then Return Nothing

            response = response.Replace(vbCr, "")
            response = response.Replace(vbLf, "")
            response = response.Replace(" ", "")
            response = response.Replace(vbTab, "")
            response = response.Replace(ChrW(6), "")

            ' A cleaned reply of "BOOTSTRAPPROM" yields Nothing instead of a register, just as a
            ' missing reply does.
            If response <> "BOOTSTRAPPROM" Then
                Return New MotorStatusRegister(response)
            End If

            Return Nothing
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return CStr(CInt(n))
    End Function


End Class
End Namespace
