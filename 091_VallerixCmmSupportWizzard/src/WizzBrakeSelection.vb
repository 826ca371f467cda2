' Lets the user pick which IO signal acts as a motor's brake, set its invert flag and set its
' delay, and turns that choice into assignment strings for the controller. ReLoad fills the list
' from the configured brake names. SetMotor then selects the stored entry for one motor, so ReLoad
' must run first. As the controls change, the selected index and the delay are written to
' per-motor settings. The invert checkbox reads and writes the controller directly through the
' shared Cmc service.
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Driver.Devices.IO
Imports Vallerix.Services

Public Class WizzBrakeSelection

    Private _motor As CmcMotors
    ''' <summary>
    ''' Shared, so the service lookup in TalkCmc runs once and serves every instance.
    ''' </summary>
    Private Shared _talkCmc As Cmc

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        AddHandler Me.nupBrakeDelay.ValueChanged, AddressOf Me.nupBrakeDelay_ValueChanged

    End Sub

    Public Sub ReLoad()
        ' Handlers are removed before clearing, so the reset to -1 is not saved as the motor's
        ' brake selection; the list is only non-empty after an earlier load.
        If cbBrakeSelection.Items.Count > 0 Then
            RemoveHandler cbBrakeSelection.SelectedIndexChanged, AddressOf cbBrakeSelection_SelectedIndexChanged
            RemoveHandler cbInvert.Click, AddressOf cbInvert_Cliked
            cbBrakeSelection.SelectedIndex = -1
            cbBrakeSelection.Items.Clear()
        End If
        Dim brakeItem As BrakeItem
        Dim ioItem As IItem
        For Each name As String In ServiceSettings.Default.BrakeNames
            ioItem = CType(TalkCmc.IOs, IOs).IO(name)
            If Not ioItem Is Nothing Then
                brakeItem = New BrakeItem(ioItem.NameSignal, ioItem.ValueHwVariable, ioItem.ValueSwVariable, ioItem.InvertSwVariable)
                cbBrakeSelection.Items.Add(brakeItem)
            Else
                ' Placeholder for a name that has no IO, so list positions stay aligned with
                ' BrakeNames and stored indices still point at the right entry.
                brakeItem = New BrakeItem("", "", "", "")
                cbBrakeSelection.Items.Add(brakeItem)
            End If
        Next
        ' Selected before the handlers are attached, so this default is not written to the
        ' settings.
        cbBrakeSelection.SelectedIndex = 0
        AddHandler cbBrakeSelection.SelectedIndexChanged, AddressOf cbBrakeSelection_SelectedIndexChanged
        AddHandler cbInvert.Click, AddressOf cbInvert_Cliked
    End Sub

    Protected ReadOnly Property TalkCmc() As Cmc
        Get
            If _talkCmc Is Nothing Then
                _talkCmc = DirectCast(Service.Service_GetRunningService(GetType(Cmc)), Cmc)
            End If
            Return _talkCmc
        End Get
    End Property

    Public Sub SetMotor(ByVal motor As CmcMotors)
        _motor = motor
        Select Case _motor
            ' Brake controls are enabled for motors ordered at or below CmcMotors.V, and for
            ' CmcMotors.A.
            Case Is <= CmcMotors.V, CmcMotors.A
                gbBrake.Enabled = True
            Case Else
                gbBrake.Enabled = False
        End Select
        ' _motor is set first so that the change handler, if attached, stores the index in this
        ' motor's slot.
        cbBrakeSelection.SelectedIndex = ServiceSettings.Default.BrakeSelection(_motor)
        RefreshInvert()
        nupBrakeDelay.Value = CDec(BrakeDelay)
    End Sub

    Private Sub RefreshInvert()
        Dim Invert As String = BrakeInvert
        Select Case Invert
            Case ""
                cbInvert.Checked = False
                cbInvert.Enabled = False
            Case Else
                ' Checked only when the controller answers exactly 1 for the invert variable.
                cbInvert.Checked = CBool(IIf(TalkCmc.Controller.SendQuery(Invert) = 1.0, True, False))
                cbInvert.Enabled = True
        End Select
    End Sub

    Private Sub cbBrakeSelection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ServiceSettings.Default.BrakeSelection(_motor) = cbBrakeSelection.SelectedIndex
        RefreshInvert()
    End Sub

    Private Sub cbInvert_Cliked(ByVal sender As Object, ByVal e As EventArgs)
        With TalkCmc.Controller
            .SendAssignment(BrakeInvert, IIf(cbInvert.Checked, 1, 0))
        End With
    End Sub

    Private Sub nupBrakeDelay_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        BrakeDelay = CDbl(nupBrakeDelay.Value)
    End Sub

    Public ReadOnly Property BrakeRelease() As String
        Get
            If Not cbBrakeSelection.SelectedItem Is Nothing Then
                Dim BrakeItem As BrakeItem = DirectCast(cbBrakeSelection.SelectedItem, BrakeItem)
                With BrakeItem
                    If .SwVariable <> "" Then
                        Return .SwVariable & "=" & "0"
                    ' A software variable wins, then a hardware variable with its invert
                    ' expression, then a bare hardware variable; for example, SwVariable "S" gives
                    ' "S=0".
                    ElseIf .HwVariable <> "" And .Invert <> "" Then
                        Return .HwVariable & "=" & .Invert
                    ElseIf .HwVariable <> "" Then
                        Return .HwVariable & "=" & "0"
                    Else
                        Return ""
                    End If
                End With
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property BrakeClose() As String
        Get
            If Not cbBrakeSelection.SelectedItem Is Nothing Then
                Dim BrakeItem As BrakeItem = DirectCast(cbBrakeSelection.SelectedItem, BrakeItem)
                With BrakeItem
                    If .SwVariable <> "" Then
                        Return .SwVariable & "=" & "1"
                    ElseIf .HwVariable <> "" And .Invert <> "" Then
                        ' Close appends ^1 to the invert value, where release assigns it
                        ' unchanged: HwVariable "H" and Invert "I" give "H=I^1" here and "H=I" in
                        ' BrakeRelease.
                        Return .HwVariable & "=" & .Invert & "^1"
                    ElseIf .HwVariable <> "" Then
                        Return .HwVariable & "=" & "1"
                    Else
                        Return ""
                    End If
                End With
            Else
                Return ""
            End If
        End Get
    End Property
    Public Property BrakeDelay() As Double
        Get
            Return ServiceSettings.Default.BrakeDelay(_motor)
        End Get
        Set(ByVal value As Double)
            ServiceSettings.Default.BrakeDelay(_motor) = value
        End Set
    End Property
    Public ReadOnly Property BrakeInvert() As String
        Get
            If Not cbBrakeSelection.SelectedItem Is Nothing Then
                Dim BrakeItem As BrakeItem = DirectCast(cbBrakeSelection.SelectedItem, BrakeItem)
                Return BrakeItem.Invert
            Else
                Return ""
            End If
        End Get
    End Property

End Class
