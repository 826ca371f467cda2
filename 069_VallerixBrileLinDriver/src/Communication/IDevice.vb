' Defines the contract every communication device meets: open it, exchange command strings with
' it, flush it and close it. It also reports whether it is open, its connection type and its read
' and write buffer sizes. Each operation returns a Boolean result, and any reply comes back
' through a ByRef response argument.
Namespace Vallerix.BrileLin.Driver.Communication

#Region " Public Interfaces "

#Region " IDevice Interface "

  Public Interface IDevice

#Region " Public Properties "

#Region " Get Only "

    ReadOnly Property IsOpen() As Boolean
    ReadOnly Property Type() As Settings.ConnectionTypes
    ReadOnly Property ReadBufferSize() As Integer
    ReadOnly Property WriteBufferSize() As Integer

#End Region

#End Region

#Region " Public Methods Declarations "

    ''' <summary>
    ''' The Send overloads add, in order, a response, an acknowledge wait time, a protocol and a
    ''' retry count. SendRaw and SendBuffer take a single string in the same two forms.
    ''' </summary>
    Function Open() As Boolean
    Function Send(ByVal command As String) As Boolean
    Function Send(ByVal command As String, ByRef response As String) As Boolean
    Function Send(ByVal command As String, ByRef response As String, ByVal protocol As Protocols) As Boolean
    Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long) As Boolean
    Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Protocols) As Boolean
    Function Send(ByVal command As String, ByRef response As String, ByVal timeWaitAck As Long, ByVal protocol As Protocols, ByVal retries As Integer) As Boolean
    Function SendRaw(ByVal command As String) As Boolean
    Function SendRaw(ByVal command As String, ByRef response As String) As Boolean
    Function SendBuffer(ByVal buffer As String) As Boolean
    Function SendBuffer(ByVal buffer As String, ByRef response As String) As Boolean
    ''' <summary>
    ''' Both queue methods take the list ByRef and return an Integer.
    ''' </summary>
    Function GetDPRAMQueue(ByRef queue As Generic.List(Of Integer)) As Integer
    Function PutDPRAMQueue(ByRef queue As Generic.List(Of Integer)) As Integer
    Function Flush() As Boolean
    Function Flush(ByVal duration As Long) As Boolean
    Function Close() As Boolean
    Function ToString() As String

#End Region

  End Interface

#End Region

#End Region

End Namespace
