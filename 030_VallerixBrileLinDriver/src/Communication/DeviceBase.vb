' Base for the driver's device connections. Most public IDevice members take one per-instance lock
' and forward to a protected On* hook with the same signature. Each default hook throws
' NotImplementedException, so a concrete device overrides only the hooks it supports. Because
' these calls share the lock, operations from different threads run one at a time and never
' interleave on the connection. The class also caches the detected controller type: Close resets
' it, and SetPmac updates it. SetPmac raises ControllerTypeChanged only when the type actually
' differs. The lock is exposed through SyncLockObject so a caller can group several calls into one
' uninterrupted sequence.
Imports System.Collections.Generic

Imports Vallerix.Cmm.Driver.Interface.v400

Namespace Communication
  Friend MustInherit Class DeviceBase
    Implements IDevice


    ''' <summary>
    ''' Raised only from SetPmac, synchronously on the thread that calls it. If SetPmac runs inside
    ''' an On* override, handlers execute while _lockObj is still held.
    ''' </summary>
    Friend Event ControllerTypeChanged(ByVal sender As IDevice, ByVal e As EventArgs)
    ''' <summary>
    ''' Shared by every instance and evaluated once when the class is first used: the four-part
    ''' version of the assembly containing this code.
    ''' </summary>
    Public Shared version As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    ''' <summary>
    ''' A single public mutable value shared by all instances, so assigning it anywhere changes it
    ''' for every device.
    ''' </summary>
    Public Shared baseId As Integer = 3000
    Friend pmacVersion As PmacVersion
    ''' <summary>
    ''' Holds the controller type currently assumed. The constructor, Close and SetPmac all assign a
    ''' new PmacType, so this is never Nothing after construction.
    ''' </summary>
    Private _pmacType As PmacType
    Friend pmacCpuModel As String
    ''' <summary>
    ''' The one lock guarding the forwarded IDevice calls. It is private, so only this class and
    ''' code holding SyncLockObject can take it.
    ''' </summary>
    Private _lockObj As New Object

    ''' <summary>
    ''' Starts with a default PmacType so PmacType and PmacClockMultiplier can be read before any
    ''' controller has been identified.
    ''' </summary>
    Public Sub New()
      _pmacType = New PmacType
    End Sub

#Region "From IDevice"

