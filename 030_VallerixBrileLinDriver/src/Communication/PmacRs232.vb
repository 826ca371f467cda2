' Drives a motion controller over a serial line. Opening starts at the configured baud rate and,
' if asked, tries a fixed list of other rates until a version reply passes a format check. It then
' brings the controller's I3 and I1 values in line with the configuration and reads its version,
' type and CPU. Every protocol exchange runs through the six-argument OnSend, which cleans and
' splits the command, writes it and decodes the reply byte by byte according to the protocol,
' resending single commands on timeout or error. The configuration object passed to the
' constructor is shared state that the setters and the baud search write into. Each main entry
' point has its own busy flag, set inside Try and cleared in Finally, and a nested call while that
' flag is set throws.
#Region " Imports "

Imports Vallerix.Cmm.Server.Interface.Properties.Base
Imports Vallerix.Diagnostics
Imports Vallerix.BrileLin.Client

#End Region

Namespace Communication

    ''' <summary>
    ''' Serial transport for the controller on top of the Rs232 base. It works through pMsComm and
    ''' the MsComm* helpers and overrides the On* hooks for open, close, send, raw send and flush.
    ''' The buffer hooks for probe points, moves and gathered data only raise a not-supported
    ''' exception over this transport.
    ''' </summary>
    Friend Class PmacRs232
        Inherits Rs232

