' Drives a controller's data-gathering feature for the selected DataItemSet: it sets which sources
' are sampled and how often, starts and watches a gather, uploads the buffer and turns it into
' per-item series, then reports back through callbacks. A public Gather call stores its arguments
' in the gthread_ fields and runs GatherStateMachine on a worker thread. That thread walks from
' DEFINITION (Define, DefineGather) through Start, STOPPED, Upload (UploadData, then ProcessData
' or ProcessDataValues) to UPLOADED, raising StateChanged at each step. Every controller command
' branches on CpuType: one path for PPMAC, one for types above PMACUL, and one for the rest. The
' dgis and dmis dictionaries, _singleshot and the wthread_ fields are shared by these methods and
' their helper threads, and are filled and read in that order.
Imports Vallerix.Services
Imports System.Threading
Imports Vallerix.BrileLin.Client

''' <summary>
''' A Service whose only dependency is the Controller handed to Service_OnServiceLoaded. Every
''' member that talks to hardware dereferences _controller, so nothing may be called before that
''' service has loaded.
''' </summary>
Public Class DataGathering
    Inherits Service

    Public Sub New(ByVal parentID As Integer)
        MyBase.New(parentID)
    End Sub

    ''' <summary>
    ''' Set only by Service_OnServiceLoaded and used for every query and command below.
    ''' </summary>
    Private _controller As Controller

    ''' <summary>
    ''' Gather period in servo cycles. It is read and written as a controller variable whose name
    ''' depends on CpuType, so the value lives on the controller rather than in this class.
    ''' </summary>
    Private Property Period() As Integer
        Get
            If _controller.CpuType = PmacTypes.PPMAC Then
                Return _controller.SendQuery("Gather.Period")
            ElseIf _controller.CpuType > PmacTypes.PMACUL Then
                Return _controller.SendQuery("I5049")
            Else
                Return _controller.SendQuery("I19")
            End If
        End Get
        Set(ByVal value As Integer)
            ' Continuous (single-shot) mode always writes 0, whatever was passed in. Otherwise the
            ' value is held to 1..&H7FFFFF for negatives and overlarge values: -5 becomes 1 and
            ' &H900000 becomes &H7FFFFF. A zero is passed through unchanged.
            If _singleshot Then
                value = 0
            Else
                If value > &H7FFFFF Then
                    value = &H7FFFFF
                End If
                If value < 0 Then
                    value = 1
                End If
            End If
            If _controller.CpuType = PmacTypes.PPMAC Then
                _controller.SendAssignment("Gather.Period", value)
            ElseIf _controller.CpuType > PmacTypes.PMACUL Then
                _controller.SendAssignment("I5049", value)
            Else
                _controller.SendAssignment("I19", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' First selection word. On PPMAC, DefineGather writes the item count here; on the other types
    ''' it writes a bit mask with one bit per source.
    ''' </summary>
    Private Property SelectionMask1() As Integer
        Get
            If _controller.CpuType = PmacTypes.PPMAC Then
                Return _controller.SendQuery("Gather.Items")
            ElseIf _controller.CpuType > PmacTypes.PMACUL Then
                Return _controller.SendQuery("I5050")
            Else
                Return _controller.SendQuery("I20")
            End If
        End Get
        Set(ByVal value As Integer)
            If _controller.CpuType = PmacTypes.PPMAC Then
                _controller.SendAssignment("Gather.Items", value)
            ElseIf _controller.CpuType > PmacTypes.PMACUL Then
                _controller.SendAssignment("I5050", value)
            Else
                _controller.SendAssignment("I20", value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Second selection word, used only when CpuType is above PMACUL and more than 24 sources are
    ''' gathered. Reads return 0 on the other types, and writes are dropped there.
    ''' </summary>
    Private Property SelectionMask2() As Integer
        Get
            If _controller.CpuType = PmacTypes.PPMAC Then
                Return 0
            ElseIf _controller.CpuType > PmacTypes.PMACUL Then
                Return _controller.SendQuery("I5051")
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If Not _controller.CpuType = PmacTypes.PPMAC Then
                If _controller.CpuType > PmacTypes.PMACUL Then
                    _controller.SendAssignment("I5051", value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The set being gathered. It is reached through DataItemSetSelected so that the change
    ''' handlers are moved along with it.
    ''' </summary>
    Private _dataItemSetSelected As DataItemSet

    ''' <summary>
    ''' Raised before the swap, with the outgoing set (possibly Nothing) in the event args.
    ''' </summary>
    Public Event DataItemSetSelected_Changing(ByVal sender As Object, ByVal e As DataItemSetEventArgs)
    ''' <summary>
    ''' Selects a set by its name in the shared DataItemSet.DataItemSets table. Nothing clears the
    ''' selection. An unknown name is ignored, so the current selection stays as it was.
    ''' </summary>
    Public Property DataItemSetSelectedName() As String
        Get
            If _dataItemSetSelected Is Nothing Then Return Nothing
            Return _dataItemSetSelected.Name
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                DataItemSetSelected = Nothing
            Else
                If DataItemSet.DataItemSets.ContainsKey(value) Then
                    DataItemSetSelected = DataItemSet.DataItemSets(value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raised after the swap, with the new set (possibly Nothing).
    ''' </summary>
    Public Event DataItemSetSelected_Changed(ByVal sender As Object, ByVal e As DataItemSetEventArgs)
    Public Property DataItemSetSelected() As DataItemSet
        Get
            Return _dataItemSetSelected
        End Get
        Set(ByVal value As DataItemSet)
            ' Assigning the set that is already selected does nothing: no events, no handler
            ' changes.
            If Not _dataItemSetSelected Is value Then
                ' The six change handlers are detached from the old set before the new one is
                ' stored. Without this, edits to a set that is no longer selected would still mark
                ' the gather definition as changed, and each reselection would stack duplicate
                ' handlers.
                If Not _dataItemSetSelected Is Nothing Then
                    RemoveHandler _dataItemSetSelected.PlotType_Changed, AddressOf ForceGatherDefine
                    RemoveHandler _dataItemSetSelected.Time_Changed, AddressOf ForceGatherDefine
                    RemoveHandler _dataItemSetSelected.Samples_Changed, AddressOf ForceGatherDefine
                    RemoveHandler _dataItemSetSelected.SampleRate_Changed, AddressOf ForceGatherDefine
                    RemoveHandler _dataItemSetSelected.StartCondition_Changed, AddressOf ForceGatherDefine
                    RemoveHandler _dataItemSetSelected.StopCondition_Changed, AddressOf ForceGatherDefine
                End If
                RaiseEvent DataItemSetSelected_Changing(Me, New DataItemSetEventArgs(_dataItemSetSelected))
                _dataItemSetSelected = value
                If Not _dataItemSetSelected Is Nothing Then
                    AddHandler _dataItemSetSelected.PlotType_Changed, AddressOf ForceGatherDefine
                    AddHandler _dataItemSetSelected.Time_Changed, AddressOf ForceGatherDefine
                    AddHandler _dataItemSetSelected.Samples_Changed, AddressOf ForceGatherDefine
                    AddHandler _dataItemSetSelected.SampleRate_Changed, AddressOf ForceGatherDefine
                    AddHandler _dataItemSetSelected.StartCondition_Changed, AddressOf ForceGatherDefine
                    AddHandler _dataItemSetSelected.StopCondition_Changed, AddressOf ForceGatherDefine
                End If

                RaiseEvent DataItemSetSelected_Changed(Me, New DataItemSetEventArgs(_dataItemSetSelected))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shared handler for every definition-related change event of the selected set. It only raises
    ''' _define_changes, which Define clears once DefineGather has run.
    ''' </summary>
    Private Sub ForceGatherDefine(ByVal sender As Object, ByVal e As System.EventArgs)
        _define_changes = True
    End Sub

    ''' <summary>
    ''' True while the plot type is CONTINUOUS_MODE. In that mode the state machine repeats short
    ''' one-sample gathers instead of one long gather. Define sets it; Gather clears it first; error
    ''' paths in Start, Upload and UploadData clear it to drop out of the continuous loop.
    ''' </summary>
    Private _singleshot As Boolean

    ''' <summary>
    ''' Normalises the selected set's timing fields for its plot type, then programs the controller
    ''' through DefineGather. It assumes a set is selected, because _dataItemSetSelected is
    ''' dereferenced without a check.
    ''' </summary>
    Private Function Define() As Boolean

        If _dataItemSetSelected.PlotType = PlotTypes.CONTINUOUS_MODE Then
            _singleshot = True
        Else
            _singleshot = False
        End If
        ' TRIGGERED_MODE zeroes Time and Samples. A zero Time disables the elapsed-time stop in
        ' Start, and on PPMAC a zero Samples makes Start ask for the controller's full MaxLines.
        If _dataItemSetSelected.PlotType = PlotTypes.TRIGGERED_MODE Then
            _dataItemSetSelected.Time = 0
            _dataItemSetSelected.Samples = 0
        ElseIf _dataItemSetSelected.PlotType = PlotTypes.FIXED_SAMPLE_RATE Then
            _dataItemSetSelected.Time = 0
        ElseIf _dataItemSetSelected.PlotType = PlotTypes.FIXED_TIME Then
            _dataItemSetSelected.SampleRate = 0
            If _dataItemSetSelected.Time = 0 Then
                _dataItemSetSelected.Time = 1000
            End If
            If _dataItemSetSelected.Samples = 0 Then
                _dataItemSetSelected.Samples = 1024
            End If
        End If

        ' The series name is the per-run name set by Gather, so each run's data is stored under
        ' its own key in every item.
        Dim ret As Boolean = DefineGather(gthread_plot_name)

        _define_changes = False
        Return ret

    End Function

    ''' <summary>
    ''' Set by the state machine when a continuous-mode cycle is due; cleared when that cycle
    ''' starts.
    ''' </summary>
    Private _gather_flag As Boolean
    ''' <summary>
    ''' Held by Gather while it replaces the worker, and by GatherStateMachine for its whole run, so
    ''' only one state machine works at a time.
    ''' </summary>
    Private _gather_lock As New Object
    Private _define_changes As Boolean
    ''' <summary>
    ''' Stops the acquisition loop in Start and the continuous loop. Gather raises it outside the
    ''' lock so a running state machine can finish and release _gather_lock.
    ''' </summary>
    Private _gather_cancel As Boolean
    ''' <summary>
    ''' Skips or stops the upload. The UploadAbort callback can raise it through its return value.
    ''' </summary>
    Private _gather_cancel_upload As Boolean
    Private _gather_thread As Thread

    ''' <summary>
    ''' Sources gathered on the controller (dgis) and computed items (dmis) of the current
    ''' definition, keyed by item key. DefineGather rebuilds both. Their order decides the order of
    ''' Gather.Addr slots and I-variables, and the order in which the processing code consumes
    ''' uploaded values.
    ''' </summary>
    Private dgis As New Dictionary(Of String, DataGatheringItem)
    Private dmis As New Dictionary(Of String, DataMathItem)

    ''' <summary>
    ''' True while Start is acquiring. DefineGather and Start both refuse to run while it is set.
    ''' </summary>
    Private _gathering As Boolean
    ''' <summary>
    ''' Sample counter. In continuous mode it runs across cycles and doubles as the x value, so the
    ''' first cycle (0) clears old series. Otherwise it counts samples within one upload.
    ''' </summary>
    Private _sample As Integer
    ''' <summary>
    ''' Builds the controller's gather definition from the selected set: it clears any previous
    ''' gather, sets the period, collects gathered and math items, writes one address per source,
    ''' and sets the selection words. It returns False without doing anything while a gather is
    ''' running.
    ''' </summary>
    Private Function DefineGather(ByVal plot_name As String) As Boolean
        If _gathering Then Exit Function
        Dim items As String = Nothing
        Dim mask As Long
        Dim mask1 As Integer
        Dim mask2 As Integer
        ' Emptied on every call, so items removed from the set since the last definition are no
        ' longer gathered or calculated.
        dgis.Clear()
        dmis.Clear()
        If _controller.CpuType = PmacTypes.PPMAC Then
            _controller.Send("Gather.Enable=0")
            _controller.Send("clear gather")
        Else
            _controller.Send("DELETE GATHER")
        End If

        ' CalculatePeriod runs before the servo-clock source is added because it fills _servoTime,
        ' which that source and _overflow_time use.
        If Not _dataItemSetSelected Is Nothing Then

            'find period
            Period = CalculatePeriod()
            ' In continuous mode a servo-clock source is gathered with each sample. ProcessData
            ' turns it into a running time axis, because in that mode one sample is taken per
            ' cycle at PC-timed intervals.
            If _singleshot Then
                If _controller.CpuType = PmacTypes.PPMAC Then
                    _dataItemSetSelected.Add(SERVO_CLOCK_SOURCE_NAME, New MemoryPmacAddress("Sys.ServoCount.a"), 0, _servoTime, "Time [ms]", "Samples [n]", 0, False, True, Nothing)
                    ' _overflow_time is the span added when the clock reading wraps. On the other
                    ' types it is the full 24-bit count times the servo period: with _servoTime =
                    ' 0.5, that is &HFFFFFF * 0.5 ms.
                    _overflow_time = -1 * _servoTime 'NOTE TIME IS SWAPPED TO WORK WITH PMAC TIME
                Else
                    _dataItemSetSelected.Add(SERVO_CLOCK_SOURCE_NAME, New MemoryPmacAddress(PmacAddressTypes.X, 0UI), 0, _servoTime, "Time [ms]", "Samples [n]", 0, False, True, Nothing)
                    _overflow_time = &HFFFFFF * _servoTime
                End If
                ' The item created by Add is found through the shared DataBaseItem.DataItems table
                ' under the set-and-name key, and added to dgis before the set's own items are
                ' enumerated.
                Dim key As String = DataBaseItem.GetKey(_dataItemSetSelected.Name, SERVO_CLOCK_SOURCE_NAME)
                If DataBaseItem.DataItems.ContainsKey(key) Then
                    Dim dgi As DataGatheringItem = DataBaseItem.DataItems(key)
                    If Not dgis.ContainsKey(dgi.Key) Then
                        dgis.Add(dgi.Key, dgi)
                    End If
                End If
            End If
            ' Sorts the set's items by exact runtime type. Only DataGatheringItem goes to the
            ' controller and only DataMathItem is computed afterwards. Each item's series for this
            ' run is emptied so a reused name starts clean.
            For Each di As IDataItem In _dataItemSetSelected.Values
                If di.GetType Is GetType(DataGatheringItem) Then
                    If Not dgis.ContainsKey(di.Key) Then
                        dgis.Add(di.Key, di)
                    End If
                End If
                If di.GetType Is GetType(DataMathItem) Then
                    If Not dmis.ContainsKey(di.Key) Then
                        dmis.Add(di.Key, di)
                    End If
                End If
                If Not di(plot_name) Is Nothing Then
                    di(plot_name).Clear()
                End If
            Next

        End If

        ' PPMAC accepts at most &H80 sources. More raises a traced exception before anything is
        ' sent, and that exception reaches the state machine's exception callback.
        If _controller.CpuType = PmacTypes.PPMAC Then
            If dgis.Count > &H80 Then
                Vallerix.Diagnostics.Trace.TraceData(GetType(DataGathering).FullName, Controller.version, System.Diagnostics.TraceEventType.Warning, Controller.baseId + 9, "Can not gather more than " & &H80 & " items, items count: " & dgis.Count)
                Throw New Exception("Can not gather more than " & &H80 & " sources")
            End If
            Dim gather_item_index As Integer = 0
            For Each dgi As DataGatheringItem In dgis.Values
                If gather_item_index = &H80 Then
                    Exit For
                End If
                ' Each source adds a Gather.Addr[i] line. When the source has a variable name,
                ' that name alone is written. Otherwise its DGAddress is written together with a
                ' Gather.Type[i] line, whose value UploadData later reads back to decode the raw
                ' word. Lines are joined with carriage returns into one command block.
                If items = "" Then
                    items = "Gather.Addr[" & gather_item_index & "]=" & IIf(Not dgi.Source.PmacAddress.Variable = "", dgi.Source.PmacAddress.Variable, dgi.Source.DGAddress & vbCr & "Gather.Type[" & gather_item_index & "]=" & dgi.Source.PmacAddress.ToGatherTypePpmac)
                Else
                    items = items & vbCr & "Gather.Addr[" & gather_item_index & "]=" & IIf(Not dgi.Source.PmacAddress.Variable = "", dgi.Source.PmacAddress.Variable, dgi.Source.DGAddress & vbCr & "Gather.Type[" & gather_item_index & "]=" & dgi.Source.PmacAddress.ToGatherTypePpmac)
                End If
                gather_item_index = gather_item_index + 1
                ' On PPMAC, mask1 counts sources instead of building bits, so SelectionMask1
                ' writes the count to Gather.Items. For example, 5 sources give Gather.Items=5.
                mask1 = mask1 + 1
            Next
        ElseIf _controller.CpuType > PmacTypes.PMACUL Then
            ' This CpuType range has 48 address slots, I5001 to I5048, written in dgis order. The
            ' count of filled slots becomes a mask spread over two 24-bit selection words.
            If dgis.Count > 48 Then
                Vallerix.Diagnostics.Trace.TraceData(GetType(DataGathering).FullName, Controller.version, System.Diagnostics.TraceEventType.Warning, Controller.baseId + 9, "Can not gather more than " & 48 & " items, items count: " & dgis.Count)
                Throw New Exception("Can not gather more than " & 48 & " sources")
            End If
            Dim addr As Integer = 5001
            For Each dgi As DataGatheringItem In dgis.Values
                If addr > 5048 Then
                    Exit For
                End If
                If items = "" Then
                    items = "I" & addr & "=" & dgi.Source.DGAddress
                Else
                    items = items & vbCr & "I" & addr & "=" & dgi.Source.DGAddress
                End If
                addr = addr + 1
                mask = mask + 1
            Next
            ' With n sources the mask is 2^n - 1. For n = 30 that is &H3FFFFFFF: mask1 gets the
            ' low 24 bits (&HFFFFFF) and mask2 the next ones (&H3F). For n = 3, mask1 = 7 and
            ' mask2 = 0.
            mask = System.Math.Pow(2, mask) - 1
            mask1 = mask And &HFFFFFF
            mask2 = (mask And &HFFFFFF000000) / &H1000000
        Else
            ' The remaining types have 24 slots, I21 to I44, and a single 24-bit selection word.
            ' With 4 sources mask1 = 15.
            Dim addr As Integer = 21
            If dgis.Count > 24 Then
                Vallerix.Diagnostics.Trace.TraceData(GetType(DataGathering).FullName, Controller.version, System.Diagnostics.TraceEventType.Warning, Controller.baseId + 10, "Can not gather more than " & 24 & " items, items count: " & dgis.Count)
                Throw New Exception("Can not gather more than " & 24 & " sources")
            End If
            For Each dgi As DataGatheringItem In dgis.Values
                If addr > 44 Then
                    Exit For
                End If
                If items = "" Then
                    items = "I" & addr & "=" & dgi.Source.DGAddress
                Else
                    items = items & vbCr & "I" & addr & "=" & dgi.Source.DGAddress
                End If
                addr = addr + 1
                mask = mask + 1
            Next
            mask = System.Math.Pow(2, mask) - 1
            mask1 = mask
            mask2 = 0
        End If

        ' All address assignments go out in one Send. The selection words are written after them,
        ' so the controller only gets the item count or mask once every address is in place.
        _controller.Send(items)
        SelectionMask1 = mask1
        SelectionMask2 = mask2

        ' The sample counter and continuous-mode time axis restart with every new definition.
        _sample = 0
        _time = 0

        Return True

    End Function

    ''' <summary>
    ''' Servo period, derived from ServoInterruptTime divided by &amp;H800000 and used in the same
    ''' units as SampleRate and Time. Continuous mode compares it with stopwatch milliseconds.
    ''' </summary>
    Private _servoTime As Double
    ''' <summary>
    ''' Returns the gather period in whole servo cycles and rewrites the set's SampleRate and Time
    ''' to the values the controller can actually achieve. In continuous mode it returns 0 and
    ''' leaves the set alone; only _servoTime is refreshed.
    ''' </summary>
    Private Function CalculatePeriod() As Integer
        _servoTime = _controller.ServoInterruptTime / &H800000
        Dim periodValue As Integer
        If Not _singleshot Then
            ' When both Time and Samples are set, they decide the rate. Example: Time 1000 and
            ' Samples 1024 give SampleRate 0.9765625. With _servoTime 0.5, the period is
            ' Ceiling(1.953) = 2, SampleRate becomes 1.0 and Time becomes 1024.
            If Not (_dataItemSetSelected.Time = 0 Or _dataItemSetSelected.Samples = 0) Then
                _dataItemSetSelected.SampleRate = _dataItemSetSelected.Time / _dataItemSetSelected.Samples
            End If
            periodValue = System.Math.Ceiling(_dataItemSetSelected.SampleRate / _servoTime)
            ' A requested rate faster than one servo cycle, including zero, is raised to one
            ' cycle, so the period is at least 1.
            If periodValue < 1 Then
                periodValue = 1
                _dataItemSetSelected.SampleRate = _servoTime
            End If
            ' Rounding up means the actual rate is never faster than requested. Time is recomputed
            ' from it, so for FIXED_SAMPLE_RATE with SampleRate 1.2, _servoTime 0.5 and 100
            ' samples, the period is 3, SampleRate is 1.5 and Time is 150.
            _dataItemSetSelected.SampleRate = periodValue * _servoTime
            _dataItemSetSelected.Time = _dataItemSetSelected.SampleRate * _dataItemSetSelected.Samples
        End If
        Return periodValue
    End Function

    ''' <summary>
    ''' Callbacks the caller supplies. The abort delegates are polled and a True return cancels.
    ''' GatherAbortTime receives elapsed milliseconds. UploadAbort receives progress in percent and
    ''' is called once more with 0 when processing ends. UploadStart decides when a finished gather
    ''' may be uploaded.
    ''' </summary>
    Public Delegate Sub GatheredDataDelegate(ByVal sender As Object, ByVal e As GatheredDataEventArgs)
    Public Delegate Sub GatherException(ByVal sender As Object, ByVal e As System.Exception)
    Public Delegate Function GatherAbort() As Boolean
    Public Delegate Function GatherAbortTime(ByVal time As Long) As Boolean
    Public Delegate Function UploadAbort(ByVal progress_percent As Integer) As Boolean
    Public Delegate Function UploadStart() As Boolean

    ''' <summary>
    ''' The short overloads forward to the full overload, with Nothing for every omitted callback
    ''' and trigger argument.
    ''' </summary>
    Public Sub Gather(ByVal gatheredDataCallBack As GatheredDataDelegate)
        Gather(gatheredDataCallBack, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub Gather(ByVal gatheredDataCallBack As GatheredDataDelegate, ByVal startUpload As UploadStart)
        Gather(gatheredDataCallBack, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, startUpload)
    End Sub

    Public Sub Gather(ByVal gatheredDataCallBack As GatheredDataDelegate, ByVal command As String)
        Gather(gatheredDataCallBack, command, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Sub Gather(ByVal gatheredDataCallBack As GatheredDataDelegate, ByVal command As String, ByVal abort As GatherAbort)
        Gather(gatheredDataCallBack, command, Nothing, Nothing, Nothing, Nothing, abort, Nothing)
    End Sub
    Public Sub Gather(ByVal gatheredDataCallBack As GatheredDataDelegate, ByVal command As String, ByVal trigger As String, ByVal triggerStopValue As String, ByVal triggerResetValue As String, ByVal triggerUploadValue As String, ByVal abort As GatherAbort)
        Gather(gatheredDataCallBack, command, trigger, triggerStopValue, triggerResetValue, triggerUploadValue, abort, Nothing)
    End Sub

    ''' <summary>
    ''' Arguments of the latest Gather call, copied into fields because the worker thread's entry
    ''' point takes no parameters. The worker reads them during its run, so they are only replaced
    ''' under _gather_lock.
    ''' </summary>
    Private gthread_plot_name As String
    Private gthread_command As String
    Private gthread_trigger As String
    Private gthread_triggerStopValue As String
    Private gthread_triggerResetValue As String
    Private gthread_triggerUploadValue As String
    Private gthread_abort As GatherAbort
    Private gthread_abortTime As GatherAbortTime
    Private gthread_abortUpload As UploadAbort
    Private gthread_startUpload As UploadStart
    Private gthread_gatheredDataCallBack As GatheredDataDelegate
    Private gthread_gatherExceptionCallBack As GatherException

    ''' <summary>
    ''' Starts a new gather run on a fresh worker thread and cancels any run in progress. The
    ''' trigger strings name a controller variable and the values to assign to it on reset, upload
    ''' and stop. command is sent with, or after, the gather start.
    ''' </summary>
    Public Sub Gather(ByVal gatheredDataCallBack As GatheredDataDelegate, ByVal command As String, ByVal trigger As String, ByVal triggerStopValue As String, ByVal triggerResetValue As String, ByVal triggerUploadValue As String, ByVal abort As GatherAbort, ByVal startUpload As UploadStart)

        ' The cancel flags are raised before taking the lock, so a running state machine leaves
        ' its loops and releases _gather_lock. Without this, the SyncLock below could wait for a
        ' whole gather.
        _singleshot = False
        _gather_cancel = True
        _gather_cancel_upload = True

        SyncLock _gather_lock
            If Not _gather_thread Is Nothing Then
                ' A previous worker gets one second to end after releasing the lock, and is
                ' aborted after that, so at most one worker runs.
                If Not _gather_thread.Join(1000) Then
                    _gather_thread.Abort()
                End If
                _gather_thread = Nothing
            End If

            ' The current time as a long time string becomes this run's series name. Two runs
            ' started within the same second share a name.
            gthread_plot_name = Date.Now.ToLongTimeString
            gthread_command = command
            gthread_trigger = trigger
            gthread_triggerStopValue = triggerStopValue
            gthread_triggerResetValue = triggerResetValue
            gthread_triggerUploadValue = triggerUploadValue
            gthread_abort = abort
            gthread_startUpload = startUpload
            gthread_gatheredDataCallBack = gatheredDataCallBack
            ' The new thread blocks on _gather_lock until this SyncLock ends, so it always sees
            ' the complete set of gthread_ fields. Its first action clears the cancel flags raised
            ' above.
            _gather_thread = New Thread(AddressOf GatherStateMachine)
            _gather_thread.Name = "GatherStateMachine"
            _gather_thread.Start()
        End SyncLock

    End Sub

    ''' <summary>
    ''' Called with any exception that escapes the state machine, for example the item-count limits
    ''' in DefineGather. Errors inside Start, Upload and UploadData are caught there and shown in
    ''' message boxes, so they do not arrive here. It is kept across Gather calls.
    ''' </summary>
    Public Property GatherExceptionDelegate() As GatherException
        Get
            Return gthread_gatherExceptionCallBack
        End Get
        Set(ByVal value As GatherException)
            gthread_gatherExceptionCallBack = value
        End Set
    End Property

    ''' <summary>
    ''' Consulted in Start and in continuous mode with elapsed milliseconds; a True return cancels.
    ''' It is kept across Gather calls.
    ''' </summary>
    Public Property GatherAbortTimeDelegate() As GatherAbortTime
        Get
            Return gthread_abortTime
        End Get
        Set(ByVal value As GatherAbortTime)
            gthread_abortTime = value
        End Set
    End Property

    ''' <summary>
    ''' Polled with upload and processing progress while helper threads run; a True return cancels
    ''' the upload. It is kept across Gather calls.
    ''' </summary>
    Public Property GatherUploadAbortDelegate() As UploadAbort
        Get
            Return gthread_abortUpload
        End Get
        Set(ByVal value As UploadAbort)
            gthread_abortUpload = value
        End Set
    End Property

    ''' <summary>
    ''' Paces continuous mode: a new one-sample cycle starts each time it passes the set's
    ''' SampleRate in milliseconds.
    ''' </summary>
    Private t As New System.Diagnostics.Stopwatch
    ''' <summary>
    ''' Worker-thread body that owns _gather_lock for the whole run and steps the
    ''' DataGatheringStates machine every millisecond until IDLE. Start and Upload run synchronously
    ''' inside it and set the next state themselves, so WAIT, STARTED and UPLOADING need no work
    ''' here.
    ''' </summary>
    Private Sub GatherStateMachine()
        SyncLock _gather_lock
            Try
                _gather_cancel = False
                _gather_cancel_upload = False
                SetState(DataGatheringStates.DEFINITION)
                Do
                    Select Case _state
                        Case DataGatheringStates.DEFINITION
                            ' Define decides _singleshot from the plot type. Continuous mode only
                            ' arms the timer and flags an immediate first cycle. The other modes
                            ' call Start, which blocks until the gather ends and then leaves the
                            ' state at STOPPED.
                            Define()
                            'start gather
                            If _singleshot Then
                                t.Start()
                                SetState(DataGatheringStates.CONTINUOS_MODE)
                                _gather_flag = True
                            Else
                                Start(gthread_command, gthread_trigger, gthread_triggerStopValue, gthread_triggerResetValue, gthread_abort, gthread_abortTime)
                            End If
                        Case DataGatheringStates.WAIT
                        Case DataGatheringStates.STARTED
                        ' With an UploadStart callback, the machine stays in STOPPED and asks
                        ' again every millisecond until the callback returns True. A cancelled
                        ' upload skips straight to IDLE without calling the data callback.
                        Case DataGatheringStates.STOPPED
                            'upload
                            If _gather_cancel_upload Then
                                SetState(DataGatheringStates.IDLE)
                            ElseIf Not gthread_startUpload Is Nothing Then
                                If gthread_startUpload.Invoke Then
                                    SetState(DataGatheringStates.UPLOAD)
                                End If
                            Else
                                SetState(DataGatheringStates.UPLOAD)
                            End If
                        ' Upload sets UPLOADING and then, in its Finally, UPLOADED, so the next
                        ' pass delivers the data even when processing failed and showed a message.
                        Case DataGatheringStates.UPLOAD
                            Upload(gthread_abortUpload, gthread_trigger, gthread_triggerStopValue, gthread_triggerUploadValue)
                        Case DataGatheringStates.UPLOADING
                        Case DataGatheringStates.UPLOADED
                            ' The callback receives the run's series name and the selected set,
                            ' whose items now hold the processed series under that name.
                            gthread_gatheredDataCallBack.Invoke(Me, New GatheredDataEventArgs(gthread_plot_name, _dataItemSetSelected))
                            SetState(DataGatheringStates.IDLE)
                        Case DataGatheringStates.CONTINUOS_MODE
                            ' Once SampleRate milliseconds have passed since the last cycle, a
                            ' cycle is flagged and the timer restarts. Between cycles, the abort
                            ' delegates are polled with the timer's elapsed time. Cancel flags
                            ' only ever accumulate here.
                            If _singleshot Then
                                If t.ElapsedMilliseconds >= _dataItemSetSelected.SampleRate Then
                                    _gather_flag = True
                                    t.Stop()
                                    t.Reset()
                                    t.Start()
                                Else
                                    If Not gthread_abort Is Nothing Then
                                        _gather_cancel = gthread_abort.Invoke() Or _gather_cancel
                                    End If
                                    If Not gthread_abortTime Is Nothing Then
                                        _gather_cancel = gthread_abortTime.Invoke(t.ElapsedMilliseconds) Or _gather_cancel
                                    End If
                                End If
                            End If
                            ' Each cycle gathers one sample, uploads it and hands it to the
                            ' callback. If Start or Upload fail, they clear _singleshot and set
                            ' STOPPED, which moves the machine onto the normal upload path.
                            If _gather_cancel Then
                                SetState(DataGatheringStates.IDLE)
                            ElseIf _gather_flag Then
                                _gather_flag = False
                                Start(gthread_command, gthread_trigger, gthread_triggerStopValue, gthread_triggerResetValue, gthread_abort, gthread_abortTime)
                                Upload(gthread_abortUpload)
                                gthread_gatheredDataCallBack.Invoke(Me, New GatheredDataEventArgs(gthread_plot_name, _dataItemSetSelected))
                            End If

                    End Select
                    ' The one-millisecond sleep keeps the polling loop from spinning a core, and
                    ' it bounds the continuous-mode timing resolution.
                    Thread.Sleep(1)
                    If _state = DataGatheringStates.IDLE Then Exit Do
                Loop
            Catch ex As System.Exception
                ' Without a registered exception callback, errors are dropped and the run simply
                ' ends in IDLE.
                If Not gthread_gatherExceptionCallBack Is Nothing Then
                    gthread_gatherExceptionCallBack.Invoke(Me, ex)
                End If
            Finally
                ' IDLE is forced even if a StateChanged handler throws, so a later Gather call
                ' does not see a stale state.
                Try
                    SetState(DataGatheringStates.IDLE)
                Catch ex As Exception
                Finally
                    _state = DataGatheringStates.IDLE
                End Try
            End Try
        End SyncLock
    End Sub

    Private _state As DataGatheringStates
    Public Event StateChanged(ByVal sender As Object, ByVal e As StateEventArgs)

    Public ReadOnly Property State() As DataGatheringStates
        Get
            Return _state
        End Get
    End Property

    ''' <summary>
    ''' Raises StateChanged only on a real change. The event is raised on the gather worker thread,
    ''' so UI handlers must marshal to their own thread.
    ''' </summary>
    Private Sub SetState(ByVal value As DataGatheringStates)
        If Not value = _state Then
            _state = value
            RaiseEvent StateChanged(Me, New StateEventArgs(_state))
        End If

    End Sub

    ''' <summary>
    ''' Arms and starts the controller gather, then blocks on this thread until it ends. It ends by
    ''' trigger value, elapsed Time, cancel, or the controller reporting the gather off. Errors are
    ''' traced and shown in a message box instead of thrown, and the state is always left at
    ''' STOPPED, or CONTINUOS_MODE while _singleshot stays set.
    ''' </summary>
    Private Sub Start(ByVal command As String, ByVal trigger As String, ByVal triggerStopValue As String, ByVal triggerResetValue As String, ByVal abort As GatherAbort, ByVal aborttime As GatherAbortTime)
        Try
            If Not _gathering Then
                ' Nothing is gathered without a selected set holding at least one item. The
                ' Finally still sets the next state.
                If _dataItemSetSelected Is Nothing Then Exit Sub
                If _dataItemSetSelected.Values.Count = 0 Then Exit Sub
                ' The trigger variable is first given its reset value, so a stop value left over
                ' from an earlier run does not end this gather at once.
                If Not trigger Is Nothing Then
                    If Not triggerResetValue Is Nothing And Not triggerResetValue = "" Then
                        _controller.SendAssignment(trigger, triggerResetValue)
                    End If
                End If

                Dim buffer As String, plc_used As Boolean

                ' In triggered mode a PLC program template from the resources is sent. Removing
                ' the "//START " or ";START " marker enables its start line, and the condition
                ' text replaces the Start_Condition placeholder; the stop line works the same way.
                ' The program is sent, and later enabled as PLC 30, only when at least one
                ' condition is given.
                If _dataItemSetSelected.PlotType = PlotTypes.TRIGGERED_MODE Then
                    If _controller.CpuType = PmacTypes.PPMAC Then
                        buffer = System.Text.Encoding.ASCII.GetString(My.Resources.gather_trigger_mode_ppmac)
                        If Not _dataItemSetSelected.Start_Condition Is Nothing And Not _dataItemSetSelected.Start_Condition = "" Then
                            buffer = buffer.Replace("//START ", "")
                            buffer = buffer.Replace("Start_Condition", _dataItemSetSelected.Start_Condition)
                            plc_used = True
                        End If
                        If Not _dataItemSetSelected.Stop_Condition Is Nothing And Not _dataItemSetSelected.Stop_Condition = "" Then
                            buffer = buffer.Replace("//STOP ", "")
                            buffer = buffer.Replace("Stop_Condition", _dataItemSetSelected.Stop_Condition)
                            plc_used = True
                        End If
                        ' With Rollover, the template's Gather.Enable=2 is rewritten to 3,
                        ' matching the value Start itself uses for non-triggered PPMAC gathers
                        ' with Rollover.
                        If _dataItemSetSelected.Rollover Then
                            buffer = buffer.Replace("Gather.Enable=2", "Gather.Enable=3")
                        End If
                    Else
                        buffer = System.Text.Encoding.ASCII.GetString(My.Resources.gather_trigger_mode)
                        If Not _dataItemSetSelected.Start_Condition Is Nothing And Not _dataItemSetSelected.Start_Condition = "" Then
                            buffer = buffer.Replace(";START ", "")
                            buffer = buffer.Replace("Start_Condition", _dataItemSetSelected.Start_Condition)
                            plc_used = True
                        End If
                        If Not _dataItemSetSelected.Stop_Condition Is Nothing And Not _dataItemSetSelected.Stop_Condition = "" Then
                            buffer = buffer.Replace(";STOP ", "")
                            buffer = buffer.Replace("Stop_Condition", _dataItemSetSelected.Stop_Condition)
                            plc_used = True
                        End If
                    End If
                    If plc_used Then
                        _controller.Send(buffer)
                    End If
                End If

                Dim stopwatch As New System.Diagnostics.Stopwatch

                ' PPMAC is reset in two confirmed steps. First the buffer is cleared and
                ' Gather.Index is polled every 100 ms until it reads 0. Then gathering is
                ' re-enabled and Gather.Samples is polled the same way. Each wait gives up after 2
                ' seconds with an exception, which ends this Start through the Catch.
                If _controller.CpuType = PmacTypes.PPMAC Then
                    'clear gather signals to stop old gathers and reset index pointer
                    _controller.Send("Gather.Enable=0")
                    _controller.Send("clear gather")

                    stopwatch.Stop()
                    stopwatch.Reset()
                    stopwatch.Start()
                    Dim _timeout As Boolean = False
                    While _controller.SendQuery("Gather.Index") <> 0
                        Thread.Sleep(100)
                        If Not stopwatch.ElapsedMilliseconds < 2000 Then
                            _timeout = True
                            Exit While
                        End If
                    End While
                    If _timeout Then
                        Throw New Exception("Timeout trying to clear gather buffer")
                    End If

                    'get ready to gather again
                    _controller.Send("Gather.Enable=1")

                    ' This second wait makes sure the sample count starts from 0, so the change
                    ' check against n1 below only reacts to new samples.
                    stopwatch.Stop()
                    stopwatch.Reset()
                    stopwatch.Start()
                    _timeout = False
                    While _controller.SendQuery("Gather.Samples") <> 0
                        Thread.Sleep(100)
                        If Not stopwatch.ElapsedMilliseconds < 2000 Then
                            _timeout = True
                            Exit While
                        End If
                    End While
                    If _timeout Then
                        Throw New Exception("Timeout trying to define gather")
                    End If

                    ' Continuous mode takes one sample per cycle. Otherwise the requested Samples
                    ' are capped at the controller's Gather.MaxLines, and a Samples of 0 takes the
                    ' full MaxLines.
                    If _singleshot Then
                        _controller.Send("Gather.MaxSamples=1")
                    Else
                        Dim maxSamples As Integer = _controller.SendQuery("Gather.MaxLines")
                        If _dataItemSetSelected.Samples = 0 Then
                            _controller.Send("Gather.MaxSamples=" & maxSamples)
                        Else
                            _controller.Send("Gather.MaxSamples=" & System.Math.Min(_dataItemSetSelected.Samples, maxSamples))
                        End If
                    End If
                Else
                    ' The other types delete and redefine the gather, which applies the addresses
                    ' and selection words sent by DefineGather.
                    _controller.Send("DELETE GATHER")
                    _controller.Send("DEFINE GATHER")
                End If

                'trigger command
                Dim n1 As Integer
                ' n1 is the sample count right after arming. The polling loop treats any later
                ' difference as proof the controller has started collecting.
                If _controller.CpuType = PmacTypes.PPMAC Then
                    n1 = _controller.SendQuery("Gather.Samples")
                Else
                    n1 = _controller.SendQuery("RX:$2")
                End If

                ' Triggered mode only enables the PLC that starts the gather, and sends command on
                ' its own line. Other modes start the gather directly, with command appended on
                ' the same line, so both run in one transmission.
                If _dataItemSetSelected.PlotType = PlotTypes.TRIGGERED_MODE Then
                    If plc_used Then
                        _controller.Send("ENABLE PLC 30")
                    End If
                    If Not command Is Nothing Then
                        _controller.Send(command)
                    End If
                Else
                    If _controller.CpuType = PmacTypes.PPMAC Then
                        Dim gatherEnableString As String
                        If _dataItemSetSelected.Rollover Then
                            gatherEnableString = "Gather.Enable=3"
                        Else
                            gatherEnableString = "Gather.Enable=2"
                        End If
                        If Not command Is Nothing Then
                            _controller.Send(gatherEnableString & " " & command)
                        Else
                            _controller.Send(gatherEnableString)
                        End If
                    ElseIf Not command Is Nothing Then
                        _controller.Send("GATHER " & command)
                    Else
                        _controller.Send("GATHER")
                    End If
                End If

                If Not _singleshot Then
                    SetState(DataGatheringStates.WAIT)
                End If

                ' Status is polled about once a second (time_check). exit_timeout is the set's
                ' Time, and 0 turns the time limit off, as in triggered mode.
                Dim time_check As Long = 1000
                Dim exit_timeout As Double = _dataItemSetSelected.Time
                Dim check_time As Long = time_check

                Dim timeoutReached As Boolean
                Dim gather_end As Boolean

                _gathering = True
                ' b only starts once the controller is seen gathering. Until then its elapsed time
                ' stays 0, so the Time limit counts from the real start and not from arming.
                Dim b As New System.Diagnostics.Stopwatch
                Dim n2 As Integer
                Dim query As Double
                Dim _gathering_running As Boolean
                Dim stopping As Boolean
                Do
                    If Not _singleshot Then
                        Thread.Sleep(1)
                        ' And binds tighter than Or, so a cancel alone stops the gather. The Time
                        ' limit applies only once, only while b runs, and only when Time is above
                        ' zero. Either way the controller gather is switched off before the loop
                        ' ends.
                        If _gather_cancel Or b.ElapsedMilliseconds > exit_timeout And Not timeoutReached And exit_timeout > 0 Then
                            b.Stop()
                            If _controller.CpuType = PmacTypes.PPMAC Then
                                _controller.Send("Gather.Enable=0")
                            Else
                                _controller.Send("ENDG")
                            End If
                            timeoutReached = True
                            gather_end = True
                        ElseIf b.ElapsedMilliseconds > check_time Or Not b.IsRunning Then
                            ' When the trigger variable reads the stop value, the gather ends. The
                            ' value is compared as a number after StringToDouble.
                            If (Not trigger Is Nothing) And (Not trigger = "") And (Not triggerStopValue Is Nothing) And (Not triggerStopValue = "") Then
                                query = _controller.SendQuery(trigger)
                                If query = _controller.StringToDouble(triggerStopValue) Then
                                    gather_end = True
                                End If
                            End If

                            If _controller.CpuType = PmacTypes.PPMAC Then
                                n2 = _controller.SendQuery("Gather.Samples")
                            Else
                                n2 = _controller.SendQuery("RX:$2")
                            End If

                            ' Running state is only checked after the sample count has moved.
                            ' PPMAC reports it through Gather.Enable above 1, the other types
                            ' through a global status bit. A count that moved while gathering is
                            ' off means the controller finished by itself, for example at
                            ' MaxSamples.
                            If Not n1 = n2 Then
                                If _controller.CpuType = PmacTypes.PPMAC Then
                                    If _controller.SendQuery("Gather.Enable") > 1 Then
                                        _gathering_running = True
                                    Else
                                        _gathering_running = False
                                    End If
                                Else
                                    _gathering_running = _controller.GlobalStatusRegister.DataGatheringFunctionOn
                                End If
                                If _gathering_running Then
                                    If Not b.IsRunning Then
                                        b.Stop()
                                        b.Reset()
                                        b.Start()
                                        SetState(DataGatheringStates.STARTED)
                                    End If
                                Else
                                    gather_end = True
                                End If
                            End If
                            ' The next status check is scheduled one time_check after this one,
                            ' measured on b.
                            check_time = b.ElapsedMilliseconds + time_check
                        End If
                        If gather_end Then
                            stopping = True
                        End If
                    Else 'singleshot
                        ' In continuous mode the single sample is taken right away. The loop ends
                        ' on the first pass unless a trigger and stop value are given, in which
                        ' case it polls until the trigger variable reads the stop value. A cancel
                        ' switches the gather off once and lets the Loop Until condition exit.
                        If _gather_cancel And Not timeoutReached Then
                            If _controller.CpuType = PmacTypes.PPMAC Then
                                _controller.Send("Gather.Enable=0")
                            Else
                                _controller.Send("ENDG")
                            End If
                            timeoutReached = True
                        ElseIf Not trigger Is Nothing And Not trigger = "" And Not triggerStopValue Is Nothing And Not triggerStopValue = "" Then
                            'wait for the reported trigger
                            query = _controller.SendQuery(trigger)
                            If query = _controller.StringToDouble(triggerStopValue) Then
                                stopping = True
                            End If
                        Else
                            stopping = True
                        End If
                    End If

                    ' The abort callbacks are polled on every pass, whether continuous or not.
                    ' GatherAbortTime gets b's elapsed time, which is 0 before the gather is seen
                    ' running.
                    If Not abort Is Nothing Then
                        _gather_cancel = abort.Invoke Or _gather_cancel
                    End If
                    If Not aborttime Is Nothing Then
                        _gather_cancel = aborttime.Invoke(b.ElapsedMilliseconds) Or _gather_cancel
                    End If
                Loop Until stopping Or _gather_cancel

                b.Stop()
            End If
        Catch ex As System.Exception
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, System.Diagnostics.TraceEventType.Warning, Controller.baseId + 8, New Exception("An error occurred during gathering", ex))
            MsgBox("An error occurred during gathering." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Controller.source)
            ' A failure ends continuous mode, so the Finally sets STOPPED and the state machine
            ' goes through the normal upload path instead of repeating cycles.
            _singleshot = False
        Finally
            _gathering = False
            If _singleshot Then
                SetState(DataGatheringStates.CONTINUOS_MODE)
            Else
                SetState(DataGatheringStates.STOPPED)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The continuous-mode form: no trigger variable is touched during upload.
    ''' </summary>
    Private Sub Upload(ByVal abort As UploadAbort)
        Upload(abort, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Uploads and processes the gathered data, then calculates every gathered item and, in
    ''' dependency order, every math item of the set. Errors are traced and shown instead of thrown.
    ''' Outside continuous mode the state always ends at UPLOADED, so the state machine still
    ''' delivers whatever the items hold.
    ''' </summary>
    Private Sub Upload(ByVal abort As UploadAbort, ByVal trigger As String, ByVal triggerStopValue As String, ByVal triggerUploadValue As String)
        Try
            If Not _singleshot Then
                SetState(DataGatheringStates.UPLOADING)
            End If
            If UploadData(gthread_plot_name, abort, trigger, triggerStopValue, triggerUploadValue) Then

                'calculate dgis
                Dim calc_success As Boolean = True
                Dim cantCalculate As String = Nothing
                ' No gathered sources leaves nothing to calculate, so this is reported as a
                ' failure.
                If dgis.Count <= 0 Then
                    calc_success = False
                    cantCalculate = "Too few gathered sources"
                End If
                ' Every gathered item except the servo-clock timestamp is calculated for this
                ' run's series. The timestamp is calculated while processing, because its values
                ' become the time axis. One failure marks the whole calculation failed, but the
                ' remaining items are still calculated.
                For Each dgi As DataGatheringItem In dgis.Values
                    If Not dgi.Name = SERVO_CLOCK_SOURCE_NAME Then
                        calc_success = dgi.Calculate(gthread_plot_name, Nothing) And calc_success
                    End If
                Next

                ' A working copy of dmis, emptied as items are calculated. Each pass picks the
                ' first item whose F1name and F2name sources are either unset or no longer
                ' pending, calculates it and removes it. Example: if A uses B and B uses no other
                ' math item, the first pass skips A and takes B, and the second pass takes A.
                Dim dmisCalc As New Dictionary(Of String, DataMathItem)(dmis)
                'calculate dmis

                While dmisCalc.Count > 0 And calc_success

                    Dim dmi As DataMathItem = Nothing

                    For Each dmi In dmisCalc.Values
                        If dmi.Source.F1name Is Nothing Or dmi.Source.F1name = "" Then
                            If dmi.Source.F2name Is Nothing Or dmi.Source.F2name = "" Then
                                calc_success = dmi.Calculate(gthread_plot_name, Nothing) And calc_success
                                Exit For
                            Else
                                If Not dmisCalc.ContainsKey(DataBaseItem.GetKey(dmi.SetName, dmi.Source.F2name)) Then
                                    calc_success = dmi.Calculate(gthread_plot_name, Nothing) And calc_success
                                    Exit For
                                End If
                            End If
                        Else
                            If Not dmisCalc.ContainsKey(DataBaseItem.GetKey(dmi.SetName, dmi.Source.F1name)) Then
                                If dmi.Source.F2name Is Nothing Or dmi.Source.F2name = "" Then
                                    calc_success = dmi.Calculate(gthread_plot_name, Nothing) And calc_success
                                    Exit For
                                Else
                                    If Not dmisCalc.ContainsKey(DataBaseItem.GetKey(dmi.SetName, dmi.Source.F2name)) Then
                                        calc_success = dmi.Calculate(gthread_plot_name, Nothing) And calc_success
                                        Exit For
                                    End If
                                End If
                            End If
                        End If

                        ' Resetting dmi at the end of each loop body means it is Nothing when no
                        ' item could be picked in a whole pass. That is the case where the
                        ' remaining items depend on each other in a cycle.
                        dmi = Nothing
                    Next
                    If Not dmi Is Nothing Then
                        ' Remove fails when an item's Key differs from the key it is stored under.
                        ' The loop stops instead of retrying the same item forever.
                        If Not dmisCalc.Remove(dmi.Key) Then
                            calc_success = False
                            cantCalculate = "could not calculate all sources, undefined source key"
                            Exit While
                        End If
                    Else
                        calc_success = False
                        cantCalculate = "could not calculate all sources due to recursive dependencies"
                        Exit While
                    End If
                End While

                ' Any failure ends continuous mode. A failure with a reason is rethrown into the
                ' Catch below for tracing and a message box; a plain calculation failure returns
                ' quietly.
                If Not calc_success Then
                    _singleshot = False
                    If Not cantCalculate Is Nothing Then
                        Throw New Exception(cantCalculate)
                    End If
                    Exit Sub
                End If
            Else
                _singleshot = False
            End If
        Catch ex As System.Exception
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, System.Diagnostics.TraceEventType.Warning, Controller.baseId + 15, New Exception("An error occurred getting gathered data", ex))
            MsgBox("An error occurred getting gathered data." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Controller.source)
        Finally
            If Not _singleshot Then
                SetState(DataGatheringStates.UPLOADED)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Running time axis for continuous mode, built from the servo-clock item. _last_time is the
    ''' previous clock reading and _overflow_time the span added when the clock wraps.
    ''' </summary>
    Private _time As Single
    Private _overflow_time As Single
    Private _last_time As Single
    ''' <summary>
    ''' Name, and with the set name the key, of the timestamp source that DefineGather adds in
    ''' continuous mode.
    ''' </summary>
    Private Const SERVO_CLOCK_SOURCE_NAME As String = "Timestamp (servo clock)"

    ''' <summary>
    ''' List that UploadDataFast fills on PPMAC. UploadData takes this same list object as
    ''' ret_data_double instead of a copy, and UploadDataFast clears it on every call.
    ''' </summary>
    Private wthread_upload_return_data_double As New List(Of Double)

    ''' <summary>
    ''' Guards against re-entry. A second call while one is active returns False without touching
    ''' the controller.
    ''' </summary>
    Private _uploading As Boolean
    ''' <summary>
    ''' Stops the controller gather, fetches the buffer and splits it into per-item series for
    ''' plot_name, with a retry prompt on failure. It returns False when cancelled, when processing
    ''' reports failure, or when the user cancels the retry. On retry the whole fetch, including
    ''' stopping the gather and setting the trigger's upload value, is repeated.
    ''' </summary>
    Private Function UploadData(ByVal plot_name As String, ByVal abort As UploadAbort, ByVal trigger As String, ByVal triggerStopValue As String, ByVal triggerUploadValue As String) As Boolean
        If _uploading Then Exit Function
        Try
            _uploading = True
            Dim return_data As String = ""
            Dim ret_data_double As New List(Of Double)
            Dim return_bool As Boolean
            ' With the upload already cancelled the function returns False before anything is
            ' sent.
            If _gather_cancel_upload Then Exit Function

            Dim quick As Boolean
            Dim t As Thread = Nothing
            Dim res As MsgBoxResult
            Do
                res = MsgBoxResult.Ok
                Try

                    ' The gather and the trigger PLC are stopped before reading, so the buffer no
                    ' longer changes during the upload. The trigger variable is given its upload
                    ' value if one was passed.
                    If _dataItemSetSelected.PlotType = PlotTypes.TRIGGERED_MODE Then
                        _controller.Send("disable plc 30")
                    End If
                    If _controller.CpuType = PmacTypes.PPMAC Then
                        _controller.Send("Gather.Enable=0")
                    Else
                        _controller.Send("ENDG")
                    End If
                    If Not trigger Is Nothing Then
                        If (Not triggerUploadValue Is Nothing) And (Not triggerUploadValue = "") Then
                            _controller.SendAssignment(trigger, triggerUploadValue)
                        End If
                    End If

                    If dgis.Count <> 0 Then

                        ' PPMAC has two fetch paths, chosen by controller variable P8888. When it
                        ' reads 1, every value is queried one at a time as text by the
                        ' parameterless UploadData. Otherwise UploadDataFast reads the buffer as
                        ' doubles through GatherGetData. The wthread_upload_ fields are reset
                        ' first because the helper reports only through them.
                        If _controller.CpuType = PmacTypes.PPMAC Then
                            wthread_upload_progress = 0
                            wthread_upload_cancel = False
                            wthread_upload_return = False
                            wthread_upload_ex = Nothing

                            quick = _controller.SendQueryInt("P8888") = 1
                            If quick Then
                                'no need for a new thread
                                If _singleshot Then
                                    Me.UploadData()
                                    If Not wthread_upload_ex Is Nothing Then Throw wthread_upload_ex
                                    If Not wthread_upload_return Then Exit Do
                                Else
                                    t = New Thread(AddressOf Me.UploadData)
                                    t.Name = Service_Name & ".UploadData"
                                    t.Start()
                                    While Not t.Join(10)
                                        Try
                                            If Not abort Is Nothing Then
                                                _gather_cancel_upload = abort.Invoke(wthread_upload_progress) Or _gather_cancel_upload
                                            End If
                                            If _gather_cancel_upload Then
                                                wthread_upload_cancel = True
                                            End If
                                        Catch ex As Exception
                                            t.Abort()
                                        End Try
                                    End While
                                    t = Nothing
                                    return_bool = wthread_upload_return
                                    If Not abort Is Nothing Then
                                        ' A final call with 0 lets the caller reset a progress
                                        ' display.
                                        abort.Invoke(0)
                                    End If
                                    If Not wthread_upload_ex Is Nothing Then
                                        Throw wthread_upload_ex
                                    End If

                                    If Not return_bool Then Exit Do

                                End If

                                return_data = wthread_upload_return_data
                            Else
                                UploadDataFast()
                                If Not wthread_upload_ex Is Nothing Then Throw wthread_upload_ex
                                If Not wthread_upload_return Then Exit Do
                                ret_data_double = wthread_upload_return_data_double
                            End If

                        Else
                            ' The other types return the whole buffer as text for one LIST GATHER
                            ' command. Carriage returns become spaces so Split below yields one
                            ' token per data word.
                            return_data = _controller.Send("LIST GATHER")
                            If Not return_data Is Nothing Then
                                return_data = return_data.Replace(vbCr, " ")
                            End If

                        End If
                    End If


                    ' The trigger variable gets its stop value after the data has been read.
                    If Not trigger Is Nothing Then
                        If (Not triggerStopValue Is Nothing) And (Not triggerStopValue = "") Then
                            _controller.SendAssignment(trigger, triggerStopValue)
                        End If
                    End If

                    ' The double values from UploadDataFast go to ProcessDataValues. Text from the
                    ' other types, or from the PPMAC per-value path, is split on spaces and goes
                    ' to ProcessData. Outside continuous mode both run on a helper thread, polled
                    ' and cancelled the same way as the fetch.
                    If _controller.CpuType = PmacTypes.PPMAC And Not quick Then
                        If ret_data_double.Count <= 0 Then
                            Throw New Exception("Too few gathered items.")
                        End If
                        If _singleshot Then
                            return_bool = ProcessDataValues(plot_name, ret_data_double)
                        Else
                            wthread_dataItemValues = ret_data_double
                            wthread_plot_name = plot_name
                            wthread_progress = 0
                            wthread_cancel = False
                            wthread_return = False
                            wthread_ex = Nothing

                            t = New Thread(AddressOf ProcessDataValues)
                            t.Name = Service_Name & ".ProcessDataValues"
                            t.Start()
                            While Not t.Join(10)
                                Try
                                    If Not abort Is Nothing Then
                                        _gather_cancel_upload = abort.Invoke(wthread_progress) Or _gather_cancel_upload
                                    End If
                                    If _gather_cancel_upload Then
                                        wthread_cancel = True
                                    End If
                                Catch ex As Exception
                                    t.Abort()
                                End Try
                            End While
                            t = Nothing
                            return_bool = wthread_return
                            If Not abort Is Nothing Then
                                abort.Invoke(0)
                            End If
                            If Not wthread_ex Is Nothing Then
                                Throw wthread_ex
                            End If
                        End If
                    Else
                        Dim dataItems As String() = Split(return_data, " ")
                        If dataItems.Length <= 0 Then
                            Throw New Exception("Too few gathered items.")
                        End If
                        If _singleshot Then
                            return_bool = ProcessData(plot_name, dataItems)
                        Else
                            wthread_dataItems = dataItems
                            wthread_plot_name = plot_name
                            wthread_progress = 0
                            wthread_cancel = False
                            wthread_return = False
                            wthread_ex = Nothing

                            t = New Thread(AddressOf ProcessData)
                            t.Name = Service_Name & ".ProcessData"
                            t.Start()
                            While Not t.Join(10)
                                Try
                                    If Not abort Is Nothing Then
                                        _gather_cancel_upload = abort.Invoke(wthread_progress) Or _gather_cancel_upload
                                    End If
                                    If _gather_cancel_upload Then
                                        wthread_cancel = True
                                    End If
                                Catch ex As Exception
                                    t.Abort()
                                End Try
                            End While
                            t = Nothing
                            return_bool = wthread_return
                            If Not abort Is Nothing Then
                                abort.Invoke(0)
                            End If
                            If Not wthread_ex Is Nothing Then
                                Throw wthread_ex
                            End If
                        End If
                    End If

                Catch ex As System.Exception
                    Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, System.Diagnostics.TraceEventType.Warning, Controller.baseId + 11, New Exception("An error occurred reading gathered data", ex))
                    ' Any error, including one rethrown from a helper thread, offers Retry or
                    ' Cancel. Only Retry repeats the loop. Cancel makes the function return False.
                    res = MsgBox("An error occurred reading gathered data. " & vbCrLf & ex.Message & vbCrLf & "Do you want to try uploading the gathered data again?", MsgBoxStyle.Exclamation Or MsgBoxStyle.RetryCancel, Controller.source)
                Finally
                    ' Reached with a live thread only when an exception left the polling loop
                    ' early. The helper is asked to cancel, then aborted if it has not ended
                    ' within a second.
                    If Not t Is Nothing Then
                        wthread_cancel = True
                        If Not t.Join(1000) Then
                            t.Abort()
                            t.Join(1000)
                        End If
                        t = Nothing
                    End If
                End Try
            Loop Until Not res = MsgBoxResult.Retry
            If res = MsgBoxResult.Ok Then
                Return return_bool
            Else
                Return False
            End If
        Catch ex As Exception
            ' Rethrowing from this Catch leaves the exception to the caller, and the Finally still
            ' releases the re-entry guard.
            Throw ex
        Finally
            _uploading = False
        End Try
    End Function

#Region "WTHREAD"

    ''' <summary>
    ''' Results of the PPMAC fetch helpers, written on the helper thread and read by UploadData
    ''' after Join. Progress is a percentage; cancel is set by the polling thread; the exception is
    ''' rethrown on the calling thread.
    ''' </summary>
    Private wthread_upload_return_data As String
    Private wthread_upload_progress As Integer
    Private wthread_upload_cancel As Boolean
    Private wthread_upload_return As Boolean
    Private wthread_upload_ex As System.Exception

    ''' <summary>
    ''' PPMAC text fetch. It reads the sample count (at most Gather.MaxLines), the items per sample
    ''' and each item's Gather.Type. It then walks the buffer sample by sample, querying each value
    ''' with a data array chosen by type and building one space-separated string. l is the running
    ''' array index: types 0 to 4 use one slot and type 5 two, so for items of types 0, 5 and 1 the
    ''' first sample reads indices 0, 1 and 3.
    ''' </summary>
    Private Sub UploadData()
        Try
            Dim s As Integer = _controller.SendQuery("Gather.Samples")
            Dim e As Integer = _controller.SendQuery("Gather.MaxLines")
            s = System.Math.Min(s, e)
            Dim n As Integer = _controller.SendQuery("Gather.Items")
            Dim p As Integer = s * n
            wthread_upload_return_data = ""
            If n > 0 Then
                Dim t(n - 1) As Integer
                For z = 0 To n - 1
                    t(z) = _controller.SendQuery("Gather.Type[" & z & "]")
                Next
                Dim l As Integer = 0
                For k = 0 To s - 1
                    For z = 0 To n - 1
                        If wthread_upload_cancel Then
                            ' A cancel leaves at once. wthread_upload_return stays False, and
                            ' UploadData then stops without processing.
                            Exit Sub
                        End If
                        If Not wthread_upload_return_data = "" Then
                            wthread_upload_return_data = wthread_upload_return_data & " "
                        End If
                        Select Case t(z)
                            Case 0, 2
                                wthread_upload_return_data = wthread_upload_return_data & _controller.Send("Gather.Udata[" & l & "]")
                                l = l + 1
                            Case 1, 3
                                wthread_upload_return_data = wthread_upload_return_data & _controller.Send("Gather.Idata[" & l & "]")
                                l = l + 1
                            Case 4
                                wthread_upload_return_data = wthread_upload_return_data & _controller.Send("Gather.Fdata[" & l & "]")
                                l = l + 1
                            Case 5
                                wthread_upload_return_data = wthread_upload_return_data & _controller.Send("Gather.Ddata[" & l & "]")
                                l = l + 2
                            Case Else
                                Dim gatherType As Integer = t(z)
                                Dim unsigned As Boolean
                                ' The low bits hold 6 for an unsigned field and 7 for a signed one
                                ' (MemoryPmacAddress.ToGatherTypePpmac), so bit 0 tells them apart
                                ' as it does for types 0 to 3. Only signed fields wider than one bit
                                ' are sign-extended below.
                                If gatherType And 1 Then unsigned = False Else unsigned = True
                                ' Above the low 6 bits, the type holds 32 minus the field width in
                                ' 5 bits and then the bit offset in 5 bits. Example: width 8 at
                                ' offset 4 with raw word &HAB0. The mask &HFF0 keeps &HAB0 and the
                                ' shift gives 171. A signed field is shifted left 24 and
                                ' arithmetically right 24, giving -85.
                                gatherType >>= 6
                                Dim length As Integer = 32 - (gatherType And &H1F)
                                gatherType >>= 5
                                Dim offset As Integer = gatherType And &H1F

                                Dim u As UInteger = Convert.ToUInt32(_controller.Send("Gather.Udata[" & l & "]"))
                                Dim uu As UInteger = (System.Math.Pow(2, length) - 1) << offset
                                u = u And uu
                                u = u >> offset
                                If length > 1 And Not unsigned Then
                                    Dim i As Integer = u
                                    i = i << 32 - length
                                    i = i >> 32 - length
                                    wthread_upload_return_data = wthread_upload_return_data & i.ToString
                                Else
                                    wthread_upload_return_data = wthread_upload_return_data & u.ToString
                                End If

                                l = l + 1
                        End Select
                    Next
                    ' Progress after each sample: with 100 samples of 4 items, p = 400 and sample
                    ' 10 reports 100 * 40 / 400 = 10.
                    wthread_upload_progress = 100.0 * (((k + 1) * n) / p)
                Next
            End If
            wthread_upload_progress = 100
            wthread_upload_return = True
        Catch ex As System.Exception
            wthread_upload_ex = ex
            wthread_upload_return = False
            Exit Sub
        End Try
        ' After a normal finish the result is True unless a cancel was requested.
        wthread_upload_return = Not wthread_upload_cancel
    End Sub

    ''' <summary>
    ''' PPMAC bulk fetch. It expects p = samples times items values and gives GatherGetData a buffer
    ''' limit of Gather.LineLength times Gather.MaxLines. The values land in
    ''' wthread_upload_return_data_double, in the same sample-major order that ProcessDataValues
    ''' consumes. Progress is set to 100 once the call returns.
    ''' </summary>
    Private Sub UploadDataFast()
        Try
            Dim s As Integer = _controller.SendQuery("Gather.Samples")
            Dim e As Integer = _controller.SendQuery("Gather.MaxLines")
            s = System.Math.Min(s, e)
            Dim n As Integer = _controller.SendQuery("Gather.Items")
            Dim p As Integer = s * n
            wthread_upload_return_data = ""
            wthread_upload_return_data_double.Clear()
            If n > 0 Then
                Dim c As Integer
                Dim l As Integer = _controller.SendQuery("Gather.LineLength")
                l = l * e
                c = _controller.GatherGetData(wthread_upload_return_data_double, p, l)
                wthread_upload_progress = 100 * c / s
            End If
            wthread_upload_progress = 100
            wthread_upload_return = True
        Catch ex As System.Exception
            wthread_upload_ex = ex
            wthread_upload_return = False
            Exit Sub
        End Try
        wthread_upload_return = Not wthread_upload_cancel
    End Sub

    ''' <summary>
    ''' Inputs and results of the processing routines, shared with their helper threads in the same
    ''' way as the wthread_upload_ fields.
    ''' </summary>
    Private wthread_dataItemValues As List(Of Double)
    Private wthread_dataItems As String()
    Private wthread_plot_name As String
    Private wthread_progress As Integer
    Private wthread_cancel As Boolean
    Private wthread_return As Boolean
    Private wthread_ex As System.Exception

    ''' <summary>
    ''' Inline wrappers that load the wthread_ fields and run a processing routine on the calling
    ''' thread, used in continuous mode, where no helper thread is started.
    ''' </summary>
    Private Function ProcessData(ByVal plot_name As String, ByVal dataItems As String()) As Boolean
        wthread_dataItems = dataItems
        wthread_plot_name = plot_name
        wthread_progress = 0
        wthread_cancel = False
        wthread_return = False
        wthread_ex = Nothing
        ProcessData()
        Return wthread_return
    End Function

    Private Function ProcessDataValues(ByVal plot_name As String, ByVal dataItems As List(Of Double)) As Boolean
        wthread_dataItemValues = dataItems
        wthread_plot_name = plot_name
        wthread_progress = 0
        wthread_cancel = False
        wthread_return = False
        wthread_ex = Nothing
        ProcessDataValues()
        Return wthread_return
    End Function

    ''' <summary>
    ''' Turns the text tokens into points, one sample per loop pass and one item per dgis entry in
    ''' dgis order. Outside continuous mode the x value starts at 0 and steps by Period times
    ''' _servoTime. With Period 2 and _servoTime 0.5, samples sit at 0, 1, 2 and so on. The loop
    ''' stops while one token is still queued, so a final trailing token is never consumed.
    ''' </summary>
    Private Sub ProcessData()
        Try
            Dim d As Double
            Dim n As Double
            Dim buffer As String = ""
            Dim pmacAddress As String = ""
            Dim x As Single
            Dim q As New Queue(Of String)(wthread_dataItems)
            Dim ii As Integer = q.Count
            Dim dgi As DataGatheringItem
            If _dataItemSetSelected Is Nothing Then
                wthread_return = False
                Exit Sub
            End If
            If Not _singleshot Then
                _sample = 0
                d = 0
                n = Period * _servoTime
            End If
            Do While q.Count > 1 And Not wthread_cancel
                wthread_progress = 100 * (ii - q.Count) / ii
                If _singleshot Then
                    d = _sample
                    _sample += 1
                End If
                For Each dgi In dgis.Values
                    ' In continuous mode _sample is 0 only on the first cycle after DefineGather,
                    ' so old series are cleared once and later cycles append.
                    If _singleshot AndAlso (d = 0) Then
                        dgi(wthread_plot_name).Clear()
                    End If
                    If _controller.CpuType = PmacTypes.PPMAC Then
                        buffer = q.Dequeue
                        If _singleshot Then
                            ' Continuous mode reads the servo clock first in each sample and adds
                            ' the difference from the previous reading to _time. After a wrap (the
                            ' reading went down), the step is _overflow_time - _last_time + x:
                            ' with _overflow_time 200, last 190 and new reading 10, _time grows by
                            ' 20. Other items then use _time as their x value.
                            If dgi.Name = SERVO_CLOCK_SOURCE_NAME Then
                                'get servo time from servo clock gathered variable
                                pmacAddress = dgi.AddValue(buffer, d, wthread_plot_name, d)
                                dgi.Calculate(wthread_plot_name, Nothing)
                                x = dgi(wthread_plot_name)(CInt(d)).Y 'current time
                                If d = 0 Then _last_time = x 'first point
                                'get current time, increment time, look for counter overflow
                                If x < _last_time Then
                                    _time += _overflow_time - _last_time + x 'there was an overflow
                                Else
                                    _time += x - _last_time 'else calculate sampling time
                                End If
                                _last_time = x 'update last time
                            Else
                                pmacAddress = dgi.AddValue(buffer, _time, wthread_plot_name, d)
                            End If
                        Else
                            pmacAddress = dgi.AddValue(buffer, d, wthread_plot_name, -1)
                        End If
                    Else
                        ' On the other types each token must be 12 characters. An item takes a new
                        ' token when nothing is carried over, or when its address type is above Y
                        ' and fewer than 12 characters remain. Its text is then cut to the part it
                        ' uses: for X the first 6 characters plus anything beyond 12, for Y
                        ' everything after the first 6.
                        If pmacAddress = "" Or (pmacAddress.Length < 12 And dgi.Source.PmacAddress.AddressType > PmacAddressTypes.Y) Then
                            buffer = q.Dequeue
                            ' A token of any other length stops processing with an error that
                            ' shows the token. UploadData catches it and offers a retry.
                            If Not buffer.Length = 12 Then
                                'most probably there was a missed character of a signal in the data string due to a slow serial usb converter
                                Throw New Exception("Gathered data item not valid." & vbCrLf & "Data received (hex): " & buffer & vbCrLf & "Possible communication error.")
                            End If
                            pmacAddress = pmacAddress + buffer
                        End If
                        If dgi.Source.PmacAddress.AddressType = PmacAddressTypes.X Then
                            pmacAddress = pmacAddress.Substring(0, 6) & pmacAddress.Substring(12, pmacAddress.Length - 12)
                        ElseIf dgi.Source.PmacAddress.AddressType = PmacAddressTypes.Y Then
                            pmacAddress = pmacAddress.Substring(6, pmacAddress.Length - 6)
                        End If

                        If _singleshot Then
                            If dgi.Name = SERVO_CLOCK_SOURCE_NAME Then
                                'get servo time from servo clock gathered variable
                                pmacAddress = dgi.AddRawValue(pmacAddress, d, wthread_plot_name, d)
                                dgi.Calculate(wthread_plot_name, Nothing) 'for servo, there is no math operation
                                x = dgi(wthread_plot_name)(CInt(d)).Y 'current time
                                If d = 0 Then _last_time = x 'first point
                                'get current time, increment time, look for counter overflow
                                If x < _last_time Then
                                    _time += _overflow_time - _last_time + x 'there was an overflow
                                Else
                                    _time += x - _last_time 'else calculate sampling time
                                End If
                                _last_time = x 'update last time
                            Else
                                pmacAddress = dgi.AddRawValue(pmacAddress, _time, wthread_plot_name, d)
                            End If
                        Else
                            ' AddRawValue's return value becomes the carried text that the next
                            ' item in this sample checks. The carry is dropped at the end of each
                            ' sample, so data words never span samples.
                            pmacAddress = dgi.AddRawValue(pmacAddress, d, wthread_plot_name, -1)
                        End If
                    End If
                Next
                ' On a single-line If, both statements after the colon depend on the condition, so
                ' _sample only counts here outside continuous mode.
                If Not _singleshot Then d = d + n : _sample += 1
                If Not pmacAddress = "" Then pmacAddress = ""
            Loop

        Catch ex As System.Exception
            wthread_ex = ex
            wthread_return = False
            Exit Sub
        End Try
        wthread_return = Not wthread_cancel
    End Sub

    ''' <summary>
    ''' Double-value counterpart of ProcessData for the PPMAC bulk fetch. It consumes exactly one
    ''' queued value per item per sample, until the queue is empty or a cancel arrives, and builds
    ''' the same time axes as ProcessData.
    ''' </summary>
    Private Sub ProcessDataValues()
        Try
            Dim d As Double
            Dim n As Double
            Dim buffer As Double = 0
            Dim pmacAddress As Double = 0
            Dim x As Single
            Dim q As New Queue(Of Double)(wthread_dataItemValues)
            Dim ii As Integer = q.Count
            Dim dgi As DataGatheringItem
            If _dataItemSetSelected Is Nothing Then
                wthread_return = False
                Exit Sub
            End If
            If Not _singleshot Then
                _sample = 0
                d = 0
                n = Period * _servoTime
            End If
            Do While q.Count > 0 And Not wthread_cancel
                wthread_progress = 100 * (ii - q.Count) / ii
                If _singleshot Then
                    d = _sample
                    _sample += 1
                End If
                For Each dgi In dgis.Values
                    ' As in ProcessData, series are cleared only on the first continuous-mode
                    ' sample after a new definition.
                    If _singleshot AndAlso (d = 0) Then
                        dgi(wthread_plot_name).Clear()
                    End If
                    If _controller.CpuType = PmacTypes.PPMAC Then
                        buffer = q.Dequeue
                        If _singleshot Then
                            ' The servo-clock value advances the continuous-mode _time, including
                            ' the wrap step, before the following items of the same sample are
                            ' stored at that time.
                            If dgi.Name = SERVO_CLOCK_SOURCE_NAME Then
                                'get servo time from servo clock gathered variable
                                pmacAddress = dgi.AddDoubleValue(buffer, d, wthread_plot_name, d)
                                dgi.Calculate(wthread_plot_name, Nothing)
                                x = dgi(wthread_plot_name)(CInt(d)).Y 'current time
                                If d = 0 Then _last_time = x 'first point
                                'get current time, increment time, look for counter overflow
                                If x < _last_time Then
                                    _time += _overflow_time - _last_time + x 'there was an overflow
                                Else
                                    _time += x - _last_time 'else calculate sampling time
                                End If
                                _last_time = x 'update last time
                            Else
                                pmacAddress = dgi.AddDoubleValue(buffer, _time, wthread_plot_name, d)
                            End If
                        Else
                            pmacAddress = dgi.AddDoubleValue(buffer, d, wthread_plot_name, -1)
                        End If
                    End If
                Next
                ' Outside continuous mode the x value moves on by one gather period per sample.
                If Not _singleshot Then d = d + n : _sample += 1
                If pmacAddress Then pmacAddress = Nothing
            Loop

        Catch ex As System.Exception
            wthread_ex = ex
            wthread_return = False
            Exit Sub
        End Try
        wthread_return = Not wthread_cancel
    End Sub


#End Region

#Region "Service"
    ''' <summary>
    ''' Service identity reported to the service host.
    ''' </summary>
    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Vallerix.BrileLin.Driver.DataGathering"
        End Get
    End Property
    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return Services.SERVICE_PRIORITY.VALLERIX_BRILELIN_DRIVER_DATAGATHERING
        End Get
    End Property
    ''' <summary>
    ''' The periodic service timer is always switched off; all work is driven by Gather calls and
    ''' their worker threads.
    ''' </summary>
    Public Overrides Sub Service_OnTimerEnabled(ByRef value As Boolean)
        value = False
    End Sub
    Public Overrides ReadOnly Property Service_Settings() As Object
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Keeps the loaded service that is exactly of type Controller. Every controller access in this
    ''' class depends on this having happened first.
    ''' </summary>
    Protected Overrides Sub Service_OnServiceLoaded(ByVal s As IService)
        If s.GetType Is GetType(Controller) Then
            _controller = s
        End If
    End Sub
#End Region


End Class