#Region "Device handling"
    Public Function Close() As Boolean Implements IDevice.Close
      SyncLock _lockObj
        ' The type is reset before OnClose runs, so even if OnClose returns False or throws, the
        ' next connection starts from the default type. The reset bypasses SetPmac, so no
        ' ControllerTypeChanged is raised on close.
        _pmacType = New PmacType
        Return OnClose()
      End SyncLock
    End Function
    Public Function Flush() As Boolean Implements IDevice.Flush
      SyncLock _lockObj
        Return OnFlush()
      End SyncLock
    End Function
    Public Function Flush(ByVal duration As Long) As Boolean Implements IDevice.Flush
      SyncLock _lockObj
        Return OnFlush(duration)
      End SyncLock
    End Function
    ''' <summary>
    ''' Even this status query takes the lock, so it waits until any Send or transfer running on
    ''' another thread has finished.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Boolean Implements IDevice.IsOpen
      Get
        SyncLock _lockObj
          Return OnIsOpen
        End SyncLock
      End Get
    End Property
    Public Function Open() As Boolean Implements IDevice.Open
      SyncLock _lockObj
        Return OnOpen()
      End SyncLock
    End Function

#End Region

#Region "Text"
    ''' <summary>
    ''' Every Send overload runs its whole OnSend call under the lock, so a command and its response
    ''' exchange inside the override cannot be interleaved with another thread's call.
    ''' </summary>
    Public Function Send(ByVal command As String) As Boolean Implements IDevice.Send
      SyncLock _lockObj
        Return OnSend(command)
      End SyncLock
    End Function
    ''' <summary>
    ''' response is ByRef: the override writes the reply into the caller's variable, and the Boolean
    ''' result comes back separately.
    ''' </summary>
    Public Function Send(ByVal command As String, ByRef response As String) As Boolean Implements IDevice.Send
      SyncLock _lockObj
        Return OnSend(command, response)
      End SyncLock
    End Function
    Public Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean Implements IDevice.Send
      SyncLock _lockObj
        Return OnSend(command, response, timeWaitAck)
      End SyncLock
    End Function
    Public Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer) As Boolean Implements IDevice.Send
      SyncLock _lockObj
        Return OnSend(command, response, timeWaitAck, protocol)
      End SyncLock
    End Function
    Public Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer, ByVal retries As Integer) As Boolean Implements IDevice.Send
      SyncLock _lockObj
        Return OnSend(command, response, timeWaitAck, protocol, retries)
      End SyncLock
    End Function
    ''' <summary>
    ''' Overload resolution prefers an exact Integer match over widening to Long. So Send(cmd, resp,
    ''' 100) with an Integer literal lands here as a protocol, while Send(cmd, resp, 100L) reaches
    ''' the timeWaitAck overload.
    ''' </summary>
    Public Function Send(ByVal command As String, ByRef response As String, ByVal protocol As Integer) As Boolean Implements IDevice.Send
      SyncLock _lockObj
        Return OnSend(command, response, protocol)
      End SyncLock
    End Function

    Public Function SendBuffer(ByVal buffer As String) As Boolean Implements IDevice.SendBuffer
      SyncLock _lockObj
        Return OnSendBuffer(buffer)
      End SyncLock
    End Function
    Public Function SendBuffer(ByVal buffer As String, ByRef response As String) As Boolean Implements IDevice.SendBuffer
      SyncLock _lockObj
        Return OnSendBuffer(buffer, response)
      End SyncLock
    End Function

    Public Function SendRaw(ByVal command As String) As Boolean Implements IDevice.SendRaw
      SyncLock _lockObj
        Return OnSendRaw(command)
      End SyncLock
    End Function
    Public Function SendRaw(ByVal command As String, ByRef response As String) As Boolean Implements IDevice.SendRaw
      SyncLock _lockObj
        Return OnSendRaw(command, response)
      End SyncLock
    End Function
#End Region

#Region "Specialized"
    ''' <summary>
    ''' queue is ByRef, so the override may fill the given list or replace it with a new one. The
    ''' Integer result is whatever OnGetProbePoints returns.
    ''' </summary>
    Public Function GetProbePoints(ByRef queue As List(Of tProbePoint)) As Integer Implements IDevice.GetProbePoints
      SyncLock _lockObj
        Return OnGetProbePoints(queue)
      End SyncLock
    End Function
    Public Function SendMoves(ByRef queue As List(Of tMovePoint)) As Integer Implements IDevice.SendMoves
      SyncLock _lockObj
        Return OnSendMoves(queue)
      End SyncLock
    End Function

    ''' <summary>
    ''' length and maxBufSize pass through untouched; any range checking is left to
    ''' OnGetGatheredData.
    ''' </summary>
    Public Function GetGatheredData(ByRef queue As List(Of Double), ByVal length As Integer, ByVal maxBufSize As Integer) As Integer Implements IDevice.GetGatheredData
      SyncLock _lockObj
        Return OnGetGatheredData(queue, length, maxBufSize)
      End SyncLock
    End Function

