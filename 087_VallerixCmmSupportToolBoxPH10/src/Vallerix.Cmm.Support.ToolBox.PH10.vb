' Drives a Windows Forms service panel for a probe head: it shows ready, active and error
' indicators, lets the user pick A and B target positions on two trackbars in 7.5-unit steps, and
' sends an alignment request to the CMC server. Server events for actual alignment, align status
' and abort update the shared fields _PH10_currentPosition, _PH10_moveActive, _PH10_ready and
' _PH10_status. The periodic dispatch routine reads those fields and redraws the panel through
' PH10Callback_RefreshStatus and RefreshStatus. Handlers are attached in Service_OnLoad, and the
' panel only shows once CommunicationOpened reports a TURBO1-or-later CPU with a configured probe
' head.
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Server.Devices.Interface
Imports System.Globalization

Partial Public Class PH10
    Inherits Vallerix.Cmm.Support.Services.ServiceUI


    ''' <summary>
    ''' Sets up the toolbar button and menu item that open this panel, using the service name as
    ''' their caption, and hides the settings menu item until CommunicationOpened shows it.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.tsb.Image = My.Resources.PH10
        Me.tsb.ImageTransparentColor = System.Drawing.Color.Silver
        Me.tsb.Name = "tsbPH10"
        Me.tsb.Size = New System.Drawing.Size(23, 22)
        Me.tsb.ToolTipText = Me.Service_Name
        Me.tsmi.Image = My.Resources.PH10
        Me.tsmi.ImageTransparentColor = System.Drawing.Color.Silver
        Me.tsmi.Name = "tsmiPH10"
        Me.tsmi.Size = New System.Drawing.Size(157, 22)
        Me.tsmi.Text = Me.Service_Name
        Me.tsmiSettings.Visible = False


    End Sub

    ''' <summary>
    ''' Last alignment reported by the server's ActualAlignment event; the dispatch routine formats
    ''' its A and B values as the displayed actual position.
    ''' </summary>
    Dim _PH10_currentPosition As tAlignment
    ''' <summary>
    ''' True from a successful Move click or an align-start status until a later status, an abort, a
    ''' failed request or a parse error clears it; while true the dispatch routine keeps the Move
    ''' button disabled.
    ''' </summary>
    Dim _PH10_moveActive As Boolean
    Dim _PH10_ready As Boolean
    ''' <summary>
    ''' Last error code from the align-status callback, reused by the abort callback and by every
    ''' dispatch tick to choose which indicators to light.
    ''' </summary>
    Dim _PH10_status As PH_ERROR = CType(9, PH_ERROR)


    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Location = ServiceSettings.Default.Location
        Me.Text = Service_Name

        ' ------------ inizializzo con i valori visualizzati ----------------

        Me.tDesiredPositionA.Text = CDec(Me.tbA.Value * (7.5)).ToString("F1", NumberFormatInfo.InvariantInfo)
        Me.tDesiredPositionB.Text = CDec(Me.tbB.Value * (7.5)).ToString("F1", NumberFormatInfo.InvariantInfo)


    End Sub


    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A user close only hides the panel so it can be shown again later; the location is saved
        ' on every close reason.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
        ServiceSettings.Default.Location = Me.Location
    End Sub

    Private Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        ' Each show or hide resets the move flags, but Open_Communication only does so while the
        ' panel is visible and the controller link is open.
        Close_Communication()
        Open_Communication()

    End Sub


    Private _ControllerCommunicationOpen As Boolean
    ''' <summary>
    ''' Built once so callbacks from other threads can marshal the status refresh onto the UI thread
    ''' with Invoke.
    ''' </summary>
    Private _PH10Callback_RefreshStatusDelegate As New PH10Callback_RefreshStatusDelegate(AddressOf PH10Callback_RefreshStatus)

    Private Sub Controller_CommunicationOpened(ByVal sender As Object, ByVal e As Vallerix.Services.CommunicationOpenedEventArgs)


        ' Controllers older than TURBO1 get no probe head panel at all: the form, toolbar button
        ' and both menu items are hidden.
        If e.CpuType < Vallerix.BrileLin.Driver.PmacTypes.TURBO1 Then
            Me.Hide()
            Me.tsb.Visible = False
            Me.tsmi.Visible = False
            Me.tsmiSettings.Visible = False
        Else
            If TalkCmc.ProbeHead.IsConfigured Then

                Me.tsb.Visible = True
                Me.tsmi.Visible = True
                Me.tsmiSettings.Visible = True

                ' The flag is set only in this branch, so Open_Communication does nothing unless
                ' the CPU is supported and the probe head is configured.
                _ControllerCommunicationOpen = True
                Open_Communication()

            Else

                Me.Hide()
                Me.tsb.Visible = False
                Me.tsmi.Visible = False
                Me.tsmiSettings.Visible = False

            End If
        End If

    End Sub

    Private Sub Controller_CommunicationClosed(ByVal sender As Object, ByVal e As EventArgs)

        _ControllerCommunicationOpen = False
        Close_Communication()

    End Sub

    Private Sub Close_Communication()


    End Sub

    Private Sub Open_Communication()

        If Me.Visible And _ControllerCommunicationOpen Then

            _PH10_moveActive = False
            _PH10_ready = True

        End If

    End Sub

    ' ----------------- callbacks -------------------------
    Private Sub PH10Callback_ActualAlignment(ByVal obj As Server.Devices.Interface.tAlignment)

        ' Only stores the value; the display is updated on the next dispatch tick, not here.
        _PH10_currentPosition = obj

    End Sub

    Private Sub PH10Callback_Aborted(ByVal a As Server.Devices.Interface.CMM_ABORT_STATUS)

        ' An abort ends the move, and the panel is redrawn with the last known error code because
        ' the abort event carries none of its own.
        _PH10_moveActive = False
        _PH10_ready = True

        If Me.InvokeRequired Then

            Me.Invoke(_PH10Callback_RefreshStatusDelegate, _PH10_status)

        Else

            PH10Callback_RefreshStatus(_PH10_status)

        End If

    End Sub

    Private Sub PH10Callback_Status(ByVal s As Server.Devices.Interface.CMM_ALIGN_STATUS, ByVal e As Server.Devices.Interface.PH_ERROR)

        _PH10_status = e

        ' Only the start status counts as moving; any other align status is treated as finished,
        ' so the head is shown ready again.
        If s = CMM_ALIGN_STATUS.CMM_ALIGN_START Then

            _PH10_moveActive = True
            _PH10_ready = False

        Else

            _PH10_moveActive = False
            _PH10_ready = True

        End If

        ' Server events may arrive off the UI thread, so the refresh is marshalled with Invoke
        ' before it touches any controls.
        If Me.InvokeRequired Then

            Me.Invoke(_PH10Callback_RefreshStatusDelegate, e)

        Else

            PH10Callback_RefreshStatus(e)

        End If

    End Sub

    Private Delegate Sub PH10Callback_RefreshStatusDelegate(ByVal status As PH_ERROR)

    ''' <summary>
    ''' Maps an error code to one set of indicator flags; any code not listed is shown as lost
    ''' communication. posA and posB are only passed by the dispatch routine, so callbacks never
    ''' move the trackbars.
    ''' </summary>
    Private Sub PH10Callback_RefreshStatus(ByVal status As PH_ERROR, Optional ByVal posA As String = Nothing, Optional ByVal posB As String = Nothing)

        Select Case status

            Case PH_ERROR.PH_NO_COMMUNICATION, PH_ERROR.COMMAND_UNKNOWN

                RefreshStatus(False, True, False, _PH10_moveActive, False, False, False, posA, posB)

            Case PH_ERROR.NO_ERROR

                RefreshStatus(False, False, _PH10_ready, _PH10_moveActive, False, False, False, posA, posB)


            Case PH_ERROR.DATUM_ERROR

                RefreshStatus(False, False, False, _PH10_moveActive, True, False, False, posA, posB)

            Case PH_ERROR.OBSTRUCT_ERROR

                RefreshStatus(False, False, False, _PH10_moveActive, False, True, False, posA, posB)

            Case PH_ERROR.OVERLOAD_ERROR, PH_ERROR.POSITION_ERROR

                RefreshStatus(False, False, False, _PH10_moveActive, False, False, True, posA, posB)

            Case Else

                RefreshStatus(True, False, False, _PH10_moveActive, False, False, False, posA, posB)

        End Select

    End Sub

    Private Sub RefreshStatus(ByVal noComm As Boolean, ByVal noHead As Boolean, ByVal ready As Boolean, ByVal active As Boolean, ByVal datum As Boolean, ByVal obstruct As Boolean, ByVal overload As Boolean, Optional ByVal Apos As String = Nothing, Optional ByVal Bpos As String = Nothing)

        ' Losing communication or the head clears every indicator and the actual position. The
        ' group caption changes only when the group goes from enabled to disabled, so a later
        ' switch between the two causes keeps the first caption.
        If noComm Or noHead Then

            tHeadReady.Value = 0
            tHeadActive.Value = 0
            tErrorDatum.Value = 0
            tErrorObstruct.Value = 0
            tErrorOverload.Value = 0
            tActualPositionA.Text = Nothing
            tActualPositionB.Text = Nothing

            If Me.gbHeadPresent.Enabled Then

                Me.gbHeadPresent.Enabled = False

                If noComm = True Then

                    gbStatus.Text = "Status: NO HEAD COMMUNICATION"

                Else

                    gbStatus.Text = "Status: NO HEAD PLUGGED"

                End If

            End If

        Else

            If Me.gbHeadPresent.Enabled = False Then

                Me.gbHeadPresent.Enabled = True
                Me.gbStatus.Text = "Status"

            End If

            ' --------------- status -------------------
            If ready Then

                Me.tHeadReady.Value = 1

            Else

                Me.tHeadReady.Value = 0

            End If

            If active Then

                Me.tHeadActive.Value = 1

            Else

                Me.tHeadActive.Value = 0

            End If

            If datum Then

                Me.tErrorDatum.Value = 1

            Else

                Me.tErrorDatum.Value = 0

            End If

            If obstruct Then

                Me.tErrorObstruct.Value = 1

            Else

                Me.tErrorObstruct.Value = 0

            End If

            If overload Then

                Me.tErrorOverload.Value = 1

            Else

                Me.tErrorOverload.Value = 0

            End If


            ' --------------- actual position ----------------

            If (Me.tActualPositionA.Text = Apos) = False And Apos IsNot Nothing Then

                Me.tActualPositionA.Text = Apos

                Apos = System.Math.Round(Val(Apos) / 7.5)

                If CDbl(Apos) < tbA.Minimum Then Apos = tbA.Minimum

                If CDbl(Apos) > tbA.Maximum Then Apos = tbA.Maximum

                tbA.Value = CInt(Apos)

            End If

            If (Me.tActualPositionB.Text = Bpos) = False And Bpos IsNot Nothing Then

                Me.tActualPositionB.Text = Bpos

                Bpos = System.Math.Round(Val(Bpos) / 7.5)

                If CDbl(Bpos) < tbB.Minimum Then Bpos = tbB.Minimum

                If CDbl(Bpos) > tbB.Maximum Then Bpos = tbB.Maximum

                tbB.Value = CInt(Bpos)

            End If

            ' ------------------ move enabled? --------

            If datum Or obstruct Or overload Then

                If Me.bMove.Text <> "Reset" Then

                    Me.bMove.Text = "Reset"

                    Me.tbA.Enabled = False
                    Me.tbB.Enabled = False

                    Apos = Int(Val(Me.tActualPositionA.Text) / 7.5)
                    If CDbl(Apos) < tbA.Minimum Then Apos = tbA.Minimum
                    If CDbl(Apos) > tbA.Maximum Then Apos = tbA.Maximum
                    tbA.Value = CInt(Apos)

                    Bpos = Int(Val(Me.tActualPositionB.Text) / 7.5)
                    If CDbl(Bpos) < tbB.Minimum Then Bpos = tbB.Minimum
                    If CDbl(Bpos) > tbB.Maximum Then Bpos = tbB.Maximum
                    tbB.Value = CInt(Bpos)

                End If

            Else

                If Me.bMove.Text <> "Move" Then

                    Me.bMove.Text = "Move"

                    Me.tbA.Enabled = True
                    Me.tbB.Enabled = True

                End If

            End If

        End If

    End Sub

    ' -------------------------------------------------------------

    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Probe Head"
        End Get
    End Property

    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return 1000
        End Get
    End Property

    Public Overrides Sub Service_OnDispatchThread()

        ' Controller software 30 or later exposes the two head parameters; older versions disable
        ' the group and change its caption only once, on the transition.
        If TalkCmc.SoftwareVersion >= 30 Then

            Dim _PH10_parameters As Double() = TalkCmc.Controller.SendQuery("M2316", "M2317")
            ' Setting Value here can raise ValueChanged, whose handler writes the value back to
            ' the controller.
            Me.txtPpoffDelay.Value = CDec(_PH10_parameters(0))
            Me.txtLockCheckDelay.Value = CDec(_PH10_parameters(1))

            If Me.gbParameters.Enabled = False Then

                Me.gbParameters.Enabled = True
                Me.gbParameters.Text = "Parameters"

            End If

        Else

            If Me.gbParameters.Enabled = True Then

                Me.gbParameters.Enabled = False
                Me.gbParameters.Text = "Parameters: FIRMWARE VERSION NOT SUPPORTED"

            End If

        End If

        ' The Move button stays disabled for the whole move, and so does the display, because the
        ' status is only refreshed while no move is active.
        If _PH10_moveActive Then

            If Me.bMove.Enabled Then Me.bMove.Enabled = False

        Else

            If Me.bMove.Enabled = False Then Me.bMove.Enabled = True

            If TalkCmc.ProbeHead.IsConfigured Then

                ' Positions are formatted with one decimal in invariant culture so RefreshStatus
                ' can compare them with the text boxes and parse them with Val.
                PH10Callback_RefreshStatus(_PH10_status, CDec(_PH10_currentPosition.A).ToString("F1", NumberFormatInfo.InvariantInfo), CDec(_PH10_currentPosition.B).ToString("F1", NumberFormatInfo.InvariantInfo))


            Else

                Me.RefreshStatus(True, False, False, False, False, False, False)

            End If
        End If

    End Sub

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 500
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property

    Protected Overrides Sub Service_OnLoad()

        MyBase.Service_OnLoad()
        ' Server and controller events are wired when the service loads and removed in
        ' Service_OnUnload with the same delegates, so each handler is attached once per load.
        AddHandler CmcServer.o_ActualAlignment, AddressOf PH10Callback_ActualAlignment
        AddHandler CmcServer.o_AlignStatus, AddressOf PH10Callback_Status
        AddHandler CmcServer.o_Aborted, AddressOf PH10Callback_Aborted

        ' TalkCmc.ProbeHead se e' nullo non si agganciano agli eventi, 
        '       OPEN su Me.Visible perche' non sono noti DeviceTable e TalkCmc
        AddHandler TalkCmc.CommunicationOpened, AddressOf Me.Controller_CommunicationOpened
        AddHandler TalkCmc.CommunicationClosed, AddressOf Me.Controller_CommunicationClosed

    End Sub

    Protected Overrides Sub Service_OnUnload()

        MyBase.Service_OnUnload()
        RemoveHandler CmcServer.o_ActualAlignment, AddressOf PH10Callback_ActualAlignment
        RemoveHandler CmcServer.o_AlignStatus, AddressOf PH10Callback_Status
        RemoveHandler CmcServer.o_Aborted, AddressOf PH10Callback_Aborted

        RemoveHandler TalkCmc.CommunicationOpened, AddressOf Me.Controller_CommunicationOpened
        RemoveHandler TalkCmc.CommunicationClosed, AddressOf Me.Controller_CommunicationClosed

    End Sub

    Protected Overrides Sub Service_OnAdvancedUser(ByVal flag As Boolean)

        MyBase.Service_OnAdvancedUser(flag)
        Me.gbPHInput.Visible = flag

        ' Advanced mode shows the raw command group and makes the form and the head group 75
        ' pixels taller each (532 - 457 and 413 - 338).
        If flag Then

            Me.Height = 532
            Me.gbHeadPresent.Height = 413

        Else

            Me.Height = 457
            Me.gbHeadPresent.Height = 338

        End If

        Me.ResumeLayout(True)

    End Sub

    ' --------------- end servizio Service UI --------------

    Private Sub bMove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bMove.Click

        ' The button is disabled at once to block repeated clicks; the dispatch routine enables it
        ' again on its next tick if no move has started.
        Me.bMove.Enabled = False

        If Not _PH10_moveActive Then

            Try

                Dim phAlign As New Server.Devices.Interface.tAlignment

                ' A target that cannot be parsed raises an exception; the Catch block only clears
                ' the move flag, so nothing is sent.
                phAlign.A = Double.Parse(Me.tDesiredPositionA.Text, NumberFormatInfo.InvariantInfo)
                phAlign.B = Double.Parse(Me.tDesiredPositionB.Text, NumberFormatInfo.InvariantInfo)

                ' A rejected request is shown as lost communication; an accepted one lights the
                ' active indicator until the status callbacks report progress.
                If CmcServer.i_AlignTool(phAlign) = RETURN_CODE.CMC_NO_ERROR Then

                    _PH10_moveActive = True
                    RefreshStatus(False, False, False, _PH10_moveActive, False, False, False)

                Else

                    _PH10_moveActive = False
                    RefreshStatus(True, False, False, _PH10_moveActive, False, False, False)

                End If

            Catch

                _PH10_moveActive = False

            End Try

        End If

    End Sub

    Private Sub tbA_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbA.ValueChanged

        ' Each trackbar step is 7.5 position units, e.g. a value of -3 gives "-22.5".
        Me.tDesiredPositionA.Text = CDec(Me.tbA.Value * (7.5)).ToString("F1", NumberFormatInfo.InvariantInfo)

    End Sub

    Private Sub tbB_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbB.ValueChanged

        Me.tDesiredPositionB.Text = CDec(Me.tbB.Value * (7.5)).ToString("F1", NumberFormatInfo.InvariantInfo)

    End Sub

    Private Sub txtPpoffDelay_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPpoffDelay.ValueChanged

        ' Every change, whether made by the user or by the dispatch routine's read, is sent
        ' straight to the controller with no range check here.
        TalkCmc.Controller.SendAssignment("M2316", Me.txtPpoffDelay.Value)

    End Sub

    Private Sub txtLockCheckDelay_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLockCheckDelay.ValueChanged

        TalkCmc.Controller.SendAssignment("M2317", Me.txtLockCheckDelay.Value)

    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click

        ' Passes the raw input and output boxes to the probe head so the advanced-user panel can
        ' exchange commands directly with the head.
        TalkCmc.ProbeHead.Send(Me.tbPHInput.Text, Me.tbPHOutput.Text)

    End Sub

End Class
