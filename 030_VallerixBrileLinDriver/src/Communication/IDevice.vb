' Declares the contract for a connection to the controller, carrying text commands, probe points,
' moves, gathered samples, lock settings and CAA compensation data. Commands go out as strings.
' Replies, lists and arrays come back through ByRef parameters, while a Boolean or Integer return
' reports the outcome. Open, Flush and Close manage the link, and SyncLockObject gives callers one
' shared object to lock around their exchanges.
Imports System
Imports System.Collections.Generic
Imports Vallerix.Cmm.Driver.Interface.v400


Namespace Communication

    Public Interface IDevice

        ReadOnly Property IsOpen() As Boolean
        ReadOnly Property Type As Integer
        ReadOnly Property ReadBufferSize() As Integer
        ReadOnly Property WriteBufferSize() As Integer
        ''' <summary>
        ''' Callers can SyncLock on this object to keep a command and its reply together when
        ''' several threads share one device.
        ''' </summary>
        ReadOnly Property SyncLockObject As Object

        Function Open() As Boolean
        Function Send(ByVal command As String) As Boolean
        Function Send(ByVal command As String, ByRef response As String) As Boolean
        Function Send(ByVal command As String, ByRef response As String, ByVal protocol As Integer) As Boolean
        ''' <summary>
        ''' This overload and the one above differ only in Integer protocol versus Long timeWaitAck.
        ''' Send(cmd, resp, 5) therefore binds to the protocol overload, so pass 5L or a Long
        ''' variable to set the ack wait instead.
        ''' </summary>
        Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
        Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer) As Boolean
        Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Integer, ByVal retries As Integer) As Boolean
        Function SendRaw(ByVal command As String) As Boolean
        Function SendRaw(ByVal command As String, ByRef response As String) As Boolean
        Function SendBuffer(ByVal buffer As String) As Boolean
        Function SendBuffer(ByVal buffer As String, ByRef response As String) As Boolean

        'Probe points and moves
        Function GetProbePoints(ByRef queue As List(Of tProbePoint)) As Integer
        ''' <summary>
        ''' The lists are passed ByRef, so an implementation may hand back a different list object;
        ''' the meaning of the Integer result is set by the implementation.
        ''' </summary>
        Function SendMoves(ByRef queue As List(Of tMovePoint)) As Integer

        'PMAC Data Gathering
        Function GetGatheredData(ByRef queue As List(Of Double), ByVal length As Integer, ByVal maxBufSize As Integer) As Integer

        Function Flush() As Boolean
        Function Flush(ByVal duration As Long) As Boolean
        Function Close() As Boolean

        Function ToString() As String

        'Lock-Control interface
        Function LockSetPin(ByRef pin As Integer) As Boolean
        ''' <summary>
        ''' LockSetPin returns its pin through ByRef, whereas this method and LockUnlock take their
        ''' value ByVal.
        ''' </summary>
        Function LockUsePin(ByVal pin As Integer) As Boolean
        Function LockLock(ByRef puk As Integer) As Boolean
        Function LockUnlock(ByVal puk As Integer) As Boolean
        Function LockStatus(ByRef status As Integer) As Boolean
        Function LockGetFeatures(ByRef fea As Integer) As Boolean
        Function LockSetFeatures(ByVal fea As Integer) As Boolean

        'CAA Interface
        Function CAASetConfig(ByVal config As Byte(), ByVal data As Byte()) As Integer
        Function CAAStatus() As Integer
        Function CAASetToolOffset(ByVal to_in As Double()) As Integer
        ''' <summary>
        ''' Get methods take their arrays ByRef so the implementation can supply a new array; Set
        ''' methods pass theirs ByVal.
        ''' </summary>
        Function CAAGetToolOffset(ByRef to_out As Double()) As Integer
        Function CAASetTemperature(ByVal t_in As Double()) As Integer
        Function CAAGetTemperature(ByRef t_out As Double()) As Integer
        Function CAAFixTemperature(ByVal b_in As Boolean) As Integer
        ''' <summary>
        ''' Returns both the compensated point and a rotation, each through its own ByRef array.
        ''' </summary>
        Function CAACompensate(ByVal pt_in As Double(), ByRef pt_out As Double(), ByRef rot_out As Double()) As Integer
        Function CAADeCompensate(ByVal pt_in As Double(), ByRef pt_out As Double(), ByRef rot_out As Double()) As Integer
        Function CAASetXpanCoeffs(ByVal xp_in As Double()) As Integer
        Function CAAGetXpanCoeffs(ByRef xp_out As Double()) As Integer
        Function CAASetConfigEnable(ByVal config_in As Int32()) As Integer
        Function CAAGetConfigEnable(ByRef config_out As Int32()) As Integer

        Function SetServiceProtection(ByVal cfg As Integer) As Integer
        Function GetServiceProtection(ByRef cfg As Integer) As Integer

        Sub ErrToString(ByVal errorCode As Integer, ByRef errorString As String)

    End Interface
End Namespace
