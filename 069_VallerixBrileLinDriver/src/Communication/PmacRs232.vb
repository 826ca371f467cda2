' Drives a motion controller over a serial line by sending text commands and collecting replies,
' framed according to a selectable handshake protocol. Open opens the port, with optional
' baud-rate search via CheckVersion. It then uses the Protocol and SerialPortMode setters to bring
' the controller's I3 and I1 variables in line with the configuration, and reads the version, type
' and, on TURBO types, the CPU model. Every exchange goes through the six-argument Send, which
' drains stale input, writes the command and decides from the received bytes whether the reply
' ended, timed out or reported an error. Each public entry point has its own per-instance flag
' that makes a nested call to the same member throw instead of running.
Option Strict On
Option Explicit On

Imports System.IO.Ports
Imports Vallerix.Pmac.Client
Imports Trace = Vallerix.Diagnostics.Trace

Namespace Vallerix.BrileLin.Driver.Communication
''' <summary>
''' Port plumbing (pMsComm, MsCommOpen, MSCommInput, MSCommOutput and the rest) comes from the Rs232
''' base class; this class adds the controller's command/acknowledge conventions on top.
''' </summary>
Friend Class PmacRs232
    Inherits Rs232

#Region "Declarations"
    ''' <summary>
    ''' Holds the live settings. AutoSearch, Protocol and SerialPortMode read and write it directly,
    ''' and Open overwrites Baudrate when auto-search finds a different rate.
    ''' </summary>
    Private pConfiguration As Communication.Rs232Settings

    ''' <summary>
    ''' One guard flag per guarded member. Each is set on entry and cleared in that member's
    ''' Finally. Nested calls between different members, such as Open to Protocol to Send, are
    ''' allowed; re-entering the same member while its flag is set throws.
    ''' </summary>
    Private inProtocolSet As Boolean
    Private inSerialPortModeSet As Boolean
    Private inOpen As Boolean
    Private inSend As Boolean
    Private inSendRaw As Boolean
    Private inFlush As Boolean

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Only stores the settings reference; no port is opened until Open is called.
    ''' </summary>
    Sub New(ByVal configuration As Communication.Rs232Settings)
        pConfiguration = configuration
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Writes straight into the settings object, so the change is only acted on the next time Open
    ''' runs.
    ''' </summary>
    Public Property AutoSearch() As Boolean
        Get
            Return pConfiguration.AutoSearch
        End Get
        Set(ByVal value As Boolean)
            pConfiguration.AutoSearch = value
        End Set
    End Property

    ''' <summary>
    ''' Swapping the settings while connected closes and reopens the port, so the new port, baud
    ''' rate, protocol and mode are applied at once, including the I3/I1 sync and auto-search that
    ''' Open performs.
    ''' </summary>
    Public Property Configuration() As Communication.Rs232Settings
        Get
            Return pConfiguration
        End Get
        Set(ByVal value As Communication.Rs232Settings)
            pConfiguration = value
            If IsOpen Then
                Close()
                Open()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Getter returns the stored protocol; the setter also programs the controller's I3 variable
    ''' and requires an open connection, otherwise it throws with code baseId+103.
    ''' </summary>
    Public Property Protocol() As Communication.Protocols
        Get
            Return pConfiguration.Protocol
        End Get
        Set(ByVal value As Communication.Protocols)
            Dim box As String, response As String

            ' Open calls this setter; a nested call into it would hit this guard and throw with
            ' code baseId+121.
            If inProtocolSet Then
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 121,
                                "Thread already in, possible recursive call")
                Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 121, "Thread already in, possible recursive call",
                                                     "I3=" & CStr(CInt(value)))
            End If
            Try
                inProtocolSet = True

                If IsOpen Then
                    ' Discards whatever arrives during 100 ms so that stale bytes are not taken as
                    ' the I3 reply.
                    Flush(100)

                    box = "I3"
                    ' Queried with Protocols.Unknown because the controller's current handshake
                    ' may differ from value; with Unknown every byte is kept and the reply ends on
                    ' silence rather than on ACK or LF.
                    If Send(box, response, Protocols.Unknown) Then
                        ' Strips CR, LF, space, tab and ACK so that Val sees only the number; for
                        ' example a raw reply of "1<CR><ACK>" becomes "1" and Val gives 1.
                        response = Replace(response, Chr(13), "")
                        response = Replace(response, Chr(10), "")
                        response = Replace(response, Chr(32), "")
                        response = Replace(response, Chr(9), "")
                        response = Replace(response, Chr(6), "")
                        ' The reply is compared with value. Open passes the configured value, so
                        ' there the write is skipped when the controller already matches. The
                        ' setter stores value in the configuration once the controller has it.
                        If (Val(response) <> CInt(value)) Then
                            ' Maps the enum to the literal assignment string; the write is also
                            ' sent with Protocols.Unknown for the same reason as the read.
                            Select Case value
                                Case Protocols.P0
                                    box = "I3=0"
                                Case Protocols.P1
                                    box = "I3=1"
                                Case Protocols.P2
                                    box = "I3=2"
                                Case Protocols.P3
                                    box = "I3=3"
                            End Select
                            If Not Send(box, response, Protocols.Unknown) Then
                                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 101,
                                                "Could not set I3 (I/O Handshake Control) value",
                                                " Sent:", box,
                                                "Received:", response)
                                Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 101, "Could not set I3 (I/O Handshake Control) value", "Protocol = " & CStr(CInt(value)))
                            End If
                        End If
                        pConfiguration.Protocol = value
                    Else
                        Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 102,
                                        "Could not read I3 (I/O Handshake Control) value",
                                        "Sent:", box,
                                        "Received:", response)
                        Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 102, "Could not read I3 (I/O Handshake Control) value", "Protocol = " & CStr(CInt(value)))
                    End If
                Else
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 103,
                                    "Could not read I3 (I/O Handshake Control) value",
                                    "Connection is closed")
                    Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 103, "Connection is closed", "Protocol = " & CStr(CInt(value)))
                End If
            Catch ex As System.Exception
                Throw ex
            Finally
                inProtocolSet = False
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same flow as Protocol, but for the controller's I1 variable: guard (code baseId+124), flush
    ''' 100 ms, read I1, strip, compare, write if different, then store.
    ''' </summary>
    Public Property SerialPortMode() As SerialPortModes
        Get
            Return pConfiguration.SerialPortMode
        End Get
        Set(ByVal value As SerialPortModes)
            Dim box As String, response As String
            If inSerialPortModeSet Then
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 124,
                                "Thread already in, possible recursive call")
                Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 124, "Thread already in, possible recursive call",
                                                     "I1=" & CStr(CInt(value)))
            End If
            Try
                inSerialPortModeSet = True

                ' A closed connection throws with code baseId+103 before anything is sent.
                If IsOpen Then
                    Flush(100)
                    box = "I1"
                    If Send(box, response, Protocols.Unknown) Then
                        response = Replace(response, Chr(13), "")
                        response = Replace(response, Chr(10), "")
                        response = Replace(response, Chr(32), "")
                        response = Replace(response, Chr(9), "")
                        response = Replace(response, Chr(6), "")
                        ' As in Protocol, the reply is compared with value, and value is then
                        ' stored.
                        If (Val(response) <> CInt(value)) Then
                            Select Case value
                                Case SerialPortModes.SPM0
                                    box = "I1=0"
                                Case SerialPortModes.SPM1
                                    box = "I1=1"
                                Case SerialPortModes.SPM2
                                    box = "I1=2"
                                Case SerialPortModes.SPM3
                                    box = "I1=3"
                            End Select
                            If Not Send(box, response, Protocols.Unknown) Then
                                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 101,
                                                "Could not set I1 (Serial Port Mode) value",
                                                " Sent:", box,
                                                "Received:", response)
                                Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 101, "Could not set I1 (Serial Port Mode) value", "Protocol = " & CStr(CInt(value)))
                            End If
                        End If
                        pConfiguration.SerialPortMode = value
                    Else
                        Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 102,
                                        "Could not read I1 (Serial Port Mode) value",
                                        "Sent:", box,
                                        "Received:", response)
                        Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 102, "Could not read I1 (Serial Port Mode) value", "Protocol = " & CStr(CInt(value)))
                    End If
                Else
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 103,
                                    "Could not read I1 (Serial Port Mode) value",
                                    "Connection is closed")
                    Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 103, "Connection is closed", "Protocol = " & CStr(CInt(value)))
                End If
            Catch ex As System.Exception
                Throw ex
            Finally
                inSerialPortModeSet = False
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Reports the state of the base class's pMsComm port object; every send, flush and setter here
    ''' checks it first.
    ''' </summary>
    Public Overrides ReadOnly Property IsOpen() As Boolean
        Get
            Return pMsComm.IsOpen
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As Communication.Settings.ConnectionTypes
        Get
            Return Communication.Settings.ConnectionTypes.Rs232
        End Get
    End Property

    ''' <summary>
    ''' ReadBufferSize and WriteBufferSize pass through the values of the underlying pMsComm port.
    ''' </summary>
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

