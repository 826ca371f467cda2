Imports System.IO.Ports
Imports Vallerix.Diagnostics

Namespace Communication
    ''' <summary>
    ''' Base class to handle basic RS232 functions, that is an implementation with events.
    ''' </summary>
    Friend Class Rs232Event

#Region "Members"

        ''' <summary>
        ''' Reassigned by MsCommOpen. WithEvents keeps pMsComm_DataReceived attached to whichever
        ''' instance is current.
        ''' </summary>
        Private WithEvents pMsComm As New SerialPort
        ''' <summary>
        ''' Non-generic queue with initial capacity 1000 that grows beyond it. It is shared between
        ''' the DataReceived thread and readers, and every access goes through SyncRoot. Only Byte
        ''' values are enqueued, which MSCommInput relies on when it unboxes with For Each b As
        ''' Byte.
        ''' </summary>
        Private pMsCommInputBuffer As New Queue(1000)

#End Region

#Region "Port"

        ''' <summary>
        ''' Indicates if COM port is open.
        ''' </summary>
        ''' <value>Boolean</value>
        Public ReadOnly Property IsPortOpen() As Boolean
            Get
                Return pMsComm.IsOpen()
            End Get
        End Property

        ''' <summary>
        ''' Opens SerialPort object with given settings, event enabled.
        ''' </summary>
        ''' <param name="portName">Port name</param>
        ''' <param name="baudrate">port speed (baudrate)</param>
        Protected Sub MsCommOpen(ByVal portName As String, ByVal baudrate As String, ByVal parity As Parity, ByVal dataBits As Integer, ByVal stopBits As StopBits, ByVal handshake As System.IO.Ports.Handshake, ByVal encoding As Text.Encoding, ByVal dtrEnable As Boolean)
            If (pMsComm.IsOpen()) Then
                pMsComm.Close()
            End If
            ' baudrate is a String and is converted implicitly to Integer here, so a non-numeric
            ' value throws InvalidCastException before the port is created.
            pMsComm = New SerialPort(portName, baudrate, parity, dataBits, stopBits)
            ' Fixed 500 ms timeouts. Unlike Rs232, they are not taken from settings.
            pMsComm.ReadTimeout = 500
            pMsComm.WriteTimeout = 500
            pMsComm.Handshake = handshake
            pMsComm.Encoding = encoding
            pMsComm.DtrEnable = dtrEnable
            pMsComm.ReceivedBytesThreshold = 1
            pMsComm.Open()
        End Sub

#End Region

#Region "Input"

        ''' <summary>
        ''' Returns the number of bytes in the read buffer.
        ''' </summary>
        ''' <returns>Number of bytes.</returns>
        Protected ReadOnly Property MsCommBytesToRead() As Integer
            Get
                ' The Synchronized wrapper locks the same SyncRoot as the handler and MSCommInput,
                ' so Count is read consistently with them.
                Return Queue.Synchronized(pMsCommInputBuffer).Count
            End Get
        End Property
        ''' <summary>
        ''' Reads all immediately available bytes from existing input buffer.
        ''' </summary>
        ''' <returns>Byte array of available bytes</returns>
        ''' <remarks>Buffer is empty if function returns</remarks>
        Protected ReadOnly Property MSCommInput() As Byte()
            Get
                Try
                    Dim response() As Byte = Nothing
                    Dim counter As Integer

                    ' Copy and Clear happen under one lock, so no byte enqueued by the handler can
                    ' arrive between them and be lost.
                    SyncLock pMsCommInputBuffer.SyncRoot

                        ' Returns Nothing rather than an empty array when nothing is queued, so
                        ' callers must check for Nothing.
                        If (pMsCommInputBuffer.Count > 0) Then
                            ' Upper bound is Count - 1, so 3 queued bytes give response(0) to
                            ' response(2).
                            ReDim response(pMsCommInputBuffer.Count - 1)
                            ' Queue enumeration runs from oldest to newest, so bytes keep their
                            ' arrival order.
                            For Each b As Byte In pMsCommInputBuffer
                                response(counter) = b
                                counter += 1
                            Next
                            pMsCommInputBuffer.Clear()
                        End If

                    End SyncLock

                    Return response
                Catch ex As Exception
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 5, ex)
                    ' Unlike Rs232, read errors are traced and reported as Nothing instead of
                    ' being thrown.
                    Return Nothing
                End Try
            End Get
        End Property

#End Region

#Region "Output"

        ''' <summary>
        ''' Writes string to output buffer.
        ''' </summary>
        Protected WriteOnly Property MSCommOutput() As String
            Set(ByVal value As String)
                Try
                    ' Write failures, including WriteTimeout after 500 ms, are traced and not
                    ' rethrown, so the setter never reports failure to its caller.
                    pMsComm.Write(value)
                    ' The traced bytes are the ASCII form of value, which can differ from what the
                    ' port's Encoding actually sent.
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Verbose, Controller.baseId + 3, Text.Encoding.ASCII.GetBytes(value))
                Catch ex As Exception
                    Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 4, ex)
                End Try
            End Set
        End Property

#End Region

#Region "Close"

        ''' <summary>
        ''' Closes RS232 port.
        ''' </summary>
        Protected Sub MsCommClose()
            ' No Nothing check is needed here, because this class never sets pMsComm to Nothing.
            If pMsComm.IsOpen Then
                pMsComm.Close()
            End If
        End Sub

#End Region

#Region "EventHandling"

        ''' <summary>
        ''' Handles the rs232 ports SerialDataReceived event and reads data from serial port and enqueues it.
        ''' </summary>
        Private Sub pMsComm_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles pMsComm.DataReceived
            ' SerialPort raises DataReceived on a secondary thread. Exceptions are caught so none
            ' escapes on that thread.
            Try
                Dim input As Byte

                SyncLock pMsCommInputBuffer.SyncRoot
                    ' ReadByte runs inside the lock. It can block up to ReadTimeout (500 ms), and
                    ' MSCommInput and MsCommBytesToRead wait for that time too.
                    Do
                        input = pMsComm.ReadByte()
                        pMsCommInputBuffer.Enqueue(input)
                        Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Verbose, Controller.baseId + 1, input)
                    Loop While pMsComm.BytesToRead > 0
                End SyncLock
            Catch ex As Exception
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 2, ex)
            End Try
        End Sub

#End Region
    End Class
End Namespace
