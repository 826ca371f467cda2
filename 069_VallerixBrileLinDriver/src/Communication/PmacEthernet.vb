' Connects to a motion controller over the network through one client object and exposes the
' device operations: open, text command exchange, raw and buffered writes, integer queue reads and
' writes, flush and close. Every operation checks IsOpen first. A negative client return code is
' turned into text through ErrToString, traced and, except in SendRaw, thrown. Open must come
' first: it closes any live link and connects with the stored settings. It then uses Send to query
' version, type and, for turbo types, CPU model before raising CommunicationOpened. Each public
' operation has its own re-entry flag, set inside Try and cleared in Finally.
Imports System.Threading
Imports Trace = Vallerix.Diagnostics.Trace

Namespace Vallerix.BrileLin.Driver.Communication
Partial Friend Class PmacEthernet
    Inherits DeviceBase

#Region "Events:"

    ''' <summary>
    ''' Raised only at the end of a successful Open, after the version and type queries, carrying
    ''' the settings text.
    ''' </summary>
    Friend Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
    ''' <summary>
    ''' Raised by Close only after the client reports a non-negative close result.
    ''' </summary>
    Friend Event CommunicationClosed(ByVal sender As IDevice, ByVal e As EventArgs)

#End Region

#Region "Fields:"

    ''' <summary>
    ''' Read only by Open when connecting and by ToString, so replacing it through Configuration
    ''' affects the next Open, not a live connection.
    ''' </summary>
    Private pConfiguration As EthernetSettings

    ''' <summary>
    ''' Created once in the constructor and reused across every Open and Close cycle; reconnecting
    ''' never replaces it.
    ''' </summary>
    Private client As Vallerix.Pmac.Client.Client

#Region "Fields used for thread protection"

    ''' <summary>
    ''' There is one flag per operation. A second entry into the same operation while its flag is
    ''' set is traced and rejected with an exception. Different operations can still nest, as Open
    ''' does when it calls Close and Send.
    ''' </summary>
    Private flgProtectOpen As Boolean
    Private flgProtectSend As Boolean
    Private flgProtectSendRaw As Boolean
    Private flgProtectSendBuffer As Boolean
    Private flgProtectGetDPRAMQueue As Boolean
    Private flgProtectPutDPRAMQueue As Boolean
    Private flgProtectFlush As Boolean
    Private flgProtectClose As Boolean

#End Region

#End Region

#Region "Constructors:"

    Public Sub New(ByVal ethernetConfiguration As EthernetSettings)
        pConfiguration = ethernetConfiguration 'Assign the configuration

        client = New Vallerix.Pmac.Client.Client()

    End Sub

#End Region

#Region "Helpers:"

    ''' <summary>
    ''' Fills errorString with the client's text for a negative return code, decoded as ASCII from
    ''' the bytes the client fills in.
    ''' </summary>
    Private Sub ErrToString(ByVal errorCode As Integer, ByRef errorString As String)
        Dim errorBytes() As Byte

        'Retrieve the error text from the client library
        client.ErrToString(errorCode, errorBytes)
        errorString = System.Text.ASCIIEncoding.ASCII.GetString(errorBytes)
    End Sub

#End Region