#End Region

#Region "Events"
    ''' <summary>
    ''' CommunicationOpened is raised only at the end of a successful Open; CommunicationClosed is
    ''' raised from PortClosed.
    ''' </summary>
    Friend Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
    Friend Event CommunicationClosed(ByVal sender As IDevice, ByVal e As System.EventArgs)
#End Region

#Region "Functions"

#Region "Open-Close"
    ''' <summary>
    ''' Returns True only after a controller has been reached; any failure closes the port if it is
    ''' open and rethrows. Steps run in order: close, open at the configured rate, optionally search
    ''' baud rates, sync I3 then I1, then read ver, typ and, for TURBO types, cpu.
    ''' </summary>
    Public Overrides Function Open() As Boolean
        Dim oldBaudRate As Integer
        ' Candidate rates tried by auto-search, in ascending order.
        Dim baudrates() As String = {"9600", "19200", "38400", "57600", "115200"}
        If inOpen Then
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 122,
                            "Thread already in, possible recursive call")
            Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 122, "Thread already in, possible recursive call",
                                                 "Send(" & Command() & ")")
        End If
        Try
            inOpen = True
            ' Saved so that the configured rate can be skipped during the search and restored if
            ' nothing answers.
            oldBaudRate = pConfiguration.Baudrate

            ' Reopening an already open port starts from a clean close.
            If IsOpen Then
                Close()
            End If
            ' The line framing is fixed at 8 data bits, no parity, one stop bit, RTS handshake and
            ' ASCII text; only the settings object varies.
            MsCommOpen(pConfiguration, Parity.None, 8, StopBits.One, Handshake.RequestToSend, System.Text.Encoding.ASCII, True, True)
            ' Without AutoSearch the port is used as opened, with no CheckVersion probe.
            If pConfiguration.AutoSearch Then
                If Not CheckVersion() Then
                    MsCommClose()
                    For Each baudrate As String In baudrates
                        ' Skips the rate already tried; for example, a configured 38400 leads to
                        ' trying 9600, 19200, 57600 and 115200 in turn. The first rate that passes
                        ' CheckVersion stays in pConfiguration.Baudrate, so the settings are
                        ' changed on success.
                        If CDbl(baudrate) <> oldBaudRate Then
                            pConfiguration.Baudrate = CInt(baudrate)
                            MsCommOpen(pConfiguration, Parity.None, 8, StopBits.One, Handshake.RequestToSend, System.Text.Encoding.ASCII, True, True)
                            If CheckVersion() Then
                                Exit For
                            End If
                            MsCommClose()
                        End If
                    Next
                End If
            End If
            ' The port is closed here when every auto-search rate failed, because each failed
            ' attempt calls MsCommClose.
            If IsOpen Then
                ' I3 is set first, because the Send calls after this use the configured protocol
                ' to frame their replies, so the controller must already be using it. Both setters
                ' receive the value already stored, so they only write to the controller when it
                ' differs.
                Me.Protocol = pConfiguration.Protocol
                Me.SerialPortMode = pConfiguration.SerialPortMode

                Dim response As String = ""
                ' Uses the configured protocol and timeout with 3 retries; the stripped reply is
                ' handed to PmacVersion.
                If Send("ver", response) Then
                    response = Replace(response, Chr(13), "")
                    response = Replace(response, Chr(10), "")
                    response = Replace(response, Chr(32), "")
                    response = Replace(response, Chr(9), "")
                    response = Replace(response, Chr(6), "")
                    pmacVersion = New PmacVersion(response)
                End If
                ' The reply is parsed into PmacType, and the check below relies on the result.
                If Send("typ", response) Then
                    response = Replace(response, Chr(13), "")
                    response = Replace(response, Chr(10), "")
                    response = Replace(response, Chr(32), "")
                    response = Replace(response, Chr(9), "")
                    response = Replace(response, Chr(6), "")
                    Me.PmacType = New PmacType(response)
                End If
                ' Only TURBO1, TURBO2 and TURBOU types are asked for the CPU model; for other
                ' types pmacCpuModel is left as it was.
                If (Me.PmacType.Type = PmacTypes.TURBO1 Or Me.PmacType.Type = PmacTypes.TURBO2 Or Me.PmacType.Type = PmacTypes.TURBOU) Then
                    If Send("cpu", response) Then
                        response = Replace(response, Chr(13), "")
                        response = Replace(response, Chr(10), "")
                        response = Replace(response, Chr(32), "")
                        response = Replace(response, Chr(9), "")
                        response = Replace(response, Chr(6), "")
                        pmacCpuModel = response
                    End If
                End If

                RaiseEvent CommunicationOpened(Me, New SettingsEventArgs(Configuration.ToString))
                Return True
            Else
                ' Puts the configured rate back so that the settings are not left at the last rate
                ' tried in the search.
                pConfiguration.Baudrate = oldBaudRate
                Open = False
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 120,
                                "Open command failed, PMAC not found")
                Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 120, "Open command failed, PMAC not found",
                                                     "Open(" & pConfiguration.PortName & ", " & CStr(pConfiguration.Baudrate) & ", AUTO = " & pConfiguration.AutoSearch.ToString & ")")
            End If
        Catch ex As System.Exception
            ' Any exception from the steps above, including from the setters or Send, closes the
            ' port and is rethrown, so the caller never gets a half-initialised open port.
            Open = False
            If IsOpen Then
                MsCommClose()
            End If
            Throw ex
        Finally
            inOpen = False
        End Try

    End Function

#End Region

#Region "Send"

    ''' <summary>
    ''' The shorter overloads fill in the configured read timeout, the configured protocol and 3
    ''' retries, then delegate to the six-argument Send.
    ''' </summary>
    Public Overrides Function Send(ByVal command As String) As Boolean
        Return _
          Send(command, Nothing, pConfiguration.ReadTimeout, pConfiguration.Protocol, 3)
    End Function

    Public Overrides Function Send(ByVal command As String, ByRef response As String) As Boolean
        Return _
          Send(command, response, pConfiguration.ReadTimeout, pConfiguration.Protocol, 3)
    End Function


    ''' <summary>
    ''' Lets callers override the framing for one exchange; the I3/I1 setters and CheckVersion use
    ''' this with Protocols.Unknown.
    ''' </summary>
    Public Overrides Function Send(ByVal command As String, ByRef response As String, protocol As Communication.Protocols) As Boolean
        Return _
          Send(command, response, pConfiguration.ReadTimeout, protocol, 3)
    End Function

    Public Overrides Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
        Return _
          Send(command, response, timeWaitAck, pConfiguration.Protocol, 3)
    End Function

    Public Overrides Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long,
                                   protocol As Communication.Protocols) As Boolean
        Return Send(command, response, timeWaitAck, protocol, 3)
    End Function


    ''' <summary>
    ''' Sends one command and collects its reply into response, framed by protocol. timeWaitAck is
    ''' an inactivity timeout in milliseconds, and retries bounds how many times the command is
    ''' resent after a timeout or an error reply. It returns True or throws: a closed port throws
    ''' code baseId+104, and a final timeout or error reply throws code baseId+117.
    ''' </summary>
    Public Overrides Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long,
                                   protocol As Communication.Protocols, retries As Integer) As Boolean

        Dim b As String = ""
        Dim boxes() As String, boxesLength As Integer
        Dim boxCounter As Boolean
        Dim errorCounter As Boolean
        Dim endOfDataCounter As Integer
        Dim retryCount As Integer
        Dim retry As Boolean
        Dim data As Queue(Of Byte)
        Dim datar As Byte
        Dim datab() As Byte
        Dim stp As Boolean
        Dim end26 As Boolean, delAck As Boolean
        Dim tempoTot As Stopwatch

        ' Open and both setters call Send while their own guards are set; only Send calling itself
        ' trips this guard.
        If inSend Then
            Trace.TraceEvent(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 105,
                             "Thread already in, possible recursive call")
            Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 105, "Thread already in, possible recursive call",
                                                 "Send(" & CStr(command) & ", " & CStr(response) & ", " & CStr(timeWaitAck) & ", " & CStr(CInt(protocol)) & ", " & CStr(retries) & ")")
        End If
        Try
            inSend = True

            If IsOpen Then
                ' The ByRef response is cleared up front; on return it holds only the bytes the
                ' protocol rules kept.
                response = ""

                'remove line feed from the command
                command = Replace(command, Chr(10), "", 1)

                'check if the command is empty and count boxes
                If command = "" Then
                    ' An empty command is sent as a bare CR and counts as one box, so under P2/P3
                    ' a single ACK ends the exchange.
                    command = Chr(13)
                    boxesLength = 1
                Else
                    'split and count boxes
                    boxes = Split(command, Chr(13))
                    ' boxesLength is the number of CRs. For example, "a<CR>b<CR>" splits into
                    ' three parts and gives 2 boxes, so two ACKs are awaited; "ver" splits into
                    ' one part, gets a CR appended and counts as 1.
                    boxesLength = boxes.Length - 1
                    If boxesLength = 0 Then
                        command = command & Chr(13)
                        boxesLength = 1
                    End If
                End If

                ' Each pass is one attempt. retryCount is not reset between passes, so with
                ' retries = 3 there are at most four attempts.
                Do
                    delAck = True
                    retry = False
                    endOfDataCounter = 0
                    data = New Queue(Of Byte)
                    boxCounter = False
                    errorCounter = False
                    ' stp True means a terminator (ACK or LF) is still expected, so a silent
                    ' timeout counts as a failure. P0 and Unknown start False, so for them silence
                    ' simply ends the reply.
                    Select Case protocol
                        Case Protocols.P0
                            stp = False
                        Case Protocols.P1
                            stp = True
                            end26 = False
                        Case Protocols.P2
                            stp = True
                        Case Protocols.P3
                            stp = True
                        Case Else
                            stp = False
                    End Select

                    'clear buffer before sending command
                    tempoTot = New Stopwatch
                    ' Leftover input is read until there has been none for longer than
                    ' timeWaitAck. b keeps only the last chunk read, so the warning shows only
                    ' that chunk.
                    If (MsCommBytesToRead() <> 0) Then
                        Do
                            If (MsCommBytesToRead() <> 0) Then
                                b = System.Text.Encoding.ASCII.GetString(MSCommInput())
                                tempoTot.Reset()
                                tempoTot.Start()
                            End If

                        Loop Until (tempoTot.ElapsedMilliseconds > timeWaitAck And MsCommBytesToRead() = 0)
                        tempoTot.Stop()
                        Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 106,
                                        "Buffer not empty before send command  ", b)
                    End If

                    b = ""
                    ' From this point the timer measures silence since the last byte received; it
                    ' is restarted after every chunk read.
                    MSCommOutput(command)
                    tempoTot.Reset()
                    tempoTot.Start()

                    Do
                        If MsCommBytesToRead() <> 0 Then
                            'abbiamo letto almeno un carattere, resetto timer
                            datab = MSCommInput()

                            For Each datar In datab
                                ' BEL (7) marks an error reply: framing stops and every later byte
                                ' is kept as the error text.
                                If datar = 7 Then
                                    errorCounter = True
                                    stp = False
                                Else
                                    If errorCounter = True Then
                                        data.Enqueue(datar)
                                    Else
                                        Select Case protocol
                                            ' P0 keeps every byte; the end of the reply is decided
                                            ' only by the timeout.
                                            Case Protocols.P0

                                                data.Enqueue(datar)

                                            ' P1 discards, with a warning, the bytes before the
                                            ' first LF and keeps the bytes after it; once an LF is
                                            ' seen, a timeout no longer counts as a failure.
                                            Case Protocols.P1

                                                If datar = 10 Then
                                                    end26 = True
                                                    stp = False
                                                Else
                                                    If end26 Then

                                                        data.Enqueue(datar)
                                                    Else
                                                        Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 107,
                                                        "Receiving data before <LF>", "Protocol", protocol, "Data", datar)
                                                    End If
                                                End If

                                            ' P2 keeps every non-ACK byte and counts ACKs; once
                                            ' the count reaches boxesLength, boxCounter ends the
                                            ' wait without waiting out the timeout.
                                            Case Protocols.P2

                                                If datar = 6 Then
                                                    endOfDataCounter = endOfDataCounter + 1
                                                    If endOfDataCounter = boxesLength Then
                                                        stp = False
                                                        boxCounter = True
                                                    End If
                                                Else
                                                    data.Enqueue(datar)
                                                End If

                                            ' P3 combines both rules: ACKs are counted as in P2,
                                            ' and bytes before the LF are discarded as in P1.
                                            Case Protocols.P3

                                                If datar = 6 Then
                                                    endOfDataCounter = endOfDataCounter + 1
                                                    If endOfDataCounter = boxesLength Then
                                                        stp = False
                                                        boxCounter = True
                                                    End If
                                                Else
                                                    If datar = 10 Then
                                                        end26 = True
                                                        stp = False
                                                    Else
                                                        If end26 Then

                                                            data.Enqueue(datar)
                                                        Else
                                                            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 108,
                                                            "Receiving data before <LF>", "Protocol", protocol, "Data", datar)
                                                        End If

                                                    End If
                                                End If

                                            Case Else

                                                data.Enqueue(datar)
                                        End Select
                                    End If
                                    'attenzione che l'ultimo carattere ricevuto da NScroll è il carriage return -> è normale
                                End If
                            Next

                            ' Once all ACKs are in, the timer is no longer restarted. The loop
                            ' below still runs until the input buffer is empty, so trailing bytes
                            ' are drained.
                            If Not boxCounter Then
                                tempoTot.Reset()
                                tempoTot.Start()
                            End If
                        End If
                        ' The loop exits when the line has been silent for timeWaitAck or all ACKs
                        ' have arrived, and in either case only when no bytes are pending.
                        System.Threading.Thread.Sleep(1)
                    Loop Until (tempoTot.ElapsedMilliseconds > timeWaitAck Or boxCounter) And MsCommBytesToRead() = 0

                    tempoTot.Stop()

                    ' Only the bytes kept by the protocol rules become the reply text; stripped
                    ' terminators never appear in it.
                    b = System.Text.Encoding.ASCII.GetString(data.ToArray())

                    ' This branch is a failure only if a terminator was still expected (stp).
                    ' Without that, reaching the timeout is the normal end and is only traced.
                    If Not boxCounter Then
                        If tempoTot.ElapsedMilliseconds >= timeWaitAck Then
                            If stp Then
                                delAck = False
                                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 109,
                                "TIMEOUT!", "Receiving data", "Sent:", command, "Received:", b, "Time [ms]:", tempoTot.ElapsedMilliseconds)
                                ' Example with retries = 3: failed attempts raise retryCount to 1,
                                ' 2 and 3, and the fourth failure finds 3 >= 3 and stops.
                                If retryCount >= retries Then
                                    retry = False
                                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 110,
                                    "TIMEOUT!", "Receiving data after retry", "Sent:", command, "Received:", b, "Time [ms]:", tempoTot.ElapsedMilliseconds)
                                Else
                                    retryCount = retryCount + 1
                                    retry = True
                                    System.Threading.Thread.Sleep(100)
                                    ' Before resending, CAN (&H18) is written with 100 ms pauses
                                    ' on each side.
                                    MSCommOutput(Chr(&H18))
                                    System.Threading.Thread.Sleep(100)
                                End If
                                ' Commands with more than one box are never resent, whatever
                                ' retryCount is.
                                If boxesLength > 1 Then
                                    retry = False
                                End If
                            Else
                                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 111,
                                "Waiting until timeout", "Sent:", command, "Received:", b, "Time [ms]:", tempoTot.ElapsedMilliseconds)
                            End If
                        End If
                    End If

                    'check ERROR reported
                    If errorCounter Then
                        ' An error reply makes delAck False. If it is not retried, Send throws
                        ' after the loop; the error text is still copied into response first.
                        delAck = False
                        Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 112,
                                        "INVALID COMMAND!", "Error reported", b)
                        If retryCount >= retries Then
                            retry = False
                            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 113,
                                            "INVALID COMMAND!", "Error reported after retry", b)
                        Else
                            retryCount = retryCount + 1
                            retry = True

                            System.Threading.Thread.Sleep(10)
                            ' Same CAN-and-resend pattern as for a timeout, but with 10 ms pauses,
                            ' and it draws on the same retryCount budget.
                            MSCommOutput(Chr(&H18))
                            System.Threading.Thread.Sleep(10)

                        End If
                        If boxesLength > 1 Then
                            retry = False
                        End If
                    End If

                Loop While retry

                ' Only the last attempt's text reaches response, because response was cleared
                ' before the loop and b is rebuilt on every attempt.
                If response = "" Then
                    response = b
                Else
                    response = response & Chr(13) & b
                End If

                b = ""
            Else
                delAck = False
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 104,
                                "Connection is closed")
                Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 104, "Connection is closed", "Send(" & CStr(command) & ", " & CStr(response) & ", " & CStr(timeWaitAck) & ", " & CStr(CInt(protocol)) & ", " & CStr(retries) & ")")
            End If
            ' delAck is False after the loop only when the last attempt timed out with a
            ' terminator still expected or got an error reply. This throw means a returned value
            ' is always True.
            If Not delAck Then
                Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 117, "Connection error", "Send(" & CStr(command) & ", " & CStr(response) & ", " & CStr(timeWaitAck) & ", " & CStr(CInt(protocol)) & ", " & CStr(retries) & ")")
            End If
        Catch ex As System.Exception
            delAck = False
            Throw ex
        Finally
            inSend = False
        End Try

        Return delAck
    End Function
#End Region

#Region "SendRaw"
    ''' <summary>
    ''' Passing Nothing as the ByRef response means the caller gets only the success flag.
    ''' </summary>
    Public Overrides Function SendRaw(ByVal command As String) As Boolean
        Return _
          SendRaw(command, Nothing)
    End Function

    ''' <summary>
    ''' Unlike Send, this applies no protocol framing, keeps every byte and never throws. A closed
    ''' port or any exception is traced (codes baseId+115 and baseId+123) and gives False.
    ''' </summary>
    Public Overrides Function SendRaw(ByVal command As String, ByRef response As String) As Boolean
        Dim b() As Byte
        Dim response1 As String = ""
        Dim tempot As Stopwatch

        If inSendRaw Then
            Trace.TraceEvent(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 116,
                             "Thread already in, possible recursive call")
            Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 116, "Thread already in, possible recursive call",
                                                 "SendRaw(" & command & ")")
        End If
        Try
            inSendRaw = True
            If IsOpen Then
                SendRaw = True
                tempot = New Stopwatch
                ' A CR is always appended, whatever the command already ends with.
                MSCommOutput(command & Chr(13))
                tempot.Reset()
                tempot.Start()
                ' Reading stops once 100 ms have passed since the write and no bytes are pending.
                ' The timer is not restarted on data, so the window is a fixed 100 ms plus the
                ' time spent draining.
                Do
                    If MsCommBytesToRead() <> 0 Then
                        b = MSCommInput()
                        response1 = response1 & System.Text.Encoding.ASCII.GetString(b)
                    End If
                    System.Threading.Thread.Sleep(1)
                Loop Until tempot.ElapsedMilliseconds > 100 And MsCommBytesToRead() = 0
                tempot.Stop()
                response = response1
            Else
                SendRaw = False
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 115,
                                "Connection is closed")
            End If
        Catch ex As System.Exception
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 123,
                            ex.ToString)
            SendRaw = False
        Finally
            inSendRaw = False
        End Try

    End Function


    ''' <summary>
    ''' SendBuffer goes through the normal Send with the configured protocol, timeout and 3 retries,
    ''' so it can throw where SendRaw would return False.
    ''' </summary>
    Public Overrides Function SendBuffer(ByVal buffer As String) As Boolean
        Return _
          SendBuffer(buffer, Nothing)
    End Function

    Public Overrides Function SendBuffer(ByVal buffer As String, ByRef response As String) As Boolean
        Return _
          Send(buffer, response)
    End Function
