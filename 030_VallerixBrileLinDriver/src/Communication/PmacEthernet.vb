' Wraps the Pmac client connection and adapts its integer status codes to the device base type's
' open, send, flush, data-transfer, lock, CAA and service protection operations. OnOpen connects
' using the address, port and two timeouts from the configuration. It then queries "ver", "typ"
' and, for some controller types, "cpu" through Send, raising CommunicationOpening and
' CommunicationOpened around those queries. Most operations share one pattern: a per-method Static
' flag refuses overlapping calls, the connection is checked, and the client is called. A negative
' return is then turned into text by ErrToString, traced and thrown. The CAA and service
' protection methods skip the open check and return negative codes after tracing them instead of
' throwing.
Imports System.Collections.Generic
Imports System.Threading
Imports System.ComponentModel

Imports System.Text

Imports System.IO.Ports
Imports System.Net.Sockets
Imports Vallerix.Diagnostics
Imports System.Runtime.InteropServices

Imports Vallerix.BrileLin.Device
Imports Vallerix.BrileLin.Communication

Namespace Communication
Partial Friend Class PmacEthernet
    Inherits DeviceBase

    ''' <summary>
    ''' Connection settings read by OnOpen (IP, Port, HTimeout, PTimeout), by ToString and by the
    ''' event arguments. Replacing it through Configuration does not touch a live connection; it
    ''' only matters at the next OnOpen.
    ''' </summary>
    Private pConfiguration As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Ethernet.Ethernet
    ''' <summary>
    ''' A single client is created in the constructor and reused for every open and close of this
    ''' instance. All I/O in the class goes through it, and its methods report failure as negative
    ''' integers.
    ''' </summary>
    Private client As Vallerix.Pmac.Client.Client
#Region "Events"
    ''' <summary>
    ''' Raised by OnOpen only after client.Open has returned a non-negative status and before the
    ''' "ver", "typ" and "cpu" queries. The connection is up when handlers run, but the version,
    ''' type and CPU fields are not yet refreshed.
    ''' </summary>
    Friend Event CommunicationOpening(sender As IDevice, e As SettingsEventArgs)
    ''' <summary>
    ''' Raised as the last step of a successful OnOpen, after the version, type and CPU queries,
    ''' with the same settings text as CommunicationOpening.
    ''' </summary>
    Friend Event CommunicationOpened(sender As IDevice, e As SettingsEventArgs)
    ''' <summary>
    ''' Raised by OnClose only after client.Close returns a non-negative value; a failed close or a
    ''' close of an already closed connection throws instead and does not raise it.
    ''' </summary>
    Friend Event CommunicationClosed(sender As IDevice, e As EventArgs)
#End Region


    ''' <summary>    
    ''' Initialize the class with the Pmac ethernet configuration
    ''' </summary>    
    ''' <param name="ethernetConfiguration">Ethernet configuration to be used.</param>    
    Public Sub New(ByVal ethernetConfiguration As Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Ethernet.Ethernet)
        ' The constructor does not connect; the client stays closed until OnOpen runs.
        pConfiguration = ethernetConfiguration
        client = New Vallerix.Pmac.Client.Client()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Get or Set the ethernet configuration
    ''' </summary>
    ''' <value>Ethernet configuration</value>
    ''' <returns>Return the ethernet configuration</returns>
    Public Property Configuration As Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Ethernet.Ethernet
        Get
            Return pConfiguration
        End Get
        Set(value As Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Ethernet.Ethernet)
            ' Setting a new configuration does not reconnect. An open connection keeps the
            ' endpoint it was opened with until OnOpen runs again, which closes it first and then
            ' opens with the new values.
            pConfiguration = value
        End Set
    End Property

    ''' <summary>
    ''' Get if the connection is open.
    ''' </summary>    
    ''' <returns>Check if the connection via Pmac via ethernet is open</returns>
    Protected Overrides ReadOnly Property OnIsOpen() As Boolean
        Get
            ' Open state is read live from the client rather than from a flag kept in this class.
            ' OnOpen checks the same client property to decide whether to close before reopening.
            Return client.IsConnected
        End Get
    End Property
    ''' <summary>
    ''' Device type
    ''' </summary>
    ''' <value>readonly</value>    
    Public Overrides ReadOnly Property Type As Integer
        Get
            Return DeviceTypes.Ethernet
        End Get
    End Property

    ''' <summary>
    ''' Get the read buffer size
    ''' </summary>
    ''' <value>readonly, always 1400</value>
    ''' <returns>Size of the Ethernet read buffer</returns>
    Public Overrides ReadOnly Property ReadBufferSize As Integer
        Get
            ' Fixed size reported to callers; nothing in this class splits or limits outgoing or
            ' incoming data to it.
            Return 1400
        End Get
    End Property

    ''' <summary>
    ''' Get the write buffer size
    ''' </summary>
    ''' <value>readonly, always 1400</value>
    ''' <returns>Size of the Ethernet write buffer</returns>
    Public Overrides ReadOnly Property WriteBufferSize As Integer
        Get
            Return 1400
        End Get
    End Property