#Region "Properties:"

    ''' <summary>
    ''' A new value has no effect on the current link until Open is called again.
    ''' </summary>
    Public Overloads Property Configuration() As EthernetSettings
        Get
            Return pConfiguration
        End Get
        Set(ByVal value As EthernetSettings)
            pConfiguration = value
        End Set
    End Property

    Public Overrides ReadOnly Property IsOpen() As Boolean
        Get
            ' Queried live from the client, so every operation's open check reflects the
            ' connection state the client reports at that moment.
            Return client.IsConnected
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As Settings.ConnectionTypes
        Get
            Return Settings.ConnectionTypes.Ethernet
        End Get
    End Property

    Public Overrides ReadOnly Property ReadBufferSize() As Integer
        Get
            ' Fixed for this transport and independent of the configured settings.
            Return 1400
        End Get
    End Property

    Public Overrides ReadOnly Property WriteBufferSize() As Integer
        Get
            Return 1400
        End Get
    End Property

#End Region

#Region "Methods:"

#Region "Open:"

    Public Overrides Function Open() As Boolean

        ' The check sits before the Try, so a rejected re-entry does not clear the flag held by
        ' the running Open.
        If flgProtectOpen Then
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 521, "Thread already in, possible recursive call")
            Throw New Exception(Controller.baseId + 521, "Thread already in, possible recursive call", "Open()")
        End If

        Try
            flgProtectOpen = True

            Dim result As Integer
            Dim errorMessage, response As String

            'Close the communication channel
            If client.IsConnected Then
                ' Close throws when the link is already closed, which is why it is only called
                ' when the client reports a connection.
                Close()
            End If

            ' A negative result is a client error code; zero or positive counts as connected.
            result = client.Open(pConfiguration.Host, pConfiguration.Port, pConfiguration.HostTimeout, pConfiguration.MCTimeout)

            If result < 0 Then
                ' The error text is fetched before throwing, so the exception carries the client's
                ' message plus the host, port and both timeouts that were tried.
                errorMessage = ""

                ErrToString(result, errorMessage)
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 509, "Open command failed, return: " & CStr(result) & " error message: " & errorMessage)
                Throw New Exception(result, errorMessage, "Open(" & pConfiguration.Host & ", " & CStr(pConfiguration.Port) & ", " & _
                    CStr(pConfiguration.HostTimeout) & ", " & CStr(pConfiguration.MCTimeout) & ")")
            Else

                response = ""
                ' Send throws on client errors, and that propagates out of Open after the flag is
                ' cleared. A False result, from a bell byte in the reply, leaves the previous
                ' version object in place.
                If Send("ver", response) Then
                    ' Each query reply is stripped of CR, LF, spaces, tabs and byte 6 before
                    ' parsing, so " X " & vbCr becomes "X".
                    response = Replace(response, vbCr, "")
                    response = Replace(response, vbLf, "")
                    response = Replace(response, " ", "")
                    response = Replace(response, vbTab, "")
                    response = Replace(response, ChrW(6), "")
                    pmacVersion = New PmacVersion(response)
                End If

                ' response still holds the cleaned version text here, but Send resets it to empty
                ' before collecting the type reply.
                If Send("typ", response) Then
                    response = Replace(response, vbCr, "")
                    response = Replace(response, vbLf, "")
                    response = Replace(response, " ", "")
                    response = Replace(response, vbTab, "")
                    response = Replace(response, ChrW(6), "")
                    Me.PmacType = New PmacType(response)
                End If


                ' The CPU query is issued only for the three turbo types; for any other type
                ' pmacCpuModel keeps whatever value it had.
                If ((Me.PmacType.Type = PmacTypes.TURBO1) Or (Me.PmacType.Type = PmacTypes.TURBO2) Or (Me.PmacType.Type = PmacTypes.TURBOU)) Then
                    If Send("cpu", response) Then
                        response = Replace(response, vbCr, "")
                        response = Replace(response, vbLf, "")
                        response = Replace(response, " ", "")
                        response = Replace(response, vbTab, "")
                        response = Replace(response, ChrW(6), "")
                        pmacCpuModel = response
                    End If
                End If

                RaiseEvent CommunicationOpened(Me, New SettingsEventArgs(pConfiguration.ToString))

                Return True
            End If

        Catch ex As System.Exception
            Open = False
            Throw ex
        Finally
            ' Clearing in Finally keeps the guard from staying set after a failed connect, so Open
            ' can be retried.
            flgProtectOpen = False
        End Try

    End Function

#End Region

#Region "Send:"

    Public Overrides Function Send(ByVal command As String) As Boolean
        ' Passing Nothing lets callers ignore the reply; the two-argument Send still collects the
        ' text internally.
        Return Send(command, Nothing)
    End Function

    Public Overrides Function Send(ByVal command As String, _
                                   ByRef response As String) As Boolean

        Dim resp As String = ""
        Dim vstring As String
        Dim StringArray() As String
        Dim ByteArray() As Byte
        Dim rByteArray() As Byte
        Dim BytesQue As Queue(Of Byte)
        Dim rbyte As Byte
        Dim result As Integer
        Dim ok As Boolean
        Dim flgInvalidCommand As Boolean
        Dim errorMessage As String = ""


        ' Checked before the Try, so a rejected re-entry leaves the running Send's flag set.
        If flgProtectSend Then
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 505, "Thread already in, possible recursive call")
            Throw New Exception(Controller.baseId + 505, "Thread already in, possible recursive call", "Send(" & command & ")")
        End If

        Try
            flgProtectSend = True

            If IsOpen Then
                ok = True

                ' Reset so this call's replies are not appended to text the caller passed in.
                response = ""

                ' LF is dropped and CR separates commands. "P1" & vbCrLf & "P2" is therefore sent
                ' as two requests, "P1" and "P2", and empty pieces such as those from a trailing
                ' CR are skipped. An empty command sends nothing and returns True with an empty
                ' response.
                command = Replace(command, vbLf, "")

                StringArray = Split(command, vbCr)

                For Each vstring In StringArray
                    If vstring <> "" Then

                        'Construct a byte queue
                        BytesQue = New Queue(Of Byte)

                        'Convert the command to a byte array
                        ByteArray = System.Text.ASCIIEncoding.ASCII.GetBytes(vstring)

                        ' One request and one reply per piece; a negative result aborts the
                        ' remaining pieces by throwing.
                        result = client.GetResponse(ByteArray, rByteArray)
                        If result < 0 Then
                            ok = False
                            ErrToString(result, errorMessage)
                            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 501, "Send command failed, return: " & CStr(result) & " error message: " & errorMessage)
                            Throw New Exception(result, errorMessage, "Send(" & command & ")")

                        Else

                            ' A missing reply array is treated as an empty reply, which still
                            ' counts as a piece when joining.
                            If rByteArray Is Nothing Then rByteArray = New Byte() {}
                            For Each rbyte In rByteArray

                                'When we recieve a bell character we should not continue to read into the buffer. The string then becomes invalid.
                                If rbyte = 7 Then
                                    ' A bell byte (7) marks the reply invalid and makes Send
                                    ' return False. The bell itself is dropped, but bytes after it
                                    ' in the same reply are still collected. The flag is not
                                    ' cleared within this call, so each later piece also traces
                                    ' the error.
                                    flgInvalidCommand = True
                                    ok = False

                                ElseIf rbyte <> 6 Then 'Ignore the acknowledge character
                                    'Recieve the data 
                                    BytesQue.Enqueue(rbyte)

                                End If
                            Next

                            'Convert the data into a string
                            resp = System.Text.ASCIIEncoding.ASCII.GetString(BytesQue.ToArray)

                            'Concat to response if more than one command
                            If response = "" Then
                                ' Replies are joined with CR: pieces answered "10" and "20" give
                                ' "10" & vbCr & "20". While the text so far is empty, including
                                ' after an empty first reply, the next reply replaces it with no
                                ' separator.
                                response = resp
                            Else
                                response = response & vbCr & resp
                            End If

                            'Reset temporary string
                            resp = ""

                            If flgInvalidCommand Then
                                ' Traced after the current piece is merged, so the message
                                ' includes all text collected so far in this call.
                                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 512, "INVALID COMMAND Error reported: " & response)
                            End If

                        End If
                    End If
                Next

            Else
                ' A closed link is an error for Send, unlike SendRaw, which only traces it and
                ' returns False.
                ok = False
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 504, "Connection is closed")
                Throw New Exception(Controller.baseId + 504, "Connection is closed", "Send(" & command & ")")

            End If

        Catch ex As System.Exception
            ok = False
            Throw ex

        Finally
            flgProtectSend = False
        End Try

        ' True only when every piece got a reply with no bell byte.
        Return ok

    End Function

    Public Overrides Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
        Return Send(command, response)
    End Function

    Public Overrides Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Protocols) As Boolean
        Return Send(command, response)
    End Function

    Public Overrides Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Protocols, ByVal retries As Integer) As Boolean
        Return Send(command, response)
    End Function

    Public Overrides Function Send(ByVal command As String, ByRef response As String, ByVal protocol As Protocols) As Boolean
        Return Send(command, response)
    End Function

#End Region

#Region "SendRaw:"

    Public Overrides Function SendRaw(ByVal command As String) As Boolean
        Return SendRaw(command, Nothing)
    End Function

    ''' <summary>
    ''' Sends the whole command as one request, with no splitting, no byte filtering and no
    ''' exceptions from the client path. A negative code sets response to the code and its text,
    ''' such as "-5 " followed by the message, and returns False. A closed link returns False with
    ''' response untouched.
    ''' </summary>
    Public Overrides Function SendRaw(ByVal command As String, _
                                      ByRef response As String) As Boolean

        Dim ByteArray() As Byte, rByteArray() As Byte
        Dim rcv As Integer, ret As Boolean
        Dim errorMessage As String = ""

        ' Only this re-entry check throws, because it sits outside the Try that converts
        ' everything else into False.
        If flgProtectSendRaw Then
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 513, "Thread already in, possible recursive call")
            Throw New Exception(Controller.baseId + 513, "Thread already in, possible recursive call", "SendRaw(" & command & ")")
        End If

        Try
            flgProtectSendRaw = True

            If IsOpen Then
                'Convert the command to a byte array
                ByteArray = System.Text.ASCIIEncoding.ASCII.GetBytes(command)

                'Send data to the controller and retrive the number of bytes succesfully sent 
                rcv = client.GetResponse(ByteArray, rByteArray)

                If rcv < 0 Then
                    ErrToString(rcv, errorMessage)
                    response = CStr(rcv) & " " & errorMessage
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 514, "Send command failed, return: " & CStr(rcv) & " error message: " & errorMessage)

                Else

                    If rByteArray Is Nothing Then
                        ' An absent reply gives Nothing rather than the empty string Send would
                        ' produce.
                        response = Nothing
                    Else
                        ' The reply is decoded as-is, so acknowledge and bell bytes stay in the
                        ' text.
                        response = System.Text.ASCIIEncoding.ASCII.GetString(rByteArray)
                    End If

                    ret = True

                End If

            Else

                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 515, "Connection is closed")

            End If

        Catch ex As System.Exception
            ' Exceptions from the client or from decoding are traced and turned into a False
            ' result instead of propagating.
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 527, ex.ToString)
            ret = False

        Finally
            flgProtectSendRaw = False

        End Try

        Return ret

    End Function

#End Region

#Region "SendBuffer:"

    Public Overrides Function SendBuffer(ByVal buffer As String) As Boolean
        Return SendBuffer(buffer, Nothing)
    End Function

    ''' <summary>
    ''' Writes the ASCII bytes in one WriteBuffer call and reads no reply. response receives the
    ''' client's result as text, "12" when it reports 12. On failure it receives the code and
    ''' message just before the exception.
    ''' </summary>
    Public Overrides Function SendBuffer(ByVal buffer As String, ByRef response As String) As Boolean

        Dim ByteArray() As Byte
        Dim res As Integer, ok As Boolean
        Dim errorMessage As String = ""

        If flgProtectSendBuffer Then
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 506, "Thread already in, possible recursive call")
            Throw New Exception(Controller.baseId + 506, "Thread already in, possible recursive call", "SendBuffer(" & buffer & ")")
        End If

        Try
            flgProtectSendBuffer = True

            If IsOpen Then
                'Convert the command to a byte array
                ByteArray = System.Text.ASCIIEncoding.ASCII.GetBytes(buffer)

                'Send data to the controller and retrive the number of bytes succesfully sent 
                res = client.WriteBuffer(ByteArray)

                If res < 0 Then
                    ErrToString(res, errorMessage)
                    response = CStr(res) & " " & errorMessage
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 507, "Send buffer failed, return: " & CStr(res) & " error message: " & errorMessage)
                    Throw New Exception(res, errorMessage, "SendBuffer(" & buffer & ")")
                Else
                    response = CStr(res)
                    ok = True
                End If

            Else
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 508, "Connection is closed")
                Throw New Exception(Controller.baseId + 508, "Connection is closed", "SendBuffer(" & buffer & ")")

            End If

        Catch ex As System.Exception
            ok = False
            Throw ex

        Finally
            flgProtectSendBuffer = False

        End Try

        Return ok

    End Function