#End Region

#Region "PmacServer"
    ''' <summary>
    ''' Both DPRAM queue members always throw on this serial connection.
    ''' </summary>
    Public Overrides Function GetDPRAMQueue(ByRef queue As List(Of Integer)) As Integer
        Throw New Vallerix.BrileLin.Driver.Exception("GetDPRAMQueue function is not implemented for PmacRs232 class")
    End Function

    Public Overrides Function PutDPRAMQueue(ByRef queue As List(Of Integer)) As Integer
        Throw New Vallerix.BrileLin.Driver.Exception("PutDPRAMQueue function is not implemented for PmacRs232 class")
    End Function
#End Region

#Region "Flush"

    ''' <summary>
    ''' Flush() does a single read of whatever is pending, without waiting.
    ''' </summary>
    Public Overrides Function Flush() As Boolean
        Return Flush(0)
    End Function

    ''' <summary>
    ''' With a non-zero duration, input is read and discarded until that many milliseconds have
    ''' passed; with 0, only one pending chunk is discarded. It returns True, or throws code
    ''' baseId+119 when the port is closed.
    ''' </summary>
    Public Overrides Function Flush(ByVal duration As Long) As Boolean
        Dim b() As Byte
        Dim tempo As Stopwatch

        If inFlush Then
            Trace.TraceEvent(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 118,
                             "Thread already in, possible recursive call")
            Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 118, "Thread already in, possible recursive call",
                                                 "Flush(" & CStr(duration) & ")")
        End If
        Try
            inFlush = True

            If IsOpen Then
                If duration <> 0 Then
                    tempo = New Stopwatch
                    tempo.Start()
                    Do
                        If MsCommBytesToRead() <> 0 Then
                            b = MSCommInput()
                        End If
                    Loop Until tempo.ElapsedMilliseconds >= duration
                Else
                    If MsCommBytesToRead() <> 0 Then
                        b = MSCommInput()
                    End If
                End If
                Return True
            Else
                Flush = False
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 119,
                                "Connection is closed")
                Throw New Vallerix.BrileLin.Driver.Exception(Controller.baseId + 119, "Connection is closed",
                                                     "Flush(" & CStr(duration) & ")")
            End If
        Catch ex As System.Exception
            Flush = False
            Throw ex
        Finally
            inFlush = False
        End Try

    End Function
#End Region

#Region "Close"
    ''' <summary>
    ''' Closes through MsCommClose; Open and the Configuration setter rely on this before reopening.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        MsCommClose()
    End Function
#End Region

#Region "Overrides"

    ''' <summary>
    ''' Prefixes "RS232: " to the settings text; Open sends the settings text, without this prefix,
    ''' in the CommunicationOpened arguments.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "RS232: " & pConfiguration.ToString
    End Function