#End Region

    ''' <summary>    
    ''' Open connection with Pmac via ethernet
    ''' </summary>    
    ''' <returns>Return if the connection was open or not.</returns>
    Protected Overrides Function OnOpen() As Boolean
        ' A Static local in an instance method keeps one value per object, shared by every thread.
        ' This flag therefore rejects a second OnOpen on the same object while one is in progress,
        ' whether nested or from another thread. Each guarded method below has its own separate
        ' flag.
        Static isReentrant As Boolean

        ' The check sits before the Try, so a rejected call throws without running Finally and
        ' leaves the flag of the call already in progress set.
        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 521, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 521, "Thread already in, possible recursive call", "Open()")
        End If

        Try
            Dim status As Integer
            Dim message As String
            Dim strResponse As String

            ' Enable reentrancy for this thread...()
            isReentrant = True

            ' An existing connection is closed before reopening, so the client is never asked to
            ' open while it is already connected.
            If (client.IsConnected) Then
                Call Close()
            End If
            ' HTimeout and PTimeout are passed straight to the client. A negative status is
            ' failure; zero or any positive value is taken as success.
            status = client.Open(pConfiguration.IP, pConfiguration.Port, pConfiguration.HTimeout, pConfiguration.PTimeout)
            message = ""

            If (status < 0) Then

                ' ErrToString fills message with text for the code. The exception carries the
                ' code, that text and the full call with its arguments, in the form "Open(ip,
                ' port, htimeout, ptimeout)".
                ErrToString(status, message)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 509, "Open command failed, return: " & status & " error message: " & message)
                Throw New Exception(status, message, "Open(" & pConfiguration.IP & ", " & pConfiguration.Port & ", " & pConfiguration.HTimeout & ", " & pConfiguration.PTimeout & ")")

            End If

            ' Opening fires only after the connection itself succeeds. A failure above throws
            ' first, so a failed open raises neither Opening nor Opened.
            RaiseEvent CommunicationOpening(Me, New SettingsEventArgs(pConfiguration.ToString))

            strResponse = ""

            ' Each query goes through Send, and a False result skips its parsing, so the related
            ' field keeps whatever it held before this open. If Send throws instead, OnOpen ends
            ' with that exception and CommunicationOpened is not raised.
            If (Send("ver", strResponse)) Then
                ' Before use, the reply is stripped of CR, LF, space, tab and byte 6. For example,
                ' " X1 " & CR & Chr(6) becomes "X1".
                strResponse = Replace(strResponse, Chr(13), "")
                strResponse = Replace(strResponse, Chr(10), "")
                strResponse = Replace(strResponse, Chr(32), "")
                strResponse = Replace(strResponse, vbTab, "")
                strResponse = Replace(strResponse, Chr(6), "")
                pmacVersion = New PmacVersion(strResponse)

            End If
            ' strResponse is reused from the "ver" query and is read only when Send reports True
            ' for "typ".
            If (Send("typ", strResponse)) Then
                strResponse = Replace(strResponse, Chr(13), "")
                strResponse = Replace(strResponse, Chr(10), "")
                strResponse = Replace(strResponse, Chr(32), "")
                strResponse = Replace(strResponse, vbTab, "")
                strResponse = Replace(strResponse, Chr(6), "")

                ' The cleaned type string goes to SetPmac, and PmacType, tested just below, is
                ' read only after this call.
                SetPmac(strResponse)
            End If


            ' Only the TURBO1, TURBO2, TURBOU and PPMAC types are asked for "cpu"; for any other
            ' type pmacCpuModel is left as it was. Or evaluates all four comparisons, which only
            ' read PmacType.
            If (Me.PmacType = PmacTypes.TURBO1 Or Me.PmacType = PmacTypes.TURBO2 Or _
                Me.PmacType = PmacTypes.TURBOU Or Me.PmacType = PmacTypes.PPMAC) Then
                If (Send("cpu", strResponse)) Then
                    strResponse = Replace(strResponse, Chr(13), "")
                    strResponse = Replace(strResponse, Chr(10), "")
                    strResponse = Replace(strResponse, Chr(32), "")
                    strResponse = Replace(strResponse, vbTab, "")
                    strResponse = Replace(strResponse, Chr(6), "")

                    pmacCpuModel = strResponse
                End If
            End If
            RaiseEvent CommunicationOpened(Me, New SettingsEventArgs(pConfiguration.ToString))

            ' This is the only normal exit; every failure path in OnOpen ends in an exception, and
            ' Finally clears the flag on both paths.
            Return True

        Catch e As System.Exception

            OnOpen = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try

    End Function

    ''' <summary>       
    ''' Send a comand to EtherNet
    ''' </summary>
    ''' <param name="command">Command to be sent</param>
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnSend(command As String) As Boolean
        ' Passing Nothing to the ByRef response makes the reply go into a temporary that is
        ' discarded, so the caller sees only the Boolean.
        Return Me.OnSend(command, Nothing)
    End Function


    ''' <summary>
    ''' Send a comand to the EtherNet
    ''' </summary>
    ''' <param name="command">Command to be sent</param>
    ''' <param name="response">Response obtained</param>
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnSend(command As String, ByRef response As String) As Boolean

        Dim tmp As String = ""
        Dim sAdd() As String

        Dim result As String = ""

        Dim data() As Byte = Nothing
        Dim buf() As Byte = Nothing

        ' This flag is separate from OnOpen's, so a Send made while OnOpen holds its own flag is
        ' not refused here.
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 505, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 505, "Thread already in, possible recursive call", "Send(" & command & ")")
        End If

        Try

            Dim nQueue As System.Collections.Generic.Queue(Of Byte)
            Dim by As Byte

            Dim getchar As Integer

            Dim error0 As Boolean

            ' Enable reentrancy for this thread...()
            isReentrant = True

            ' The result starts False and becomes True once the connection is found open. After
            ' that only a byte 7 in a reply sets it back to False; client errors throw instead.
            OnSend = False

            If (Me.IsOpen) Then

                OnSend = True

                response = ""

                ' Multi-line commands are split into separate requests: LF characters are removed
                ' and the text is cut at each CR. For example, "I100" & CR & LF & "I101" becomes
                ' "I100" and "I101". Empty pieces, such as one after a trailing CR, are skipped,
                ' so an empty command sends nothing and returns True with response "".
                command = Replace(command, Chr(10), "")
                sAdd = Split(command, Chr(13), , CompareMethod.Binary)
                Dim strCommand As String

                For Each strCommand In sAdd
                    If (strCommand <> "") Then

                        ' A fresh queue for each piece keeps one reply's bytes out of the next.
                        nQueue = New System.Collections.Generic.Queue(Of Byte)

                        ' Each piece is sent ASCII-encoded with a terminating zero byte appended;
                        ' with the standard ASCII encoding, characters outside ASCII become '?'.
                        strCommand += Chr(0)
                        data = System.Text.ASCIIEncoding.ASCII.GetBytes(strCommand)

                        ' GetResponse sends the bytes and fills buf with the reply. A negative
                        ' return is converted to text, traced and thrown, so any later pieces are
                        ' not sent.
                        getchar = client.GetResponse(data, buf)
                        If (getchar < 0) Then
                            OnSend = False

                            ErrToString(getchar, result)
                            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 501, "Send command failed, return: " & getchar & " error message: " & result)
                            Throw New Exception(getchar, result, "Send(" & strCommand & ")")

                        End If
                        ' A missing reply is treated as empty, so the loop below runs zero times
                        ' and this piece contributes an empty part.
                        If (buf Is Nothing) Then buf = New Byte() {}
                        For Each by In buf
                            ' Byte 7 marks the reply as an error and is dropped, byte 6 is dropped
                            ' silently, and every other byte, CR included, is kept. For example,
                            ' reply bytes 49, 50, 13, 6 decode to "12" & CR.
                            Select Case by
                                Case 7
                                    error0 = True
                                    OnSend = False
                                Case 6
                                Case Else
                                    nQueue.Enqueue(by)
                            End Select
                        Next

                        tmp = System.Text.ASCIIEncoding.ASCII.GetString(nQueue.ToArray)

                        ' Replies from the pieces are joined with a CR between them, so replies
                        ' "1" and "2" give "1" & CR & "2". A reply that itself ends in CR produces
                        ' two CRs at the join.
                        If (response = "") Then
                            response = tmp
                        Else
                            response += Chr(13) & tmp
                        End If

                        tmp = ""

                        ' error0 is declared outside the loop and not cleared between pieces. Once
                        ' any piece reports byte 7, the trace is written again after every later
                        ' piece, each time with the whole response built so far. The method still
                        ' returns normally, with False.
                        If (error0) Then
                            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 512, "INVALID COMMAND Error reported: " & response)
                        End If
                    End If
                Next
            Else

                OnSend = False

                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 504, "Connection is closed")
                ' A closed connection is reported by an exception with code baseId + 504, not by
                ' the return value.
                Throw New Exception(baseId + 504, "Connection is closed", "Send(" & command & ")")

            End If

        Catch e As System.Exception

            OnSend = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try

    End Function

    ''' <summary>
    ''' Send a comand to the EtherNet
    ''' </summary>
    ''' <param name="command">Command to be sent</param>
    ''' <param name="response">Response obtained</param>
    ''' <param name="timeWaitAck">Time to wait for acknowledge</param>    
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnSend(command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
        ' This overload forwards only command and response; timeWaitAck is not passed on, so it
        ' behaves exactly like the two-argument OnSend.
        Return OnSend(command, response)
    End Function

    ''' <summary>
    ''' Send a comand to the EtherNet
    ''' </summary>
    ''' <param name="command">Command to be sent</param>
    ''' <param name="response">Response obtained</param>
    ''' <param name="timeWaitAck">Time to wait for acknowledge</param>        
    ''' <param name="protocol">Not used</param>
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnSend(command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer) As Boolean
        ' protocol and timeWaitAck are dropped; same result as the two-argument OnSend.
        Return OnSend(command, response)
    End Function

    ''' <summary>
    ''' Send a comand to the EtherNet
    ''' </summary>
    ''' <param name="command">Command to be sent</param>
    ''' <param name="response">Response obtained</param>
    ''' <param name="timeWaitAck">Time to wait for acknowledge</param>        
    ''' <param name="protocol">Not used</param>
    ''' <param name="retries">Not used</param>
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnSend(command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer, ByVal retries As Integer) As Boolean
        ' protocol, timeWaitAck and retries are dropped; there is no retry loop here, so a failing
        ' command throws on the first attempt.
        Return OnSend(command, response)
    End Function

    ''' <summary>
    ''' Send a comand to the EtherNet
    ''' </summary>
    ''' <param name="command">Command to be sent</param>
    ''' <param name="response">Response obtained</param>
    ''' <param name="protocol">Not used</param>    
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnSend(command As String, ByRef response As String, protocol As Integer) As Boolean
        ' protocol is dropped; same result as the two-argument OnSend.
        Return OnSend(command, response)
    End Function

    ''' <summary>
    ''' Send a comand directly to EtherNet
    ''' </summary>
    ''' <param name="command">Command to be sent</param>
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnSendRaw(ByVal command As String) As Boolean

        ' As with OnSend, Nothing for the ByRef response means the raw reply is discarded.
        Return Me.OnSendRaw(command, Nothing)
    End Function


    ''' <summary>    
    ''' Send a comand directly to EtherNet
    ''' </summary>
    ''' <param name="command">Command to be sent</param>
    ''' <param name="response">Response obtained</param>
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnSendRaw(ByVal command As String, ByRef response As String) As Boolean

        Dim data() As Byte
        Dim result As String = ""
        Dim lret As Integer

        Dim buf() As Byte = Nothing
        Static isReentrant As Boolean

        ' Unlike the other send methods, OnSendRaw reports problems only through its return value.
        ' Every path that does not reach the end leaves False, and exceptions are traced and
        ' swallowed below rather than rethrown.
        OnSendRaw = False

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 513, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 513, "Thread already in, possible recursive call", "SendRaw(" & command & ")")
        End If

        Try
            ' Enable reentrancy for this thread()
            isReentrant = True

            ' There is no LF or CR handling and no byte filtering here; the whole command goes out
            ' as one request with a zero byte added.
            If (Me.IsOpen) Then

                command = command & Chr(0)

                data = System.Text.ASCIIEncoding.ASCII.GetBytes(command)

                lret = client.GetResponse(data, buf)
                ' On a client error, response holds the code, a space and its text; code -5, for
                ' example, gives "-5 " followed by the message. Exit Function still runs Finally,
                ' so the flag is cleared and False is returned.
                If (lret < 0) Then
                    ErrToString(lret, result)
                    response = lret & " " & result
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 514, "Send command failed, return: " & lret & " error message: " & result)
                    Exit Function
                End If

                ' A missing reply yields Nothing rather than "", unlike OnSend. Otherwise every
                ' byte, including 6 and 7, is decoded as received.
                If (buf Is Nothing) Then
                    response = Nothing
                Else
                    response = System.Text.ASCIIEncoding.ASCII.GetString(buf)
                End If

                OnSendRaw = True

            Else
                ' When the connection is closed, only a trace is written: response is left as the
                ' caller passed it and False is returned.
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 515, "Connection is closed")
            End If

        Catch e As System.Exception
            ' Any exception, including one thrown by the client, is traced with its full text and
            ' turned into False; it is not rethrown.
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 527, e.ToString)
            OnSendRaw = False
        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try

    End Function

    ''' <summary>
    ''' Send a buffer of commands directly to Ethernet
    ''' </summary>
    ''' <param name="buffer">Buffer to be sent</param>
    ''' <returns>True if success, False if failed</returns>
    Protected Overrides Function OnSendBuffer(ByVal buffer As String) As Boolean
        ' Nothing for the ByRef response discards the client's result text.
        Return Me.OnSendBuffer(buffer, Nothing)
    End Function

    ''' <summary>
    ''' Send a buffer of commands directly to Ethernet
    ''' </summary>
    ''' <param name="buffer">Buffer to be sent</param>
    ''' <param name="response">Response obtained</param>
    ''' <returns>True if success, False if failed</returns>
    Protected Overrides Function OnSendBuffer(ByVal buffer As String, ByRef response As String) As Boolean

        Dim result As String = ""
        Dim data() As Byte
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 506, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 506, "Thread already in, possible recursive call", "SendBuffer(" & buffer & ")")
        End If

        Try
            Dim lret As Integer
            ' Enable reentrancy for this thread...

            isReentrant = True
            OnSendBuffer = False
            If (Me.IsOpen) Then

                ' The buffer goes out whole, with one zero byte appended, through WriteBuffer. It
                ' is not split at CR, and no reply bytes are collected.
                buffer = buffer & Chr(0)

                data = System.Text.ASCIIEncoding.ASCII.GetBytes(buffer)

                lret = client.WriteBuffer(data)
                If (lret < 0) Then
                    ErrToString(lret, result)
                    ' response is set before throwing, so a caller that passed a variable gets the
                    ' code and text even though the call ends with an exception.
                    response = lret & " " & result
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 507, "Send buffer failed, return: " & lret & " error message: " & result)
                    Throw New Exception(lret, result, "SendBuffer(" & buffer & ")")
                End If

                ' The non-negative client result is stored as text through implicit
                ' Integer-to-String conversion; 12, for example, becomes "12".
                response = lret

                OnSendBuffer = True

            Else

                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 508, "Connection is closed")
                Throw New Exception(baseId + 508, "Connection is closed", "SendBuffer(" & buffer & ")")

            End If

        Catch e As System.Exception

            OnSendBuffer = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try

    End Function

    ''' <summary>
    ''' Flush Ethernet communication
    ''' </summary>        
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnFlush() As Boolean
        ' A duration of 0 selects the single-call branch in OnFlush(duration).
        Return Me.OnFlush(0)
    End Function

    ''' <summary>
    ''' Flush Ethernet communication
    ''' </summary>    
    ''' <param name="duration">Maximum duration for polling and attempting to flush</param>    
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnFlush(ByVal duration As Long) As Boolean
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "Flush(" & duration & ")")
        End If

        Try
            Dim lint As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True

            If (Me.IsOpen) Then
                ' With a positive duration, Flush is called repeatedly until the Stopwatch reaches
                ' that many milliseconds; 50, for example, keeps flushing for about 50 ms.
                ' Do...Loop While runs at least once, and only the last call's result is checked
                ' below. Zero or a negative duration means exactly one call.
                If (duration > 0) Then

                    Dim w As Stopwatch = New Stopwatch()
                    w.Start()
                    Do
                        lint = client.Flush()
                    Loop While (w.ElapsedMilliseconds < duration)
                    w.Stop()
                Else
                    lint = client.Flush()
                End If
                ' Zero or any positive value from the client counts as success.
                If (lint >= 0) Then
                    Return True
                Else
                    Dim result As String = ""

                    ErrToString(lint, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "Flush failed, return: " & lint & " error message: " & result)
                    Throw New Exception(lint, result, "Flush(" & duration.ToString & ")")
                End If
            Else
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                Throw New Exception(baseId + 524, "Connection is closed", "Flush(" & duration.ToString & ")")
            End If

        Catch e As System.Exception
            OnFlush = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try

    End Function

    ''' <summary>
    ''' Probe points are fetched from the client as an array and returned as a new list; the ByRef
    ''' queue is replaced only when the client's result is positive.
    ''' </summary>
    Protected Overrides Function OnGetProbePoints(ByRef queue As List(Of Cmm.Driver.Interface.v400.tProbePoint)) As Integer
        Dim result As String
        Dim v() As Cmm.Driver.Interface.v400.tProbePoint = Nothing
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 528, "Thread already in, possible recursive call GetProbePoints()")
            Throw New Exception(baseId + 528, "Thread already in, possible recursive call", "GetProbePoints()")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True
            OnGetProbePoints = 0
            If (Me.IsOpen) Then

                lret = client.GetProbePoints(v)
                ' A positive lret rebuilds queue from v and is returned. Zero returns 0 and leaves
                ' queue as passed. A negative value is traced and thrown.
                If (lret > 0) Then

                    ' The List constructor copies v's elements, so the returned list does not
                    ' share the array the client filled.
                    queue = New List(Of Cmm.Driver.Interface.v400.tProbePoint)(v)
                    Return lret

                ElseIf (lret < 0) Then

                    result = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 529, "Get buffer failed, return: " & lret & " error message: " & result & " GetProbePoints()")
                    Throw New Exception(lret, "Get buffer failed GetProbePoints(), return: " & lret & " error message: " & result, "GetProbePoints()")

                End If

            Else

                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 530, "Connection is closed GetProbePoints()")
                Throw New Exception(baseId + 530, "Connection is closed", "GetProbePoints()")

            End If

        Catch e As System.Exception

            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try

    End Function

    ''' <summary>
    ''' Moves are copied from the list into an array sized to its count, so three entries give v(0
    ''' To 2), and are sent in one client call. The list itself is not changed.
    ''' </summary>
    Protected Overrides Function OnSendMoves(ByRef queue As List(Of Cmm.Driver.Interface.v400.tMovePoint)) As Integer
        Dim result As String
        Dim v() As Cmm.Driver.Interface.v400.tMovePoint
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 531, "Thread already in, possible recursive call SendMoves()")
            Throw New Exception(baseId + 531, "Thread already in, possible recursive call", "SendMoves()")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True
            OnSendMoves = 0
            If (Me.IsOpen) Then

                ' An empty list returns 0 without calling the client, so a 0 result does not
                ' distinguish an empty list from a client result of 0.
                If (queue.Count > 0) Then

                    ReDim v(queue.Count - 1)
                    queue.CopyTo(v)
                    lret = client.SendMoves(v)
                    ' Any non-negative client result is returned as is; the ElseIf branch covers
                    ' every remaining value.
                    If (lret >= 0) Then

                        Return lret

                    ElseIf (lret < 0) Then

                        result = ""
                        ErrToString(lret, result)
                        Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 532, "Send buffer failed, return: " & lret & " error message: " & result & " SendMoves()")
                        Throw New Exception(lret, "Send buffer failed, return: " & lret & " error message: " & result, "SendMoves()")
                    End If
                End If
            Else

                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 533, "Connection is closed SendMoves()")
                Throw New Exception(baseId + 533, "Connection is closed", "SendMoves()")
            End If

        Catch e As System.Exception

            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False
        End Try

    End Function

    ''' <summary>
    ''' Same shape as OnGetProbePoints. length and maxBufSize go straight to the client; a positive
    ''' result rebuilds queue from the returned doubles and is returned, zero leaves queue
    ''' untouched, and a negative result is traced and thrown.
    ''' </summary>
    Protected Overrides Function OnGetGatheredData(ByRef queue As List(Of Double), ByVal length As Integer, ByVal maxBufSize As Integer) As Integer
        Dim result As String
        Dim v() As Double = Nothing
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 528, "Thread already in, possible recursive call GetProbePoints()")
            Throw New Exception(baseId + 528, "Thread already in, possible recursive call", "GetProbePoints()")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...

            isReentrant = True

            OnGetGatheredData = 0
            If (Me.IsOpen) Then

                lret = client.GetGatheredData(v, length, maxBufSize)
                If (lret > 0) Then

                    ' The new list copies the doubles, so later use of the returned list does not
                    ' touch the client's array.
                    queue = New List(Of Double)(v)
                    Return lret

                ElseIf (lret < 0) Then

                    result = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 529, "Get buffer failed, return: " & lret & " error message: " & result & " GetGatheredData()")
                    Throw New Exception(lret, "Get buffer failed GetGatheredData(), return: " & lret & " error message: " & result, "GetGatheredData()")

                End If

            Else

                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 530, "Connection is closed GetGatheredData()")
                Throw New Exception(baseId + 530, "Connection is closed", "GetGatheredData()")
            End If

        Catch e As System.Exception
            Throw e
        Finally
            ' Leaving reentrant code
            isReentrant = False
        End Try

    End Function

    ''' <summary>
    ''' Close EtherNet connection
    ''' </summary>    
    ''' <returns>True if success, False if failed</returns>    
    Protected Overrides Function OnClose() As Boolean
        Dim result As String = ""
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 520, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 520, "Thread already in, possible recursive call", "Close()")
        End If

        Try
            Dim lInt As Integer

            ' Enable reentrancy for this thread()
            isReentrant = True

            ' Closing an already closed connection is treated as an error, which is why OnOpen
            ' checks the client's connected state before closing.
            If (Me.IsOpen) Then
                lInt = client.Close()

                If (lInt < 0) Then
                    ErrToString(lInt, result)
                    ' This trace passes the code and text as separate arguments after the message
                    ' instead of joining them into it, as the other traces do.
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 502, "UmacSockClose FAILED: ", lInt, result)
                    Throw New Exception(lInt, result, "Close()")
                End If
                RaiseEvent CommunicationClosed(Me, New System.EventArgs)

                Return True
            Else

                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 525, "Connection is already closed")
                Throw New Exception(baseId + 525, "Connection is already closed", "Close()")

            End If

        Catch e As System.Exception
            OnClose = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False
        End Try

    End Function

    ''' <summary>	
    ''' Returns a string that represents the current object.	
    ''' </summary>	
    ''' <returns>A string that represents the current object.</returns>		
    Public Overrides Function ToString() As String
        ' Yields "Ethernet: " followed by the configuration's own text, the same text passed to
        ' the open events.
        Return "Ethernet: " & pConfiguration.ToString
    End Function

    ''' <summary>
    ''' The Lock methods share one shape: an open check, one client call, a non-negative result
    ''' meaning success, and a negative result traced and thrown. They all use the codes baseId +
    ''' 519, 516 and 524, so the method name in the message tells them apart.
    ''' </summary>
    Protected Overrides Function OnLockSetPin(ByRef pin As Integer) As Boolean
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "LockSetPin")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True

            If (Me.IsOpen) Then

                ' pin is passed in and, on success, overwritten with the client's non-negative
                ' result; a return of 0, for example, leaves pin as 0.
                lret = client.LockSetPin(pin)
                If (lret >= 0) Then
                    pin = lret
                    Return True
                Else
                    Dim result As String = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "LockSetPin failed, return: " & lret & " error message: " & result)
                    Throw New Exception(lret, result, "LockSetPin")
                End If
            Else
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                Throw New Exception(baseId + 524, "Connection is closed", "LockSetPin")
            End If

        Catch e As System.Exception
            OnLockSetPin = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
    End Function

    Protected Overrides Function OnLockUsePin(pin As Integer) As Boolean
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "LockUsePin")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True

            If (Me.IsOpen) Then

                ' pin is only passed on. Success returns True, and the non-negative result value
                ' itself is dropped.
                lret = client.LockUsePin(pin)
                If (lret >= 0) Then

                    Return True

                Else
                    Dim result As String = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "LockUsePin failed, return: " & lret & " error message: " & result)
                    Throw New Exception(lret, result, "LockUsePin")
                End If
            Else
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                Throw New Exception(baseId + 524, "Connection is closed", "LockUsePin")
            End If

        Catch e As System.Exception
            OnLockUsePin = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
    End Function

    ''' <summary>
    ''' puk is ByRef, but this method assigns nothing to it; any change can only come from the
    ''' client call.
    ''' </summary>
    Protected Overrides Function OnLockLock(ByRef puk As Integer) As Boolean
        Static isReentrant As Boolean
        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "LockLock")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True

            If (Me.IsOpen) Then

                ' Only the sign of the result is used: non-negative returns True and the value is
                ' dropped.
                lret = client.LockLock(puk)
                If (lret >= 0) Then

                    Return True

                Else
                    Dim result As String = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "LockLock failed, return: " & lret & " error message: " & result)
                    Throw New Exception(lret, result, "LockLock")
                End If
            Else
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                Throw New Exception(baseId + 524, "Connection is closed", "LockLock")
            End If

        Catch e As System.Exception
            OnLockLock = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
    End Function

    ''' <summary>
    ''' puk is taken by value here, so nothing the client does to it reaches the caller.
    ''' </summary>
    Protected Overrides Function OnLockUnlock(puk As Integer) As Boolean
        Static isReentrant As Boolean
        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "LockUnlock")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True

            If (Me.IsOpen) Then

                lret = client.LockUnlock(puk)
                If (lret >= 0) Then

                    Return True

                Else
                    Dim result As String = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "LockUnlock failed, return: " & lret & " error message: " & result)
                    Throw New Exception(lret, result, "LockUnlock")
                End If
            Else
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                Throw New Exception(baseId + 524, "Connection is closed", "LockUnlock")
            End If

        Catch e As System.Exception
            OnLockUnlock = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
    End Function

    Protected Overrides Function OnLockStatus(ByRef status As Integer) As Boolean
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "LockStatus")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True

            If (Me.IsOpen) Then

                ' The client returns the status itself: non-negative values are the status and
                ' negative values are errors.
                lret = client.LockStatus()
                If (lret >= 0) Then

                    status = lret

                    Return True

                Else

                    ' On failure status is set to 0 before throwing, so a caller reading it after
                    ' catching sees 0 rather than its old value.
                    status = 0
                    Dim result As String = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "LockStatus failed, return: " & lret & " error message: " & result)
                    Throw New Exception(lret, result, "LockStatus")

                End If

            Else
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                Throw New Exception(baseId + 524, "Connection is closed", "LockStatus")

            End If

        Catch e As System.Exception
            OnLockStatus = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
    End Function

    Protected Overrides Function OnLockGetFeatures(ByRef fea As Integer) As Boolean
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "LockGetFeatures")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True

            If (Me.IsOpen) Then

                lret = client.LockGetFeatures()
                If (lret >= 0) Then

                    ' fea receives the non-negative result. On failure fea is left as passed,
                    ' unlike OnLockStatus, which zeroes its output.
                    fea = lret

                    Return True

                Else
                    Dim result As String = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "LockGetFeatures failed, return: " & lret & " error message: " & result)
                    Throw New Exception(lret, result, "LockGetFeatures")
                End If
            Else
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                Throw New Exception(baseId + 524, "Connection is closed", "LockGetFeatures")

            End If

        Catch e As System.Exception
            OnLockGetFeatures = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
    End Function

    Protected Overrides Function OnLockSetFeatures(fea As Integer) As Boolean
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "LockSetFeatures")
        End If

        Try
            Dim lret As Integer

            ' Enable reentrancy for this thread...
            isReentrant = True

            If (Me.IsOpen) Then

                ' fea is sent as given; success returns True and the client's non-negative value
                ' is dropped.
                lret = client.LockSetFeatures(fea)
                If (lret >= 0) Then

                    Return True

                Else
                    Dim result As String = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "LockSetFeatures failed, return: " & lret & " error message: " & result)
                    Throw New Exception(lret, result, "LockSetFeatures")
                End If
            Else
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                Throw New Exception(baseId + 524, "Connection is closed", "LockSetFeatures")

            End If

        Catch e As System.Exception
            OnLockSetFeatures = False
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
    End Function

