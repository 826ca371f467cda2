Imports Vallerix.Services
Imports Vallerix.Diagnostics

Namespace Vallerix.BrileLin.Driver
''' <summary>
''' Service that programs the controller's data-gathering registers and turns the uploaded buffer
''' into named series. Every gathered and math item is also held in dis, next to a "Time" item that
''' must always exist there.
''' </summary>
Public Class DataGathering
    Inherits Service

    Private _controller As Controller
    ''' <summary>
    ''' The order of dgis fixes both the I-variable each item is written to in DefineGather and the
    ''' column each item reads in UploadData, so dgis must not change between the two.
    ''' </summary>
    Private dgis As Dictionary(Of String, DataGatheringItem)
    Private dmis As Dictionary(Of String, DataMathItem)
    Private dis As Dictionary(Of String, IDataItem)
    ''' <summary>
    ''' Set only by CalculatePeriod. Until DefineGather has run it is 0, and the time axis built in
    ''' GetGatheredData is then all zeros.
    ''' </summary>
    Private servoTime As Double
    Private plotTime As Double
    Private plotSamples As Integer = 1024

    Public Event OnGathering(sender As DataGathering, ByRef cancel As Boolean)

    Public Property Period As Integer
        Get
            ' CPU types above Brick use I5049 for the period and Brick and below use I19. The mask
            ' properties use the same split.
            If _controller.CpuType > CpuTypes.Brick Then
                Return _controller.Send("I5049")
            Else
                Return _controller.Send("I19")
            End If
        End Get
        Set(value As Integer)
            ' Clamped to 0..&H7FFFFF (8388607) before sending, so an out-of-range value is written
            ' as the nearest limit.
            If value > &H7FFFFF Then value = &H7FFFFF
            If value < 0 Then value = 0
            If _controller.CpuType > CpuTypes.Brick Then
                _controller.Send("I5049=" & value)
            Else
                _controller.Send("I19=" & value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bit n enables gathered item n+1 and covers the first 24 items.
    ''' </summary>
    Private Property SelectionMask1 As Integer
        Get
            If _controller.CpuType > CpuTypes.Brick Then
                Return _controller.Send("I5050")
            Else
                Return _controller.Send("I20")
            End If
        End Get
        Set(value As Integer)
            If _controller.CpuType > CpuTypes.Brick Then
                _controller.Send("I5050=" & value)
            Else
                _controller.Send("I20=" & value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Covers items 25 to 48 on larger CPUs. On Brick and below it reads as 0 and writes are
    ''' ignored.
    ''' </summary>
    Private Property SelectionMask2 As Integer
        Get
            If _controller.CpuType > CpuTypes.Brick Then
                Return _controller.Send("I5051")
            Else 'Power Brick supports only 24 gathered items
                Return 0
            End If
        End Get
        Set(value As Integer)
            If _controller.CpuType > CpuTypes.Brick Then
                _controller.Send("I5051=" & value)
            End If
        End Set
    End Property

    ''' <summary>Gets or sets the plot time in miliseconds</summary>
    Public Property Time As Double
        Get
            Return plotTime
        End Get
        Set(value As Double)
            ' CalculatePeriod overwrites this during DefineGather with the rounded-up time
            ' actually covered, so Time can read back larger than it was set.
            plotTime = value
        End Set
    End Property

    ''' <summary>Gets or sets the number of samples counted when plotting</summary>
    Public Property Samples As Integer
        Get
            Return plotSamples
        End Get
        Set(value As Integer)
            plotSamples = value
        End Set
    End Property

    ''' <summary>Returns an data-gathering item</summary>
    ''' <param name="name">Item name</param>
    ''' <param name="address">PMAC address of the item</param>
    ''' <param name="startbit">Start bit of data</param>
    ''' <param name="countbits">Number of bits counted from start bit (0 means 24 bits)</param>
    ''' <param name="signed">Data is signed</param>
    ''' <param name="factor">Factor to multiply data with when retrieving data</param>
    ''' <param name="units">Units of data</param>
    ''' <param name="sortIndex">Sorting index for listing item.</param>
    ''' <returns>data-gathering item</returns>
    ''' <remarks>Do not add time </remarks>
    Public Function AddSource(name As String, address As String, startbit As Integer, countbits As Integer, signed As Boolean, factor As Single, units As String, sortIndex As Integer) As IDataItem
        Dim dgi As New DataGatheringItem(_controller, name, address, startbit, countbits, signed, factor, units, sortIndex)
        AddDataGatheringItem(dgi)
        Return dgi
    End Function

    ''' <summary>Returns a data-math item that does (a operation b)</summary>
    ''' <param name="name">Item name</param>
    ''' <param name="operation">Math operation to perform</param>
    ''' <param name="a">Data item</param>
    ''' <param name="b">Value</param>
    ''' <param name="factor">Factor to multiply data with when retrieving data</param>
    ''' <param name="units">Units of data</param>
    ''' <param name="sortIndex">Sorting index for listing item.</param>
    ''' <returns>data-math item</returns>
    Public Function AddSource(name As String, operation As DataMathOperations, ByRef a As IDataItem, b As Double, factor As Single, units As String, sortIndex As Integer) As IDataItem
        Dim dmj As New DataMathItem(_controller, name, operation, a, b, factor, units, sortIndex)
        AddDataMathItem(dmj)
        Return dmj
    End Function

    ''' <summary>Returns a data-math item that does (b operation a)</summary>
    ''' <param name="name">Item name</param>
    ''' <param name="operation">Math operation to perform</param>
    ''' <param name="b">Value</param>
    ''' <param name="a">Data item</param>
    ''' <param name="factor">Factor to multiply data with when retrieving data</param>
    ''' <param name="units">Units of data</param>
    ''' <param name="sortIndex">Sorting index for listing item.</param>
    ''' <returns>data-math item</returns>
    Public Function AddSource(name As String, operation As DataMathOperations, b As Double, ByRef a As IDataItem, factor As Single, units As String, sortIndex As Integer) As IDataItem
        Dim dmj As New DataMathItem(_controller, name, operation, b, a, factor, units, sortIndex)
        AddDataMathItem(dmj)
        Return dmj
    End Function

    Public Function AddSource(name As String, operation As DataMathOperations, ByRef a As IDataItem, ByRef b As IDataItem, factor As Single, units As String, sortIndex As Integer) As IDataItem
        Dim dmj As New DataMathItem(_controller, name, operation, a, b, factor, units, sortIndex)
        AddDataMathItem(dmj)
        Return dmj
    End Function


    ''' <summary>Returns a data-math item that calculates f(name) as specified in calculation</summary>
    ''' <param name="name">Item name</param>
    ''' <param name="calculation">Math calculation to perform</param>
    ''' <param name="f">Data item</param>
    ''' <param name="factor">Factor to multiply data with when retrieving data</param>
    ''' <param name="units">Units of data</param>
    ''' <param name="sortIndex">Sorting index for listing item.</param>
    ''' <returns>data-math item</returns>
    Public Function AddSource(name As String, calculation As DataMathCalculations, ByRef f As IDataItem, factor As Single, units As String, sortIndex As Integer) As IDataItem
        ' Calculations always use "Time" as the x series. dis("Time") throws KeyNotFoundException
        ' if "Time" has been removed.
        Dim dmj As New DataMathItem(_controller, name, calculation, f, dis("Time"), factor, units, sortIndex)
        AddDataMathItem(dmj)
        Return dmj
    End Function

    ''' <summary>Removes a source</summary>
    ''' <param name="name">Name of source</param>
    Public Sub RemoveSource(name As String)
        ' Removing a gathered item moves every later one to a lower I-variable slot at the next
        ' DefineGather.
        If dgis.ContainsKey(name) Then dgis.Remove(name)
        If dmis.ContainsKey(name) Then dmis.Remove(name)
        If dis.ContainsKey(name) Then dis.Remove(name)
    End Sub

    ''' <summary>Clears all gathered items and math items</summary>
    Public Sub ClearSources()
        dgis.Clear()
        dmis.Clear()
        dis.Clear()
        ' "Time" is put back because GetGatheredData writes it and the calculation overload of
        ' AddSource reads it.
        dis.Add("Time", New DataBaseItem(_controller, "Time", "Time [ms]", 0))
    End Sub

    Private Sub AddDataGatheringItem(ByRef dgi As DataGatheringItem)
        ' Names must be unique across gathered items, math items and "Time", because dis.Add
        ' throws ArgumentException on a duplicate.
        dgis.Add(dgi.Name, dgi)
        dis.Add(dgi.Name, dgi)
    End Sub
    Private Sub AddDataMathItem(ByRef dmi As DataMathItem)
        dmis.Add(dmi.Name, dmi)
        dis.Add(dmi.Name, dmi)
    End Sub
    ''' <summary>Gets all the added sources</summary>
    Public ReadOnly Property Sources As Dictionary(Of String, IDataItem)
        Get
            Return dis
        End Get
    End Property

    ''' <summary>
    ''' Configures PMAC for gathering.
    ''' Selection mask parameters and period are also defined.
    ''' </summary>
    Public Function DefineGather() As Boolean
        Dim pmacCmds As String
        Dim selMaskUInt64 As Long
        Dim selMaskUInt32A As Integer
        Dim selMaskUInt32B As Integer
        Dim i As Integer
        ' Larger CPUs take up to 48 items in I5001 to I5048, and Brick takes up to 24 in I21 to
        ' I44. More items throw before anything is sent.
        If _controller.CpuType > CpuTypes.Brick Then
            'There is a maximum limit of 48 terms
            'User should alter code below if his variables limit is lower
            ' otherwise he will take an error after DEFINE GATHER command
            If dgis.Count > 48 Then
                Trace.TraceData(GetType(DataGathering).FullName, Controller.Version, TraceEventType.Warning, Controller.BaseId + 9, _
                                "Can not gather more than 48 items, items count: " & dgis.Count)
                Throw New Exception("Can not gather more than 48 items")
            End If
            'Define First and Last Terms to be gathered
            i = 5001
            For Each dgi As DataGatheringItem In dgis.Values
                If i > 5048 Then Exit For 'Out of range
                If pmacCmds = "" Then
                    pmacCmds = "I" & i & "=" & dgi.DGAddress
                Else
                    pmacCmds = pmacCmds & vbCr & "I" & i & "=" & dgi.DGAddress
                End If
                i = i + 1
                selMaskUInt64 = selMaskUInt64 + 1
            Next
            'Calculate gathering setting
            selMaskUInt64 = 2 ^ selMaskUInt64 - 1
            ' The item count becomes a mask with that many low bits set, split into 24-bit halves.
            ' Example: 30 items give 2^30-1. The low 24 bits (&HFFFFFF) go to mask 1, and bits 24
            ' to 29 divided by &H1000000 give 63 for mask 2. With no items both masks are 0.
            selMaskUInt32A = (selMaskUInt64 And Convert.ToInt64("FFFFFF", 16))
            selMaskUInt32B = (selMaskUInt64 And Convert.ToInt64("FFFFFF000000", 16)) / Convert.ToInt32("1000000", 16)
        Else
            'On Power Brick (Pmac2), user has reserved first 19 terms,
            'Data is stored in terms I$21 - I$44
            i = 21
            'There is a maximum limit of 24 terms
            'User should alter code below if his variables limit is lower
            'otherwise he will take an error after DEFINE GATHER command
            If dgis.Count > 24 Then
                Trace.TraceData(GetType(DataGathering).FullName, Controller.Version, TraceEventType.Warning, Controller.BaseId + 10, _
                                "Can not gather more than 24 items, items count: " & dgis.Count)
                Throw New Exception("Can not gather more than 24 items")
            End If

            For Each dgi As DataGatheringItem In dgis.Values
                If i > 44 Then Exit For 'Out of range
                If pmacCmds = "" Then
                    pmacCmds = "I" & i & "=" & dgi.DGAddress
                Else
                    pmacCmds = pmacCmds & vbCr & "I" & i & "=" & dgi.DGAddress
                End If
                i = i + 1
                selMaskUInt64 = selMaskUInt64 + 1
            Next
            'Calculate gathering setting
            'the following does only apply to CpuTypes.Brick
            selMaskUInt64 = 2 ^ selMaskUInt64 - 1
            selMaskUInt32A = CInt(selMaskUInt64)
            selMaskUInt32B = 0
        End If
        'Set DG address
        _controller.Send(pmacCmds)
        'Set Mask
        SelectionMask1 = selMaskUInt32A
        SelectionMask2 = selMaskUInt32B
        'Period needs recalculation
        Period = CalculatePeriod()

        ' DEFINE GATHER is sent only after the addresses, masks and period are written, so the
        ' controller sets up gathering with them.
        _controller.Send("DEFINE GATHER")
        Return True
    End Function

    ''' <summary>
    ''' Returns the gather period in servo cycles and rewrites plotTime to interval × servoTime ×
    ''' Samples. Example: plotTime 1000, Samples 1024 and servoTime 0.442 give t 0.977, interval
    ''' ceil(2.21) = 3, and plotTime 3 × 0.442 × 1024 = 1357.8.
    ''' </summary>
    Private Function CalculatePeriod() As Integer
        Dim interval As Integer
        Dim t As Double

        'Calculate servo time
        servoTime = _controller.ServoInterruptTime / 8388608

        'Calculate interval
        t = plotTime / Samples
        ' Ceiling rounds up so the gathered span never falls short of the requested time. A
        ' Samples of 0 with a positive plotTime makes t infinite, and CInt then throws
        ' OverflowException.
        interval = CInt(Math.Ceiling(t / servoTime))
        ' With a positive servoTime this is reached only when plotTime is zero or negative. The
        ' period then becomes one servo cycle.
        If interval < 1 Then
            interval = 1
            t = servoTime
        End If
        'Calculate and store time
        plotTime = interval * servoTime * Samples
        Return interval
    End Function

    ''' <summary>Gathers the data</summary>
    Public Sub Gather()
        Gather("GATHER", Nothing, False, Nothing, Nothing)
    End Sub

    ''' <summary>Gathers data with a special gathering program</summary>
    ''' <param name="command">Gathering program if different than standard "GATHER"</param>
    Public Sub Gather(command As String)
        Gather(command, Nothing, False, Nothing, Nothing)
    End Sub

    ''' <summary>Gathers data with a special gathering program</summary>
    ''' <param name="command">Gathering program if different than standard "GATHER"</param>
    ''' <param name="abort">Abort switch</param>
    Public Sub Gather(command As String, ByRef abort As Boolean)
        Gather(command, Nothing, abort, Nothing, Nothing)
    End Sub

    ''' <summary>Gathers data with a special gathering program</summary>
    ''' <param name="command">Gathering program if different than standard "GATHER"</param>
    ''' <param name="trigger">PMAC address to trigger gathering</param>
    ''' <param name="triggerStopValue">the PMAC register should have after command is finished</param>
    ''' <remarks>When triggerStopValue is not nothing or empty, controller waits trigger to equal triggerStopValue.</remarks>
    ''' <param name="abort">Abort switch</param>
    Public Sub Gather(command As String, trigger As String, ByRef abort As Boolean, triggerStopValue As String, triggerResetValue As String)
        ' Resets the buffer and starts command. It then waits until the trigger reaches its stop
        ' value, the caller aborts or cancels, or 1.5 × plotTime passes without a trigger. Errors
        ' are traced and shown, never rethrown.
        Dim cancel As Boolean
        Dim stopping As Boolean
        Dim sent As Boolean
        Try
            ' Deleting and redefining the buffer first drops samples left from an earlier run.
            _controller.Send("DELETE GATHER")
            _controller.Send("DEFINE GATHER")
            abort = False
            If trigger IsNot Nothing Then
                ' The trigger is set to its reset value before command starts, so a stale stop
                ' value cannot end the run at once.
                If triggerResetValue IsNot Nothing And triggerResetValue <> "" Then
                    _controller.Send(trigger & "=" & triggerResetValue)
                End If
            End If
            _controller.Send(command)
            ' Polls about ten times per plot time. Example: plotTime 1357.8 gives a 136 ms poll
            ' interval. At 5 ms or less it rounds to 0 and every pass polls.
            Dim delay As Long = plotTime / 10
            Dim nextDelay As Long = delay
            Dim gS As Stopwatch
            Dim data As Integer
            Dim isDataGathering As Boolean = True
            gS = New Stopwatch
            gS.Start()
            Do
                Threading.Thread.Sleep(0)
                If gS.ElapsedMilliseconds > nextDelay Then
                    ' The trigger is read only when both trigger and triggerStopValue are
                    ' non-empty, and it is compared numerically through Val.
                    If trigger IsNot Nothing And trigger <> "" And triggerStopValue IsNot Nothing And triggerStopValue <> "" Then
                        data = Val(_controller.Send(trigger))
                        If data = Val(triggerStopValue) Then stopping = True
                    End If
                    'At this point _controller.GlobalStatusRegister is obsolete. 
                    'A new controller.StatusRegister() is formed and read from PMAC, but it's instance is not assigned to _controller.GlobalStatusRegister anymore.
                    'for legacy purposes only the variable is updated manually with reading the partial status register G5031/Pmac2!M31
                    isDataGathering = _controller.GlobalStatusRegister.DataGatheringFunctionOn
                    nextDelay = gS.ElapsedMilliseconds + delay
                End If
                ' Raised on every pass, not only on polls. A handler sets cancel to True to stop
                ' gathering.
                RaiseEvent OnGathering(Me, cancel)
                ' The timeout fires at 1.5 × plotTime (1500 ms for plotTime 1000). sent keeps it
                ' from firing again while the loop waits on a trigger.
                If stopping Or abort Or cancel Or (gS.ElapsedMilliseconds > plotTime + plotTime * 0.5 And Not sent) Then
                    _controller.Send("ENDG")
                    sent = True
                    ' With a stop value set, ENDG alone does not end the loop. It keeps waiting
                    ' for the trigger, abort or cancel.
                    If trigger IsNot Nothing And trigger <> "" And triggerStopValue IsNot Nothing And triggerStopValue <> "" Then Continue Do
                    stopping = True
                End If
            Loop Until stopping Or abort Or cancel
            gS.Stop()
        Catch ex As Exception
            Trace.TraceData(Me.GetType.FullName, Controller.Version, TraceEventType.Warning, Controller.BaseId + 8, New Exception("An error occurred during gathering", ex))
            MsgBox("An error occurred during gathering." & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, Controller.Source)
        End Try
    End Sub

    ''' <summary>
    ''' Gets all gathered data
    ''' </summary>
    ''' <returns>Dictionary of gathered items</returns>
    Public Function GetGatheredData() As Dictionary(Of String, IDataItem)
        Try
            Dim ts As New List(Of Double)
            Dim len As Integer
            Dim t As Double
            'Read Data from PMAC
            If Not UploadData() Then Return Nothing
            'Check if PMAC data counts are equal
            If dgis.Count > 0 Then
                ' The time axis gets as many points as the longest gathered series.
                len = Integer.MinValue
                For Each gi As DataGatheringItem In dgis.Values
                    If gi.Values.Count > len Then len = gi.Values.Count
                Next
                If len > 0 Then
                    ' The step is the period read back from the controller times servoTime.
                    ' Example: Period 3 and servoTime 0.442 give 0, 1.326, 2.652 ms and so on.
                    t = Me.Period * servoTime
                    Dim vt As Double = 0
                    For i As Integer = 1 To len
                        ts.Add(vt)
                        vt = vt + t
                    Next
                    dis("Time").Values = ts
                Else
                    Throw New Exception("Too few gathered items.")
                End If

            Else
                Throw New Exception("Too few gathered sources")
            End If

            ' Math items are recomputed after Time is filled, so calculations against it use this
            ' run's axis.
            For Each dmi As DataMathItem In dmis.Values
                dmi.Calculate()
            Next

            Return dis
        Catch ex As Exception
            Trace.TraceData(Me.GetType.FullName, Controller.Version, TraceEventType.Warning, Controller.BaseId + 15, New Exception("An error occurred getting gathered data", ex))
            MsgBox("An error occurred getting gathered data." & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, Controller.Source)
        End Try
        Return Nothing
    End Function

    ''' <summary>Uploads data from PMAC</summary>
    Private Function UploadData() As Boolean
        Dim answer As MsgBoxResult
        Dim value As String
        Dim values As String()
        Dim dgi As DataGatheringItem
        Do
            answer = MsgBoxResult.Ok
            Try
                ' ENDG is sent first so gathering has stopped before LIST GATHER reads the buffer.
                _controller.Send("ENDG")
                value = _controller.Send("LIST GATHER")
                ' Line breaks become spaces so every word splits on the same separator. Empty
                ' words are skipped below.
                If value IsNot Nothing Then value = value.Replace(vbCr, " ")
                'Separate gathered values
                values = Split(value, " ")
                If values.Length > 0 Then
                    Dim index As Integer = 0
                    For Each item As KeyValuePair(Of String, DataGatheringItem) In dgis
                        dgi = item.Value
                        Dim m As New List(Of String)
                        ' Samples arrive interleaved in DefineGather order, so item k takes every
                        ' dgis.Count-th word starting at k. Example: with 3 items and words w0 to
                        ' w8, item 0 gets w0, w3 and w6.
                        For i As Integer = index To values.Length - 1 Step dgis.Count
                            value = values(i)
                            If value <> "" Then
                                ' Each sample must be 12 hex digits (48 bits). Any other length
                                ' throws and offers a retry.
                                If Len(value) <> 12 Then
                                    Throw New Exception("Gathered data item not valid." & vbCrLf & "Data received (hex): " & value & vbCrLf & "Possible communication error.")
                                Else
                                    m.Add(value)
                                End If
                            End If
                        Next
                        dgi.RawValues = m
                        index = index + 1
                    Next
                Else
                    Throw New Exception("Too few gathered items.")
                End If
            Catch ex As Exception
                Trace.TraceData(Me.GetType.FullName, Controller.Version, TraceEventType.Warning, Controller.BaseId + 11, New Exception("An error occurred reading gathered data", ex))
                ' OkCancel Or YesNo equals the RetryCancel value, so the dialog shows Retry and
                ' Cancel. Retry runs the upload again, and Cancel makes the function return False.
                answer = MsgBox("An error occurred reading gathered data. " & vbCrLf & ex.ToString & vbCrLf & "Do you want to try uploading the gathered data again?", _
                                MsgBoxStyle.OkCancel Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Controller.Source)
            End Try
        Loop Until answer <> MsgBoxResult.Retry
        ' answer stays Ok only when a pass finishes without an exception.
        If answer = MsgBoxResult.Ok Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Service Properties"
    Public Overrides ReadOnly Property Service_Name As String
        Get
            Return "Vallerix.BrileLin.Driver.DataGathering"
        End Get
    End Property
#End Region

#Region "Service Methods"
    Public Overrides Sub Service_Load()
        ' The Controller service must already be loaded, otherwise Item throws
        ' KeyNotFoundException.
        _controller = CType(CType(RunningServices, Dictionary(Of Type, IService)).Item(GetType(Controller)), Controller)
        dgis = New Dictionary(Of String, DataGatheringItem)
        dmis = New Dictionary(Of String, DataMathItem)
        dis = New Dictionary(Of String, IDataItem)
        ' "Time" exists from load on so the calculation overload of AddSource and GetGatheredData
        ' can index it.
        dis.Add("Time", New DataBaseItem(_controller, "Time", "Time [ms]", 0))
    End Sub

#End Region
End Class
End Namespace
