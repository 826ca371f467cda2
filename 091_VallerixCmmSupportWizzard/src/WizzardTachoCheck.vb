' Provides the wizard page for checking a tacho-driven motor. OnIsVisible decides from the
' collected controller parameters whether the page is offered. MotorSelected runs on each axis
' choice: on firmware above 30 it reads that axis's P3x15 flag to enable or disable the page, then
' sends the axis-select command. The move button sends a speed of zero and then a NAK character to
' start motion.
Imports System.Windows.Forms
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.BrileLin.Driver

Public Class WizzardTachoCheck
    Inherits WizzContent

    Public Shared ClassKey As Wizzard.WizzardKeys = Wizzard.WizzardKeys.WIZZKEY_TACHO_MOTOR_CHECK

#Region "Base"
#Region "Motor selection"

    Protected Overrides Sub MotorSelected()
        Dim strSend As String
        ' The P3x15 query runs only when SWVer exceeds 30. Otherwise Enabled keeps its previous
        ' value.
        If (SWVer > 30) Then

            ' read P3x15
            Dim def As String
            Dim val As Integer

            ' Builds the parameter name from the axis number. For pAxis 2 this gives "P" & "32" &
            ' "15" = "P3215", the same name OnIsVisible checks for channel 2.
            def = "P" + CStr(30 + pAxis) + "15"

            val = TalkCmc.Controller.SendQueryInt(def)
            ' Any nonzero reply enables the page, and zero disables it.
            If (val <> 0) Then
                Enabled = True
            Else
                Enabled = False
            End If
        End If

        ' Sent whatever the firmware version. For example, pAxis 3 sends "#3".
        strSend = "#" + CStr(pAxis)

        TalkCmc.Controller.Send(strSend)
    End Sub

#End Region

    Public Overrides ReadOnly Property IsMotorSelectionNeeded() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As Integer
        Get
            Return ClassKey
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Tacho Motor Check"
        End Get
    End Property

    Public Overrides Function OnIsVisible(ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As Boolean
        Const channel_aktiv As String = "P1020", _
              channel1_is_tacho As String = "P3115", _
              channel2_is_tacho As String = "P3215", _
              channel3_is_tacho As String = "P3315", _
              channel4_is_tacho As String = "P3415", _
              action_ref1 As String = "3"

        ' With no P1020 entry the page is always hidden.
        If (variables.ContainsKey(channel_aktiv)) Then
            ' Val parses the text, so a P1020 of 3 or less shows the page. Unparsable text gives 0
            ' and also shows it. Values above 3 fall through to the per-channel flags.
            If (Val(variables.Item(channel_aktiv)) <= Val(action_ref1)) Then
                Return True
            End If
            If (variables.ContainsKey(channel1_is_tacho)) Then
                ' Only the exact string "1" counts, so "01" or " 1" do not show the page.
                If (variables.Item(channel1_is_tacho) = "1") Then
                    Return True
                End If
            End If
            If (variables.ContainsKey(channel2_is_tacho)) Then
                If (variables.Item(channel2_is_tacho) = "1") Then
                    Return True
                End If
            End If
            If (variables.ContainsKey(channel3_is_tacho)) Then
                If (variables.Item(channel3_is_tacho) = "1") Then
                    Return True
                End If
            End If
            If (variables.ContainsKey(channel4_is_tacho)) Then
                If (variables.Item(channel4_is_tacho) = "1") Then
                    Return True
                End If
            End If
        End If


        ' Reached when P1020 is missing, or when it is above 3 and no channel flag equals "1".
        Return False

    End Function

#End Region
#Region "Control"

    Private Sub cmdMove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMove.Click

        ' set speed to 0
        TalkCmc.Controller.Send("O0")

        ' Blocks the UI thread for half a second between the speed command and the start
        ' character.
        System.Threading.Thread.Sleep(500)

        ' start movement

        TalkCmc.Controller.Send(Chr(21)) ' NAK (Ctrl-U); 030's CtrlChars lists no U
    End Sub

#End Region


End Class