#End Region

#Region "Alts"

    ''' <summary>
    ''' Left empty because CommunicationOpened is raised by Open only after the controller has
    ''' answered.
    ''' </summary>
    Protected Overrides Sub PortOpened(ByVal settings As String)
    End Sub

    ''' <summary>
    ''' Raises CommunicationClosed to listeners whenever this override is invoked.
    ''' </summary>
    Protected Overrides Sub PortClosed()
        RaiseEvent CommunicationClosed(Me, New System.EventArgs)
    End Sub
#End Region

#Region "Private"

    ''' <summary>
    ''' Returns True only if the stripped "ver" reply has the form digits, punctuation, digits, then
    ''' optional letters. The three Send calls sit outside the Try, so an exception from them
    ''' reaches Open, whose Catch closes the port.
    ''' </summary>
    Private Function CheckVersion() As Boolean
        Dim c As String, stato As Short
        ' The two bare CRs come first, then "ver". All three use Protocols.Unknown, so nothing
        ' depends on the controller's current I3 setting, and each reply overwrites c, leaving
        ' only the "ver" reply to parse.
        Send("", c, Protocols.Unknown) 'inizio
        Send("", c, Protocols.Unknown) 'inizio
        Send("ver", c, Protocols.Unknown) 'inizio

        c = Replace(c, Chr(13), "")
        c = Replace(c, Chr(10), "")
        c = Replace(c, Chr(32), "")
        c = Replace(c, Chr(9), "")
        c = Replace(c, Chr(6), "")

        Try
            ' stato starts at 0. For example, "1.9F" gives '1' (state 0), '.' (to state 1), '9'
            ' (result True) and 'F' (to state 2, still True). "12" never reaches punctuation and
            ' "E" fails at once, so both give False, and an empty reply also leaves the result
            ' False.
            For Each a As Char In c.ToCharArray()
                Select Case stato
                    Case 0
                        If Not Char.IsDigit(a) Then
                            If Char.IsPunctuation(a) Then
                                stato = 1
                            Else
                                Return False
                            End If
                        End If
                    Case 1
                        If Char.IsDigit(a) Then
                            CheckVersion = True
                        Else
                            If Char.IsLetter(a) Then
                                stato = 2
                                CheckVersion = True
                            Else
                                Return False
                            End If
                        End If
                    Case 2
                        If Not Char.IsLetter(a) Then
                            Return False
                        End If
                End Select
            Next
        Catch
            Return False
        End Try

    End Function

#End Region

#End Region

End Class
End Namespace
