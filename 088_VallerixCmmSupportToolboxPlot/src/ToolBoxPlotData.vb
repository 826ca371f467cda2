' Keeps one data-gathering state shared by every status control and shows it on each of them. An
' outside source reports actual states through DataGathering_StateChanged, which updates the
' shared caption, time and progress and raises StateChanged on all registered controls. A button
' click moves a desired state one step ahead. A single background thread, started by the first
' control, polls every 50 ms and, when a step is pending, sets the abort flags and raises
' StateChanging. Gathering and upload loops call the talkDG functions, which feed time and
' progress to the display and report the abort flags; the click, state-report and poll paths guard
' shared state with one lock.
Imports Vallerix.BrileLin.Driver

''' <summary>
''' Plain container of fields describing one plot item; nothing in this class reads it.
''' </summary>
Public Structure DataItemSet
  Public Name As String
  Public Polling_Time As Long
  Public Time As Double
  Public Samples As Integer
  Public SampleRate As Double
  Public PlotType As Integer
  Public Start_Condition As String
  Public Stop_Condition As String
  Public Items() As String
End Structure

Public Delegate Function Plot_GatherAbort() As Boolean
Public Delegate Function Plot_UploadAbort(ByVal progress As Integer) As Boolean

Public Class ToolBoxPlotStatus
  Inherits System.Windows.Forms.UserControl

#Region " Members "

  'Shared members
  Private Shared _state As DataGatheringStates
  ''' <summary>
  ''' Target state the user asked for; compared with _state to decide whether the poll thread should
  ''' advance one step.
  ''' </summary>
  Private Shared _state_desired As DataGatheringStates
  ''' <summary>
  ''' Set when the step after _state reaches the desired state; SetStateDesired clears it once the
  ''' poll thread acts.
  ''' </summary>
  Private Shared _state_change_desired As Boolean
  ''' <summary>
  ''' Last values pushed to the controls, cached so RefreshControls redraws only on change.
  ''' </summary>
  Private Shared _time As Long
  Private Shared _progress As Integer
  Private Shared _text As String

  Private Shared _gather_abort As Boolean
  Private Shared _upload_abort As Boolean

  ''' <summary>
  ''' Each constructed control is added here and receives every refresh and state event.
  ''' </summary>
  Private Shared _instances As New List(Of ToolBoxPlotStatus)

  ''' <summary>
  ''' Recorded only when a click starts from IDLE; for DEFINITION only this control gets
  ''' StateChanging.
  ''' </summary>
  Private Shared _ps As ToolBoxPlotStatus 'last toolboxplotstatus to click

  Public Delegate Sub StartGatherDelegate()

  ''' <summary>
  ''' One poll thread serves all instances; it is created under _state_lock so a second control
  ''' cannot start another.
  ''' </summary>
  Private Shared _pollthread As System.Threading.Thread
  Private Shared _pollstop As Boolean
  Private Shared _state_lock As New Object
  Private Shared _StartGatherDelegate As StartGatherDelegate

  'instance events
  Public Event StateChanging(ByVal sender As Object, ByVal e As StateEventArgs)
  Public Event StateChanged(ByVal sender As Object, ByVal e As StateEventArgs)

#End Region

#Region "constructor / destructor"

  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    _instances.Add(Me)

    SyncLock _state_lock
      If _pollthread Is Nothing Then
        _pollstop = False
        _pollthread = New System.Threading.Thread(AddressOf StatusPollThread)
        _pollthread.Name = "ToolBoxPlotStatus"
        _pollthread.Start()
      End If
    End SyncLock

    ' Add any initialization after the InitializeComponent() call.
  End Sub

#End Region

#Region "properties"
  Public ReadOnly Property State() As DataGatheringStates
    Get
      Return _state
    End Get
  End Property

#End Region

#Region "Methods"

  ''' <summary>
  ''' The UI is refreshed before _state is updated, so SetState still sees the old value and raises
  ''' StateChanged. If the user wanted to go past the new state, and it is neither IDLE nor -1,
  ''' another step is flagged for the poll thread; otherwise the desire falls back to the actual
  ''' state.
  ''' </summary>
  Friend Shared Sub DataGathering_StateChanged(ByVal sender As Object, ByVal e As StateEventArgs)
    SyncLock _state_lock
      If (e.State <> _state) Then
        SetState(e.State, 0, 0)
        _state = e.State
        If (_state_desired > _state) And (_state <> DataGatheringStates.IDLE) And (_state <> -1) Then
          _state_change_desired = True
        Else
          _state_desired = _state
        End If
      End If 'e.state <> _state
    End SyncLock
  End Sub


  ''' <summary>
  ''' Maps a state to a button caption and display values; DEFINITION also clears both abort flags.
  ''' An unknown state resets _state to IDLE and recurses once with IDLE. StateChanged fires on all
  ''' controls only when ds differs from the stored _state.
  ''' </summary>
  Private Shared Sub SetState(ByVal ds As DataGatheringStates, ByVal time As Long, ByVal progress As Integer)
    Select Case ds
      Case DataGatheringStates.CONTINUOS_MODE
        RefreshControls("Stop", 0, 0)
      Case DataGatheringStates.IDLE
        RefreshControls("Start", 0, 0)
      Case DataGatheringStates.DEFINITION
        RefreshControls("Stop", 0, 0)
        _gather_abort = False
        _upload_abort = False
      Case DataGatheringStates.WAIT
        RefreshControls("Stop", 0, 0)
      Case DataGatheringStates.STARTED 'Gathering
        RefreshControls("Stop", time, progress)
      Case DataGatheringStates.STOPPED
        RefreshControls("Cancel", 0, 0)
      Case DataGatheringStates.UPLOAD, DataGatheringStates.Uploading 'Uploading
        RefreshControls("Cancel", 0, progress)
      Case DataGatheringStates.UPLOADED
        RefreshControls("Cancel", 0, 0)
      Case Else
        _state = DataGatheringStates.IDLE
        SetState(DataGatheringStates.IDLE, 0, 0)
    End Select
    If (ds <> _state) Then
      For Each tpds As ToolBoxPlotStatus In _instances
        tpds.RaiseStateChanged(ds)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Redraws the elapsed time for the current state and reports the gather abort flag without
  ''' clearing it.
  ''' </summary>
  Friend Shared Function talkDG_GatherAbort(ByVal time As Long) As Boolean
    SetState(_state, time, 0)
    Dim result As Boolean
    If _gather_abort Or result Then Return True
    Return False

  End Function

  ''' <summary>
  ''' Redraws upload progress; the flag is cleared once reported, so one abort request yields one
  ''' True.
  ''' </summary>
  Friend Shared Function talkDG_UploadAbort(ByVal progress As Integer) As Boolean
    SetState(_state, 0, progress)
    Dim result As Boolean
    If _upload_abort Or result Then
      _upload_abort = False
      Return True
    Else
      Return False
    End If
  End Function

  Private Shared Sub RefreshControls(ByVal text As String, ByVal time As Long, ByVal progress As Integer)
    If _text <> text Or _time <> time Or _progress <> progress Then
      _text = text
      _time = time
      _progress = progress
      For Each si As ToolBoxPlotStatus In _instances
        si.RefreshControl(text, time, progress)
      Next
    End If
  End Sub

  Private Delegate Sub RefreshControlDelegate(ByVal text As String, ByVal time As Long, ByVal progress As Integer)
  Private _RefreshControlDelegate As New RefreshControlDelegate(AddressOf RefreshControl)
  ''' <summary>
  ''' Hops to the UI thread with BeginInvoke when called from the poll or gathering thread; hidden
  ''' controls are skipped. Visibility and labels use the shared cached values, e.g. _time 2500
  ''' shows 2.50 s, while the progress bar uses the argument.
  ''' </summary>
  Private Sub RefreshControl(ByVal text As String, ByVal time As Long, ByVal progress As Integer)
    If Me.InvokeRequired Then
      BeginInvoke(_RefreshControlDelegate, text, time, progress)
    Else
      If Me.Visible Then
        bStart.Text = text
        If _time = 0 Then
          lGatherTime.Visible = False
        Else
          lGatherTime.Visible = True
        End If
        lGatherTime.Text = Format(_time / 1000, "f2") & " s"
        If _progress = 0 Then
          pb.Visible = False
          lProgress.Visible = False
        Else
          pb.Visible = True
          lProgress.Visible = True
        End If
        pb.Value = progress
        lProgress.Text = Format(_progress, "f0") & " %"
      End If
    End If
  End Sub

  Private Sub bStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bStart.Click
    ChangeStateDesired()
  End Sub

  Public Sub ChangeStateDesired()
    SyncLock _state_lock
      ' The desired state steps one ahead in a cycle of eight values, so 7 wraps to 0.
      Dim nstate As DataGatheringStates = (_state_desired + 1) Mod 8

      ' Advance only if the new target lies past the actual state. E.g. desired 2, state 2: 3 > 2,
      ' so desired becomes 3 and, since (2 + 1) Mod 8 is also 3, the step is flagged at once. From
      ' 7 the target wraps to 0, which is above no state, so the desire resets.
      If nstate > _state Then
        If _state_desired = DataGatheringStates.IDLE Then
          _ps = Me
        End If
        _state_desired = nstate
        nstate = (_state + 1) Mod 8
        If nstate = _state_desired Then
          _state_change_desired = True
        End If
      Else
        _state_desired = _state
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' Each 50 ms pass takes at most one step, from _state to the next value, and only while a step
  ''' is flagged.
  ''' </summary>
  Friend Shared Sub StatusPollThread()
    Do 'until pollstop
      SyncLock _state_lock
        If _state_change_desired Then
          SetStateDesired((_state + 1) Mod 8)
        End If
      End SyncLock
      System.Threading.Thread.Sleep(50)
    Loop Until _pollstop
  End Sub


  ''' <summary>
  ''' Runs under _state_lock from the poll thread. Leaving WAIT, STARTED or CONTINUOS_MODE sets the
  ''' gather abort flag; leaving STOPPED or an upload state sets the upload flag. Entering
  ''' DEFINITION notifies only the control that started the cycle, then runs the start callback;
  ''' other steps notify every control.
  ''' </summary>
  Private Shared Sub SetStateDesired(ByVal newstate As DataGatheringStates)
    _state_change_desired = False
    If (newstate <> _state) Then
      If _state = DataGatheringStates.WAIT Or _state = DataGatheringStates.STARTED Then
        _gather_abort = True
      ElseIf _state = DataGatheringStates.STOPPED Or _state = DataGatheringStates.UPLOAD Or _state = DataGatheringStates.Uploading Then
        _upload_abort = True
      ElseIf _state = DataGatheringStates.CONTINUOS_MODE Then
        _gather_abort = True
      Else
        _gather_abort = False
        _upload_abort = False
      End If
      If newstate = DataGatheringStates.DEFINITION Then
        ' With no recorded control, DEFINITION raises nothing and the callback is skipped.
        If _ps IsNot Nothing Then
          _ps.RaiseStateChanging(newstate)
          _ps = Nothing
          If _StartGatherDelegate IsNot Nothing Then
            _StartGatherDelegate.Invoke()
          End If
        End If
      Else
        For Each tpds As ToolBoxPlotStatus In _instances
          tpds.RaiseStateChanging(newstate)
        Next
      End If
    Else
      ' No step is needed, so both abort flags are cleared.
      _gather_abort = False
      _upload_abort = False
    End If 'newstate <> _state
  End Sub

  'set/getter for gatherabortflag and gatheruploadabortflag
  Friend Shared Property GatherAbortFlag() As Boolean
    Get
      Return _gather_abort
    End Get
    Set(ByVal Value As Boolean)
      _gather_abort = Value
    End Set
  End Property

  ''' <summary>
  ''' Lets other code read or set the upload flag directly, outside the lock.
  ''' </summary>
  Friend Shared Property GatherUploadAbortFlag() As Boolean
    Get
      Return _upload_abort
    End Get
    Set(ByVal Value As Boolean)
      _upload_abort = Value
    End Set
  End Property

  ''' <summary>
  ''' Callback run when a click-started cycle reaches DEFINITION.
  ''' </summary>
  Friend Shared Property GatherStartCallBack() As StartGatherDelegate
    Get
      Return _StartGatherDelegate
    End Get
    Set(ByVal value As StartGatherDelegate)
      _StartGatherDelegate = value
    End Set
  End Property

#End Region

#Region "Event trigger"

  ''' <summary>
  ''' Events run on the calling thread; StateChanging comes from the poll thread, StateChanged from
  ''' whichever thread reports the state.
  ''' </summary>
  Protected Sub RaiseStateChanging(ByVal state As DataGatheringStates)
    RaiseEvent StateChanging(Me, New StateEventArgs(state))
  End Sub

  Protected Sub RaiseStateChanged(ByVal state As DataGatheringStates)
    RaiseEvent StateChanged(Me, New StateEventArgs(state))
  End Sub

#End Region

End Class
