Imports System.IO.Ports
Imports Vallerix.Diagnostics

Namespace Communication
    ''' <summary>
    ''' Base class to handle basic RS232 functions, that is a blocking implementation.
    ''' </summary>
    ''' <remarks>Raise an error if error occures.</remarks>
    Friend MustInherit Class Rs232
        Inherits DeviceBase

#Region "Members"

        ''' <summary>
        ''' Reassigned by MsCommOpen. Because the field is WithEvents, any Handles clauses on it
        ''' follow the new SerialPort instance.
        ''' </summary>
        Protected WithEvents pMsComm As New SerialPort
        ''' <summary>
        ''' A field initializer runs during construction, so this records the thread that created
        ''' the object, not the thread that later calls its methods.
        ''' </summary>
        Protected pThreadID As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId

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
        ''' <param name="settings">Port settings</param>
        ''' <param name="encoding">Encoding to be used</param>
        Protected Sub MsCommOpen(ByVal settings As Global.Vallerix.Cmm.Server.Interface.Properties.Base.Rs232.Rs232, ByVal encoding As Text.Encoding)
            ' The existing port is closed first so that the same COM port name can be opened again
            ' by the new instance, since an open serial port holds the OS handle.
            If (pMsComm.IsOpen) Then
                pMsComm.Close()
            End If
            pMsComm = Nothing
            GC.Collect()
            ' The constructor only stores settings and does not open the port. If it throws,
            ' pMsComm stays Nothing, which is why MsCommClose checks for Nothing.
            pMsComm = New SerialPort(settings.Port, settings.Baudrate, settings.Parity, settings.Databits, settings.StopBits)
            ' SerialPort timeouts are in milliseconds. Read and write calls that exceed them throw
            ' TimeoutException.
            pMsComm.ReadTimeout = settings.ReadTimeout
            pMsComm.WriteTimeout = settings.WriteTimeout
            pMsComm.Handshake = settings.Handshake
            pMsComm.Encoding = encoding
            pMsComm.DtrEnable = settings.DtrEnable
            pMsComm.RtsEnable = settings.RtsEnable
            ' A threshold of 1 raises DataReceived as soon as one byte is buffered.
            pMsComm.ReceivedBytesThreshold = 1
            ' Buffer sizes must be set before Open, because SerialPort rejects changing them while
            ' the port is open.
            pMsComm.ReadBufferSize = settings.ReadBufferSize
            pMsComm.WriteBufferSize = settings.WriteBufferSize
            ' Open throws if the port does not exist or is already in use, and in that case
            ' PortOpened is not called.
            pMsComm.Open()
            If pMsComm.IsOpen Then
                ' The hook receives name and baud joined by a comma, e.g. "COM3,9600".
                PortOpened(pMsComm.PortName & "," & pMsComm.BaudRate)
            End If
        End Sub
        ''' <summary>
        ''' No-op by default. Derived classes override it to react to a successful open.
        ''' </summary>
        Protected Overridable Sub PortOpened(ByVal settings As String)
        End Sub

#End Region

#Region "Input"

        ''' <summary>
        ''' Returns the number of bytes in the read buffer.
        ''' </summary>
        ''' <returns>Number of bytes.</returns>
        Protected Function MsCommBytesToRead() As Integer
            Return pMsComm.BytesToRead
        End Function

        ''' <summary>
        ''' Reads all immediately available bytes from existing input buffer.
        ''' </summary>
        ''' <returns>Byte array of available bytes</returns>
        ''' <remarks>Buffer is empty if function returns</remarks>
        Protected Function MSCommInput() As Byte()
            ' Declared outside the Try so the error text can include whatever was read. If
            ' ReadExisting itself throws, it stays Nothing and the context reads just
            ' "MSCommInput()".
            Dim temp As String = Nothing
            Try
                ' ReadExisting decodes with the port's Encoding, and the result is re-encoded as
                ' ASCII below. Any character above 127 therefore comes back as byte 63 ('?'), e.g.
                ' a received 0xE9 that the port encoding maps to 'é'.
                temp = pMsComm.ReadExisting
                ' Trace IDs used in this class: baseId+1 input data, +2 input error, +3 output
                ' data, +4 output error. The thrown exceptions use +6 for input and +7 for output.
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Verbose, Controller.baseId + 1, temp)
                Return Text.Encoding.ASCII.GetBytes(temp)
            Catch ex As Exception
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 2, ex)
                Throw New Exception(Controller.baseId + 6, "MSCommInput error, see innerException for details.", "MSCommInput()" & temp, ex)
            End Try
        End Function

#End Region

#Region "Output"

        ''' <summary>
        ''' Writes string to output buffer.
        ''' </summary>
        ''' <param name="value">String to be output.</param>
        Protected Sub MSCommOutput(ByVal value As String)
            Try
                ' Write encodes with the port's Encoding and blocks up to WriteTimeout. A
                ' TimeoutException is traced and rethrown wrapped, with the original as inner
                ' exception.
                pMsComm.Write(value)
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Verbose, Controller.baseId + 3, value)
            Catch ex As Exception
                Trace.TraceData(Me.GetType().FullName, Controller.version, TraceEventType.Error, Controller.baseId + 4, ex)
                Throw New Exception(Controller.baseId + 7, "MSCommOutput error, see innerException for details.", "MSCommOutput(" & value & ")", ex)
            End Try
        End Sub

#End Region

#Region "Event"

        Protected Property MsCommEventEnabled() As Boolean
            Get
                ' The enabled state is read back from ReceivedBytesThreshold rather than kept in a
                ' separate flag. SerialPort takes no threshold below 1, so a threshold that no
                ' buffer reaches turns DataReceived off.
                If (pMsComm.ReceivedBytesThreshold = Integer.MaxValue) Then
                    Return False
                Else
                    Return True
                End If
            End Get
            Set(ByVal Value As Boolean)
                If Value Then
                    pMsComm.ReceivedBytesThreshold = 1
                Else
                    pMsComm.ReceivedBytesThreshold = Integer.MaxValue
                End If
            End Set
        End Property
#End Region

#Region "Close"

        ''' <summary>
        ''' Closes RS232 port.
        ''' </summary>
        Protected Sub MsCommClose()
            If pMsComm IsNot Nothing Then
                If pMsComm.IsOpen Then
                    pMsComm.Close()
                    ' Only called when the port was actually open, so a second MsCommClose does
                    ' not raise the hook again.
                    PortClosed()
                End If
            End If
        End Sub
        Protected Overridable Sub PortClosed()
        End Sub
#End Region

    End Class
End Namespace