#Region "Accelerations"
    ''' <summary>
    ''' The Lock* members pass pin, puk and feature values through unchanged. The ByRef ones let the
    ''' override hand a value back in the argument alongside the Boolean result.
    ''' </summary>
    Public Function LockSetPin(ByRef pin As Integer) As Boolean Implements IDevice.LockSetPin
      SyncLock _lockObj
        Return OnLockSetPin(pin)
      End SyncLock
    End Function
    Public Function LockUsePin(ByVal pin As Integer) As Boolean Implements IDevice.LockUsePin
      SyncLock _lockObj
        Return OnLockUsePin(pin)
      End SyncLock
    End Function
    Public Function LockLock(ByRef puk As Integer) As Boolean Implements IDevice.LockLock
      SyncLock _lockObj
        Return OnLockLock(puk)
      End SyncLock
    End Function
    Public Function LockUnlock(ByVal puk As Integer) As Boolean Implements IDevice.LockUnlock
      SyncLock _lockObj
        Return OnLockUnlock(puk)
      End SyncLock
    End Function
    Public Function LockStatus(ByRef status As Integer) As Boolean Implements IDevice.LockStatus
      SyncLock _lockObj
        Return OnLockStatus(status)
      End SyncLock
    End Function
    Public Function LockGetFeatures(ByRef fea As Integer) As Boolean Implements IDevice.LockGetFeatures
      SyncLock _lockObj
        Return OnLockGetFeatures(fea)
      End SyncLock
    End Function
    Public Function LockSetFeatures(ByVal fea As Integer) As Boolean Implements IDevice.LockSetFeatures
      SyncLock _lockObj
        Return OnLockSetFeatures(fea)
      End SyncLock
    End Function
    ''' <summary>
    ''' The CAA* members return Integer codes produced by their overrides, unlike the
    ''' Boolean-returning Lock* members.
    ''' </summary>
    Public Function CAASetConfig(ByVal config() As Byte, ByVal data() As Byte) As Integer Implements IDevice.CAASetConfig
      SyncLock _lockObj
        Return OnCAASetConfig(config, data)
      End SyncLock
    End Function
    Public Function CAAStatus() As Integer Implements IDevice.CAAStatus
      SyncLock _lockObj
        Return OnCAAStatus()
      End SyncLock
    End Function
    Public Function CAASetToolOffset(ByVal to_in() As Double) As Integer Implements IDevice.CAASetToolOffset
      SyncLock _lockObj
        Return OnCAASetToolOffset(to_in)
      End SyncLock
    End Function
    Public Function CAAGetToolOffset(ByRef to_out() As Double) As Integer Implements IDevice.CAAGetToolOffset
      SyncLock _lockObj
        Return OnCAAGetToolOffset(to_out)
      End SyncLock
    End Function
    Public Function CAASetTemperature(ByVal t_in() As Double) As Integer Implements IDevice.CAASetTemperature
      SyncLock _lockObj
        Return OnCAASetTemperature(t_in)
      End SyncLock
    End Function
    Public Function CAAGetTemperature(ByRef t_out() As Double) As Integer Implements IDevice.CAAGetTemperature
      SyncLock _lockObj
        Return OnCAAGetTemperature(t_out)
      End SyncLock
    End Function
    Public Function CAAFixTemperature(ByVal b_in As Boolean) As Integer Implements IDevice.CAAFixTemperature
      SyncLock _lockObj
        Return OnCAAFixTemperature(b_in)
      End SyncLock
    End Function
    ''' <summary>
    ''' pt_out and rot_out are ByRef, so the override can allocate and return new arrays.
    ''' OnCAADeCompensate takes the same three arguments.
    ''' </summary>
    Public Function CAACompensate(ByVal pt_in() As Double, ByRef pt_out() As Double, ByRef rot_out() As Double) As Integer Implements IDevice.CAACompensate
      SyncLock _lockObj
        Return OnCAACompensate(pt_in, pt_out, rot_out)
      End SyncLock
    End Function
    Public Function CAADeCompensate(ByVal pt_in() As Double, ByRef pt_out() As Double, ByRef rot_out() As Double) As Integer Implements IDevice.CAADeCompensate
      SyncLock _lockObj
        Return OnCAADeCompensate(pt_in, pt_out, rot_out)
      End SyncLock
    End Function
    ''' <summary>
    ''' A Sub whose text comes back through errorString. It holds the lock like the other calls, so
    ''' converting a code waits behind a running command.
    ''' </summary>
    Public Sub ErrToString(ByVal errorCode As Integer, ByRef errorString As String) Implements IDevice.ErrToString
      SyncLock _lockObj
        OnErrToString(errorCode, errorString)
      End SyncLock
    End Sub
    Public Function CAAGetConfigEnable(ByRef config_out() As Integer) As Integer Implements IDevice.CAAGetConfigEnable
      SyncLock _lockObj
        Return OnCAAGetConfigEnable(config_out)
      End SyncLock
    End Function
    Public Function CAAGetXpanCoeffs(ByRef xp_out() As Double) As Integer Implements IDevice.CAAGetXpanCoeffs
      SyncLock _lockObj
        Return OnCAAGetXpanCoeffs(xp_out)
      End SyncLock
    End Function
    Public Function CAASetConfigEnable(ByVal config_in() As Integer) As Integer Implements IDevice.CAASetConfigEnable
      SyncLock _lockObj
        Return OnCAASetConfigEnable(config_in)
      End SyncLock
    End Function
    Public Function CAASetXpanCoeffs(ByVal xp_in() As Double) As Integer Implements IDevice.CAASetXpanCoeffs
      SyncLock _lockObj
        Return OnCAASetXpanCoeffs(xp_in)
      End SyncLock
    End Function
