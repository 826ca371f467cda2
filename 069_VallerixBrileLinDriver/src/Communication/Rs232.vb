' Wraps System.IO.Ports.SerialPort for the driver's serial devices in two ways. Rs232 is a base
' class. Derived devices call MsCommOpen first, then exchange text through MSCommOutput and
' MSCommInput, and finish with MsCommClose, with PortOpened and PortClosed as notification hooks.
' Rs232Event instead collects incoming bytes itself: its DataReceived handler queues every byte
' and MSCommInput drains the queue. Both the handler and MSCommInput lock the queue's SyncRoot, so
' a read never sees half a burst.
Imports System.IO.Ports
Imports System.Text
Imports Vallerix.Diagnostics

Namespace Vallerix.BrileLin.Driver.Communication

  Friend MustInherit Class Rs232

    Inherits DeviceBase

#Region " Attributes "

    Protected pMsComm As New SerialPort
    ''' <summary>
    ''' Field initialisers run inside the constructor, so this is the managed ID of the thread that
    ''' created the instance.
    ''' </summary>
    Protected pThreadID As Integer = Threading.Thread.CurrentThread.ManagedThreadId

#End Region

#Region " Public Properties "

#Region " Get Only "

    Public ReadOnly Property IsPortOpen() As Boolean
      Get
        Return pMsComm.IsOpen
      End Get
    End Property

#End Region

#End Region

#Region " Protected Method Declarations "

    ''' <summary>
    ''' Called after a successful open with the text "name,baud", e.g. "COM1,38400"; it is empty
    ''' here, so overriding it is optional.
    ''' </summary>
    Protected Overridable Sub PortOpened(ByVal settings As String)
    End Sub

    Protected Overridable Sub PortClosed()
    End Sub

#End Region

#Region " Protected Methods "

    Protected Sub MsCommOpen(ByVal settings As Rs232Settings, ByVal parity As Parity, _
                             ByVal dataBits As Integer, ByVal stopBits As StopBits, _
                             ByVal handshake As Handshake, ByVal encoding As Encoding, _
                             ByVal dtrEnable As Boolean, _
                             ByVal rtsEnable As Boolean)

      ' Any earlier port is closed and dropped, so reopening with new settings always starts from
      ' a fresh SerialPort.
      If pMsComm.IsOpen Then pMsComm.Close()
      pMsComm = Nothing
      GC.Collect()
      pMsComm = New SerialPort(settings.PortName, settings.Baudrate, parity, dataBits, stopBits)
      pMsComm.ReadTimeout = settings.ReadTimeout
      pMsComm.WriteTimeout = settings.WriteTimeout
      pMsComm.Handshake = handshake
      pMsComm.Encoding = encoding
      pMsComm.DtrEnable = dtrEnable
      pMsComm.RtsEnable = rtsEnable
      ' A threshold of 1 makes the port raise DataReceived as soon as a single byte is waiting.
      pMsComm.ReceivedBytesThreshold = 1
      ' Buffer sizes have to be set before Open, because SerialPort rejects changes to them while
      ' the port is open.
      pMsComm.ReadBufferSize = settings.ReadBufferSize
      pMsComm.WriteBufferSize = settings.WriteBufferSize

      ' Open throws if the port cannot be opened, so PortOpened is reached only on success.
      pMsComm.Open()
      If pMsComm.IsOpen Then PortOpened(pMsComm.PortName & "," & pMsComm.BaudRate)

    End Sub

    Protected Function MsCommBytesToRead() As Integer
      Return pMsComm.BytesToRead
    End Function

    ''' <summary>
    ''' ReadExisting returns whatever is already buffered without waiting. The text is turned into
    ''' ASCII bytes, so any character above 127 becomes '?'. A failure is traced and then rethrown
    ''' wrapped, with any text read so far in the context string.
    ''' </summary>
    Protected Function MSCommInput() As Byte()
      Dim response As String = Nothing
      Try
        response = pMsComm.ReadExisting()
        Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Verbose, Controller.baseId + 1, response)
        Return System.Text.ASCIIEncoding.ASCII.GetBytes(response)
      Catch ex As System.Exception
        Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 2, ex)
        Throw New Exception(Controller.baseId + 6, "MSCommInput error, see innerException for details.", "MSCommInput()" & response, ex)
      End Try
    End Function

    ''' <summary>
    ''' The string is written in the port's Encoding. The verbose trace comes after the write, so a
    ''' failing write is logged only as an error before being rethrown wrapped.
    ''' </summary>
    Protected Sub MSCommOutput(ByVal value As String)
      Try
        pMsComm.Write(value)
        Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Verbose, Controller.baseId + 3, value)
      Catch ex As System.Exception
        Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 4, ex)
        Throw New Exception(Controller.baseId + 7, "MSCommOutput error, see innerException for details.", "MSCommOutput(" & value & ")", ex)
      End Try
    End Sub

    ''' <summary>
    ''' PortClosed fires only when a port was actually open, so a second close sends no second
    ''' notification.
    ''' </summary>
    Protected Sub MsCommClose()
      If pMsComm.IsOpen Then
        pMsComm.Close()
        PortClosed()
      End If
    End Sub

#End Region

  End Class

  Friend Class Rs232Event

#Region " Attributes "

    Private WithEvents pMsComm As New SerialPort
    ''' <summary>
    ''' 1000 is only the initial capacity; the Queue grows beyond it as bytes arrive.
    ''' </summary>
    Private pMsCommInputBuffer As New Queue(1000)