#End Region

#Region "GetDPRAMQueue:"

    ''' <summary>
    ''' Replaces queue with a new list built from the integers the client returns and returns their
    ''' count. A result of zero returns 0 and leaves queue as passed in. A negative result throws.
    ''' </summary>
    Public Overrides Function GetDPRAMQueue(ByRef queue As System.Collections.Generic.List(Of Integer)) As Integer

        Dim buffer As Integer()
        Dim errorMessage As String
        Dim res As Integer, ret As Integer

        If flgProtectGetDPRAMQueue Then
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 517, "Thread already in, possible recursive call")
            ' Convert.ToString of a list yields its type name, so the messages show no contents.
            Throw New Exception(Controller.baseId + 517, "Thread already in, possible recursive call", "GetDPRAMQueue(" & Convert.ToString(queue) & ")")
        End If

        Try
            flgProtectGetDPRAMQueue = True

            If IsOpen Then

                'Perform the read
                res = client.GetDPRAMQueue(buffer)

                If res > 0 Then 'The number of 32 words read from the buffer

                    ' A new list is built, so any list object the caller passed in is not
                    ' modified, only the reference is replaced.
                    queue = New System.Collections.Generic.List(Of Integer)(buffer)

                    'Return the number of integers read
                    ret = res

                ElseIf (res < 0) Then
                    errorMessage = ""

                    'Convert error to string
                    ErrToString(res, errorMessage)
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 526, "Send buffer failed, return: " & CStr(res) & " error message: " & errorMessage)
                    Throw New Exception(res, errorMessage, "GetDPRAMQueue(" & Convert.ToString(queue) & ")")

                End If

            Else

                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 522, "Connection is closed")
                Throw New Exception(Controller.baseId + 522, "Connection is closed", "GetDPRAMQueue(" & Convert.ToString(queue) & ")")

            End If

        Catch ex As System.Exception
            Throw ex

        Finally
            flgProtectGetDPRAMQueue = False

        End Try

        Return ret

    End Function

