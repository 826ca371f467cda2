' Stands in for a controller link by passing open, command, buffer, flush, probe-point, move and
' gathered-data calls to ClientOffLine and turning its integer return codes into results. Any
' negative code is an error: it is converted to text through ErrToString, traced, and thrown. Open
' must come first: it connects with the stored configuration, then asks for version, type and CPU
' through this class's own OnSend. Every later call checks IsOpen, which reads
' ClientOffLine.IsConnected. Each operation has its own Static flag that refuses a second entry
' while a call is still running, and the CAA members answer with fixed pass-through values.
Imports Vallerix.Cmm.Server.Interface.Properties.Configuration
Imports Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices
Imports Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller
Imports Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.OffLine
Imports Vallerix.Cmm.Driver.Interface
Imports Vallerix.Cmm.Driver.Interface.v400
Imports Vallerix.Diagnostics
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Vallerix.BrileLin.Driver.General
Imports Vallerix.BrileLin.Driver.Configuration

Namespace Communication

    ''' <summary>
    ''' Static locals in these instance methods exist once per instance, so each re-entry flag
    ''' blocks nested or concurrent calls on the same device object only; another PmacOffLine object
    ''' keeps its own flags.
    ''' </summary>
    Friend Class PmacOffLine
        Inherits DeviceBase

        ''' <summary>
        ''' Read by OnOpen, by the opened event text and by ToString; replacing it through
        ''' Configuration does not change a link that is already open until OnOpen runs again.
        ''' </summary>
        Private pConfiguration As OffLine
        ''' <summary>
        ''' Raised only after a successful OnOpen, once the version, type and CPU queries have run,
        ''' and it carries the configuration's text.
        ''' </summary>
        Friend Event CommunicationOpened(ByVal sender As IDevice, ByVal e As SettingsEventArgs)
        ''' <summary>
        ''' Raised only when ClientOffLine.Close returns a non-negative code; a failed or refused
        ''' close raises nothing.
        ''' </summary>
        Friend Event CommunicationClosed(ByVal sender As IDevice, ByVal e As System.EventArgs)

        Public Sub New(ByVal offlineConfiguration As OffLine)
            pConfiguration = offlineConfiguration
        End Sub

        Public Property Configuration() As OffLine
            Get
                Return pConfiguration
            End Get
            Set(ByVal value As OffLine)
                pConfiguration = value
            End Set
        End Property

        ''' <summary>
        ''' Open state comes from ClientOffLine.IsConnected rather than from a field here, so every
        ''' IsOpen check in this class follows that client.
        ''' </summary>
        Protected Overrides ReadOnly Property OnIsOpen() As Boolean
            Get
                Return ClientOffLine.IsConnected
            End Get
        End Property

        Public Overrides ReadOnly Property Type() As Integer
            Get
                Return 2
            End Get
        End Property

        Public Overrides ReadOnly Property ReadBufferSize() As Integer
            Get
                Return 2000
            End Get
        End Property
        Public Overrides ReadOnly Property WriteBufferSize() As Integer
            Get
                Return 2000
            End Get
        End Property

#Region "Communication"

        ''' <summary>
        ''' Connects through ClientOffLine and then probes the controller. It returns True on
        ''' success; every failure, including a negative return from Open, leaves as an exception
        ''' after Finally has cleared the re-entry flag.
        ''' </summary>
        Protected Overrides Function OnOpen() As Boolean
            ' The flag is set for the whole call, so an Open triggered again from inside, for
            ' example by a CommunicationOpened handler, is refused instead of reconnecting halfway
            ' through.
            Static th As Boolean
            'reentrant blocker
            If Not th Then
                Try
                    th = True
                    Dim ret As Integer
                    Dim value As String
                    ' An existing connection is closed first, so a second Open starts from a
                    ' closed link rather than reusing the current one.
                    If ClientOffLine.IsConnected Then
                        Close()
                    End If

                    'comms - only one comms interface

                    ret = ClientOffLine.Open(pConfiguration, New PmacOffLineData)

                    ' Zero and positive codes count as success. A negative code is turned into
                    ' text, traced, and thrown with the code as the exception's number.
                    If ret < 0 Then
                        Dim err1 As String = ""
                        ErrToString(ret, err1)
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 509, "Open command failed, return: " & ret.ToString & " error message: " & err1)
                        Throw New Exception(ret, err1, "Open()")
                    End If
                    value = ""
                    ' The reply is stripped of CR, LF, space, tab and byte 6 before use, so a
                    ' reply of "1.2" followed by CR and byte 6 reaches PmacVersion as "1.2". If
                    ' Send returns False because the reply held a bell byte, pmacVersion keeps its
                    ' previous value.
                    If Send("ver", value) Then
                        value = Replace(value, Chr(13), "")
                        value = Replace(value, Chr(10), "")
                        value = Replace(value, Chr(32), "")
                        value = Replace(value, Chr(9), "")
                        value = Replace(value, Chr(6), "")
                        pmacVersion = New PmacVersion(value)
                    End If
                    ' value still holds the cleaned version text here, but OnSend resets its
                    ' response to an empty string before filling it, so nothing carries over
                    ' between queries.
                    If Send("typ", value) Then
                        value = Replace(value, Chr(13), "")
                        value = Replace(value, Chr(10), "")
                        value = Replace(value, Chr(32), "")
                        value = Replace(value, Chr(9), "")
                        value = Replace(value, Chr(6), "")
                        SetPmac(value)
                    End If
                    ' This check reads PmacType as it stands after SetPmac, so the typ query must
                    ' stay ahead of it. For other types no cpu query is sent, and pmacCpuModel
                    ' keeps whatever it held before.
                    If (Me.PmacType = PmacTypes.TURBO1 Or Me.PmacType = PmacTypes.TURBO2 Or Me.PmacType = PmacTypes.TURBOU Or Me.PmacType = PmacTypes.PPMAC) Then ' Turbo CPU
                        If Send("cpu", value) Then
                            value = Replace(value, Chr(13), "")
                            value = Replace(value, Chr(10), "")
                            value = Replace(value, Chr(32), "")
                            value = Replace(value, Chr(9), "")
                            value = Replace(value, Chr(6), "")
                            pmacCpuModel = value
                        End If
                    End If

                    RaiseEvent CommunicationOpened(Me, New SettingsEventArgs(pConfiguration.ToString))
                    Return True
                Catch ex As System.Exception
                    OnOpen = False
                    Throw ex
                Finally
                    th = False
                End Try
            Else
                ' Reached while the flag is still set: a recursive Open, or a concurrent Open on
                ' the same instance, fails here without touching the connection.
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 521, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 521, "Thread already in, possible recursive call", "Open()")
            End If
        End Function

        ''' <summary>
        ''' The reply is thrown away; passing Nothing to a ByRef parameter gives the callee a
        ''' temporary, so the assignments to response inside are harmless.
        ''' </summary>
        Protected Overrides Function OnSend(ByVal command As String) As Boolean
            Return OnSend(command, Nothing)
        End Function

        ''' <summary>
        ''' Sends the command one CR-separated line at a time, each through
        ''' ClientOffLine.GetResponse, and joins the cleaned replies with CR. For example, "ver" CR
        ''' LF "typ" loses its LF, splits into "ver" and "typ", and yields replyA, CR, replyB. It
        ''' returns False when a reply contains a bell byte but still hands back the text; a
        ''' negative code or a closed link throws instead.
        ''' </summary>
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String) As Boolean
            Dim tempResponse As String = ""
            Dim singleLine As String
            Dim lines() As String
            Static thSend As Boolean

            Dim read() As Byte
            Dim b() As Byte = Nothing
            Dim text As String = ""
            Dim ret As Integer
            Dim queue As Queue(Of Byte)
            Dim tchar As Byte
            Dim isError As Boolean

            'reentrant blocker
            If Not thSend Then
                Try
                    thSend = True
                    ' The result starts as False and becomes True only once the link is confirmed
                    ' open; a bell byte later sets it back to False.
                    OnSend = False
                    If IsOpen Then
                        OnSend = True
                        response = ""
                        ' LF is removed so that CRLF-terminated input splits on CR alone; empty
                        ' pieces, such as the one after a trailing CR, are skipped below.
                        command = Replace(command, vbLf, "") 'just in case
                        lines = Split(command, vbCr)
                        For Each singleLine In lines
                            If singleLine <> "" Then
                                ' A fresh queue per line keeps each line's reply bytes separate
                                ' before they are joined.
                                queue = New Queue(Of Byte)
                                ' ASCII encoding replaces any non-ASCII character with "?" before
                                ' the line is sent.
                                read = System.Text.UnicodeEncoding.ASCII.GetBytes(singleLine)

                                ret = ClientOffLine.GetResponse(read, b)
                                If ret < 0 Then
                                    OnSend = False
                                    ErrToString(ret, text)
                                    Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 501, "Send command failed, return: " & ret.ToString & " error message: " & text)
                                    Throw New Exception(ret, text, "Send(" & singleLine & ")")
                                End If
                                ' Byte 7 marks an error reply and is dropped, as is byte 6; every
                                ' other byte is kept in order for the text.
                                For Each tchar In b
                                    If tchar = 7 Then ' bell
                                        isError = True
                                        OnSend = False
                                    ElseIf tchar = 6 Then
                                    Else
                                        queue.Enqueue(tchar)
                                    End If
                                Next
                                ' A reply made only of control bytes becomes an empty piece, which
                                ' still adds a CR separator when earlier lines produced text.
                                tempResponse = System.Text.UnicodeEncoding.ASCII.GetString(queue.ToArray())
                                If response = "" Then
                                    response = tempResponse
                                Else
                                    response = response & vbCr & tempResponse
                                End If

                                tempResponse = ""

                                ' The trace carries the whole response joined so far, not just the
                                ' current line.
                                If isError Then
                                    Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 512, "INVALID COMMAND Error reported: " & response)
                                End If
                            End If
                        Next
                    Else
                        OnSend = False
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 504, "Connection is closed")
                        Throw New Exception(baseId + 504, "Connection is closed", "Send(" & command & ")")
                    End If
                Catch ex As System.Exception
                    OnSend = False
                    Throw ex
                Finally
                    thSend = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 505, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 505, "Thread already in, possible recursive call", "Send(" & command & ")")
            End If
        End Function

        ''' <summary>
        ''' The wait time, protocol and retries arguments are not passed on, so each of these
        ''' overloads behaves exactly like OnSend(command, response).
        ''' </summary>
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
            Return OnSend(command, response)
        End Function
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer) As Boolean
            Return OnSend(command, response)
        End Function
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer, ByVal retries As Integer) As Boolean
            Return OnSend(command, response)
        End Function
        Protected Overrides Function OnSend(ByVal command As String, ByRef response As String, ByVal protocol As Integer) As Boolean
            Return OnSend(command, response)
        End Function

        Protected Overrides Function OnSendRaw(ByVal command As String) As Boolean
            Return OnSendRaw(command, Nothing)
        End Function

        ''' <summary>
        ''' Unlike OnSend, the whole command goes out in a single GetResponse call without
        ''' splitting, and the raw reply comes back with any byte 6, byte 7 or line breaks left in.
        ''' Failures do not throw: a negative code returns False with the code and its text in
        ''' response, a closed link returns False with response untouched, and exceptions are traced
        ''' and swallowed. Only the re-entry check throws.
        ''' </summary>
        Protected Overrides Function OnSendRaw(ByVal command As String, ByRef response As String) As Boolean
            Dim send1() As Byte
            Dim read() As Byte = Nothing
            Dim text As String = ""
            Dim ret As Integer
            Dim ex As System.Exception
            Dim _return As Boolean = False

            Static thSendRaw As Boolean
            'reentrant blocker
            If Not thSendRaw Then
                Try
                    thSendRaw = True
                    If IsOpen Then
                        send1 = System.Text.UnicodeEncoding.ASCII.GetBytes(command)
                        ret = ClientOffLine.GetResponse(send1, read)
                        If ret < 0 Then
                            ErrToString(ret, text)
                            response = ret.ToString & " " & text
                            Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 514, "Send command failed, return: " & ret.ToString & " error message: " & text)
                            ' Exit Try passes through Finally with _return still False, so the
                            ' caller sees failure together with the code text in response.
                            Exit Try
                        End If
                        ' A missing reply buffer yields Nothing rather than an empty string, so
                        ' callers must handle both.
                        If read Is Nothing Then
                            response = Nothing
                        Else
                            response = System.Text.UnicodeEncoding.ASCII.GetString(read)
                        End If
                        _return = True
                    Else
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 515, "Connection is closed")
                    End If
                Catch ex
                    Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 527, ex.ToString)
                    _return = False
                Finally
                    thSendRaw = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 513, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 513, "Thread already in, possible recursive call", "SendRaw(" & command & ")")
            End If

            Return _return
        End Function

        Protected Overrides Function OnSendBuffer(ByVal buffer As String) As Boolean
            Return OnSendBuffer(buffer, Nothing)
        End Function

        ''' <summary>
        ''' Writes the whole buffer through ClientOffLine.WriteBuffer and reads no reply. On success
        ''' response holds the non-negative return code as text, so a return of 12 becomes "12"; a
        ''' negative code or a closed link throws.
        ''' </summary>
        Protected Overrides Function OnSendBuffer(ByVal buffer As String, ByRef response As String) As Boolean
            Dim send() As Byte
            Dim text As String = ""
            Dim ret As Integer
            Static thSendBuf As Boolean
            'reentrant blocker
            If Not thSendBuf Then
                Try
                    thSendBuf = True
                    OnSendBuffer = False
                    If IsOpen Then
                        send = System.Text.UnicodeEncoding.ASCII.GetBytes(buffer)
                        ret = ClientOffLine.WriteBuffer(send)
                        If ret < 0 Then
                            ErrToString(ret, text)
                            response = ret.ToString & " " & text
                            Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 507, "Send buffer failed, return: " & ret.ToString & " error message: " & text)
                            Throw New Exception(ret, text, "SendBuffer(" & buffer & ")")
                        Else
                            response = ret.ToString
                        End If
                        Return True
                    Else
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 508, "Connection is closed")
                        Throw New Exception(baseId + 508, "Connection is closed", "SendBuffer(" & buffer & ")")
                    End If
                Catch ex As System.Exception
                    OnSendBuffer = False
                    Throw ex
                Finally
                    thSendBuf = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 506, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 506, "Thread already in, possible recursive call", "SendBuffer(" & buffer & ")")
            End If
        End Function

        Protected Overrides Function OnFlush() As Boolean
            Return OnFlush(0)
        End Function

        ''' <summary>
        ''' With a duration of 0 or less, Flush is called once. With a positive duration it is
        ''' called back to back until that many milliseconds have passed, so a duration of 100 means
        ''' about 100 ms of repeated calls, and only the result of the final call decides between
        ''' success and the thrown error.
        ''' </summary>
        Protected Overrides Function OnFlush(ByVal duration As Long) As Boolean
            Dim ret As Integer
            Dim text As String
            Dim sw As Stopwatch
            Static thFlush As Boolean

            'reentrant blocker
            If Not thFlush Then
                Try
                    thFlush = True
                    If IsOpen Then
                        If duration > 0 Then
                            sw = New Stopwatch
                            sw.Start()
                            Do
                                ret = ClientOffLine.Flush
                            Loop While sw.ElapsedMilliseconds < duration
                            sw.Stop()
                        Else
                            ret = ClientOffLine.Flush
                        End If
                        If ret < 0 Then
                            text = ""
                            ErrToString(ret, text)
                            Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 516, "Flush failed, return: " & ret.ToString & " error message: " & text)
                            Throw New Exception(ret, text, "Flush(" & duration.ToString & ")")
                        Else
                            Return True
                        End If
                    Else
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                        Throw New Exception(baseId + 524, "Connection is closed", "Flush(" & duration.ToString & ")")
                    End If
                Catch ex As System.Exception
                    OnFlush = False
                    Throw ex
                Finally
                    thFlush = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "Flush(" & duration & ")")
            End If
        End Function

        ''' <summary>
        ''' Returns the count reported by ClientOffLine.GetProbePoints. A positive count replaces
        ''' queue with a new list; zero returns 0 and leaves the caller's list as it was; a negative
        ''' code throws.
        ''' </summary>
        Protected Overrides Function OnGetProbePoints(ByRef queue As System.Collections.Generic.List(Of tProbePoint)) As Integer
            Static thGetProbe As Boolean
            Dim buf() As tProbePoint = Nothing
            Dim ret As Integer
            Dim text As String
            'reentrant blocker
            If Not thGetProbe Then
                Try
                    thGetProbe = True
                    'limit to black box programming with no updates
                    OnGetProbePoints = 0
                    If IsOpen Then
                        ret = ClientOffLine.GetProbePoints(buf)
                        If ret > 0 Then
                            ' The new list holds every element of buf, so its length follows the
                            ' returned array rather than ret.
                            queue = New List(Of tProbePoint)(buf)
                            OnGetProbePoints = ret
                        ElseIf ret < 0 Then
                            text = ""
                            ErrToString(ret, text)
                            Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 529, "Get buffer failed, return: " & ret.ToString & " error message: " & text & " GetProbePoints()")
                            Throw New Exception(ret, "Get buffer failed GetProbePoints(), return: " & ret.ToString & " error message: " & text, "GetProbePoints()")
                        End If
                    Else
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 530, "Connection is closed GetProbePoints()")
                        Throw New Exception(baseId + 530, "Connection is closed", "GetProbePoints()")
                    End If
                Catch ex As System.Exception
                    Throw ex
                Finally
                    thGetProbe = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 528, "Thread already in, possible recursive call GetProbePoints()")
                Throw New Exception(baseId + 528, "Thread already in, possible recursive call", "GetProbePoints()")
            End If
        End Function

        ''' <summary>
        ''' Copies queue into an array and hands it to ClientOffLine.SendMoves, returning its
        ''' non-negative result. An empty list sends nothing and returns 0, and the list itself is
        ''' not changed here even though it is passed ByRef.
        ''' </summary>
        Protected Overrides Function OnSendMoves(ByRef queue As System.Collections.Generic.List(Of tMovePoint)) As Integer
            Static thSendMove As Boolean
            Dim buf() As tMovePoint
            Dim ret As Integer
            Dim text As String
            'reentrant blocker
            If Not thSendMove Then
                Try
                    thSendMove = True
                    'limit to black box programming with no updates
                    OnSendMoves = 0
                    If IsOpen Then
                        If queue.Count > 0 Then
                            ' ReDim to Count - 1 gives exactly Count elements; for example, 5
                            ' moves give indices 0 to 4.
                            ReDim buf(queue.Count - 1)
                            queue.CopyTo(buf)
                            ret = ClientOffLine.SendMoves(buf)
                            If ret >= 0 Then
                                OnSendMoves = ret
                            ElseIf ret < 0 Then
                                text = ""
                                ErrToString(ret, text)
                                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 532, "Send buffer failed, return: " & ret.ToString & " error message: " & text & " SendMoves()")
                                Throw New Exception(ret, "Send buffer failed, return: " & ret.ToString & " error message: " & text, "SendMoves()")
                            End If
                        End If
                    Else
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 533, "Connection is closed SendMoves()")
                        Throw New Exception(baseId + 533, "Connection is closed", "SendMoves()")
                    End If
                Catch ex As System.Exception
                    Throw ex
                Finally
                    thSendMove = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 531, "Thread already in, possible recursive call SendMoves()")
                Throw New Exception(baseId + 531, "Thread already in, possible recursive call", "SendMoves()")
            End If
        End Function

        ''' <summary>
        ''' Works like OnGetProbePoints but for Double samples. length and maxBufSize are not passed
        ''' on, so the size of the result is whatever ClientOffLine returns. Its trace and exception
        ''' numbers are shared with OnGetProbePoints, so only the method name in the text tells the
        ''' two apart.
        ''' </summary>
        Protected Overrides Function OnGetGatheredData(ByRef queue As System.Collections.Generic.List(Of Double), ByVal length As Integer, ByVal maxBufSize As Integer) As Integer
            Dim buf() As Double = Nothing
            Dim ret As Integer
            Dim text As String

            Static thGetPID As Boolean
            'reentrant blocker
            If Not thGetPID Then
                Try
                    thGetPID = True
                    'limit to black box programming with no updates
                    OnGetGatheredData = 0
                    If IsOpen Then
                        ret = ClientOffLine.GetGatheredData(buf)
                        If ret > 0 Then
                            queue = New List(Of Double)(buf)
                            OnGetGatheredData = ret
                        ElseIf ret < 0 Then
                            text = ""
                            ErrToString(ret, text)
                            Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 529, "Get buffer failed, return: " & ret.ToString & " error message: " & text & " GetGatheredData()")
                            Throw New Exception(ret, "Get buffer failed GetGatheredData(), return: " & ret.ToString & " error message: " & text, "GetGatheredData()")
                        End If
                    Else
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 530, "Connection is closed GetGatheredData()")
                        Throw New Exception(baseId + 530, "Connection is closed", "GetGatheredData()")
                    End If
                Catch ex As System.Exception
                    Throw ex
                Finally
                    thGetPID = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 528, "Thread already in, possible recursive call GetGatheredData()")
                Throw New Exception(baseId + 528, "Thread already in, possible recursive call", "GetGatheredData()")
            End If
        End Function

        ''' <summary>
        ''' Closing a link that is already closed throws rather than returning quietly, so callers
        ''' should check IsOpen first. On success CommunicationClosed is raised before True is
        ''' returned.
        ''' </summary>
        Protected Overrides Function OnClose() As Boolean
            Dim ret As Integer
            Dim text As String = ""

            Static thClose As Boolean
            'reentrant blocker
            If Not thClose Then
                Try
                    thClose = True
                    If IsOpen Then
                        ret = ClientOffLine.Close
                        If ret < 0 Then
                            ErrToString(ret, text)
                            ' The failure trace passes the code and its text as separate values
                            ' after the message, unlike the other traces here, which build a
                            ' single string.
                            Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 502, "UmacSockClose FAILED: ", ret, text)
                            Throw New Exception(ret, text, "Close()")
                        Else
                            RaiseEvent CommunicationClosed(Me, New System.EventArgs)
                            Return True
                        End If
                    Else
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 525, "Connection is already closed")
                        Throw New Exception(baseId + 525, "Connection is already closed", "Close()")
                    End If
                Catch ex As System.Exception
                    OnClose = False
                    Throw ex
                Finally
                    thClose = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 520, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 520, "Thread already in, possible recursive call", "Close()")
            End If
        End Function

        ''' <summary>
        ''' The label is prefixed to the configuration text; the same configuration text is what
        ''' CommunicationOpened carries.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "Ethernet: " & pConfiguration.ToString
        End Function

#End Region

#Region "Locking"

        Protected Overrides Function OnLockSetPin(ByRef pin As Integer) As Boolean
            Throw New NotImplementedException

        End Function
        Protected Overrides Function OnLockUsePin(ByVal pin As Integer) As Boolean
            Throw New NotImplementedException
        End Function
        Protected Overrides Function OnLockLock(ByRef puk As Integer) As Boolean
            Throw New NotImplementedException
        End Function
        Protected Overrides Function OnLockUnlock(ByVal puk As Integer) As Boolean
            Throw New NotImplementedException
        End Function
        Protected Overrides Function OnLockStatus(ByRef status As Integer) As Boolean
            Throw New NotImplementedException
        End Function
        Protected Overrides Function OnLockGetFeatures(ByRef fea As Integer) As Boolean
            Throw New NotImplementedException
        End Function
        Protected Overrides Function OnLockSetFeatures(ByVal fea As Integer) As Boolean
            Throw New NotImplementedException
        End Function

#End Region

#Region "CAA"

        Protected Overrides Function OnCAASetConfig(ByVal config() As Byte, ByVal data() As Byte) As Integer
        End Function

        ''' <summary>
        ''' Reports 0 whenever the link is open and throws when it is closed; no status is read from
        ''' ClientOffLine. It reuses the trace numbers of OnFlush.
        ''' </summary>
        Protected Overrides Function OnCAAStatus() As Integer
            Static th As Boolean
            'reentrant blocker
            If Not th Then
                Try
                    th = True
                    If IsOpen Then
                        Return 0
                    Else
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                        Throw New Exception(baseId + 524, "Connection is closed", "CAAStatus")
                    End If
                Catch ex As System.Exception
                    Throw ex
                Finally
                    th = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAStatus")
            End If
        End Function

        Protected Overrides Function OnCAASetToolOffset(ByVal to_in() As Double) As Integer

        End Function

        ''' <summary>
        ''' Writes zero into the first three slots of the caller's array, so the array must already
        ''' hold at least three elements; the function result stays at the Integer default of 0.
        ''' </summary>
        Protected Overrides Function OnCAAGetToolOffset(ByRef to_out() As Double) As Integer
            to_out(0) = 0
            to_out(1) = 0
            to_out(2) = 0
        End Function

        Protected Overrides Function OnCAASetTemperature(ByVal t_in() As Double) As Integer

        End Function

        ''' <summary>
        ''' Reports 20 in each of the first three slots, with the same three-element requirement as
        ''' OnCAAGetToolOffset, and leaves the result at 0.
        ''' </summary>
        Protected Overrides Function OnCAAGetTemperature(ByRef t_out() As Double) As Integer
            t_out(0) = 20
            t_out(1) = 20
            t_out(2) = 20
        End Function

        Protected Overrides Function OnCAAFixTemperature(ByVal val As Boolean) As Integer

        End Function

        ''' <summary>
        ''' Applies no correction. pt_out is pointed at the same array as pt_in, so a later change
        ''' through either name shows in both, and rot_out is left as the caller passed it. Returns
        ''' 0 while open and throws when closed.
        ''' </summary>
        Protected Overrides Function OnCAACompensate(ByVal pt_in() As Double, ByRef pt_out() As Double, ByRef rot_out() As Double) As Integer
            Static th As Boolean
            'reentrant blocker
            If Not th Then
                Try
                    th = True
                    If IsOpen Then

                        pt_out = pt_in
                        Return 0
                    Else
                        Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 524, "Connection is closed")
                        Throw New Exception(baseId + 524, "Connection is closed", "CAAGetCorrection")
                    End If
                Catch ex As System.Exception
                    Throw ex
                Finally
                    th = False
                End Try
            Else
                Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId + 519, "Thread already in, possible recursive call")
                Throw New Exception(baseId + 519, "Thread already in, possible recursive call", "CAAGetCorrection")
            End If
        End Function

#End Region

        ''' <summary>
        ''' Fills errorString by decoding ClientOffLine's byte text for the code as ASCII; every
        ''' ErrToString call in this class relies on it for its trace and exception text.
        ''' </summary>
        Protected Overrides Sub OnErrToString(ByVal errorCode As Integer, ByRef errorString As String)
            Dim buf() As Byte = Nothing
            ClientOffLine.ErrToString(errorCode, buf)
            errorString = System.Text.UnicodeEncoding.ASCII.GetString(buf)
        End Sub
    End Class

End Namespace