#End Region

#Region "Steel Belt"
    Public Function SetServiceProtection(ByVal cfg As Integer) As Integer Implements IDevice.SetServiceProtection
      SyncLock _lockObj
        Return OnSetServiceProtection(cfg)
      End SyncLock
    End Function
    ''' <summary>
    ''' cfg is ByRef so the override returns the current setting in it, while the Integer result is
    ''' passed back separately.
    ''' </summary>
    Public Function GetServiceProtection(ByRef cfg As Integer) As Integer Implements IDevice.GetServiceProtection
      SyncLock _lockObj
        Return OnGetServiceProtection(cfg)
      End SyncLock
    End Function
#End Region

#End Region

#End Region

#Region "OnMethods from IDevice"

#Region "Device handling"
    ''' <summary>
    ''' Default hooks. Calling a public member whose hook is not overridden throws
    ''' NotImplementedException through the wrapper, and SyncLock releases _lockObj as the exception
    ''' leaves the block.
    ''' </summary>
    Protected Overridable Function OnClose() As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnFlush() As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnFlush(ByVal duration As Long) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable ReadOnly Property OnIsOpen() As Boolean
      Get
        Throw New NotImplementedException
      End Get
    End Property
    Protected Overridable Function OnOpen() As Boolean
      Throw New NotImplementedException
    End Function

#End Region

#Region "Text"
    Protected Overridable Function OnSend(ByVal command As String) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnSend(ByVal command As String, ByRef response As String) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnSend(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer, ByVal retries As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnSend(ByVal command As String, ByRef response As String, ByVal protocol As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    ''' <summary>
    ''' MustOverride, so every concrete device must describe itself. It is not guarded by the lock.
    ''' </summary>
    Public MustOverride Overrides Function ToString() As String Implements IDevice.ToString
    ''' <summary>
    ''' Type and the two buffer sizes are public overridables rather than hooks. They are read
    ''' without the lock and throw until a derived class overrides them.
    ''' </summary>
    Public Overridable ReadOnly Property Type() As Integer Implements IDevice.Type
      Get
        Throw New NotImplementedException
      End Get
    End Property

    Public Overridable ReadOnly Property ReadBufferSize() As Integer Implements IDevice.ReadBufferSize
      Get
        Throw New NotImplementedException
      End Get
    End Property
    Public Overridable ReadOnly Property WriteBufferSize() As Integer Implements IDevice.WriteBufferSize
      Get
        Throw New NotImplementedException
      End Get
    End Property

    Protected Overridable Function OnSendBuffer(ByVal buffer As String) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnSendBuffer(ByVal buffer As String, ByRef response As String) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnSendRaw(ByVal command As String) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnSendRaw(ByVal command As String, ByRef response As String) As Boolean
      Throw New NotImplementedException
    End Function
#End Region

#Region "Specialized"
    ''' <summary>
    ''' These hooks mirror the public signatures exactly, ByRef included, so an override's
    ''' assignment to queue reaches the original caller.
    ''' </summary>
    Protected Overridable Function OnGetProbePoints(ByRef queue As List(Of tProbePoint)) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnSendMoves(ByRef queue As List(Of tMovePoint)) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnGetGatheredData(ByRef queue As List(Of Double), ByVal length As Integer, ByVal maxBufSize As Integer) As Integer
      Throw New NotImplementedException
    End Function

