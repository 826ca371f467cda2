' Connects to the hand terminal over TCP through a TCPClient and turns the incoming ASCII stream
' into separate messages. OnOpen starts the client and a background reader thread. The reader
' collects text in _sbuffer, splits it on ':' and raises CommunicationEvent once for each complete
' message. The reader and the response-taking OnSend overloads share _qbuffer_lock and the
' CommEventEnabled flag, so a send that takes a response suspends the reader while it runs.
' OnClose stops the reader before stopping the client. Open and close notices from the client are
' raised again with this device as the sender.
Imports System.Xml.Serialization
Imports Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices
Imports Vallerix.Cmm.Driver.Interface.Events

Namespace Communication
    ''' <summary>
    ''' HT400 Ethernet comunication class
    ''' </summary>
    ''' <remarks></remarks>
    ''' <seealso cref="Config.Communication.Ethernet" />
    Friend Class HT400Ethernet
        Inherits DeviceBase

#Region "Inherits DeviceBase Abstract"
        ' --- Data private ----------------------------------------------------------

        ' Configuration object's
        Private pConfiguration As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection.Ethernet.Ethernet

        ' Thread CommEventThread
        Private _commEventEnabled As Boolean
        ''' <summary>
        ''' Ends the reader loop when True. It is tested only at the end of a pass, so a stop
        ''' request takes effect after the current pass finishes, including its 10 ms sleep.
        ''' </summary>
        Private _commEventStop As Boolean
        ''' <summary>
        ''' OnOpen replaces this with a new thread, and OnClose waits up to 2000 ms for it to end.
        ''' </summary>
        Private _commEventThread As Threading.Thread

        ' Buffer used in CommEvent
        Private _qbuffer_lock As New Object
        ''' <summary>
        ''' The reader takes this lock for each pass, and the response-taking OnSend overloads take
        ''' it around the send. A pass and such a send therefore never overlap.
        ''' </summary>
        Private _qbuffer As New Queue(Of Byte)
        ''' <summary>
        ''' Holds received text that has not been raised yet. The tail may be a partial message that
        ''' the next read completes.
        ''' </summary>
        Private _sbuffer As String

        ' Tcp client object
        Private client As Vallerix.TCP.Client.TCPClient

        ' --- Events ----------------------------------------------------------------

        Friend Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
        ''' <summary>
        ''' Raised from TcpClient_CommunicationClosed with this instance as the sender.
        ''' </summary>
        Friend Event CommunicationClosed(ByVal sender As IDevice, ByVal e As EventArgs)
        ''' <summary>
        ''' Raised on the reader thread while _qbuffer_lock is held, so handlers run on that thread
        ''' and block further reading until they return.
        ''' </summary>
        Friend Event CommunicationEvent(ByVal sender As IDevice, ByVal e As DataEventArgs)

        ' --- Constructors ----------------------------------------------------------

        ''' <summary>
        ''' Initialized a new instance of the Vallerix.BrileLin.Driver.Communication.HT400Ethernet class
        ''' </summary>
        ''' <param name="ethernetConfiguration">The configuration of Ethernet communication.</param>
        Public Sub New(ByVal ethernetConfiguration As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection.Ethernet.Ethernet)
            ' Store config
            Me.pConfiguration = ethernetConfiguration

            ' One client is created per instance and reused by every OnOpen and OnClose. Changing
            ' Configuration does not rebuild it; the new IP and port are used at the next OnOpen.
            client = New Vallerix.TCP.Client.TCPClient
            ' Only the open and close notices are hooked here. Data is pulled by the reader
            ' thread, not pushed by an event.
            AddHandler client.CommunicationOpened, AddressOf TcpClient_CommunicationOpened
            AddHandler client.CommunicationClosed, AddressOf TcpClient_CommunicationClosed
        End Sub
        
        ''' <summary>
        ''' Get device configuration
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Configuration() As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection.Ethernet.Ethernet
            Get
                ' The returned object is the one read at the next OnOpen, OnSend, OnFlush or
                ' ToString call.
                Return Me.pConfiguration
            End Get
            Set(ByVal value As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection.Ethernet.Ethernet)
                ' Store config
                Me.pConfiguration = value
            End Set
        End Property

        ' --- Methods ---------------------------------------------------------------
#Region "Methods Protected Overrides"

        ''' <summary>
        ''' Enable or disable read thread
        ''' </summary>
        ''' <value>Value to indicate if thread is enabled or disable</value>
        ''' <remarks></remarks>
        Private Property CommEventEnabled() As Boolean
            Get
                ' The reader thread reads the field directly, not through this property.
                Return Me._commEventEnabled
            End Get
            Set(ByVal value As Boolean)
                ' Setting the current value again does nothing.
                If (value <> Me._commEventEnabled) Then
                    Me._commEventEnabled = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Event thread functionality
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CommEventThreadStart()
            ' Each pass does nothing while the flag is False. This is how a response-taking OnSend
            ' keeps the reader from starting a new pass.
            Do
                If Me._commEventEnabled Then
                    ' These are declared inside the pass, so nothing carries over from one pass to
                    ' the next except _sbuffer.
                    Dim buffer() As Byte
                    Dim lines() As String
                    Dim i As Integer
                    ' Protect looping
                    SyncLock (Me._qbuffer_lock)
                        ' Verify exists data to read
                        Do While client.BytesToRead > 0
                            ' Extract queued data and insert in buffer
                            buffer = client.Input()

                            ' Enqueue data from client
                            Me._sbuffer &= System.Text.Encoding.ASCII.GetString(buffer)
                            ' Split messages on start character
                            lines = Me._sbuffer.Split(":"c)
                            ' Split yields one more piece than there are colons. For example,
                            ' ":$H01:$P02:$Q" gives "", "$H01", "$P02", "$Q", so the length is 4.
                            ' The pieces from index 1 to length-2 are complete because another ':'
                            ' follows them. Any text before the first ':' (index 0) is dropped
                            ' here.
                            If lines.Length > 2 Then
                                ' In the example above, this raises ":$H01" and ":$P02" and keeps
                                ' ":$Q" for later.
                                For i = 1 To lines.Length - 2
                                    ' Data is start character + message
                                    RaiseEvent CommunicationEvent(Me, New DataEventArgs(":" & lines(i)))
                                Next
                                ' The last piece has no closing ':' yet, so it is kept with its
                                ' start character restored. When the length is 2 or less, nothing
                                ' is split off and the buffer is left as it was.
                                Me._sbuffer = ":" & lines(lines.Length - 1)
                            End If
                            ' A message that has no ':' after it can still be raised once it
                            ' reaches the fixed length for its prefix. For example, ":$AA12" has 6
                            ' characters, so it is raised and removed, leaving "". At most one
                            ' such message is cut for each chunk read. Any further complete
                            ' message stays until the next chunk arrives.
                            If Me._sbuffer.StartsWith(":$AA") And Me._sbuffer.Length >= 6 Then
                                ' The message is raised first and then removed from the front. The
                                ' raised text is always exactly the prefix's fixed length.
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 6)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 6)                                
                            ElseIf Me._sbuffer.StartsWith(":$AE") And Me._sbuffer.Length >= 6 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 6)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 6)
                            ElseIf Me._sbuffer.StartsWith(":$BP") And Me._sbuffer.Length >= 12 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 12)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 12)
                            ElseIf Me._sbuffer.StartsWith(":$Country") And Me._sbuffer.Length >= 11 Then
                                ' ":$Country" is a 9-character prefix, so only two characters
                                ' follow it within the 11 that are raised.
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 11)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 11)
                            ElseIf Me._sbuffer.StartsWith(":$D") And Me._sbuffer.Length >= 11 Then
                                ' This branch catches any ":$D…" text of 11 or more characters.
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 11)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 11)
                            ElseIf Me._sbuffer.StartsWith(":$F") And Me._sbuffer.Length >= 6 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 6)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 6)
                            ElseIf Me._sbuffer.StartsWith(":$H") And Me._sbuffer.Length >= 5 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 5)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 5)

                            ElseIf Me._sbuffer.StartsWith(":$I") And Me._sbuffer.Length >= 5 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 5)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 5)


                            ElseIf Me._sbuffer.StartsWith(":$K") And Me._sbuffer.Length >= 12 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 12)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 12)

                            ElseIf Me._sbuffer.StartsWith(":$LX") And Me._sbuffer.Length >= 15 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 15)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 15)

                            ElseIf Me._sbuffer.StartsWith(":$MC") And Me._sbuffer.Length >= 6 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 6)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 6)

                            ElseIf Me._sbuffer.StartsWith(":$ME") And Me._sbuffer.Length >= 6 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 6)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 6)

                            ElseIf Me._sbuffer.StartsWith(":$M ") And Me._sbuffer.Length >= 21 Then
                                ' The trailing space in ":$M " keeps this prefix apart from ":$MC"
                                ' and ":$ME", which are tested earlier.
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 21)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 21)

                            ElseIf Me._sbuffer.StartsWith(":$NH") And Me._sbuffer.Length >= 6 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 6)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 6)

                            ElseIf Me._sbuffer.StartsWith(":$NX") And Me._sbuffer.Length >= 15 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 15)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 15)


                            ElseIf Me._sbuffer.StartsWith(":$OFF") And Me._sbuffer.Length >= 9 Then
                                ' ":$OFF" takes 5 of the 9 characters that are raised.
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 9)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 9)

                            ElseIf Me._sbuffer.StartsWith(":$P") And Me._sbuffer.Length >= 5 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 5)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 5)

                            ElseIf Me._sbuffer.StartsWith(":$Q") And Me._sbuffer.Length >= 5 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 5)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 5)

                            ElseIf Me._sbuffer.StartsWith(":$RP") And Me._sbuffer.Length >= 6 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 6)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 6)

                            ElseIf Me._sbuffer.StartsWith(":$S ") And Me._sbuffer.Length >= 21 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 21)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 21)

                            ElseIf Me._sbuffer.StartsWith(":$SH") And Me._sbuffer.Length >= 8 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 8)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 8)

                            ElseIf Me._sbuffer.StartsWith(":$SP") And Me._sbuffer.Length >= 6 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 6)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 6)

                            ElseIf Me._sbuffer.StartsWith(":$S") And Me._sbuffer.Length >= 6 Then
                                ' A ':$SH' message shorter than 8 characters, or a ':$S ' message
                                ' shorter than 21, falls through to this branch. It is not cut at
                                ' 6, so it can still complete. Example: ':$SH12' has 6 characters
                                ' and stays in the buffer.
                                If Not Me._sbuffer.Substring(3, 1) = "H" AndAlso Not Me._sbuffer.Substring(3, 1) = " " Then
                                    ' This is reached only for ":$S" text whose fourth character
                                    ' is neither 'H' nor ' '. For example, ":$SX12" is raised as 6
                                    ' characters and removed.
                                    RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 6)))
                                    Me._sbuffer = Me._sbuffer.Remove(0, 6)
                                End If

                            ElseIf Me._sbuffer.StartsWith(":$U") And Me._sbuffer.Length >= 5 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 5)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 5)

                            ElseIf Me._sbuffer.StartsWith(":$V") And Me._sbuffer.Length >= 8 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 8)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 8)

                            ElseIf Me._sbuffer.StartsWith(":$WX") And Me._sbuffer.Length >= 15 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 15)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 15)

                            ElseIf Me._sbuffer.StartsWith(":$X") And Me._sbuffer.Length >= 14 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 14)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 14)

                            ElseIf Me._sbuffer.StartsWith(":$Y") And Me._sbuffer.Length >= 5 Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(Me._sbuffer.Substring(0, 5)))
                                Me._sbuffer = Me._sbuffer.Remove(0, 5)

                            End If



                        Loop

                        ' Sleep thread
                        Threading.Thread.Sleep(10)

                    End SyncLock

                End If
            Loop Until _commEventStop

        End Sub

        ''' <summary>
        ''' Is ethernet client connected
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property OnIsOpen() As Boolean
            Get
                ' IsOpen follows the client's own connected state, not the state of the reader
                ' thread.
                Return Me.client.IsConnected
            End Get
        End Property

        ''' <summary>
        ''' Returns 1, the same value that HT400Communication uses to choose the TCP connection.
        ''' </summary>
        Public Overrides ReadOnly Property Type() As Integer
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Get size of receive buffer
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ReadBufferSize() As Integer
            Get
                ' Fixed at 1400 and not read from the configuration.
                Return 1400
            End Get
        End Property

        ''' <summary>
        ''' Get size of transmit buffer
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property WriteBufferSize() As Integer
            Get
                ' Fixed at 1400 and not read from the configuration.
                Return 1400
            End Get
        End Property

        ''' <summary>
        ''' Open connection
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function OnOpen() As Boolean

            ' A Static local keeps its value between calls on the same instance. It marks an
            ' OnOpen that is still in progress.
            Static _Open As Boolean
            If _Open Then
                ' Error code baseId+521 is logged and then thrown. This early exit runs before the
                ' Try, so it does not clear the flag that belongs to the call still in progress.
                Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 521, "Thread already in, possible recursive call")
                Throw New Exception(Controller.baseId + 521, "Thread already in, possible recursive call", "Open()")
            End If
            Try
                ' Set inside the Try so that the Finally always clears it, even when Start or the
                ' thread setup throws.
                _Open = True
                ' If is opened close communication
                If client.IsConnected Then Me.Close()

                ' Start Tcp/Ip client connection
                client.Start(Me.pConfiguration.IP, Me.pConfiguration.Port)
                ' Start thread
                If (Not _commEventThread Is Nothing) Then
                    ' Any reader thread from an earlier open is told to stop. It is given 2000 ms
                    ' to finish its pass and is aborted only if it is still alive after that.
                    Me._commEventStop = True
                    If (Not _commEventThread.Join(2000) AndAlso _commEventThread.IsAlive) Then
                        _commEventThread.Abort()
                    End If
                End If

                ' Taken under the reader's lock so the clear cannot happen during a pass.
                SyncLock (Me._qbuffer_lock)
                    ' Clear buffer
                    Me._qbuffer.Clear()
                End SyncLock
                ' This must be reset before the new thread starts. If it stayed True, the thread
                ' would leave its loop after the first pass.
                Me._commEventStop = False
                Me._commEventThread = New Threading.Thread(AddressOf Me.CommEventThreadStart)
                ' The fixed name makes the reader easy to pick out in a debugger's thread list.
                Me._commEventThread.Name = "Vallerix.BrileLin.Driver.Communication.HT400Ethernet.CommEvent"
                Me._commEventThread.Start()
                ' The thread is already running when this is set. Until then its passes do
                ' nothing.
                CommEventEnabled = True

                Return True
            Catch ex As System.Exception
                ' Any failure from Start or the thread setup reaches the caller as an exception,
                ' not as a False return.
                OnOpen = False
                Throw ex
            Finally
                ' Cleared on every exit path, so a failed open does not block the next one.
                _Open = False
            End Try


        End Function


        ''' <summary>
        ''' Send command and didn't wait response
        ''' </summary>
        ''' <param name="command"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function OnSend(ByVal command As String) As Boolean
            ' Enabled comm event
            Me.CommEventEnabled = True

            ' Passes Nothing as the response. The configured ReadTimeout is the quiet time used
            ' when leftover data is drained before the write. The reader stays enabled and no lock
            ' is taken.
            Return Me._OnSend(command, Nothing, Me.pConfiguration.ReadTimeout)
        End Function


        ''' <summary>
        ''' Send command and wait reponse, a read timeout configured
        ''' </summary>
        ''' <param name="command"></param>
        ''' <param name="response"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String) As Boolean
            ' Disable comm event, this send function manager response
            Me.CommEventEnabled = False

            ' While this runs the reader starts no new pass, so incoming data stays in the client.
            ' Taking the reader's lock waits for a pass already running to finish.
            Dim bRet As Boolean
            ' Waits for any reader pass in progress to end. The reader flag is already False, so
            ' no new pass starts while the lock is held.
            SyncLock (Me._qbuffer_lock)
                bRet = Me._OnSend(command, response, Me.pConfiguration.ReadTimeout)
            End SyncLock

            ' The reader is turned back on even when _OnSend returned False. When _OnSend throws,
            ' this line is skipped and the reader stays disabled.
            Me.CommEventEnabled = True
            Return bRet
        End Function

        ''' <summary>
        ''' Send command and wait response, the time out to wait response is defined in timeWaitAck parameter.
        ''' </summary>
        ''' <param name="command"></param>
        ''' <param name="response"></param>
        ''' <param name="timeWaitAck"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
            ' Disable comm event, this send function manager response
            Me.CommEventEnabled = False

            Dim bRet As Boolean
            SyncLock (Me._qbuffer_lock)
                ' This overload is the same as the one above, except that the caller gives the
                ' quiet time instead of the configured ReadTimeout.
                bRet = Me._OnSend(command, response, timeWaitAck)
            End SyncLock

            ' As above, this is skipped when _OnSend throws, so the reader then stays disabled.
            Me.CommEventEnabled = True
            Return bRet
        End Function


        Private Function _OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
            ' This per-instance flag rejects a second send that starts before the first one has
            ' finished.
            Static inSend As Boolean
            If inSend Then
                ' Maybe recursive call
                Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 105, "Thread already in, possible recursive call")
                ' Error code baseId+105. The message includes the command, the response and the
                ' timeout for the trace.
                Throw New Exception(Controller.baseId + 105, "Thread already in, possible recursive call", "Send(" & command & ", " & response & ", " & timeWaitAck & ")")
            End If

            Try
                inSend = True
                ' When closed, the method only logs and returns False; it does not throw.
                If Me.IsOpen Then
                    ' Reset response
                    response = ""
                    ' Inserted carriage return in end of string
                    If Me.pConfiguration.CarriageReturn Then command &= vbCr
                    ' The stopwatch is started only when a chunk is read, and it is restarted on
                    ' each later chunk.
                    Dim chronoBufferEmpty As New System.Diagnostics.Stopwatch
                    ' If data exists in buffer write error and continue
                    If Me.client.BytesToRead <> 0 Then
                        ' Only the last chunk read is kept, because each read replaces the text
                        ' instead of adding to it.
                        Dim respBufferEmpty As String = ""
                        '  Trace event, data received in buffer previous send command
                        Do
                            ' if bytes are available than reset cron
                            If Me.client.BytesToRead <> 0 Then
                                ' Store the response buffer empty
                                respBufferEmpty = System.Text.Encoding.ASCII.GetString(Me.client.Input())
                                ' Some data available than reset cron
                                chronoBufferEmpty.Reset()
                                ' Restarting here measures quiet time since the last chunk. For
                                ' example, with timeWaitAck = 500 and chunks read at 0 ms and 200
                                ' ms, the loop ends at about 700 ms, once no bytes are pending.
                                chronoBufferEmpty.Start()
                            End If
                            ' While bytes to read is greater than zero or cron is less than waitAck time
                        Loop Until chronoBufferEmpty.ElapsedMilliseconds > timeWaitAck And Me.client.BytesToRead = 0
                        ' Drained bytes are thrown away and are never raised as
                        ' CommunicationEvent.
                        chronoBufferEmpty.Stop()
                        ' Logged as a warning with code baseId+106, and the send goes ahead
                        ' anyway.
                        Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 106, "Buffer not empty before send command  ", respBufferEmpty)
                    End If

                    ' Send command
                    Me.client.Output(System.Text.Encoding.ASCII.GetBytes(command))

                    ' Returns right after the write, without waiting for any reply. The response
                    ' stays the empty string set above.
                    Return True
                Else
                    ' Is closed
                    Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 104, "Connection is closed")
                    ' Warning code baseId+104 is logged.
                    Return False
                End If

            Catch ex As System.Exception
                _OnSend = False
                Throw ex
            Finally
                ' Cleared on every exit, so a send that throws does not block later sends.
                inSend = False
            End Try


        End Function

        Protected Overrides Function OnFlush() As Boolean
            ' Zero means a single check for pending data, with no timed wait.
            Return OnFlush(0)
        End Function

        Protected Overrides Function OnFlush(ByVal duration As Long) As Boolean
            ' This per-instance flag rejects a flush that starts while another is still running.
            Static inFlush As Boolean
            If inFlush Then
                Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, Controller.version, System.Diagnostics.TraceEventType.Error, Controller.baseId + 118, "Thread already in, possible recursive call")
                Throw New Exception(Controller.baseId + 118, "Thread already in, possible recursive call", "Flush(" & CStr(duration) & ")")
            End If

            Try
                inFlush = True
                If Me.IsOpen Then
                    ' A nonzero duration keeps reading and discarding for that many milliseconds,
                    ' even after the client has nothing left to read.
                    If duration <> 0 Then
                        Dim chrono As New Stopwatch
                        chrono.Start()
                        Dim buffer() As Byte
                        Do
                            If Me.client.BytesToRead <> 0 Then
                                buffer = Me.client.Input()
                            End If
                            ' Wait less than duration
                        Loop While chrono.ElapsedMilliseconds < duration
                    Else
                        ' With zero, at most one chunk that is already pending is read and
                        ' discarded.
                        Dim buffer() As Byte
                        If Me.client.BytesToRead <> 0 Then
                            buffer = Me.client.Input()
                        End If

                    End If
                    ' All flushed data is discarded. Nothing is added to _sbuffer or raised as an
                    ' event.
                    Return True
                Else
                    ' Is closed
                    Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, System.Diagnostics.TraceEventType.Error, Controller.baseId + 119, "Connection is closed")
                    ' Unlike _OnSend, a flush on a closed connection throws with code baseId+119
                    ' instead of returning False.
                    Throw New Exception(Controller.baseId + 119, "Connection is closed", "Flush(" & CStr(duration) & ")")
                End If

            Catch ex As System.Exception
                OnFlush = False
                Throw ex
            Finally
                ' Cleared on every exit path, so a failed flush does not block the next one.
                inFlush = False
            End Try

        End Function

        ''' <summary>
        ''' Close connection
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function OnClose() As Boolean

            ' Stop comm. event thread
            Me.CommEventEnabled = False
            ' The reader is stopped before the client. That way it is no longer calling
            ' BytesToRead or Input when Stop runs.
            If (Not Me._commEventThread Is Nothing) Then
                Me._commEventStop = True
                ' Waits up to 2000 ms for the current pass to end, and aborts the thread only if
                ' it is still alive after that.
                If (Not Me._commEventThread.Join(2000) AndAlso Me._commEventThread.IsAlive) Then
                    Me._commEventThread.Abort()
                End If
            End If

            client.Stop()
            ' Always returns True once Stop returns. Any exception from Stop reaches the caller.
            Return True
        End Function

