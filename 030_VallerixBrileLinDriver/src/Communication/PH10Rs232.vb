' Drives a probe head over a serial port with two receive modes that share one byte queue. In
' event mode, the DataReceived handler appends raw bytes to _qbuffer. A background thread started
' by OnOpen then cuts those bytes into lines at the terminator and raises CommunicationEvent for
' each line. In request mode (the OnSend overloads that take a response), event delivery is
' switched off and _OnSend writes the command and reads the reply from the port into the same
' queue. Per-method flags make open, send and flush throw on re-entry, and OnClose stops the
' thread before closing the port.
Imports Vallerix.BrileLin.Client
Imports Vallerix.Diagnostics
Imports System.Text
Imports System.IO.Ports
Imports System.Threading

Namespace Communication

    Friend Class PH10Rs232
        Inherits Rs232

        ''' <summary>
        ''' Holds the port settings passed to MsCommOpen. Its Linefeed flag picks the line
        ''' terminator and its ReadTimeout is the default reply wait.
        ''' </summary>
        Private pConfiguration As Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Rs232.Rs232

        ''' <summary>
        ''' Raised by OnOpen, not PortOpened, once the reader thread is running; it carries the
        ''' configuration text.
        ''' </summary>
        Friend Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
        Friend Event CommunicationClosed(ByVal sender As IDevice, ByVal e As EventArgs)
        ''' <summary>
        ''' Raised from the reader thread once per terminated line while _qbuffer_lock is held, so
        ''' DataReceived and _OnSend wait until handlers return.
        ''' </summary>
        Friend Event CommunicationEvent(ByVal sender As IDevice, ByVal e As DataEventArgs)

        ''' <summary>
        ''' When False, the reader thread leaves _qbuffer alone and drops any half-built line.
        ''' </summary>
        Private _commEventEnabled As Boolean
        ''' <summary>
        ''' Set by OnOpen and OnClose; the reader thread checks it after each 10 ms pass and exits.
        ''' </summary>
        Private _commEventStop As Boolean
        Private _commEventThread As Thread
        ''' <summary>
        ''' Guards _qbuffer, which the serial DataReceived thread, the reader thread and the sending
        ''' thread all touch.
        ''' </summary>
        Private _qbuffer_lock As Object = New Object

        Private _qbuffer As New Queue(Of Byte)

        ''' <summary>
        ''' Only stores the settings; the port is opened later through OnOpen.
        ''' </summary>
        Public Sub New(ByVal configuration As Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Rs232.Rs232)
            pConfiguration = configuration
        End Sub

        Public Property Configuration() As Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Rs232.Rs232
            Get
                Return pConfiguration
            End Get
            Set(ByVal value As Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Rs232.Rs232)
                pConfiguration = value

                ' Reopening applies the new settings to a port that is already open.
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
                ' Only a real change is pushed to the base MsCommEventEnabled, so repeated sets
                ' from the send methods cost nothing.
                If value <> _commEventEnabled Then
                    _commEventEnabled = value
                    Me.MsCommEventEnabled = _commEventEnabled
                End If
            End Set
        End Property

        ''' <summary>
        ''' Body of the reader thread: polls the shared queue, assembles bytes into lines and raises
        ''' CommunicationEvent until _commEventStop is set.
        ''' </summary>
        Private Sub CommEventThreadStart()

            Dim b As Byte

            Dim pBuffer As New Queue(Of Byte)

            Dim sBuffer As String

            Dim endByte As Byte

            _commEventStop = False

            ' With Linefeed on, "OK\r\n" ends at LF and the CR is dropped, giving "OK"; with it
            ' off, CR itself ends the line.
            If pConfiguration.Linefeed = True Then
                endByte = &HA
            Else
                endByte = &HD
            End If

            Do
                If _commEventEnabled Then
                    SyncLock _qbuffer_lock
                        Do While _qbuffer.Count > 0
                            b = _qbuffer.Dequeue
                            If b = endByte Then
                                If pBuffer.Count > 0 Then
                                    RaiseEvent CommunicationEvent(Me, New DataEventArgs(ASCIIEncoding.ASCII.GetString(pBuffer.ToArray)))
                                Else
                                    ' An empty line, such as a lone terminator, is reported as
                                    ' Nothing rather than an empty string.
                                    RaiseEvent CommunicationEvent(Me, New DataEventArgs(Nothing))
                                End If
                                pBuffer.Clear()
                            ElseIf b <> &HD Then
                                pBuffer.Enqueue(b)
                                sBuffer = ASCIIEncoding.ASCII.GetString(pBuffer.ToArray)
                            End If
                        Loop
                    End SyncLock
                Else
                    ' Discarding here means bytes gathered before a request-mode send are never
                    ' joined to later ones.
                    pBuffer.Clear()
                End If
                ' The 10 ms sleep sets how quickly lines are delivered and how soon a stop request
                ' is seen.
                Thread.Sleep(10)
            Loop Until _commEventStop
        End Sub

#Region "Overrides"

        Protected Overrides ReadOnly Property OnIsOpen() As Boolean
            Get
                Return pMsComm.IsOpen
            End Get
        End Property

        Public Overrides ReadOnly Property Type() As Integer
            Get
                ' Reports 0 as the connection type code.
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

        Private bOnOpen As Boolean
        Protected Overrides Function OnOpen() As Boolean
            ' A second call made while OnOpen is still running throws instead of opening the port
            ' twice.
            If bOnOpen Then
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 122, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 122, "Thread already in, possible recursive call", "OnOpen()")
            End If

            Try
                bOnOpen = True

                ' Closing first (which also stops the reader thread) lets MsCommOpen always start
                ' from a closed port.
                If IsOpen = True Then Close()


                MsCommOpen(pConfiguration, ASCIIEncoding.ASCII)


                If IsOpen = True Then

                    If _commEventThread Is Nothing Then
                        _commEventThread = New Thread(AddressOf CommEventThreadStart)
                        _commEventThread.Name = "Vallerix.BrileLin.Driver.Communication.PH10Rs232.CommEvent"
                        _commEventThread.Start()
                        ' The queue is cleared after the thread starts, so bytes received while
                        ' opening are never reported.
                        SyncLock _qbuffer_lock
                            _qbuffer.Clear()
                        End SyncLock
                    Else
                        ' An older reader thread is told to stop, given up to 2 seconds, then
                        ' aborted before its replacement starts.
                        _commEventStop = True
                        If _commEventThread.Join(2000) = False Then _commEventThread.Abort()
                        _commEventThread = New Thread(AddressOf CommEventThreadStart)
                        _commEventThread.Name = "Vallerix.BrileLin.Driver.Communication.PH10Rs232.CommEvent"
                        _commEventThread.Start()

                        SyncLock _qbuffer_lock
                            _qbuffer.Clear()
                        End SyncLock
                    End If

                    ' Event mode is the default state after opening.
                    Me.CommEventEnabled = True

                    RaiseEvent CommunicationOpened(Me, New SettingsEventArgs(Me.Configuration.ToString))

                    Return True
                Else
                    ' A port that did not open is reported through the return value and a trace,
                    ' not an exception.
                    Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Verbose, baseId + 120, "Open command failed, PMAC not found")
                    Return False
                End If

            Catch ex As System.Exception
                Throw ex
            Finally
                ' Runs on success and on exception, so a failed open does not block later calls.
                bOnOpen = False
            End Try

        End Function

        Protected Overrides Function OnSend(ByVal command As String) As Boolean
            ' Leaves event mode on, so _OnSend only writes; the reply later arrives through
            ' CommunicationEvent.
            Me.CommEventEnabled = True
            Return _OnSend(command, Nothing, pConfiguration.ReadTimeout)
        End Function

        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String) As Boolean
            ' Event mode is off during the exchange so the reader thread does not take the reply
            ' bytes, and it is turned back on afterwards.
            Me.CommEventEnabled = False
            Dim ret As Boolean = _OnSend(command, response, pConfiguration.ReadTimeout)
            Me.CommEventEnabled = True
            Return ret
        End Function

        ''' <summary>
        ''' Same as the overload above, but with a caller-chosen wait in milliseconds instead of
        ''' ReadTimeout.
        ''' </summary>
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, timeWaitAck As Long) As Boolean
            Me.CommEventEnabled = False
            Dim ret As Boolean = _OnSend(command, response, timeWaitAck)
            Me.CommEventEnabled = True
            Return ret
        End Function

        Private bOnSend As Boolean
        Private Function _OnSend(ByVal command As String, ByRef response As String, timeWaitAck As Long) As Boolean
            If bOnSend Then
                Trace.TraceEvent(Me.GetType.FullName, version, TraceEventType.Error, baseId + 105, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 105, "Thread already in, possible recursive call", "Send(" & command & ", " & response & ", " & CStr(timeWaitAck) & ")")
            End If

            Try
                bOnSend = True

                Dim SendOk As Boolean
                Dim EndReceived As Boolean
                Dim buffer() As Byte
                Dim b As Byte
                Dim sw As Stopwatch

                If IsOpen = True Then
                    response = ""

                    ' Every command ends in CR, plus LF when Linefeed is set, matching the
                    ' terminator expected back.
                    command = command & vbCr
                    If pConfiguration.Linefeed = True Then command = command & vbLf

                    sw = New Stopwatch

                    Dim sBuffer As String
                    ' Distruggo il buffer di ingresso che si è riempito per un qualsiasi motivo
                    If MsCommBytesToRead() <> 0 Then
                        sBuffer = ""
                        ' controllo se devo smaltire il buffer
                        Do
                            If MsCommBytesToRead() <> 0 Then
                                sBuffer = ASCIIEncoding.ASCII.GetString(MSCommInput())
                                sw.Reset()
                                sw.Start()
                            End If
                        Loop Until sw.ElapsedMilliseconds > timeWaitAck And MsCommBytesToRead() = 0
                        sw.Stop()
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Warning, baseId + 106, "Buffer not empty before send command  ", sBuffer)
                    End If

                    MSCommOutput(command)

                    SendOk = True

                    ' Only request mode waits for a reply; in event mode the write alone counts as
                    ' success.
                    If CommEventEnabled = False Then
                        Dim endByte As Byte
                        If pConfiguration.Linefeed = True Then
                            endByte = &HA
                        Else
                            endByte = &HD
                        End If
                        ' Emptying the queue first keeps earlier event-mode bytes out of this
                        ' reply.
                        SyncLock _qbuffer_lock
                            _qbuffer.Clear()
                        End SyncLock

                        sw.Reset()
                        sw.Start()

                        ' Reads chunks as they arrive, setting EndReceived on the terminator and
                        ' queuing every other byte except CR.
                        Do
                            If MsCommBytesToRead() <> 0 Then
                                buffer = MSCommInput()
                                For Each b In buffer
                                    If b = endByte Then
                                        EndReceived = True
                                    ElseIf b <> &HD Then
                                        SyncLock _qbuffer_lock
                                            _qbuffer.Enqueue(b)
                                        End SyncLock

                                    End If
                                Next
                            End If
                            Thread.Sleep(1)
                        Loop Until (sw.ElapsedMilliseconds > timeWaitAck Or EndReceived) And MsCommBytesToRead() = 0
                        sw.Stop()

                        SyncLock _qbuffer_lock

                            If _qbuffer.Count > 0 Then
                                ' Example: "POS 12\r" with Linefeed off yields response "POS 12"
                                ' and EndReceived True.
                                response = ASCIIEncoding.ASCII.GetString(_qbuffer.ToArray)
                            Else
                                response = ""
                            End If
                            _qbuffer.Clear()

                        End SyncLock

                        ' Without a terminator the call returns False, but response still holds
                        ' whatever partial text arrived.
                        If EndReceived = False Then
                            ' TIMEOUT!!!!
                            ' attenzione. In questa classe la ricezione del terminatore non significa
                            ' che l'elettronica non può aver accodato una nuova risposta e scoprirla
                            ' se non vi sono stati altri comandi  a interrogarla.
                            SendOk = False
                            Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 109, "TIMEOUT!", "Receiving data", "Sent:", command, "Received:", response, "Time [ms]:", sw.ElapsedMilliseconds)
                        End If

                    End If
                    Return SendOk
                Else
                    ' A closed port makes the send return False rather than throw, unlike OnFlush.
                    Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Warning, baseId + 104, "Connection is closed")
                    Return False
                End If

            Catch ex As System.Exception
                Throw ex
            Finally
                bOnSend = False
            End Try
        End Function

        Private bOnFlush As Boolean
        Protected Overrides Function OnFlush() As Boolean
            ' Zero duration means one read of whatever is already waiting.
            Return OnFlush(0)
        End Function


        Protected Overrides Function OnFlush(duration As Long) As Boolean
            If bOnFlush Then
                Trace.TraceEvent(Me.GetType.FullName, version, TraceEventType.Error, baseId + 118, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 118, "Thread already in, possible recursive call", "Flush(" & CStr(duration) & ")")
            End If

            Try
                bOnFlush = True

                If IsOpen Then
                    Dim breads() As Byte
                    ' A non-zero duration keeps reading and discarding input for that many
                    ' milliseconds, catching data that arrives during the wait.
                    If duration <> 0 Then
                        Dim sw = New Stopwatch
                        sw.Start()
                        Do
                            If MsCommBytesToRead() <> 0 Then
                                breads = MSCommInput()
                            End If
                        Loop Until sw.ElapsedMilliseconds >= duration

                    Else
                        If MsCommBytesToRead() <> 0 Then
                            breads = MSCommInput()
                        End If
                    End If
                    Return True
                Else
                    Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 119, "Connection is closed")
                    ' Flushing a closed port throws, whereas sending on one returns False.
                    Throw New Exception(baseId + 119, "Connection is closed", "Flush(" & CStr(duration) & ")")
                End If
            Catch ex As System.Exception
                Throw ex
            Finally
                bOnFlush = False
            End Try

        End Function

        Protected Overrides Function OnClose() As Boolean
            ' The reader thread is stopped before the port closes, waiting up to 2 seconds before
            ' aborting it.
            If _commEventThread IsNot Nothing Then
                _commEventStop = True
                If _commEventThread.Join(2000) = False Then
                    If _commEventThread.IsAlive Then _commEventThread.Abort()
                End If
                _commEventThread = Nothing
            End If

            MsCommClose()
            Return True

        End Function

#End Region

        Public Overrides Function ToString() As String
            Return "RS232: " & pConfiguration.ToString
        End Function
        ''' <summary>
        ''' Left empty because OnOpen raises CommunicationOpened itself after the reader thread is
        ''' ready.
        ''' </summary>
        Protected Overrides Sub PortOpened(settings As String)
        End Sub

        Protected Overrides Sub PortClosed()
            ' Closure is announced from the base class callback rather than from OnClose.
            RaiseEvent CommunicationClosed(Me, New EventArgs())
        End Sub

        ''' <summary>
        ''' Runs on the serial port's event thread and only handles character events. Raw bytes,
        ''' terminators included, are queued for the reader thread, and exceptions are traced rather
        ''' than rethrown.
        ''' </summary>
        Private Sub pMsComm_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles pMsComm.DataReceived
            Dim buffer() As Byte
            Dim b As Byte
            Try
                Select Case e.EventType
                    Case IO.Ports.SerialData.Chars
                        If MsCommBytesToRead() <> 0 Then
                            buffer = MSCommInput()
                            SyncLock _qbuffer_lock
                                For Each b In buffer
                                    _qbuffer.Enqueue(b)
                                Next
                            End SyncLock
                        End If
                        Exit Sub
                End Select
            Catch ex As System.Exception
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 2, ex.ToString)
            End Try
        End Sub
    End Class

End Namespace
