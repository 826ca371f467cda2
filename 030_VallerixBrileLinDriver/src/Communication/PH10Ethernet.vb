' Runs a probe head link over TCP: opening connects the client to the configured IP and port, then
' starts a background thread. While event mode is on, that thread turns incoming bytes into
' CommunicationEvent notifications. The send overloads append CR, plus LF when Linefeed is set,
' and write the command. The overloads that return a response switch event mode off so _OnSend
' reads the reply itself until the terminator or the timeout, then switch it back on. The queue
' lock keeps the thread and _OnSend from reading client input at the same time. Closing stops the
' thread and then the client.
Namespace Communication
Friend Class PH10Ethernet
    Inherits DeviceBase

    Friend Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
    Friend Event CommunicationClosed(ByVal sender As IDevice, ByVal e As EventArgs)
    Friend Event CommunicationEvent(ByVal sender As IDevice, ByVal e As DataEventArgs)

    ' private variables
    Private pConfiguration As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Ethernet.Ethernet
    ''' <summary>
    ''' When True, the background thread consumes client input. When False, the thread leaves input
    ''' alone, so _OnSend can read a reply synchronously.
    ''' </summary>
    Private _commEventEnabled As Boolean
    ''' <summary>
    ''' Exit flag for the background loop, set by OnOpen and OnClose before they join the old
    ''' thread.
    ''' </summary>
    Private _commEventStop As Boolean
    Private _commEventThread As System.Threading.Thread
    ''' <summary>
    ''' Held by the thread while it drains input and by _OnSend while it writes and reads a reply.
    ''' This way only one of them empties client input and _qbuffer at a time.
    ''' </summary>
    Private _qbuffer_lock As New Object
    ''' <summary>
    ''' Bytes of the current line, collected until the terminator byte arrives. CR bytes are never
    ''' stored.
    ''' </summary>
    Private _qbuffer As New Queue(Of Byte)

    Private client As TCP.Client.TCPClient


    ''' <summary>
    ''' Only stores the settings and wires the client's open and close events so they are re-raised
    ''' with this device as sender. No connection is made until OnOpen.
    ''' </summary>
    Public Sub New(ByVal ethernetConfiguration As Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Ethernet.Ethernet)
        Me.pConfiguration = ethernetConfiguration

        Me.client = New TCP.Client.TCPClient
        AddHandler Me.client.CommunicationOpened, AddressOf Me.TcpClient_CommunicationOpened
        AddHandler Me.client.CommunicationClosed, AddressOf Me.TcpClient_CommunicationClosed

    End Sub


    Public Property Configuration() As Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Ethernet.Ethernet
        Get
            Return Me.pConfiguration
        End Get
        Set(ByVal value As Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.Connection.Ethernet.Ethernet)
            Me.pConfiguration = value
        End Set
    End Property


