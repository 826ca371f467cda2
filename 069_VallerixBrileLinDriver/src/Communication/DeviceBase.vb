' Abstract base for controller connections that implements every IDevice member as MustOverride,
' so opening, closing, flushing, sending commands and moving DPRAM queues all belong to derived
' classes. What it keeps itself is the identity of the connected controller: a PmacType held
' privately, plus the Friend fields pmacVersion and pmacCpuModel that callers fill in directly.
' Assigning PmacType is the only place ControllerTypeChanged is raised, which lets listeners react
' when the connected controller family changes.
Imports System
Imports System.Collections

Namespace Vallerix.BrileLin.Driver.Communication
Friend MustInherit Class DeviceBase
  Implements IDevice

  ''' <summary>
  ''' Raised with this device as sender and an empty EventArgs after _pmacType already holds the new
  ''' value, so a handler can read PmacType to see the new family.
  ''' </summary>
  Friend Event ControllerTypeChanged(ByVal sender As IDevice, ByVal e As System.EventArgs)

  Public Sub New()
  End Sub

  Friend Property PmacType() As Vallerix.BrileLin.Driver.PmacType
    Get
      Return _pmacType
    End Get
    Set(ByVal value As Vallerix.BrileLin.Driver.PmacType)
      ' Only the Type enum is compared, so a value that differs only in ClockMultiplier is stored
      ' silently; e.g. PMAC2 X1 then PMAC2 X2 raises nothing, while PMAC2 then TURBO2 raises the
      ' event.
      If value.Type <> _pmacType.Type Then
        _pmacType = value
        RaiseEvent ControllerTypeChanged(Me, New System.EventArgs)
      Else
        _pmacType = value
      End If
    End Set
  End Property


  Friend pmacVersion As Vallerix.BrileLin.Driver.PmacVersion
  ''' <summary>
  ''' Starts as a new PmacType whose Type is Unknown, so the setter always has an old value to
  ''' compare, and a first assignment of an Unknown type raises nothing.
  ''' </summary>
  Private _pmacType As New Vallerix.BrileLin.Driver.PmacType
  Friend pmacCpuModel As String

#Region "IDevice"
  Public MustOverride Function Close() As Boolean Implements IDevice.Close
  Public MustOverride Function Flush() As Boolean Implements IDevice.Flush
  Public MustOverride Function Flush(ByVal duration As Long) As Boolean Implements IDevice.Flush
  Public MustOverride Function GetDPRAMQueue(ByRef queue As System.Collections.Generic.List(Of Integer)) As Integer Implements IDevice.GetDPRAMQueue
  Public MustOverride ReadOnly Property IsOpen() As Boolean Implements IDevice.IsOpen
  Public MustOverride Function Open() As Boolean Implements IDevice.Open
  Public MustOverride Function PutDPRAMQueue(ByRef queue As System.Collections.Generic.List(Of Integer)) As Integer Implements IDevice.PutDPRAMQueue
  Public MustOverride Function Send(ByVal command As String) As Boolean Implements IDevice.Send
  Public MustOverride Function Send(ByVal command As String, ByRef response As String) As Boolean Implements IDevice.Send
  Public MustOverride Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean Implements IDevice.Send
  Public MustOverride Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Protocols) As Boolean Implements IDevice.Send
  Public MustOverride Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Protocols, ByVal retries As Integer) As Boolean Implements IDevice.Send
  Public MustOverride Function Send(ByVal command As String, ByRef response As String, ByVal protocol As Protocols) As Boolean Implements IDevice.Send
  Public MustOverride Function SendBuffer(ByVal buffer As String) As Boolean Implements IDevice.SendBuffer
  Public MustOverride Function SendBuffer(ByVal buffer As String, ByRef response As String) As Boolean Implements IDevice.SendBuffer
  Public MustOverride Function SendRaw(ByVal command As String) As Boolean Implements IDevice.SendRaw
  Public MustOverride Function SendRaw(ByVal command As String, ByRef response As String) As Boolean Implements IDevice.SendRaw
  ''' <summary>
  ''' Declared MustOverride Overrides so each connection must replace Object.ToString with its own
  ''' text for IDevice.
  ''' </summary>
  Public MustOverride Overrides Function ToString() As String Implements IDevice.ToString

  Public MustOverride ReadOnly Property [Type]() As Vallerix.BrileLin.Driver.Settings.ConnectionTypes Implements IDevice.Type
#End Region

  Public MustOverride ReadOnly Property ReadBufferSize() As Integer Implements IDevice.ReadBufferSize

  Public MustOverride ReadOnly Property WriteBufferSize() As Integer Implements IDevice.WriteBufferSize
End Class
End Namespace