#End Region

        ' --- Methods public --------------------------------------------------------

#Region "Methods Public"

        ''' <summary>
        ''' Overrides method that return the connection configuration string
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            ' Built only from the configuration text, so two instances with equal configurations
            ' give the same string.
            Return "Ethernet: " & Me.pConfiguration.ToString
        End Function

#End Region

#Region "Events Handles"
        ''' <summary>
        ''' Event client open connection
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub TcpClient_CommunicationOpened(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The client's sender is replaced with this instance. That lets HT400Communication
            ' forward the event with an IDevice sender and the configuration text.
            RaiseEvent CommunicationOpened(Me, New SettingsEventArgs(Me.pConfiguration.ToString))
        End Sub

        ''' <summary>
        ''' Event client Cminication close
        ''' </summary>
        ''' <param name="sender"> Object send to event. </param>
        ''' <param name="e"> Data attach at event. </param>
        ''' <remarks></remarks>
        Private Sub TcpClient_CommunicationClosed(ByVal sender As Object, ByVal e As System.EventArgs)
            ' As with the open notice, the client's sender and arguments are replaced by this
            ' instance and a new EventArgs.
            RaiseEvent CommunicationClosed(Me, New System.EventArgs())
        End Sub
#End Region

#End Region

    End Class 'Ethernet 
End Namespace