#Region " CommEvent "

    ''' <summary>
    ''' Gets/Sets this receive event flag.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Receive event flag.</returns>
    ''' <remarks></remarks>
    Private Property CommEventEnabled() As Boolean
        Get
            Return _commEventEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Plain flag write with no side effects. The thread and _OnSend poll it.
            If value <> _commEventEnabled Then
                _commEventEnabled = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Thread for the comm events.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CommEventThreadStart()
        Dim received As Byte
        Dim bBuffer() As Byte
        Dim ackChar As Byte

        ' The terminator is LF when Linefeed is set and CR otherwise. For example, "12.5" CR LF
        ' with Linefeed set gives the text "12.5", because the CR is dropped and the LF ends the
        ' line.
        If (pConfiguration.Linefeed) Then
            ackChar = &HA
        Else
            ackChar = &HD
        End If

        Do
            If (_commEventEnabled) Then
                SyncLock _qbuffer_lock
                    ' The flag is rechecked between chunks, so the drain stops after the current
                    ' chunk once event mode is switched off.
                    While (_commEventEnabled AndAlso client.BytesToRead > 0)
                        bBuffer = client.Input
                        For Each received In bBuffer
                            ' 'X', DC1 (XON) and DC3 (XOFF) are each reported at once as their own
                            ' event and are not queued. With Linefeed off, the bytes
                            ' 'X','1','2',CR give the event "X" followed by the event "12".
                            If (received = &H58) Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs("X"))
                            ElseIf (received = &H11) Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(ChrW(17)))
                            ElseIf (received = &H13) Then
                                RaiseEvent CommunicationEvent(Me, New DataEventArgs(ChrW(19)))
                            ElseIf (received = ackChar) Then
                                ' A terminator with an empty queue, such as a bare CR, raises an
                                ' event whose data is Nothing. The queue is cleared either way, so
                                ' each line starts fresh.
                                If (_qbuffer.Count > 0) Then
                                    RaiseEvent CommunicationEvent(Me, New DataEventArgs(Text.Encoding.ASCII.GetString(_qbuffer.ToArray)))
                                Else
                                    RaiseEvent CommunicationEvent(Me, New DataEventArgs(Nothing))
                                End If
                                _qbuffer.Clear()
                            ElseIf (received <> &HD) Then
                                _qbuffer.Enqueue(received)
                            End If
                        Next
                    End While
                    ' This sleep runs while the lock is held, so a waiting _OnSend can be delayed
                    ' by up to about 10 ms after each drain.
                    Threading.Thread.Sleep(10)
                End SyncLock
            End If

        Loop Until (_commEventStop)
    End Sub

#End Region


#Region " Implements Base.Base "

    ''' <summary>
    ''' Gets this connection state.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property OnIsOpen() As Boolean
        Get
            Return Me.client.IsConnected
        End Get
    End Property

    ''' <summary>
    ''' Gets the type of this Base.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Type() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Gets the read buffer size.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ReadBufferSize() As Integer
        Get
            Return 1400 ' TCP/IP packet size
        End Get
    End Property

    ''' <summary>
    ''' Gets the write buffer size.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property WriteBufferSize() As Integer
        Get
            Return 1400 ' TCP/IP packet size
        End Get
    End Property

    ''' <summary>
    ''' Opens Probehead
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnOpen() As Boolean
        ' Static local in an instance method, so the re-entry flag belongs to this instance. The
        ' Finally block resets it whether the open succeeds or fails.
        Static inOpen As Boolean

        ' check for recursive call
        If (inOpen = True) Then
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 521, "Thread already in, possible recursive call")
            Throw New Exception(Controller.baseId + 521, "Thread already in, possible recursive call", "Open()")
        End If

        Try
            inOpen = True

            ' is open -> close
            If (Me.client.IsConnected) Then Me.Close()

            ' connect
            Me.client.Start(pConfiguration.IP, pConfiguration.Port)


            'comm stop control
            If Not _commEventThread Is Nothing Then
                _commEventStop = True
                If Not _commEventThread.Join(2000) AndAlso _commEventThread.IsAlive Then
                    _commEventThread.Abort()
                End If
            End If
            ' Clears any partial line from the previous connection so it is not prefixed to the
            ' first new line.
            SyncLock _qbuffer_lock
                _qbuffer.Clear()
            End SyncLock

            'comm event thread
            _commEventStop = False
            _commEventThread = New System.Threading.Thread(AddressOf Me.CommEventThreadStart)
            _commEventThread.Name = "Vallerix.BrileLin.Driver.Communication.PH10Ethernet.CommEvent"
            _commEventThread.Start()

            ' Enabled only after the thread has started. Until then the thread just loops over the
            ' flags.
            Me.CommEventEnabled = True

            Return True

        Catch ex As System.Exception
            Throw ex

        Finally
            inOpen = False
        End Try

    End Function


    ''' <summary>
    ''' Sends a command to the device and reads the response.
    ''' </summary>
    ''' <param name="command">Command to Send</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnSend(ByVal command As String) As Boolean
        ' Events stay on, so _OnSend only writes the command and the device's reply arrives
        ' through CommunicationEvent. The result is True whenever the link is open.
        Me.CommEventEnabled = True
        Return Me._OnSend(command, Nothing, pConfiguration.ReadTimeout)
    End Function

    ''' <summary>
    ''' Sends a command to the device and reads the response.
    ''' </summary>
    ''' <param name="command">Command to Send</param>
    ''' <param name="response">Response from the Device</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnSend(ByVal command As String, ByRef response As String) As Boolean
        ' Events are switched off so _OnSend waits for and returns the reply, within the
        ' configured ReadTimeout. They are switched on again afterwards.
        Me.CommEventEnabled = False
        Dim lRet As Boolean = Me._OnSend(command, response, pConfiguration.ReadTimeout)
        Me.CommEventEnabled = True
        Return lRet
    End Function


    ''' <summary>
    ''' Sends a command to the device and reads the response.
    ''' </summary>
    ''' <param name="command">Command to Send</param>
    ''' <param name="response">Response from the Device</param>
    ''' <param name="timeWaitAck">Maximum response time</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
        ' Same as the two-argument overload, but with a caller-supplied timeout in milliseconds
        ' instead of ReadTimeout.
        Me.CommEventEnabled = False
        Dim lRet As Boolean = Me._OnSend(command, response, timeWaitAck)
        Me.CommEventEnabled = True
        Return lRet
    End Function


    ' Send
    Private Function _OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
        ' Per-instance re-entry guard, reset in Finally.
        Static inSend As Boolean

        ' check for recursive call
        If (inSend) Then
            Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 105, "Thread already in, possible recursive call")
            ' The exception text carries the command, the current response and the timeout to help
            ' trace the repeated call.
            Throw New Exception(Controller.baseId + 105, "Thread already in, possible recursive call", "Send(" & command & ", " & response & ", " & timeWaitAck & ")")
        End If

        Try
            inSend = True

            If (Me.IsOpen) Then
                response = ""

                ' For example, "PS" is sent as "PS" CR, or as "PS" CR LF when Linefeed is set.
                command += vbCr

                ' format command
                If (pConfiguration.Linefeed) Then command += vbLf


                Dim cmdTimeout As New System.Diagnostics.Stopwatch
                Dim ack As String
                SyncLock _qbuffer_lock
                ' remove $ or ACK
                If (client.BytesToRead <> 0) Then
                    ack = ""
                    Do
                        If (client.BytesToRead <> 0) Then
                            ack = Text.Encoding.ASCII.GetString(client.Input)
                            cmdTimeout.Reset()
                            cmdTimeout.Start()
                        End If

                    Loop Until cmdTimeout.ElapsedMilliseconds > timeWaitAck And client.BytesToRead = 0
                    cmdTimeout.Stop()
                    Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 106, "Buffer not empty before send command  ", ack)
                End If

                ' Written while the lock is held, so the background thread cannot take input
                ' between the discard above and this write.
                client.Output(Text.Encoding.ASCII.GetBytes(command))
                End SyncLock
                ' reset buffer

                If Not Me.CommEventEnabled Then
                    Dim acksign As Boolean
                    SyncLock _qbuffer_lock
                        ' read until the timeout
                        Dim lData() As Byte
                        Dim lChar As Byte
                        Dim ackChar As Byte

                        If (pConfiguration.Linefeed) Then
                            ackChar = &HA
                        Else
                            ackChar = &HD
                        End If

                        ' The reply timer starts after the write. The queue is cleared so no bytes
                        ' from before the send reach the response.
                        _qbuffer.Clear()
                        cmdTimeout.Reset()
                        cmdTimeout.Start()
                        Do

                            If client.BytesToRead() <> 0 Then
                                lData = client.Input()

                                For Each lChar In lData
                                    ' A terminator sets acksign but does not stop the loop. Bytes
                                    ' after it in the same chunk, or in later chunks, are still
                                    ' queued into the response.
                                    If (lChar = ackChar) Then

                                        acksign = True
                                    ElseIf (lChar <> &HD) Then

                                        _qbuffer.Enqueue(lChar)
                                    End If
                                Next
                            End If

                            System.Threading.Thread.Sleep(1)

                        Loop Until (cmdTimeout.ElapsedMilliseconds > timeWaitAck Or acksign) And client.BytesToRead = 0
                        cmdTimeout.Stop()

                        ' load dpr into response
                        If (_qbuffer.Count > 0) Then
                            ' The response holds everything read except terminator and CR bytes.
                            response = System.Text.Encoding.ASCII.GetString(_qbuffer.ToArray())
                        Else
                            response = ""
                        End If

                    End SyncLock
                    ' If no terminator arrived, the partial response is traced with the elapsed
                    ' time. False is returned, but the response keeps what was received.
                    If Not acksign Then
                        'ausgabe timeout
                        Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 109, "TIMEOUT!", "Receiving data", "Sent:", command, _
                        "Received:", response, "Time [ms]:", cmdTimeout.ElapsedMilliseconds)
                        Return False
                    End If
                End If

                Return True
            Else
                Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 104, "Connection is closed")
                ' A closed link makes a send return False. A flush on a closed link throws
                ' instead.
                Return False
            End If

        Catch ex As System.Exception
            Throw ex
        Finally
            inSend = False
        End Try
    End Function


    ''' <summary>
    ''' Purges the connection buffer.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnFlush() As Boolean
        ' A duration of zero means a single read of whatever is pending.
        Return Me.OnFlush(0)
    End Function

    ''' <summary>
    ''' Purges the connection buffer.
    ''' </summary>
    ''' <param name="duration"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnFlush(ByVal duration As Long) As Boolean
        ' Per-instance re-entry guard, reset in Finally.
        Static inFlush As Boolean

        ' check for recursive call
        If (inFlush = True) Then
            Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 118, "Thread already in, possible recursive call")
            Throw New Exception(Controller.baseId + 118, "Thread already in, possible recursive call", "Flush(" & duration & ")")
        End If

        Try
            inFlush = True

            If (Me.IsOpen) Then

                'verarbeiten daten die noch im buffer sind

                Dim myTempTelegram() As Byte
                ''' DoEvents "in Flush, Timeout zwischen Send und Response ist zu groß
                If duration <> 0 Then
                    Dim flushtimeout As New System.Diagnostics.Stopwatch
                    flushtimeout.Start()
                    Do
                        If (client.BytesToRead <> 0) Then
                            myTempTelegram = client.Input
                        End If
                    Loop Until flushtimeout.ElapsedMilliseconds >= duration

                Else
                    ' Discards at most one pending chunk.
                    If (client.BytesToRead <> 0) Then
                        myTempTelegram = client.Input
                    End If
                End If

                Return True
            Else
                Vallerix.Diagnostics.Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 119, "Connection is closed")
                ' Flush requires an open link and throws otherwise, unlike _OnSend.
                Throw New Exception(Controller.baseId + 119, "Connection is closed", "Flush(" & duration & ")")
            End If

        Catch ex As System.Exception
            Throw ex

        Finally
            inFlush = False
        End Try

    End Function


    ''' <summary>
    ''' Closes this connection.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function OnClose() As Boolean
        ' Event mode is switched off first, so the thread stops draining before the stop flag and
        ' join. As in OnOpen, the thread gets up to 2000 ms before it is aborted.
        Me.CommEventEnabled = False

        If Not _commEventThread Is Nothing Then
            _commEventStop = True
            If Not _commEventThread.Join(2000) AndAlso _commEventThread.IsAlive Then
                _commEventThread.Abort()
            End If
        End If

        ' The client is stopped only after the thread has been stopped or aborted.
        Me.client.Stop()

        Return True
    End Function

#End Region


    Public Overrides Function ToString() As String
        Return "Ethernet: " + pConfiguration.ToString
    End Function

#Region " client Events "


    Private Sub TcpClient_CommunicationOpened(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The settings text passed to listeners comes from the configuration's ToString.
        RaiseEvent CommunicationOpened(Me, New SettingsEventArgs(Me.pConfiguration.ToString))
    End Sub

    Private Sub TcpClient_CommunicationClosed(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent CommunicationClosed(Me, New EventArgs)
    End Sub

#End Region

End Class
End Namespace