#Region "Accelerations"
    Protected Overridable Function OnLockSetPin(ByRef pin As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnLockUsePin(ByVal pin As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnLockLock(ByRef puk As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnLockUnlock(ByVal puk As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnLockStatus(ByRef status As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnLockGetFeatures(ByRef fea As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnLockSetFeatures(ByVal fea As Integer) As Boolean
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAASetConfig(ByVal config() As Byte, ByVal data() As Byte) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAAStatus() As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAASetToolOffset(ByVal to_in() As Double) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAAGetToolOffset(ByRef to_out() As Double) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAASetTemperature(ByVal t_in() As Double) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAAGetTemperature(ByRef t_out() As Double) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAAFixTemperature(ByVal b_in As Boolean) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAACompensate(ByVal pt_in() As Double, ByRef pt_out() As Double, ByRef rot_out() As Double) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAADeCompensate(ByVal pt_in() As Double, ByRef pt_out() As Double, ByRef rot_out() As Double) As Integer
      Throw New NotImplementedException
    End Function
    ''' <summary>
    ''' The only hook that is a Sub; an override reports its result solely through errorString.
    ''' </summary>
    Protected Overridable Sub OnErrToString(ByVal errorCode As Integer, ByRef errorString As String)
      Throw New NotImplementedException
    End Sub
    Protected Overridable Function OnCAAGetConfigEnable(ByRef config_out() As Integer) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAAGetXpanCoeffs(ByRef xp_out() As Double) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAASetConfigEnable(ByVal config_in() As Integer) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnCAASetXpanCoeffs(ByVal xp_in() As Double) As Integer
      Throw New NotImplementedException
    End Function
#End Region '(Accelerations)

#Region "Steel Belt"
    ''' <summary>
    ''' cfg is passed by value here, so only the Integer result reports back to the caller.
    ''' </summary>
    Protected Overridable Function OnSetServiceProtection(ByVal cfg As Integer) As Integer
      Throw New NotImplementedException
    End Function
    Protected Overridable Function OnGetServiceProtection(ByRef cfg As Integer) As Integer
      Throw New NotImplementedException
    End Function
#End Region '(Steel belt)

#End Region '(Specialized)

#End Region

#Region "Pmac SpecificType"
    ''' <summary>
    ''' Reads the cached type without taking _lockObj. A read racing with Close or SetPmac sees
    ''' either the old or the new PmacType object, never Nothing.
    ''' </summary>
    Friend ReadOnly Property PmacType() As PmacTypes
      Get
        Return _pmacType.Type
      End Get
    End Property
    ''' <summary>
    ''' Comes from the same cached object as PmacType, so both reflect whichever type was stored
    ''' last.
    ''' </summary>
    Friend ReadOnly Property PmacClockMultiplier() As Short
      Get
        Return _pmacType.ClockMultiplier
      End Get
    End Property
    ''' <summary>
    ''' Parses the controller's type string and replaces the cache only when the parsed Type
    ''' differs. A string giving the same Type leaves the old object in place, even if its other
    ''' values, such as ClockMultiplier, would differ.
    ''' </summary>
    Protected Sub SetPmac(ByVal type As String)
      Dim newType As New PmacType(type)
      If newType.Type <> _pmacType.Type Then
        _pmacType = newType

        ' Raised after the new type is stored, so handlers reading PmacType already see the new
        ' value.
        RaiseEvent ControllerTypeChanged(Me, New EventArgs)
      End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns the object every locked member uses. Because SyncLock is reentrant for the owning
    ''' thread, a caller holding it can still call Send and the others, while other threads stay
    ''' blocked until it is released.
    ''' </summary>
    Public ReadOnly Property SyncLockObject() As Object Implements IDevice.SyncLockObject
      Get
        Return _lockObj
      End Get
    End Property
  End Class
End Namespace
