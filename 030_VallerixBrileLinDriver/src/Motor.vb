''' <summary>
''' Pairs a motor number with its controller and reads that motor's status on request. Each read of
''' MotorStatusRegister sends new commands through the controller and picks the command set by the
''' controller's CPU type. It strips the replies of whitespace and control characters and passes
''' them to MotorStatusRegisterPpmac or MotorStatusRegisterTurbo, both behind IMotorStatusRegister.
''' A missing reply, or the boot reply on the non-PPMAC path, gives Nothing, so callers must check
''' the result before using it.
''' </summary>
Public Class Motor
    Private n As MotorsEnum
    Private _controller As Controller

    Sub New(ByRef controller As Controller, _
            ByVal motor As MotorsEnum)
        _controller = controller
        n = motor
    End Sub

    Public ReadOnly Property Number() As MotorsEnum
        Get
            Return n
        End Get
    End Property

    Public ReadOnly Property MotorStatusRegister() As IMotorStatusRegister
        Get
            Dim sret As String
            If _controller.CpuType = PmacTypes.PPMAC Then
                ' Motor 3 sends "I300"; its reply becomes the activation value that
                ' MotorStatusRegisterPpmac reads.
                Dim sIxx00 As String = _controller.Send("I" & CInt(n) & "00")
                If sIxx00 Is Nothing Then Return Nothing
                sIxx00 = sIxx00.Replace(vbCr, "")
                sIxx00 = sIxx00.Replace(vbLf, "")
                ' Spaces, tabs, line breaks and the Chr(6) character are removed so that
                ' Convert.ToInt32 sees a bare number.
                sIxx00 = sIxx00.Replace(" ", "")
                sIxx00 = sIxx00.Replace(vbTab, "")
                sIxx00 = sIxx00.Replace(Chr(&H6), "")

                ' Any PhaseFindingStep above zero is reported later as an active phasing search.
                Dim phaseFindingEnabled As Boolean = IIf( _
                                                _controller.SendQuery("Motor[" & _
                                                    CInt(n) & "].PhaseFindingStep") > 0.0, True, False)

                sret = _controller.Send("#" & CInt(n) & "?")
                If sret Is Nothing Then Return Nothing
                sret = sret.Replace(vbCr, "")
                sret = sret.Replace(vbLf, "")
                sret = sret.Replace(" ", "")
                sret = sret.Replace(vbTab, "")
                sret = sret.Replace(Chr(&H6), "")
                ' "$" is also removed because Convert.ToUInt64 parses the status reply as plain
                ' hex digits.
                sret = sret.Replace("$", "")

                Return New MotorStatusRegisterPpmac(sret, sIxx00, phaseFindingEnabled)
            Else
                sret = _controller.Send("#" & CInt(n) & "?")
                If sret Is Nothing Then Return Nothing
                sret = sret.Replace(vbCr, "")
                sret = sret.Replace(vbLf, "")
                sret = sret.Replace(" ", "")
                sret = sret.Replace(vbTab, "")
                sret = sret.Replace(Chr(&H6), "")

                ' This reply is treated as no status and gives Nothing instead of being parsed as
                ' hex.
                If sret = "BOOTSTRAPPROM" Then
                    Return Nothing
                Else
                    Return New MotorStatusRegisterTurbo(sret)
                End If
            End If
        End Get
    End Property

    Overrides Function ToString() As String
        ' Returns the motor number, converted to text implicitly.
        Return CInt(n)
    End Function


End Class