#Region "CAA"
    ''' <summary>
    ''' The CAA methods differ from those above: they have no IsOpen check, and a negative client
    ''' result is traced but returned rather than thrown. Only exceptions raised by the client
    ''' itself propagate, so callers must test the sign of the result.
    ''' </summary>
    Protected Overrides Function OnCAASetConfig(config() As Byte, data() As Byte) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAASetConfig")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True
            ' config and data are passed to the client unchanged, and the client's result is
            ' returned whatever its sign.
            lret = client.CAASetConfig(config, data)

            If (lret < 0) Then

                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAASetConfig failed, return: " & lret & " error message: " & result)

            End If

        Catch e As System.Exception
            OnCAASetConfig = -1
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret
    End Function

    Protected Overrides Function OnCAAStatus() As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAStatus")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True

            ' A status call is neither traced nor thrown on, whatever its value; the client's
            ' result is returned unchanged.
            lret = client.CAAStatus()
            If (lret < 0) Then

            End If

        Catch e As System.Exception
            OnCAAStatus = -300
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False
        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAASetToolOffset(to_in() As Double) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAASetToolOffset")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...

            isReentrant = True

            ' The offset is sent only when CAAStatus returns 0. Any other status sends nothing,
            ' logs nothing and returns that status, so it differs from a success.
            lret = client.CAAStatus()
            If (lret = 0) Then

                ' When the offset call itself fails, its negative code replaces the status value 0
                ' and is traced before being returned.
                lret = client.CAASetToolOffset(to_in)
                If (lret < 0) Then
                    Dim result As String = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAASetToolOffset failed, return: " & lret & " error message: " & result)
                End If

            End If

        Catch e As System.Exception
            OnCAASetToolOffset = -300
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAAGetToolOffset(ByRef to_out() As Double) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAGetToolOffset")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True

            ' The same status rule applies here. With a non-zero status, to_out is left as the
            ' caller passed it and the status comes back.
            lret = client.CAAStatus()
            If (lret = 0) Then

                ' to_out is passed ByRef to the client, which fills it. A negative code replaces
                ' the status value 0 and is traced and returned.
                lret = client.CAAGetToolOffset(to_out)
                If (lret < 0) Then
                    Dim result As String = ""
                    ErrToString(lret, result)
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAAGetToolOffset failed, return: " & lret & " error message: " & result)
                End If
            End If

        Catch e As System.Exception
            OnCAAGetToolOffset = -300
            Throw e

        Finally
            ' Leaving reentrant code()
            isReentrant = False

        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAASetTemperature(t_in() As Double) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAASetTemperature")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread()
            isReentrant = True

            ' t_in is passed unchanged, and a negative result is traced and returned, not thrown.
            lret = client.CAASetTemperature(t_in)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAASetTemperature failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            OnCAASetTemperature = -350
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAAGetTemperature(ByRef t_out() As Double) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAGetTemperature")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread()
            isReentrant = True

            ' t_out is passed ByRef for the client to fill. A negative result is traced and
            ' returned, and nothing here changes t_out.
            lret = client.CAAGetTemperature(t_out)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAAGetTemperature failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            OnCAAGetTemperature = -350
            Throw e

        Finally
            ' Leaving reentrant code()
            isReentrant = False

        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAAFixTemperature(val As Boolean) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAFixTemperature")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True

            ' The Boolean goes straight to the client; a negative result is traced and returned.
            lret = client.CAAFixTemperature(val)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAAFixTemperature failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            OnCAAFixTemperature = -350
            Throw e

        Finally
            ' Leaving reentrant code()
            isReentrant = False

        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAACompensate(pt_in() As Double, ByRef pt_out() As Double, ByRef rot_out() As Double) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAGetCorrection")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True

            ' pt_in is sent, and pt_out and rot_out are ByRef for the client to fill. Log and
            ' exception entries for this method and for OnCAADeCompensate both carry the name
            ' CAAGetCorrection, so search logs by that name.
            lret = client.CAACompensate(pt_in, pt_out, rot_out)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAAGetCorrection failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            OnCAACompensate = -300
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAADeCompensate(pt_in() As Double, ByRef pt_out() As Double, ByRef rot_out() As Double) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAGetCorrection")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread()
            isReentrant = True

            ' Same arguments and logging as OnCAACompensate, but calls CAADeCompensate; a negative
            ' result is traced and returned.
            lret = client.CAADeCompensate(pt_in, pt_out, rot_out)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAAGetCorrection failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            OnCAADeCompensate = -300
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret

    End Function

    ''' <summary>
    ''' Converts a client error code to text: the client fills a byte array, which is decoded as
    ''' ASCII, and a missing array gives "". Unlike the other members, it has no reentrancy flag and
    ''' no open check.
    ''' </summary>
    Protected Overrides Sub OnErrToString(errorCode As Integer, ByRef errorString As String)
        Dim buf() As Byte = Nothing

        client.ErrToString(errorCode, buf)

        If (buf IsNot Nothing) Then
            errorString = System.Text.Encoding.ASCII.GetString(buf)
        Else
            errorString = ""
        End If
    End Sub

    Protected Overrides Function OnCAAGetConfigEnable(ByRef config_out() As Integer) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAGetConfigEnable")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True

            ' config_out is ByRef for the client to fill; a negative result is traced and
            ' returned.
            lret = client.CAAGetConfigEnable(config_out)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAAGetConfigEnable failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            OnCAAGetConfigEnable = -300
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAAGetXpanCoeffs(ByRef xp_out() As Double) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAGetXpanCoeffs")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True

            ' xp_out is ByRef for the client to fill; a negative result is traced and returned.
            lret = client.CAAGetXpanCoeffs(xp_out)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAAGetXpanCoeffs failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            OnCAAGetXpanCoeffs = -300
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAASetConfigEnable(config_in() As Integer) As Integer
        Static isReentrant As Boolean
        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAASetConfigEnable")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True
            ' config_in is sent unchanged; a negative result is traced and returned.
            lret = client.CAASetConfigEnable(config_in)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAASetConfigEnable failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            OnCAASetConfigEnable = -300
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret

    End Function

    Protected Overrides Function OnCAASetXpanCoeffs(xp_in() As Double) As Integer

        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAASetXpanCoeffs")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True
            ' xp_in is sent unchanged; a negative result is traced and returned.
            lret = client.CAASetXpanCoeffs(xp_in)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "CAASetXpanCoeffs failed, return: " & lret & " error message: " & result)

            End If

        Catch e As System.Exception
            OnCAASetXpanCoeffs = -300
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret

    End Function

    ''' <summary>
    ''' Service protection follows the CAA shape: no open check, and a negative result is traced and
    ''' returned rather than thrown.
    ''' </summary>
    Protected Overrides Function OnSetServiceProtection(cfg As Integer) As Integer
        Static isReentrant As Boolean
        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "SetServiceProtection")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True
            lret = client.SetServiceProtection(cfg)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "SetServiceProtection failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            ' The Catch only rethrows; unlike the CAA methods, it assigns no fallback return value
            ' first.
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret

    End Function
    Protected Overrides Function OnGetServiceProtection(ByRef cfg As Integer) As Integer
        Static isReentrant As Boolean

        If (isReentrant) Then
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "GetServiceProtection")
        End If

        Dim lret As Integer

        Try
            ' Enable reentrancy for this thread...
            isReentrant = True

            ' cfg is passed ByRef for the client to fill. The return value carries only the
            ' status, and a negative status is traced and returned.
            lret = client.GetServiceProtection(cfg)

            If (lret < 0) Then
                Dim result As String = ""
                ErrToString(lret, result)
                Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 516, "GetServiceProtection failed, return: " & lret & " error message: " & result)
            End If

        Catch e As System.Exception
            Throw e

        Finally
            ' Leaving reentrant code
            isReentrant = False

        End Try
        Return lret
    End Function
#End Region

End Class
End Namespace