#End Region

#Region " Public Properties "

#Region " Get Only "

    Public ReadOnly Property IsPortOpen() As Boolean
      Get
        Return pMsComm.IsOpen
      End Get
    End Property

#End Region

#End Region

    ''' <summary>
    ''' Unlike Rs232.MsCommOpen, the timeouts are fixed at 500 ms and the buffer sizes keep their
    ''' SerialPort defaults. baudrate is converted to Integer when the port is created, so a
    ''' non-numeric string throws here. Assigning the WithEvents field moves the DataReceived
    ''' handler over to the new port.
    ''' </summary>
    Protected Sub MsCommOpen(ByVal portName As String, ByVal baudrate As String, _
                             ByVal parity As Parity, ByVal dataBits As Integer, _
                             ByVal stopBits As StopBits, ByVal handshake As Handshake, _
                             ByVal encoding As Encoding, ByVal dtrEnable As Boolean)

      If pMsComm.IsOpen Then pMsComm.Close()

      pMsComm = New SerialPort(portName, baudrate, parity, dataBits, stopBits)
      pMsComm.ReadTimeout = 500
      pMsComm.WriteTimeout = 500

      pMsComm.Handshake = handshake
      pMsComm.Encoding = encoding
      pMsComm.DtrEnable = dtrEnable
      pMsComm.ReceivedBytesThreshold = 1

      pMsComm.Open()

    End Sub

    Protected ReadOnly Property MsCommBytesToRead() As Integer
      Get
        ' Counts bytes already moved into the queue, not bytes still waiting in the driver; the
        ' Synchronized wrapper locks the same SyncRoot as the handler.
        Return Queue.Synchronized(pMsCommInputBuffer).Count
      End Get
    End Property

    Protected ReadOnly Property MSCommInput() As Byte()
      Get
        Try
          Dim i As Integer
          Dim b As Byte
          Dim s() As Byte
          SyncLock pMsCommInputBuffer.SyncRoot
            If pMsCommInputBuffer.Count > 0 Then
              ' For example, three queued bytes give ReDim s(2), a three-element array in arrival
              ' order, after which the queue is emptied. When the queue is empty, s is never
              ' assigned and Nothing is returned, the same as after an error.
              ReDim s(pMsCommInputBuffer.Count - 1)
              For Each b In pMsCommInputBuffer
                s(i) = b
                i += 1
              Next
              pMsCommInputBuffer.Clear()
            End If
          End SyncLock
          Return s
        Catch ex As System.Exception
          Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 5, ex)
          Return Nothing
        End Try
      End Get
    End Property

    ''' <summary>
    ''' Write errors are traced and absorbed here rather than rethrown, unlike Rs232.MSCommOutput.
    ''' </summary>
    Protected WriteOnly Property MSCommOutput() As String
      Set(ByVal value As String)
        Try
          pMsComm.Write(value)
          Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Verbose, Controller.baseId + 3, System.Text.ASCIIEncoding.ASCII.GetBytes(value))
        Catch ex As System.Exception
          Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 4, ex)
        End Try
      End Set
    End Property

    Protected Sub MsCommClose()
      If pMsComm.IsOpen Then pMsComm.Close()
    End Sub

#Region " Event Procedures "

    ''' <summary>
    ''' SerialPort raises this event on a secondary thread, so the queue lock is what keeps it apart
    ''' from MSCommInput.
    ''' </summary>
    Private Sub pMsComm_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles pMsComm.DataReceived
      Try
        Dim b As Byte
        SyncLock pMsCommInputBuffer.SyncRoot
          ' The loop always reads at least one byte and then continues while more are waiting, so
          ' a whole burst is queued under one hold of the lock. If no byte is there, ReadByte
          ' waits up to the 500 ms ReadTimeout, and the resulting TimeoutException is traced.
          Do
            b = pMsComm.ReadByte
            pMsCommInputBuffer.Enqueue(b)
            Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Verbose, Controller.baseId + 1, b)
          Loop While pMsComm.BytesToRead > 0
        End SyncLock
      Catch ex As System.Exception
        Trace.TraceData(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 2, ex)
      End Try
    End Sub

#End Region

  End Class

End Namespace