#End Region

#Region "PutDPRAMQueue:"

    ''' <summary>
    ''' Copies the list into an array for the client and returns the count the client reports. An
    ''' empty list sends nothing and returns 0 without touching the client.
    ''' </summary>
    Public Overrides Function PutDPRAMQueue(ByRef queue As System.Collections.Generic.List(Of Integer)) As Integer

        Dim buffer As Integer()
        Dim errorMessage As String
        Dim res As Integer, ret As Integer

        If flgProtectPutDPRAMQueue Then
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 518, "Thread already in, possible recursive call")
            Throw New Exception(Controller.baseId + 518, "Thread already in, possible recursive call", "PutDPRAMQueue(" & queue.ToString & ")")
        End If

        Try
            flgProtectPutDPRAMQueue = True

            If IsOpen Then

                If queue.Count > 0 Then

                    ' ReDim to Count - 1 gives exactly Count elements: 3 items give indices 0 to 2
                    ' for CopyTo.
                    ReDim buffer(queue.Count - 1)

                    'Convert the buffer into the correct fromat to be passed into the client library
                    queue.CopyTo(buffer)

                    'Send data to the controller and retrive the number of 32 bit words succesfully sent 
                    res = client.PutDPRAMQueue(buffer)

                    If res >= 0 Then
                        ret = res

                    ElseIf res < 0 Then
                        errorMessage = ""

                        ErrToString(res, errorMessage)
                        Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 507, "Send buffer failed, return: " & CStr(res) & " error message: " & errorMessage)
                        Throw New Exception(res, errorMessage, "PutDPRAMQueue(" & queue.ToString & ")")

                    End If
                End If

            Else
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 523, "Connection is closed")
                Throw New Exception(Controller.baseId + 523, "Connection is closed", "PutDPRAMQueue(" & queue.ToString & ")")

            End If

        Catch ex As System.Exception
            Throw ex

        Finally
            flgProtectPutDPRAMQueue = False

        End Try

        Return ret

    End Function

