' Wizard page for encoder input/output settings that asks for neither motor selection nor mode
' controls and does no dispatch-thread work. Its visibility check reads the drive parameter
' dictionary, shows or hides the ABC signal group box based on the encoder-type value, and always
' reports the page as visible.
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Services

Public Class WizzardIoExe
    Inherits WizzContent
    ''' <summary>
    ''' Shared so the key can be read without an instance; the Key property returns this same value
    ''' as an Integer.
    ''' </summary>
    Public Shared ClassKey As WizzardKeys = WizzardKeys.WIZZKEY_ENCODER_IO

#Region "Interface"
    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property
    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Encoder I/O"
        End Get
    End Property
    Public Overrides ReadOnly Property IsModeControlsNeeded() As ModeControls
        Get
            Return ModeControls.None ' 083's ModeControls holds no EXE armed/running/ready control
        End Get
    End Property
    Public Overrides Sub OnDispatch_Thread()
    End Sub
    Public Overrides Function OnIsVisible(ByVal variables As Dictionary(Of String, String)) As Boolean
        Const ENCODER_TYPE As String = "P1020"
        Const MAX_ENCODER_CHANNELS As String = "4"
        Const SSI_BUS_NUMBER As String = "P360" 'Buscontroller Resource Nummer P360
        Const SSI_BUS_CHANNEL As String = "0" '0 --> EXE Channel 1, 1--> EXE Channel 2
        Const SSI_BUS_DRIVE_TYPE As String = "P996"
        Const TARGET_EXE_ID As String = "0"

        ' Stays False when P1020 is missing, so the ABC group box is hidden in that case.
        Dim IsABC As Boolean
        If variables.ContainsKey(ENCODER_TYPE) Then
            ' Both operands are converted to numbers, so this is a numeric comparison rather than a text one.
            If (Val(variables.Item(ENCODER_TYPE)) >= Val(MAX_ENCODER_CHANNELS)) Then
                ' Example: a P1020 of "4" or "6" gives 4 or 6, which is at least 4, so the group
                ' is shown; "2", or text that Val reads as 0, hides it.
                IsABC = True
            Else
                IsABC = False
            End If
        End If
        gbABCsignals.Visible = IsABC

        If variables.ContainsKey(SSI_BUS_NUMBER) Then
            Dim isConstantBus As Boolean
            Dim ssinr As String = variables.Item(SSI_BUS_NUMBER)

            If (ssinr > SSI_BUS_CHANNEL) Then
                'Constant buscontroller 
                isConstantBus = True
            ElseIf variables.ContainsKey(SSI_BUS_DRIVE_TYPE) Then
                Dim bussystem As String = variables.Item(SSI_BUS_DRIVE_TYPE)
                If (bussystem > TARGET_EXE_ID) Then
                    'Constant buscontroller
                    isConstantBus = True
                Else
                    'VARIABLE buscontroller
                    isConstantBus = False
                End If
            End If
        End If
        ' Returns True on every path, so the page itself never hides; the parameters only change
        ' which controls it shows.
        Return True
    End Function
#End Region
End Class
