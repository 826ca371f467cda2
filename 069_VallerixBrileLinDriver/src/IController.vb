' Defines the controller-facing contract. It reports the CPU model, type and version, servo
' interrupt times, the global status register and a Motor for each MotorsEnum value. Text exchange
' works through Send overloads and the raw, buffer, control-character and assignment variants,
' each of which returns a String.
Namespace Vallerix.BrileLin.Driver

  Public Interface IController
    ReadOnly Property CpuModel() As String
    ReadOnly Property CpuType() As PmacTypes
    ReadOnly Property CpuVersion() As String
    ReadOnly Property ServoInterruptTime() As Double
    ReadOnly Property ServoInterruptTimeBuffered() As Double
    ReadOnly Property GlobalStatusRegister() As GlobalStatusRegister
    ReadOnly Property Motor(ByVal n As MotorsEnum) As Motor
    Function CpuTypeToString() As String
    Function Send(ByVal command As String) As String
    Function Send(ByVal command As String, ByVal timeOut As Long) As String
    ''' <summary>
    ''' This widest overload adds a protocol and a retry count to the timeout.
    ''' </summary>
    Function Send(ByVal command As String, ByVal timeOut As Long, ByVal protocol As Communication.Protocols, ByVal retries As Integer) As String
    Function SendRaw(ByVal command As String) As String
    Function SendBuffer(ByVal buffer As String) As String
    Function SendCtrlChar(ByVal ctrlChar As CtrlChars) As String
    Function SendAssignment(ByVal variable As String, ByVal value As Double) As String
  End Interface

End Namespace