#End Region

#Region "Flush:"

    Public Overrides Function Flush() As Boolean
        ' A zero duration means a single client flush.
        Return Flush(0)
    End Function

    ''' <summary>
    ''' With a positive duration, the client flush repeats until the stopwatch reaches that many
    ''' milliseconds; Flush(50) keeps flushing for about 50 ms. Only the last call's result decides
    ''' between True and an exception. Zero or negative runs one flush.
    ''' </summary>
    Public Overloads Overrides Function Flush(ByVal duration As Long) As Boolean

        Dim res As Integer
        Dim errorMessage As String

        If flgProtectFlush Then
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 519, "Thread already in, possible recursive call")
            Throw New Exception(Controller.baseId + 519, "Thread already in, possible recursive call", "Flush(" & duration & ")")
        End If

        Try
            flgProtectFlush = True

            If IsOpen Then
                Dim sw As Stopwatch

                If duration > 0 Then

                    sw = New Stopwatch
                    sw.Start()

                    ' Do...Loop While runs the body at least once, so even a tiny duration flushes
                    ' at least once.
                    Do
                        res = client.Flush
                    Loop While (sw.ElapsedMilliseconds < duration)

                    sw.Stop()

                Else
                    res = client.Flush

                End If

                If res >= 0 Then
                    ' Returning from inside Try still runs Finally, so the guard is cleared.
                    Return True

                Else
                    errorMessage = ""

                    ErrToString(res, errorMessage)
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 516, "Flush failed, return: " & CStr(res) & " error message: " & errorMessage)
                    Throw New Exception(res, errorMessage, "Flush(" & duration.ToString & ")")

                End If
            Else
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 524, "Connection is closed")
                Throw New Exception(Controller.baseId + 524, "Connection is closed", "Flush(" & duration.ToString & ")")

            End If

        Catch ex As System.Exception
            Flush = False
            Throw ex
        Finally
            flgProtectFlush = False
        End Try

    End Function

#End Region

#Region "Close:"

    ''' <summary>
    ''' Closes the client link and raises CommunicationClosed on success. Calling it while already
    ''' closed throws, which is why Open checks IsConnected before calling it.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        Dim res As Integer
        Dim errorMessage As String = ""

        If flgProtectClose Then
            Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 520, "Thread already in, possible recursive call")
            Throw New Exception(Controller.baseId + 520, "Thread already in, possible recursive call", "Close()")
        End If

        Try
            flgProtectClose = True

            If IsOpen Then
                res = client.Close

                If res < 0 Then
                    ErrToString(res, errorMessage)
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 502, "UmacSockClose FAILED: ", res, errorMessage)
                    Throw New Exception(res, errorMessage, "Close()")
                Else
                    RaiseEvent CommunicationClosed(Me, New EventArgs)
                End If

                ' Reached only after a successful close, since the failure branch throws first.
                Return True
            Else
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 525, "Connection is already closed")
                Throw New Exception(Controller.baseId + 525, "Connection is already closed", "Close()")

            End If

        Catch ex As System.Exception
            Close = False
            Throw ex
        Finally
            flgProtectClose = False
        End Try

    End Function

#End Region

#Region "ToString:"

    Public Overrides Function ToString() As String
        ' Prefixes the settings text, giving "Ethernet: " followed by whatever the settings'
        ' ToString returns.
        Return "Ethernet: " & pConfiguration.ToString
    End Function

#End Region

#End Region

End Class
End Namespace
