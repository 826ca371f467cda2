' Runs a serial link to a hand terminal and turns its byte stream into discrete ":"-prefixed
' messages. The port's DataReceived handler pushes raw bytes into a locked queue. A background
' worker, started by OnOpen, drains that queue one byte at a time into a string buffer. It cuts
' messages out of the buffer either when a following colon arrives or when a known prefix has
' reached its fixed length, and raises CommunicationEvent for each one. Sends that take a response
' switch draining off while they run, and OnClose or a reopen stops the worker through a shared
' stop flag before the port is touched.
Option Explicit On
Option Strict On

Imports System.IO.Ports
Imports System.Text

Imports Vallerix.Cmm.Driver.Communication
Imports HandTerminalRs232 = Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection.Rs232.Rs232
Imports Vallerix.Diagnostics
Imports Vallerix.BrileLin.Driver.Devices

Namespace Communication
    ''' <summary>
    ''' Fills the On* hooks of the Rs232 base and uses the base's pMsComm port, so opening, sending,
    ''' flushing and closing go through the base's public methods, which land here.
    ''' </summary>
    Friend Class HT400Rs232
        Inherits Rs232

        ''' <summary>
        ''' Settings handed to MsCommOpen and shown by ToString; replacing them through
        ''' Configuration reopens an open port.
        ''' </summary>
        Private pConfiguration As HandTerminalRs232

        ''' <summary>
        ''' When False, the worker skips draining _qbuffer, so bytes pile up there until the flag is
        ''' set again; it is mirrored into the base's MsCommEventEnabled.
        ''' </summary>
        Private _commEventEnabled As Boolean
        ''' <summary>
        ''' Written by OnOpen and OnClose to end the worker loop, and reset to False when a worker
        ''' starts; it is only tested after each 10 ms sleep, so a stop takes effect within one
        ''' cycle plus any drain in progress.
        ''' </summary>
        Private _commEventStop As Boolean
        Private _commEventThread As Threading.Thread
        ''' <summary>
        ''' Guards _qbuffer between the serial port's event thread, which enqueues, and the worker
        ''' thread, which dequeues.
        ''' </summary>
        Private _qbuffer_lock As Object = New Object
        Private _qbuffer As Queue(Of Byte) = New Queue(Of Byte)
        ''' <summary>
        ''' Holds decoded characters not yet emitted as a message and is touched only by the worker;
        ''' it starts as Nothing, which VB's &amp;= treats as an empty string, and OnOpen does not
        ''' reset it.
        ''' </summary>
        Private _sbuffer As String

        Friend Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
        Friend Event CommunicationClosed(ByVal sender As IDevice, ByVal e As EventArgs)
        ''' <summary>
        ''' Raised on the worker thread while _qbuffer_lock is held, so a slow handler holds up
        ''' DataReceived from enqueueing newly arrived bytes.
        ''' </summary>
        Friend Event CommunicationEvent(ByVal sender As IDevice, ByVal e As DataEventArgs)

        ''' <summary>
        ''' Only stores the settings; the port is not opened until the base's Open runs OnOpen.
        ''' </summary>
        Public Sub New(ByVal configuration As HandTerminalRs232)
            pConfiguration = configuration
        End Sub

        Public Property Configuration() As HandTerminalRs232
            Get
                Return pConfiguration
            End Get
            Set(ByVal value As HandTerminalRs232)
                pConfiguration = value

                ' Reopening makes new settings take effect at once; a closed port just keeps them
                ' for its next open.
                If IsOpen Then
                    Close()
                    Open()
                End If
            End Set
        End Property

        Private Property CommEventEnabled() As Boolean
            Get
                Return _commEventEnabled
            End Get
            Set(ByVal value As Boolean)
                ' Writes only on a real change, so repeated enable or disable calls from the
                ' OnSend overloads do not touch the base property again.
                If value <> _commEventEnabled Then
                    _commEventEnabled = value

                    MsCommEventEnabled = _commEventEnabled
                End If
            End Set
        End Property

        ''' <summary>
        ''' Body of the worker thread; it loops until _commEventStop is set, draining and parsing
        ''' whenever events are enabled.
        ''' </summary>
        Private Sub CommEventThreadStart()
            Dim rxByte As Byte
            Dim rxDisgardByte As Queue(Of Byte) = New Queue(Of Byte)


            ' Cleared at entry, so a worker started right after a previous stop request still
            ' loops.
            _commEventStop = False

            Do
                ' Outside the enabled state nothing is dequeued, so bytes that arrive during a
                ' response-taking send are parsed only after that send re-enables events.
                If _commEventEnabled Then
                    SyncLock _qbuffer_lock
                        ' Empties the whole queue on each wake, and the split and prefix checks
                        ' below run after every single byte.
                        While _qbuffer.Count > 0
                            rxByte = _qbuffer.Dequeue()

                            ' The byte is decoded on its own with ASCII, so any byte above 127
                            ' turns into '?' in the buffer.
                            Dim tmp = New Byte(0) {}
                            tmp(0) = rxByte
                            _sbuffer &= System.Text.Encoding.ASCII.GetString(tmp)

                            ' Splitting on colons emits each message that is closed by a following
                            ' colon; for ":$H\r:" the parts are "", "$H\r", "", so ":$H\r" is
                            ' raised and the buffer becomes ":". For ":$A:$B:$C" both ":$A" and
                            ' ":$B" are raised and ":$C" is kept, and any text before the first
                            ' colon is dropped.
                            Dim tmp2 As String() = _sbuffer.Split(New Char() {":"c})

                            If tmp2.Length > 2 Then
                                For i As Integer = 1 To tmp2.Length - 2
                                    RaiseEvent CommunicationEvent(Me, New DataEventArgs(":" & tmp2(i)))
                                Next
                                ' Keeps the trailing part, which has no closing colon yet, with
                                ' its colon restored so that the prefix checks below can match it.
                                _sbuffer = ":" & tmp2(tmp2.Length - 1)
                            End If

                            'check for complete messages
                            If _sbuffer.StartsWith(":$AA") And _sbuffer.Length >= 6 Then
                                'AXIS STOP
                                'AXIS SENDS $AAT AS A MOVE HAS STOPPED (TIMEOUT IS IF A MOVE TAKES OVER FIVE MINUTES).
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 6)))
                                ' Each prefix branch emits a fixed-length message once enough
                                ' characters have arrived, without waiting for the next colon; for
                                ' example ":$K+00+10,1<CR>" is 12 characters and goes out the
                                ' moment the twelfth one lands. Only one branch acts per byte, and
                                ' whatever is left is checked again after the next byte.
                                _sbuffer = _sbuffer.Remove(0, 6)
                            ElseIf _sbuffer.StartsWith(":$AE") And _sbuffer.Length >= 6 Then
                                'AXIS ON
                                'AXIS SENDS "$AEV" AFTER LEFT OR RIGHT SENSOR PAIR PROGRAM EXECUTION HAS BEEN ENABLED
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 6)))
                                _sbuffer = _sbuffer.Remove(0, 6)
                            ElseIf _sbuffer.StartsWith(":$BP") And _sbuffer.Length >= 12 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 12)))
                                _sbuffer = _sbuffer.Remove(0, 12)
                            ElseIf _sbuffer.StartsWith(":$Country") And _sbuffer.Length >= 11 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 11)))
                                _sbuffer = _sbuffer.Remove(0, 11)
                            ElseIf _sbuffer.StartsWith(":$D") And _sbuffer.Length >= 11 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 11)))
                                _sbuffer = _sbuffer.Remove(0, 11)
                            ElseIf _sbuffer.StartsWith(":$F") And _sbuffer.Length >= 6 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 6)))
                                _sbuffer = _sbuffer.Remove(0, 6)
                            ElseIf _sbuffer.StartsWith(":$H") And _sbuffer.Length >= 5 Then
                                'Cut 4 HIGH, CUT 4 always sends :$H<CR>
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 5)))
                                _sbuffer = _sbuffer.Remove(0, 5)
                            ElseIf _sbuffer.StartsWith(":$I") And _sbuffer.Length >= 5 Then
                                'Cut 4 LOW, CUT 4 always sends :$I <CR>
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 5)))
                                _sbuffer = _sbuffer.Remove(0, 5)
                            ElseIf _sbuffer.StartsWith(":$K") And _sbuffer.Length >= 12 Then
                                'Keystroke sends :$K+00+10,1<CR>
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 12)))
                                _sbuffer = _sbuffer.Remove(0, 12)
                            ElseIf _sbuffer.StartsWith(":$LX") And _sbuffer.Length >= 15 Then
                                'XZT
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 15)))
                                _sbuffer = _sbuffer.Remove(0, 15)
                            ElseIf _sbuffer.StartsWith(":$MC") And _sbuffer.Length >= 6 Then
                                'CONTROL RESET
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 6)))
                                _sbuffer = _sbuffer.Remove(0, 6)
                            ElseIf _sbuffer.StartsWith(":$ME") And _sbuffer.Length >= 6 Then
                                'CONTROL RESET
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 6)))
                                _sbuffer = _sbuffer.Remove(0, 6)
                            ElseIf _sbuffer.StartsWith(":$M ") And _sbuffer.Length >= 21 Then
                                'MOTOR ON/OFF
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 21)))
                                _sbuffer = _sbuffer.Remove(0, 21)
                            ElseIf _sbuffer.StartsWith(":$NH") And _sbuffer.Length >= 6 Then
                                'MOTOR ON/OFF
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 6)))
                                _sbuffer = _sbuffer.Remove(0, 6)
                            ElseIf _sbuffer.StartsWith(":$NX") And _sbuffer.Length >= 15 Then
                                'MOTOR NEXT
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 15)))
                                _sbuffer = _sbuffer.Remove(0, 15)
                            ElseIf _sbuffer.StartsWith(":$OFF") And _sbuffer.Length >= 9 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 9)))
                                _sbuffer = _sbuffer.Remove(0, 9)
                            ElseIf _sbuffer.StartsWith(":$P") And _sbuffer.Length >= 5 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 5)))
                                _sbuffer = _sbuffer.Remove(0, 5)
                            ElseIf _sbuffer.StartsWith(":$Q") And _sbuffer.Length >= 5 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 5)))
                                _sbuffer = _sbuffer.Remove(0, 5)
                            ElseIf _sbuffer.StartsWith(":$RP") And _sbuffer.Length >= 6 Then
                                'MOTOR ON/OFF
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 6)))
                                _sbuffer = _sbuffer.Remove(0, 6)
                            ElseIf _sbuffer.StartsWith(":$S ") And _sbuffer.Length >= 21 Then
                                'STOP
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 21)))
                                _sbuffer = _sbuffer.Remove(0, 21)
                            ElseIf _sbuffer.StartsWith(":$SH") And _sbuffer.Length >= 8 Then
                                'STOP
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 8)))
                                _sbuffer = _sbuffer.Remove(0, 8)
                            ElseIf _sbuffer.StartsWith(":$SP") And _sbuffer.Length >= 6 Then
                                'PLOT PEN UP
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 6)))
                                _sbuffer = _sbuffer.Remove(0, 6)
                            ElseIf _sbuffer.StartsWith(":$S") And _sbuffer.Length >= 6 Then
                                'STOP or KEYSTROKE S
                                If _sbuffer.Substring(3, 1) <> "H" AndAlso _sbuffer.Substring(3, 1) <> " " Then
                                    'not :$SH0<cr> or :$S message, treat as stop
                                    RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 6)))
                                    _sbuffer = _sbuffer.Remove(0, 6)
                                End If
                            ElseIf _sbuffer.StartsWith(":$U") And _sbuffer.Length >= 5 Then
                                'HAND TERMINAL SLEEPING, RECEIVE CLICK
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 5)))
                                _sbuffer = _sbuffer.Remove(0, 5)
                            ElseIf _sbuffer.StartsWith(":$V") And _sbuffer.Length >= 8 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 8)))
                                _sbuffer = _sbuffer.Remove(0, 8)
                            ElseIf _sbuffer.StartsWith(":$WX") And _sbuffer.Length >= 15 Then
                                'MOTOR X TEST
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 15)))
                                _sbuffer = _sbuffer.Remove(0, 15)
                            ElseIf _sbuffer.StartsWith(":$X") And _sbuffer.Length >= 14 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 14)))
                                _sbuffer = _sbuffer.Remove(0, 14)
                            ElseIf _sbuffer.StartsWith(":$Y") And _sbuffer.Length >= 5 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(_sbuffer.Substring(0, 5)))
                                _sbuffer = _sbuffer.Remove(0, 5)
                            End If
                        End While
                    End SyncLock
                Else
                    rxDisgardByte.Clear()
                End If

                ' The 10 ms pause keeps the worker from spinning while it polls the queue and the
                ' stop flag.
                Threading.Thread.Sleep(10)
            Loop Until _commEventStop
        End Sub

        Protected Overrides ReadOnly Property OnIsOpen() As Boolean
            Get
                ' Reports the state of the base's underlying SerialPort, so IsOpen reflects the
                ' real port.
                Return pMsComm.IsOpen
            End Get
        End Property

        Public Overrides ReadOnly Property Type() As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property ReadBufferSize() As Integer
            Get
                Return pMsComm.ReadBufferSize
            End Get
        End Property

        Public Overrides ReadOnly Property WriteBufferSize() As Integer
            Get
                Return pMsComm.WriteBufferSize
            End Get
        End Property

        ' Opens a serial port.
        ' ********************************************************************
        Private onOpenGeneralLock As Boolean
        ''' <summary>
        ''' A plain Boolean stops a nested call from re-entering; it is not a lock between threads.
        ''' The method closes an open port, opens it with the stored settings and ASCII encoding,
        ''' starts a fresh worker, clears the queue, enables events and raises CommunicationOpened.
        ''' It returns False with a verbose trace if the port did not open.
        ''' </summary>
        Protected Overrides Function OnOpen() As Boolean
            If onOpenGeneralLock Then
                Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 122, "Thread already in, possible recursive call")
                Throw New Exception(Controller.baseId + 122, "Thread already in, possible recursive call", "OnOpen()")
            End If

            Try
                onOpenGeneralLock = True
                ' Open serial port.

                If IsOpen Then Close()
                MsCommOpen(pConfiguration, Encoding.ASCII)
                If IsOpen Then ' true
                    ' No worker yet, which is the case on the first open and after OnClose, so one
                    ' is simply started; otherwise the old one is stopped first.
                    If _commEventThread Is Nothing Then
                        _commEventThread = New Threading.Thread(AddressOf CommEventThreadStart)
                        _commEventThread.Name = "Vallerix.BrileLin.Driver.Communication.HT400Rs232.CommEvent"
                        _commEventThread.Start()

                        SyncLock _qbuffer_lock
                            ' Clearing after the worker starts throws away any bytes that were
                            ' queued before this point, though text already in _sbuffer is kept.
                            _qbuffer.Clear()
                        End SyncLock
                    Else
                        ' Asks the old worker to stop and gives it up to 2000 ms to leave its loop
                        ' before aborting it, so two workers never keep running together.
                        _commEventStop = True
                        If Not _commEventThread.Join(2000) Then
                            'thread does not exit abort it
                            _commEventThread.Abort()
                        End If

                        _commEventThread = New Threading.Thread(AddressOf CommEventThreadStart)
                        _commEventThread.Name = "Vallerix.BrileLin.Driver.Communication.HT400Rs232.CommEvent"
                        _commEventThread.Start()


                        SyncLock _qbuffer_lock
                            _qbuffer.Clear()
                        End SyncLock
                    End If
                    ' Enabled only after the port is open and the worker is running, so draining
                    ' starts against the new session.
                    CommEventEnabled = True
                    RaiseEvent CommunicationOpened(Me, New SettingsEventArgs(Configuration.ToString))

                    Return True ' return value
                Else
                    Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Verbose, Controller.baseId + 120, "Open command failed, PMAC not found")
                    Return False
                End If

            Catch ex As System.Exception
                Throw ex
                Return False
            Finally
                ' Runs on both success and failure, so an exception does not leave the re-entry
                ' guard stuck and block later opens.
                onOpenGeneralLock = False
            End Try
        End Function

        Protected Overrides Function OnSend(ByVal command As String) As Boolean
            ' A send that expects no reply keeps events on, so anything the terminal sends back
            ' arrives through CommunicationEvent.
            CommEventEnabled = True

            Return _OnSend(command, Nothing, pConfiguration.ReadTimeout)
        End Function

        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String) As Boolean
            ' Draining stops for the duration of the send and restarts afterward. _OnSend only
            ' resets response to an empty string and reads no reply into it. If _OnSend throws,
            ' the re-enable line is skipped and events stay off until a later send or open turns
            ' them back on.
            CommEventEnabled = False

            Dim returnValue = _OnSend(command, response, pConfiguration.ReadTimeout)

            CommEventEnabled = True

            Return returnValue
        End Function

        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
            ' Same as the two-argument overload, except the caller's timeWaitAck replaces the
            ' configured ReadTimeout as the quiet period used by _OnSend.
            CommEventEnabled = False

            Dim returnValue = _OnSend(command, response, timeWaitAck)

            CommEventEnabled = True

            Return returnValue
        End Function

        Private onSendGeneralLock As Boolean
        ''' <summary>
        ''' Before writing, it discards any bytes already waiting on the port. The loop ends only
        ''' once timeWaitAck milliseconds pass after the last read with nothing new arriving. For
        ''' example, with 500, a chunk read at 0 ms and another at 300 ms let the loop end after
        ''' about 800 ms.
        ''' </summary>
        Private Function _OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
            If onSendGeneralLock Then
                Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 105, "Thread already in, possible recursive call")
                Throw New Exception(Controller.baseId + 105, "Thread already in, possible recursive call", "Send(" & command & ", " & response & ", " & timeWaitAck & ")")
            End If


            Try
                onSendGeneralLock = True
                If IsOpen Then
                    response = ""

                    Dim watch As New Stopwatch()

                    'check if readbuffer is empty
                    If MsCommBytesToRead() <> 0 Then
                        Dim tmpByte As String = ""

                        Do
                            If MsCommBytesToRead() <> 0 Then
                                ' Bytes read here are discarded and never reach _qbuffer, and the
                                ' warning trace below carries only the last chunk that was read.
                                tmpByte = System.Text.Encoding.ASCII.GetString(MSCommInput())

                                watch.Reset()
                                watch.Start()
                            End If
                        Loop Until watch.ElapsedMilliseconds > timeWaitAck And MsCommBytesToRead() = 0

                        watch.Stop()

                        Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 106, "Buffer not empty before send command  ", tmpByte)
                    End If

                    ' Write RS232 message
                    MSCommOutput(command)

                    ' Reports success as soon as the command is handed to the port, without
                    ' waiting for any acknowledgement.
                    Return True ' return value
                Else
                    ' A closed port gives a warning and False here, whereas OnFlush throws in the
                    ' same situation.
                    Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 104, "Connection is closed")
                    Return False
                End If
            Catch ex As System.Exception
                Throw ex
                Return False
            Finally
                onSendGeneralLock = False
            End Try
        End Function

        Protected Overrides Function OnFlush() As Boolean
            ' A duration of zero means a single immediate read of whatever is pending.
            Return OnFlush(0)
        End Function

        Private onFlushGeneralLock As Boolean
        ''' <summary>
        ''' Reads and discards incoming bytes for duration milliseconds, or once when duration is
        ''' zero, and is guarded against re-entry in the same way as OnOpen. A closed port throws
        ''' rather than returning False.
        ''' </summary>
        Protected Overrides Function OnFlush(ByVal duration As Long) As Boolean
            If onFlushGeneralLock Then
                Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 118, "Thread already in, possible recursive call") 'throwing
                Throw New Exception(Controller.baseId + 118, "Thread already in, possible recursive call", "Flush(" & duration & ")")
            End If

            Try
                onFlushGeneralLock = True
                If IsOpen Then ' true
                    Dim response As Byte()

                    If duration <> 0 Then
                        Dim watch As New Stopwatch

                        watch.Start()
                        Do
                            If MsCommBytesToRead() <> 0 Then
                                ' The bytes are read only to empty the port and are then dropped.
                                response = MSCommInput()
                            End If
                        Loop Until watch.ElapsedMilliseconds >= duration
                    Else
                        If MsCommBytesToRead() <> 0 Then
                            response = MSCommInput()
                        End If
                    End If
                    Return True ' return value
                Else
                    Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 119, "Connection is closed") 'throwing
                    Throw New Exception(Controller.baseId + 119, "Connection is closed", "Flush(" & duration & ")")
                End If

            Catch ex As System.Exception
                Throw ex
                Return False
            Finally
                onFlushGeneralLock = False
            End Try
        End Function

        ' Closes a serial port.
        ' ********************************************************************
        Protected Overrides Function OnClose() As Boolean
            ' The worker is stopped before the port closes, waiting up to 2000 ms and aborting it
            ' only if it is still alive after that.
            If _commEventThread IsNot Nothing Then
                _commEventStop = True
                If Not _commEventThread.Join(2000) AndAlso _commEventThread.IsAlive Then
                    _commEventThread.Abort()
                End If
                ' Clearing the reference sends the next OnOpen down its first-start branch.
                _commEventThread = Nothing
            End If

            MsCommClose()
            Return True
        End Function

        Public Overrides Function ToString() As String
            ' Shows the stored settings even while the port is closed.
            Return "RS232: " & pConfiguration.ToString
        End Function

        Protected Overrides Sub PortOpened(ByVal settings As String)
            ' Do nothing RS232 has no post open message
        End Sub

        Protected Overrides Sub PortClosed()
            ' Lets listeners know the link is down by raising CommunicationClosed.
            RaiseEvent CommunicationClosed(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' Runs on the SerialPort's event thread. Only character events are handled, and each one
        ''' moves all pending input into _qbuffer in arrival order. Exceptions are traced and not
        ''' rethrown, so the handler keeps serving later events.
        ''' </summary>
        Private Sub pMsComm_DataReceived(ByVal sender As Object, ByVal e As SerialDataReceivedEventArgs) Handles pMsComm.DataReceived
            ' Handle DataReceived event when data is available at the port.
            ' ********************************************************************

            Try
                Select Case e.EventType
                    Case SerialData.Chars
                        If MsCommBytesToRead() <> 0 Then
                            ' The whole batch is read first and then enqueued under the lock,
                            ' which keeps the time the worker is blocked short.
                            Dim input As Byte() = MSCommInput()

                            SyncLock _qbuffer_lock
                                For Each rxByte As Byte In input
                                    _qbuffer.Enqueue(rxByte)
                                Next
                            End SyncLock

                        End If
                End Select
            Catch ex As System.Exception
                Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 2, ex.ToString)
            End Try
        End Sub
    End Class
End Namespace