#Region " Declarations "

        ''' <summary>
        ''' Holds the port, baud rate, timeout, protocol and mode settings. The object passed in is
        ''' kept as it is, so AutoSearch, Protocol, SerialPortMode and the baud search in OnOpen all
        ''' write straight into the caller's instance.
        ''' </summary>
        Private pConfiguration As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Rs232
        ''' <summary>
        ''' Raised at the end of a successful OnOpen with the configuration's text, after the I3/I1
        ''' sync and the identity queries have run.
        ''' </summary>
        Friend Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
        Friend Event CommunicationClosed(ByVal sender As IDevice, ByVal e As EventArgs)
#End Region

#Region " Constructors "

        ''' <summary>
        ''' Only stores the configuration; the port is first touched by OnOpen.
        ''' </summary>
        Public Sub New(ByVal configuration As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Rs232)
            MyBase.New()
            pConfiguration = configuration
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Read and written directly on the configuration. OnOpen reads it to decide whether to
        ''' search other baud rates when the version check at the configured rate fails.
        ''' </summary>
        Public Property AutoSearch() As Boolean
            Get
                Return pConfiguration.AutoSearch
            End Get
            Set(ByVal value As Boolean)
                pConfiguration.AutoSearch = value
            End Set
        End Property

        Public Property Configuration() As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Rs232
            Get
                Return pConfiguration
            End Get
            Set(ByVal value As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Rs232)
                ' Replacing the configuration on an open connection closes and reopens it through
                ' the base Rs232 Close and Open, so the connection runs with the new settings.
                ' When the port is closed, the object is only stored for the next open.
                pConfiguration = value
                If CType(Me, Rs232).IsOpen Then
                    CType(Me, Rs232).Close()
                    CType(Me, Rs232).Open()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter reports the stored value, not the controller's. The setter needs an open
        ''' port: it reads I3, writes I3=n only when the read value differs, and stores the value
        ''' only after that succeeds. Any failure throws and leaves the stored protocol as it was.
        ''' </summary>
        Public Property Protocol() As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Protocols
            Get
                Return pConfiguration.Protocol
            End Get
            Set(ByVal value As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Protocols)
                ' protocolBusy blocks a set nested inside another set. The other entry points use
                ' separate flags, so the Sends made here do not trip this one.
                If protocolBusy Then
                    Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 121, "Thread already in, possible recursive call")
                    Throw New Exception(Controller.baseId + 121, _
                        "Thread already in, possible recursive call", _
                         "I3=" & value)
                Else
                    Try
                        protocolBusy = True
                        If Me.IsOpen Then

                            Dim command As String
                            Dim response As String

                            response = Nothing

                            ' Input is flushed for 100 before the read so that bytes left on the
                            ' line are not taken as the I3 reply.
                            Flush(100)

                            command = "I3"
                            If Me.Send(command, response, -1) Then

                                ' Removing CR, LF, spaces, tabs and byte 6 leaves only the value
                                ' text for Val. For example, a reply of "1" wrapped in line ends
                                ' and the acknowledgement becomes "1".
                                response = Replace(response, vbCr, "")
                                response = Replace(response, vbLf, "")
                                response = Replace(response, " ", "")
                                response = Replace(response, vbTab, "")
                                response = Replace(response, ChrW(6), "")

                                ' Val gives 0 for an empty or non-numeric reply. The write below
                                ' happens only when the read value differs from the requested
                                ' protocol.
                                If Val(response) <> value Then
                                    ' Each of the four protocols maps to a fixed I3 write. Any
                                    ' other value leaves command as "I3", and the Send below then
                                    ' repeats the read.
                                    Select Case value
                                        Case Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Protocols.P0
                                            command = "I3=0"
                                        Case Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Protocols.P1
                                            command = "I3=1"
                                        Case Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Protocols.P2
                                            command = "I3=2"
                                        Case Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.Protocols.P3
                                            command = "I3=3"
                                    End Select

                                    ' A failed write throws with code +101 before the
                                    ' configuration is updated.
                                    If Me.Send(command, response, -1) Then
                                        'OK'
                                    Else
                                        Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 101, _
                                                        "Could not set I3 (I/O Handshake Control) value", " Sent:", command, "Received:", response)
                                        Throw New Exception(Controller.baseId + 101, _
                                                        "Could not set I3 (I/O Handshake Control) value", _
                                                        "Protocol = " & value)
                                    End If
                                Else
                                    'OK'
                                End If
                                ' Reached both when I3 already matched and after a successful
                                ' write, so the stored protocol matches what the controller
                                ' reported or accepted.
                                pConfiguration.Protocol = value
                            Else
                                Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 102, _
                                                "Could not read I3 (I/O Handshake Control) value", "Sent:", command, "Received:", response)
                                Throw New Exception(Controller.baseId + 102, _
                                                "Could not read I3 (I/O Handshake Control) value", _
                                                "Protocol = " & value)
                            End If

                        Else
                            ' The protocol cannot be changed through this setter while the port is
                            ' closed. The stored value is applied by OnOpen once the port is up.
                            Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 103, _
                                            "Could not read I3 (I/O Handshake Control) value", "Connection is closed")
                            Throw New Exception(Controller.baseId + 103, _
                                            "Connection is closed", _
                                            "Protocol = " & value)
                        End If
                    Catch ex As System.Exception
                        Throw ex
                    Finally
                        ' Cleared in Finally even when an exception is rethrown, so a failed set
                        ' does not block the next one.
                        protocolBusy = False 'Reset
                    End Try
                End If
            End Set
        End Property
        ''' <summary>
        ''' Re-entry flag for the Protocol setter only. OnOpen sets Protocol once for each open.
        ''' </summary>
        Private protocolBusy As Boolean

        ''' <summary>
        ''' Runs the same read, compare and write sequence as Protocol, against I1 instead of I3.
        ''' The error codes +101, +102 and +103 are shared with the Protocol setter, so the code
        ''' alone does not tell which setter failed.
        ''' </summary>
        Public Property SerialPortMode() As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.SerialPortModes
            Get
                Return pConfiguration.SerialPortMode
            End Get
            Set(ByVal value As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.SerialPortModes)
                If serialPortModeBusy Then
                    Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 124, "Thread already in, possible recursive call")
                    Throw New Exception(Controller.baseId + 124, _
                                        "Thread already in, possible recursive call", _
                                        "I1=" & value)
                Else
                    Try
                        serialPortModeBusy = True
                        If Me.IsOpen Then

                            Dim command As String
                            Dim response As String

                            response = Nothing

                            Flush(100)

                            command = "I1"
                            If Me.Send(command, response, -1) Then

                                response = Replace(response, vbCr, "")
                                response = Replace(response, vbLf, "")
                                response = Replace(response, " ", "")
                                response = Replace(response, vbTab, "")
                                response = Replace(response, ChrW(6), "")

                                ' The write is sent only when the controller's I1 differs from the
                                ' requested mode.
                                If Val(response) <> value Then
                                    ' Values outside SPM0..SPM3 keep command as "I1", so the Send
                                    ' below repeats the read.
                                    Select Case value
                                        Case Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.SerialPortModes.SPM0
                                            command = "I1=0"
                                        Case Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.SerialPortModes.SPM1
                                            command = "I1=1"
                                        Case Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.SerialPortModes.SPM2
                                            command = "I1=2"
                                        Case Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232.SerialPortModes.SPM3
                                            command = "I1=3"
                                    End Select

                                    If Me.Send(command, response, -1) Then
                                        'OK'
                                    Else
                                        Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 101, _
                                                        "Could not set I1 (Serial Port Mode) value", " Sent:", command, "Received:", response)
                                        Throw New Exception(Controller.baseId + 101, _
                                                        "Could not set I1 (Serial Port Mode) value", _
                                                        "Protocol = " & value)
                                    End If
                                Else
                                    'OK'
                                End If
                                ' Stored only after the controller has reported or accepted the
                                ' requested mode.
                                pConfiguration.SerialPortMode = value
                            Else
                                Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 102, _
                                                "Could not read I1 (Serial Port Mode) value", "Sent:", command, "Received:", response)
                                Throw New Exception(Controller.baseId + 102, _
                                                "Could not read I1 (Serial Port Mode) value", _
                                                "Protocol = " & value)
                            End If

                        Else
                            Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 103, _
                                            "Could not read I1 (Serial Port Mode) value", "Connection is closed")
                            ' Like Protocol, the mode can only be changed on an open port; OnOpen
                            ' applies the stored value after opening.
                            Throw New Exception(Controller.baseId + 103, _
                                            "Connection is closed", _
                                            "Protocol = " & value)
                        End If
                    Catch ex As System.Exception
                        Throw ex
                    Finally
                        serialPortModeBusy = False 'Reset
                    End Try
                End If
            End Set
        End Property
        Private serialPortModeBusy As Boolean

        ''' <summary>
        ''' Reports closed while no port object exists, so checks made before the first open do not
        ''' need one.
        ''' </summary>
        Protected Overrides ReadOnly Property OnIsOpen() As Boolean
            Get
                Return pMsComm IsNot Nothing AndAlso pMsComm.IsOpen
            End Get
        End Property

        Public Overrides ReadOnly Property Type() As Integer
            Get
                Return DeviceTypes.SerialPort
            End Get
        End Property

        ''' <summary>
        ''' Both buffer sizes are read from the underlying port object, so they need a created port.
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

#Region " Methods "

        ''' <summary>
        ''' Opens at the configured baud rate and, with AutoSearch, searches other rates. It then
        ''' syncs I3 and I1 and reads version, type and CPU. Any failure closes the port and
        ''' rethrows, and openBusy is always cleared in Finally.
        ''' </summary>
        Protected Overrides Function OnOpen() As Boolean
            ' Candidate rates for the search. The configured rate is skipped in the loop because
            ' it has already been tried.
            Dim baudrates() As String = New String() {"9600", "19200", "38400", "57600", "115200"}

            If openBusy Then
                Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 122, "Thread already in, possible recursive call")
                Throw New Exception(Controller.baseId + 122, _
                                    "Thread already in, possible recursive call", _
                                    "OnOpen()")
            Else
                Try
                    openBusy = True

                    Dim b As String
                    Dim baudrate As Integer

                    'Baudrate reset'
                    baudrate = pConfiguration.Baudrate

                    ' An open port is closed first, so the new open uses the current
                    ' configuration.
                    If Me.IsOpen Then
                        Me.Close()
                    End If

                    'Open the connection with the default baudrate define in the configuration'
                    MsCommOpen(pConfiguration, System.Text.Encoding.ASCII)

                    'If AutoSearch is set to true and inaccurate baudrate start the search procedure'
                    If pConfiguration.AutoSearch = True AndAlso Me.CheckVersion() = False Then
                        ' The search runs only when AutoSearch is on and CheckVersion fails at the
                        ' configured rate. Without AutoSearch no check is made, and an open port
                        ' counts as found. Example: configured 9600 with the controller at 38400;
                        ' 9600 fails the check, the loop skips 9600, 19200 fails, 38400 passes,
                        ' and the configuration keeps 38400.
                        MsCommClose()
                        For Each b In baudrates
                            ' b is a String and baudrate an Integer. VB converts for the
                            ' comparison, so "9600" equals 9600.
                            If b <> baudrate Then
                                pConfiguration.Baudrate = CType(b, Integer)
                                MsCommOpen(pConfiguration, System.Text.Encoding.ASCII)
                                ' The first rate that passes CheckVersion stays in the
                                ' configuration. Each failing rate is closed before the next one
                                ' is tried, so after a full miss the port is left closed.
                                If Me.CheckVersion() = True Then 'The new baudrate works. Search finished'
                                    Exit For
                                Else
                                    MsCommClose()
                                End If
                            End If
                        Next
                    End If

                    If Me.IsOpen Then

                        'Port opened'

                        Me.Protocol = pConfiguration.Protocol
                        ' Protocol is applied before SerialPortMode and the queries, so the
                        ' controller's I3 handshake matches the protocol OnSend decodes with
                        ' before any further exchange.
                        Me.SerialPortMode = pConfiguration.SerialPortMode

                        Dim response As String
                        response = ""

                        ' The ver reply is stripped the same way as the I3 reply and then parsed
                        ' into pmacVersion. The same response variable is reused for each query,
                        ' and OnSend clears it at the start of each one.
                        If Me.Send("ver", response) Then
                            response = Replace(response, vbCr, "")
                            response = Replace(response, vbLf, "")
                            response = Replace(response, " ", "")
                            response = Replace(response, vbTab, "")
                            response = Replace(response, ChrW(6), "")
                            pmacVersion = New PmacVersion(response)
                        End If

                        ' The stripped typ reply goes to SetPmac before PmacType is tested below.
                        If Me.Send("typ", response) Then
                            response = Replace(response, vbCr, "")
                            response = Replace(response, vbLf, "")
                            response = Replace(response, " ", "")
                            response = Replace(response, vbTab, "")
                            response = Replace(response, ChrW(6), "")
                            Me.SetPmac(response)
                        End If

                        ' The cpu query is sent only for the four listed types; for any other type
                        ' pmacCpuModel is not set here.
                        If Me.PmacType = PmacTypes.TURBO1 Or _
                           Me.PmacType = PmacTypes.TURBO2 Or _
                           Me.PmacType = PmacTypes.TURBOU Or _
                           Me.PmacType = PmacTypes.PPMAC Then
                            If Me.Send("cpu", response) Then
                                response = Replace(response, vbCr, "")
                                response = Replace(response, vbLf, "")
                                response = Replace(response, " ", "")
                                response = Replace(response, vbTab, "")
                                response = Replace(response, ChrW(6), "")
                                pmacCpuModel = response
                            End If
                        End If

                        'Event
                        RaiseEvent CommunicationOpened(Me, New SettingsEventArgs(Me.Configuration.ToString))
                        Return True

                    Else

                        'Ripristino baudrate originale'

                        pConfiguration.Baudrate = baudrate

                        ' The original configured rate has been restored just above, so a failed
                        ' search does not leave the last tried rate stored. The open then fails
                        ' with code +120, giving the port, rate and AutoSearch flag, and the catch
                        ' below closes the port.
                        OnOpen = False
                        Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 120, "Open command failed, PMAC not found")
                        Throw New Exception(Controller.baseId + 120, _
                                            "Open command failed, PMAC not found", _
                                            "Open(" & pConfiguration.Port & ", " & pConfiguration.Baudrate & ", AUTO = " & pConfiguration.AutoSearch.ToString & ")")

                    End If
                Catch ex As System.Exception
                    ' Every failure, including ones from the I3/I1 setters and the identity
                    ' queries, closes the port before the rethrow, so a half-finished open is not
                    ' left open.
                    OnOpen = False
                    MsCommClose()
                    Throw ex
                Finally
                    openBusy = False
                End Try
            End If
        End Function
        Private openBusy As Boolean

        ''' <summary>
        ''' Each short overload fills in the configuration's ReadTimeout, the configuration's
        ''' Protocol and 3 retries where the caller gave none, then forwards to the six-argument
        ''' OnSend.
        ''' </summary>
        Protected Overrides Function OnSend(ByVal command As String) As Boolean
            Return OnSend(command, Nothing, _
                          pConfiguration.ReadTimeout, _
                          pConfiguration.Protocol, _
                          3)
        End Function

        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String) As Boolean
            Return OnSend(command, response, _
                          pConfiguration.ReadTimeout, _
                          pConfiguration.Protocol, _
                          3)
        End Function

        ''' <summary>
        ''' The three-argument overloads differ only in the type of the third parameter: an Integer
        ''' is a protocol and a Long is a timeout. The type of the caller's argument decides which
        ''' default gets replaced.
        ''' </summary>
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal protocol As Integer) As Boolean
            Return OnSend(command, response, _
                          pConfiguration.ReadTimeout, _
                          protocol, _
                          3)
        End Function

        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
            Return OnSend(command, response, _
                          timeWaitAck, _
                          pConfiguration.Protocol, _
                          3)
        End Function

        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer) As Boolean
            Return OnSend(command, response, _
                          timeWaitAck, _
                          protocol, _
                          3)
        End Function

        ''' <summary>
        ''' Sends one command string, which may hold several CR-separated commands, and collects the
        ''' reply, decoded by protocol. timeWaitAck is the silence in ms allowed between chunks, and
        ''' retries limits resends of a single command. A failure throws instead of returning False,
        ''' so a normal return is always True.
        ''' </summary>
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer, ByVal retries As Integer) As Boolean
            Dim transactionSuccess As Boolean

            If sendBusy Then
                Trace.TraceEvent([GetType].FullName, Controller.version, TraceEventType.Error, _
                                 Controller.baseId + 105, _
                                 "Thread already in, possible recursive call")
                Throw New Exception(Controller.baseId + 105, _
                                    "Thread already in, possible recursive call", _
                                    "Send(" & command & ", " & response & ", " & timeWaitAck & ", " & protocol & ", " & retries & ")")
            Else
                Try
                    sendBusy = True

                    If Me.IsOpen Then


                        ' response is cleared first, so the caller gets only the decoded bytes of
                        ' the last attempt.
                        response = ""
                        Dim nextCommand As String = ""
                        Dim received As String = ""

                        'SOLO ll \n attaccato al comando va eliminato.. 
                        'ES.  "m59=130#x.rm95=2" + vbLf"

                        command = Replace(command, vbLf, "")

                        ' Only LF is removed. The loop below then collapses spaces around "->"
                        ' until a pass changes nothing. Example: "a  -> b" becomes "a ->b" and
                        ' then "a->b".
                        nextCommand = command

                        Do
                            command = nextCommand
                            nextCommand = Replace(command, " ->", "->")
                            nextCommand = Replace(nextCommand, "-> ", "->")
                        Loop Until nextCommand = command

                        Dim commands() As String
                        Dim totCommands As Integer
                        ' A CR is appended if missing, so the split always has one empty tail and
                        ' totCommands equals the number of CRs. Example: "I3" becomes "I3"+CR,
                        ' which splits into 2 parts for 1 command; "a"+CR+"b" gives 3 parts for 2
                        ' commands. An empty command is sent as a lone CR and counted as one.
                        If command <> "" Then
                            If command.EndsWith(vbCr) = False Then
                                command &= vbCr
                            End If
                            commands = Split(command, vbCr)
                            totCommands = commands.Length - 1
                        Else
                            command = vbCr
                            totCommands = 1
                        End If

                        Dim transactionRetry As Boolean

                        Dim commandsCount As Integer
                        Dim controlCode As Boolean
                        Dim ack As Boolean
                        Dim noLF As Boolean
                        Dim data As Queue(Of Byte) 'Buffer contenente la risposta. Quando viene inviato vbAck (6 Ascii) viene liberato il buffer'
                        Dim waitAckEnabled As Boolean
                        ' retryCount starts at 0 and is never reset inside the loop. retries
                        ' therefore limits all resends of this call, whether they were caused by
                        ' timeouts or by error replies.
                        Dim retryCount As Integer

                        ' Each pass is one attempt: a fresh buffer and flags, draining stale
                        ' input, writing, reading, then deciding whether to retry.
                        Do

                            transactionSuccess = True
                            transactionRetry = False

                            commandsCount = 0

                            'Empty and Initialization'
                            data = New Queue(Of Byte)()

                            ack = False
                            controlCode = False

                            ' P1, P2 and P3 wait for an acknowledgement or terminator, so a silent
                            ' timeout is a failure for them. P0 and any other value, such as -1,
                            ' treat a timeout as the normal end of the reply.
                            Select Case protocol
                                Case Protocols.P0
                                    waitAckEnabled = False
                                Case Protocols.P1
                                    waitAckEnabled = True
                                    noLF = False
                                Case Protocols.P2
                                    waitAckEnabled = True
                                Case Protocols.P3
                                    waitAckEnabled = True
                                Case Else
                                    waitAckEnabled = False
                            End Select

                            Dim watch As New Stopwatch 'Timer per lo stato timeout e se non ricevo nessuna risposta da PMAC'

                            ' Bytes already waiting are read off and logged before the write so
                            ' they are not mistaken for this reply. Draining stops once
                            ' timeWaitAck ms pass with no new bytes; the warning shows only the
                            ' last chunk read.
                            If MsCommBytesToRead() <> 0 Then 'Svuota buffer'
                                Do
                                    If MsCommBytesToRead() <> 0 Then
                                        received = System.Text.Encoding.ASCII.GetString(MSCommInput())
                                        watch.Reset()
                                        watch.Start() 'Timeout reset'
                                    End If
                                Loop Until watch.ElapsedMilliseconds > timeWaitAck And _
                                    MsCommBytesToRead() = 0
                                watch.Stop()
                                Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 106, _
                                                "Buffer not empty before send command  ", received)
                            End If

                            received = ""

                            MSCommOutput(command)

                            ' The timer measures silence. It starts after the write and restarts
                            ' on every chunk received while no acknowledgement has been seen.
                            watch.Reset()
                            watch.Start() 'Start timer'

                            Dim bytes() As Byte
                            Dim actual_byte As Byte

                            Do

                                If MsCommBytesToRead() <> 0 Then

                                    bytes = MSCommInput()

                                    For Each actual_byte In bytes

                                        ' Byte 7 switches the attempt into error mode. Every later
                                        ' byte is kept as the error text, and the acknowledgement
                                        ' wait is dropped, which makes the attempt fail below.
                                        If actual_byte = CType(7, Byte) Then
                                            controlCode = True
                                            waitAckEnabled = False
                                        ElseIf controlCode = True Then
                                            data.Enqueue(actual_byte)
                                        Else
                                            ' Outside error mode the protocol decides what is
                                            ' kept. P0 and unknown values keep everything. P1
                                            ' drops bytes before the first byte 10 and keeps later
                                            ' bytes except byte 10 itself. P2 counts byte 6 and
                                            ' keeps all other bytes. P3 counts byte 6, drops bytes
                                            ' before byte 10 and keeps later bytes except 6 and
                                            ' 10.
                                            Select Case protocol
                                                Case Protocols.P0
                                                    'Scrittura su buffer raw data'
                                                    data.Enqueue(actual_byte)
                                                Case Protocols.P1
                                                    If actual_byte = CType(10, Byte) Then
                                                        'Carattere CR trovato'
                                                        noLF = True
                                                        waitAckEnabled = False 'Rilascio sincronismo'
                                                    Else
                                                        ' noLF stays True for the rest of the attempt once
                                                        ' set. Byte 10 is tested first on every pass, so it
                                                        ' is never stored.
                                                        If noLF = True Then
                                                            'Dopo <CR> arriva il prompt del pmac (ACK) - si vuole trattare i caratteri successivi al prompt'
                                                            data.Enqueue(actual_byte)
                                                        Else
                                                            'ho ricevuto dati prima del carattere terminatore <CR>'
                                                            Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 107, _
                                                                            "Receiving data before <LF>", "Protocol", protocol, "Data", actual_byte)
                                                        End If
                                                    End If
                                                Case Protocols.P2
                                                    ' Under P2 the reply is complete when the count of
                                                    ' byte 6 reaches totCommands, one per command sent.
                                                    ' Example: "a"+CR+"b" needs two acknowledgements,
                                                    ' and the first one only raises the count to 1.
                                                    If actual_byte = CType(6, Byte) Then
                                                        commandsCount += 1
                                                        If commandsCount = totCommands Then
                                                            waitAckEnabled = False 'Rilascio sincronismo'
                                                            ack = True
                                                        End If
                                                    Else
                                                        'Scrittura su buffer raw data'
                                                        data.Enqueue(actual_byte)
                                                    End If
                                                Case Protocols.P3
                                                    ' P3 combines both rules. Enough byte 6
                                                    ' acknowledgements end the wait as in P2, while byte
                                                    ' 10 only removes the acknowledgement requirement
                                                    ' from the timeout decision.
                                                    If actual_byte = CType(6, Byte) Then
                                                        commandsCount += 1
                                                        If commandsCount = totCommands Then
                                                            waitAckEnabled = False 'Rilascio sincronismo'
                                                            ack = True
                                                        End If
                                                    ElseIf actual_byte = CType(10, Byte) Then
                                                        'Carattere CR trovato'
                                                        noLF = True
                                                        waitAckEnabled = False 'Rilascio sincronismo'
                                                    ElseIf noLF = True Then
                                                        'Dopo <CR> arriva il prompt del pmac (ACK) - si vuole trattare i caratteri successivi al prompt'
                                                        data.Enqueue(actual_byte)
                                                    Else
                                                        'ho ricevuto dati prima del carattere terminatore <CR>'
                                                        Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 108, _
                                                                        "Receiving data before <LF>", "Protocol", protocol, "Data", actual_byte)
                                                    End If
                                                Case Else
                                                    data.Enqueue(actual_byte)
                                            End Select
                                        End If

                                    Next

                                    If ack = False Then 'In attesa di dati'
                                        'Rilascio timeout'
                                        watch.Reset()
                                        ' Because the timer restarts only while no acknowledgement
                                        ' has been seen, the loop ends timeWaitAck ms after the
                                        ' last chunk, or once the acknowledgement is in and input
                                        ' is empty. Example: timeWaitAck 100 under P0 with a reply
                                        ' finishing at 30 ms ends the loop a little after 130 ms.
                                        watch.Start()
                                    End If

                                End If

                                ' A 1 ms sleep on each pass keeps the poll from spinning.
                                System.Threading.Thread.Sleep(1)

                            Loop Until (watch.ElapsedMilliseconds > timeWaitAck Or ack) And _
                                MsCommBytesToRead() = 0

                            ' The exit also requires empty input, so bytes still arriving keep the
                            ' loop going even after the acknowledgement.
                            watch.Stop()

                            ' Only bytes kept by the decoder make up the reply. Under P2 and P3
                            ' the acknowledgement bytes never appear in it, and byte 7 never
                            ' appears under any protocol.
                            received = System.Text.Encoding.ASCII.GetString(data.ToArray) 'Risposta'

                            ' A timeout matters only when no acknowledgement came. If an
                            ' acknowledgement or terminator was still expected, the attempt fails
                            ' and is resent after character 24 is sent between two 100 ms pauses.
                            ' Otherwise it is only logged, which is how every P0 reply ends.
                            If ack = False AndAlso watch.ElapsedMilliseconds >= timeWaitAck Then
                                If waitAckEnabled Then
                                    transactionSuccess = False  'Timeout'
                                    Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 109, _
                                                    "TIMEOUT!", "Receiving data", "Sent:", command, "Received:", received, "Time [ms]:", watch.ElapsedMilliseconds)
                                    ' With retries at 3, a single command that keeps timing out is
                                    ' sent at most four times: the first attempt plus three
                                    ' resends.
                                    If retryCount >= retries Then
                                        transactionRetry = False
                                        Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 110, _
                                                        "TIMEOUT!", "Receiving data after retry", "Sent:", command, "Received:", received, "Time [ms]:", watch.ElapsedMilliseconds)
                                    Else
                                        retryCount += 1
                                        transactionRetry = True
                                        'Svuota buffer'
                                        System.Threading.Thread.Sleep(100)
                                        MSCommOutput(ChrW(24))
                                        System.Threading.Thread.Sleep(100)
                                    End If
                                    Const BUNDLE_COMMAND_NOT_SUPPORTED As Boolean = True
                                    ' Commands bundled with CR (totCommands above 1) are never
                                    ' resent, because the constant is fixed True. retryCount has
                                    ' still been increased and the pause and character 24 still
                                    ' sent.
                                    If totCommands > 1 AndAlso _
                                        BUNDLE_COMMAND_NOT_SUPPORTED Then
                                        transactionRetry = False
                                    End If
                                Else
                                    Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Warning, Controller.baseId + 111, _
                                                    "Waiting until timeout", "Sent:", command, "Received:", received, "Time [ms]:", watch.ElapsedMilliseconds)
                                End If
                            End If

                            ' Receiving byte 7 fails the attempt even if an acknowledgement came
                            ' earlier. Single commands are resent from the same retryCount budget,
                            ' with 10 ms pauses around character 24.
                            If controlCode = True Then
                                transactionSuccess = False 'Comando non valido'
                                Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 112, _
                                                "INVALID COMMAND!", "Error reported", received)
                                If retryCount >= retries Then
                                    transactionRetry = False
                                    Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 113, _
                                                    "INVALID COMMAND!", "Error reported after retry", received)
                                Else
                                    retryCount += 1
                                    transactionRetry = True
                                    'Svuota buffer'
                                    System.Threading.Thread.Sleep(10)
                                    MSCommOutput(ChrW(24))
                                    System.Threading.Thread.Sleep(10)
                                End If
                                Const BUNDLE_COMMAND_NOT_SUPPORTED As Boolean = True
                                If totCommands > 1 AndAlso _
                                    BUNDLE_COMMAND_NOT_SUPPORTED Then
                                    transactionRetry = False
                                End If
                            End If

                        Loop While transactionRetry

                        If response = "" Then
                            response = received
                        Else
                            response &= vbCr & received
                        End If

                        ' received is cleared after its text has been copied into response.
                        received = ""

                    Else
                        ' A closed port throws with code +104 instead of returning False.
                        transactionSuccess = False 'Connection closed'
                        Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 104, _
                                        "Connection is closed")
                        Throw New Exception(Controller.baseId + 104, _
                                            "Connection is closed", _
                                            "Send(" & command & ", " & response & ", " & timeWaitAck & ", " & protocol & ", " & retries & ")")
                    End If

                    ' A failed attempt that was not retried into success ends here as code +117,
                    ' so callers see an exception rather than False.
                    If transactionSuccess = False Then 'Timeout'
                        Throw New Exception(Controller.baseId + 117, _
                                            "Connection error", _
                                            "Send(" & command & ", " & response & ", " & timeWaitAck & ", " & protocol & ", " & retries & ")")
                    End If

                Catch ex As System.Exception
                    transactionSuccess = False
                    Throw ex
                Finally
                    ' Cleared in Finally so that a send that threw does not lock out later sends.
                    sendBusy = False
                End Try
            End If

            Return transactionSuccess

        End Function
        Private sendBusy As Boolean

        ''' <summary>
        ''' Raw sends write command plus CR with no protocol decoding and no retries. The reply
        ''' holds every byte received, acknowledgements included.
        ''' </summary>
        Protected Overrides Function OnSendRaw(ByVal command As String) As Boolean
            Return OnSendRaw(command, Nothing)
        End Function

        ''' <summary>
        ''' Unlike OnSend, exceptions here are logged and reported as False instead of being thrown,
        ''' and a closed port also returns False.
        ''' </summary>
        Protected Overrides Function OnSendRaw(ByVal command As String, ByRef response As String) As Boolean
            Dim responseString As String = ""

            If sendRawBusy Then
                Trace.TraceEvent([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 116, _
                                 "Thread already in, possible recursive call")
                Throw New Exception(Controller.baseId + 116, _
                                    "Thread already in, possible recursive call", _
                                    "SendRaw(" & command & ")")
            Else
                Try

                    sendRawBusy = True

                    If Me.IsOpen Then

                        OnSendRaw = True

                        Dim data() As Byte

                        Dim watch As New System.Diagnostics.Stopwatch()

                        MSCommOutput(command & vbCr)

                        watch.Reset()
                        watch.Start()
                        ' The window is fixed: the timer is not restarted on data, so the loop
                        ' ends at the first moment after 100 ms since the write when input is
                        ' empty. Bytes that arrive later are left for the next read.
                        Do
                            If MsCommBytesToRead() <> 0 Then
                                data = MSCommInput()
                                responseString &= System.Text.Encoding.ASCII.GetString(data)
                            End If
                            System.Threading.Thread.Sleep(1)
                        Loop Until watch.ElapsedMilliseconds > 100 And MsCommBytesToRead() = 0
                        watch.Stop()

                        response = responseString

                    Else
                        OnSendRaw = False
                        Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 115, _
                                        "Connection is closed")
                    End If

                Catch ex As System.Exception
                    Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 123, ex.ToString)
                    OnSendRaw = False
                Finally
                    sendRawBusy = False
                End Try
            End If
        End Function
        Private sendRawBusy As Boolean

        Protected Overrides Function OnSendBuffer(ByVal buffer As String) As Boolean
            Return OnSendBuffer(buffer, Nothing)
        End Function

        ''' <summary>
        ''' A buffer goes through the full OnSend path with the configuration's timeout and
        ''' protocol. A CR-separated buffer is therefore treated as bundled commands: under P2 and
        ''' P3 it needs one acknowledgement per line and is never resent.
        ''' </summary>
        Protected Overrides Function OnSendBuffer(ByVal buffer As String, ByRef response As String) As Boolean
            Return OnSend(buffer, response)
        End Function

        ''' <summary>
        ''' Duration 0 discards only what is waiting at this moment.
        ''' </summary>
        Protected Overrides Function OnFlush() As Boolean
            Return OnFlush(0)
        End Function

        ''' <summary>
        ''' Discards input. With duration 0 it reads once whatever is pending; otherwise it keeps
        ''' reading until duration ms have passed. Example: duration 100 keeps draining for 100 ms
        ''' and catches bytes that arrive late, polling without a sleep. A closed port throws with
        ''' code +119.
        ''' </summary>
        Protected Overrides Function OnFlush(ByVal duration As Long) As Boolean
            If flushBusy Then
                Trace.TraceEvent([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 118, _
                                 "Thread already in, possible recursive call")
                Throw New Exception(Controller.baseId + 118, _
                                    "Thread already in, possible recursive call", _
                                    "Flush(" & duration & ")")
            Else
                Try

                    flushBusy = True

                    'Azzeramento buffer raw'
                    If Me.IsOpen Then
                        Dim data() As Byte
                        If duration <> 0 Then
                            Dim watch As New Stopwatch
                            watch.Start()
                            Do
                                If MsCommBytesToRead() <> 0 Then
                                    data = MSCommInput()
                                End If
                            Loop Until watch.ElapsedMilliseconds >= duration
                        Else
                            If MsCommBytesToRead() <> 0 Then
                                data = MSCommInput()
                            End If
                        End If
                        Return True
                    Else
                        OnFlush = False
                        Trace.TraceData([GetType].FullName, Controller.version, TraceEventType.Error, Controller.baseId + 119, _
                                        "Connection is closed")
                        Throw New Exception(Controller.baseId + 119, _
                                            "Connection is closed", _
                                            "Flush(" & duration & ")")
                    End If

                Catch ex As System.Exception
                    OnFlush = False
                    Throw ex
                Finally
                    flushBusy = False
                End Try
            End If
        End Function
        Private flushBusy As Boolean

        Protected Overrides Function OnGetProbePoints(ByRef queue As System.Collections.Generic.List(Of Vallerix.Cmm.Driver.Interface.v400.tProbePoint)) As Integer
            'Retrieving active Probe Points over DPR buffer OBSOLETE'
            If Not exception_probepoint_flag Then
                ' The not-supported exception is thrown only on the first call. Later calls return
                ' Nothing, which becomes 0 for the Integer result, and leave the list untouched.
                exception_probepoint_flag = True
                Throw New Vallerix.BrileLin.Driver.Exception("Get probe points over DPR buffer is not supported for Rs232 communication")
            End If
            Return Nothing
        End Function
        Private exception_probepoint_flag As Boolean


        Protected Overrides Function OnSendMoves(ByRef queue As List(Of Cmm.Driver.Interface.v400.tMovePoint)) As Integer
            'Updating move points over DPR buffer OBSOLETE'
            If Not exception_move_flag Then
                ' Same first-call-only exception as the probe-point hook; later calls return 0 and
                ' send nothing.
                exception_move_flag = True
                Throw New Vallerix.BrileLin.Driver.Exception("Send moves over DPR buffer is not supported for Rs232 communication")
            End If
            Return Nothing
        End Function
        Private exception_move_flag As Boolean


        ''' <summary>
        ''' Returns True when the port reports closed after MsCommClose. CommunicationClosed is
        ''' raised from PortClosed, not here.
        ''' </summary>
        Protected Overrides Function OnClose() As Boolean

            MsCommClose()
            Return Not Me.IsOpen

        End Function

        Protected Overrides Function OnGetGatheredData(ByRef queue As System.Collections.Generic.List(Of Double), ByVal length As Integer, ByVal maxBufSize As Integer) As Integer
            'Getting gathered data over DPR buffer OBSOLETE'
            If Not exception_gather_flag Then
                ' Same first-call-only exception; later calls return 0 and leave the list
                ' unchanged.
                exception_gather_flag = True
                Throw New Vallerix.BrileLin.Driver.Exception("Getting gathered data over DPR buffer is not supported for Rs232 communication")
            End If
            Return Nothing
        End Function
        Private exception_gather_flag As Boolean

        ''' <summary>
        ''' The prefix marks the transport; the rest is the configuration's own text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "RS232: " & pConfiguration.ToString()
        End Function

        Protected Overrides Function OnCAAStatus() As Integer
            ' This transport always reports -1.
            Return -1
        End Function

        ''' <summary>
        ''' Left empty; CommunicationOpened is raised at the end of OnOpen instead, once the
        ''' controller settings have been synced.
        ''' </summary>
        Protected Overrides Sub PortOpened(ByVal settings As String)
        End Sub

        Protected Overrides Sub PortClosed()
            ' The only place CommunicationClosed is raised.
            RaiseEvent CommunicationClosed(Me, New EventArgs)
        End Sub

        ''' <summary>
        ''' Judges whether the controller answers at the current baud rate. Two empty sends, each a
        ''' lone CR, go out before ver, and only the ver reply is checked. The Send calls sit
        ''' outside the Try, so anything they throw leaves this function.
        ''' </summary>
        Private Function CheckVersion() As Boolean

            Dim response As String = Nothing

            Send("", response, -1)
            Send("", response, -1)
            Send("ver", response, -1)
            response = Replace(response, vbCr, "")
            response = Replace(response, vbLf, "")
            response = Replace(response, " ", "")
            response = Replace(response, vbTab, "")
            response = Replace(response, ChrW(6), "")

            'Controllo correttezza risposta (deve avere questo formato: X.X.Xx<!@>) in ascii come valori puri'
            Try

                'Do some checks on the style of the response'
                If response IsNot Nothing Then

                    ' The stripped reply is checked with a small state machine. State 0 accepts
                    ' digits until a punctuation mark, state 1 accepts digits and moves to state 2
                    ' on a letter, and state 2 accepts only letters. The result starts False and
                    ' turns True at the first digit or letter after the punctuation mark; any
                    ' other character returns False. Examples: "10.5A" gives True, while "5.", "A"
                    ' and an empty reply give False.
                    Dim chars() As Char = response.ToCharArray()

                    Dim c As Char
                    Dim status As Short

                    For Each c In chars
                        Select Case status
                            Case 0 '.'
                                If Char.IsDigit(c) Then
                                    'OK'
                                ElseIf Char.IsPunctuation(c) Then
                                    status = 1
                                Else
                                    Return False
                                End If
                            Case 1 'x.x'
                                If Char.IsDigit(c) Then
                                    CheckVersion = True
                                ElseIf Char.IsLetter(c) Then
                                    status = 2
                                    CheckVersion = True
                                Else
                                    Return False
                                End If
                            Case 2
                                If Char.IsLetter(c) Then
                                    'OK'
                                    'Don't return true!'
                                Else
                                    Return False
                                End If
                        End Select
                    Next

                End If
            Catch ex As System.Exception
                ' An exception during the scan counts as no controller at this rate.
                Return False
            End Try

        End Function

#End Region

    End Class

End Namespace
