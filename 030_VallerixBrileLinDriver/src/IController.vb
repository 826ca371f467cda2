''' <summary>
''' Controller interface w.r.t. design paritioning.
''' </summary>
Public Interface IController

    ReadOnly Property CpuModel() As String
    ReadOnly Property CpuType() As PmacTypes
    ReadOnly Property CpuClk() As Double 'in Hz
    ReadOnly Property CpuVersion() As String
    ReadOnly Property ServoInterruptTime() As Double
    ReadOnly Property ServoInterruptTimeBuffered() As Double
    ''' <summary>
    ''' Returns the register as an interface that exposes only read-only flags.
    ''' </summary>
    ReadOnly Property GlobalStatusRegister() As IGlobalStatusRegister

    Function CpuTypeToString() As String
    Function SendRaw(ByVal command As String) As String
    Function SendBuffer(ByVal buffer As String) As String
    ''' <summary>
    ''' Unlike IDevice.Send, these overloads return a String rather than a Boolean success flag.
    ''' </summary>
    Function Send(ByVal command As String) As String
    Function Send(ByVal command As String, ByVal timeOut As Int64) As String
    Function Send(ByVal command As String, ByVal timeOut As Int64, ByVal protocol As Integer, ByVal retries As Integer) As String
    Function SendQuery(ByVal variable As String) As Double
    ''' <summary>
    ''' A call with one string binds to the single-name overload returning Double, because VB
    ''' prefers the non-ParamArray form; two or more names return Double().
    ''' </summary>
    Function SendQuery(ByVal ParamArray vars() As String) As Double()
    Function SendQueryInt(ByVal variable As String) As Integer
    Function SendQueryInt(ByVal ParamArray vars() As String) As Integer()
    Function SendAssignment(ByVal variable As String, ByVal value As Double) As String
    ''' <summary>
    ''' Items are typed Object so strings and numbers can share the ParamArray; SendAssignment("x",
    ''' 1.0) still binds to the two-parameter overload.
    ''' </summary>
    Function SendAssignment(ByVal ParamArray vars() As Object) As String()
    Function SendAssignmentInt(ByVal variable As String, ByVal value As Integer) As String
    Function SendAssignmentInt(ByVal ParamArray vars() As Object) As String()
    Function DoubleToString(ByVal d As Double) As String
    Function IntegerToString(ByVal d As Integer) As String
    Function StringToDouble(ByVal s As String) As Double
    Function StringToInteger(ByVal s As String) As Integer
    ''' <summary>
    ''' Same shape as IDevice.GetGatheredData: a ByRef sample list plus a length and a maximum
    ''' buffer size.
    ''' </summary>
    Function GatherGetData(ByRef samples As List(Of Double), ByVal length As Integer, ByVal maxBufSize As Integer) As Integer
    Function GatherGetDataMathOperations() As List(Of String)
    Function SetServiceProtection(ByVal cfg As Integer) As Integer
    Function GetServiceProtection(ByRef cfg As Integer) As Integer
End Interface
