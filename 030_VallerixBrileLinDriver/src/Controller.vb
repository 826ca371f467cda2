' Wraps one Communication object as a service and turns controller text replies into typed values.
' Most members forward a command string to _communication.Device, strip line breaks, spaces, tabs
' and the ACK character (Chr(6)) from the reply, then parse it with the invariant number format.
' The motor collection is built only in the ControllerTypeChanged handler, so Motor returns
' Nothing until that event has fired at least once. Communication settings round-trip as XML text
' stored under the Service_Name key in Service_OnLoad and Service_OnUnload. The four conversion
' helpers give queries and assignments the same invariant number format in both directions.
#Region "Imports"

Imports Vallerix.BrileLin.Driver.Communication
Imports Vallerix.Cmm.Driver.Interface
Imports Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller
Imports Vallerix.Collections
Imports Vallerix.Services

#End Region

Public Class Controller : Inherits Service : Implements IController

#Region "Declarations"

    ''' <summary>
    ''' Id source module.
    ''' </summary>
    Public Shared source As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name

    ''' <summary>
    ''' Version source module.
    ''' </summary>
    Public Shared version As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString


    ''' <summary>
    ''' Id base module.
    ''' </summary>
    Public Shared baseId As Integer = 4000

    ''' <summary>
    ''' Created once in the constructor and never replaced; every device call in this class goes
    ''' through its Device property.
    ''' </summary>
    Private _communication As Communication.Communication
    Private _memorymap As MemoryMap
    Private _path As String
    ''' <summary>
    ''' Stays Nothing until ControllerTypeChanged fires, and each later type change replaces it with
    ''' a new collection.
    ''' </summary>
    Private _motors As Motors
    ''' <summary>
    ''' Invariant format so '.' is always the decimal separator, whatever culture the host machine
    ''' uses.
    ''' </summary>
    Private _ci As System.Globalization.NumberFormatInfo

#End Region

#Region "Constructor, destructor, initialization"

    Public Sub New(ByVal parentID As Integer)
        MyBase.New(parentID)
        'Initialize communication and its events
        _communication = New Communication.Communication

        ' Handlers are attached in the constructor so that a type change raised after construction
        ' rebuilds the motors; the opened and closed handlers do nothing.
        AddHandler _communication.CommunicationClosed, AddressOf communication_CommunicationClosed

        AddHandler _communication.CommunicationOpened, AddressOf communication_CommunicationOpened

        AddHandler _communication.ControllerTypeChanged, AddressOf communication_ControllerTypeChanged

        _memorymap = New MemoryMap(Me)
        _ci = System.Globalization.NumberFormatInfo.InvariantInfo

    End Sub

#End Region

#Region "Public interfaces"

#Region "Properties"

    ''' <summary>
    ''' Represents the Communication class for the Engineering driver.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Communication() As Communication.Communication
        Get
            Return _communication
        End Get
    End Property

    Public ReadOnly Property MemoryMap() As MemoryMap
        Get
            Return _memorymap
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing and traces an error in two cases: the collection was never built, or the key
    ''' is missing. Callers must check for Nothing.
    ''' </summary>
    Public ReadOnly Property Motor(ByVal n As MotorsEnum) As Motor
        Get
            If Not _motors Is Nothing Then
                If _motors.ContainsKey(n) Then
                    Return _motors(n)
                Else
                    Diagnostics.Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId, String.Format("Motor not found " & _
                    "in collection Motor: {0}", n))
                    Return Nothing
                End If
            Else
                Diagnostics.Trace.TraceData(Me.GetType.FullName, version, TraceEventType.Error, baseId, String.Format("Motor collection not " & _
                "initialized"))
                Return Nothing
            End If
        End Get

    End Property

    Public ReadOnly Property CpuModel() As String Implements IController.CpuModel
        Get
            Dim dev As Communication.DeviceBase = _communication.Device
            Return dev.pmacCpuModel
        End Get
    End Property

    Public ReadOnly Property CpuType() As PmacTypes Implements IController.CpuType
        Get
            Dim dev As Communication.DeviceBase = _communication.Device
            Return dev.PmacType
        End Get
    End Property

    ''' <summary>
    ''' The clock is the device multiplier times 20, so a multiplier of 4 reports 80.
    ''' </summary>
    Public ReadOnly Property CpuClk() As Double Implements IController.CpuClk
        Get
            Dim dev As Communication.DeviceBase = _communication.Device
            Return CType(dev.PmacClockMultiplier * 20, Double)
        End Get
    End Property

    Public ReadOnly Property CpuVersion() As String Implements IController.CpuVersion
        Get
            Dim dev As Communication.DeviceBase = _communication.Device
            Return dev.pmacVersion.ToString
        End Get
    End Property

    ''' <summary>
    ''' -1 marks "not yet read"; ServoInterruptTime overwrites it on every call.
    ''' </summary>
    Private _servoInterruptTimeBuffered As Double = -1
    ''' <summary>
    ''' Queries the controller on each read and refreshes the cache. On PPMAC, Sys.ServoPeriod is
    ''' scaled by 8388608 (a reply of 0.5 gives 4194304); other types use I10 as returned. If Send
    ''' fails, StringToDouble receives Nothing and throws.
    ''' </summary>
    Public ReadOnly Property ServoInterruptTime() As Double Implements IController.ServoInterruptTime
        Get
            If CpuType = PmacTypes.PPMAC Then
                _servoInterruptTimeBuffered = StringToDouble(Send("Sys.ServoPeriod")) * 8388608
            Else
                _servoInterruptTimeBuffered = StringToDouble(Send("I10"))
            End If
            Return _servoInterruptTimeBuffered
        End Get
    End Property

    ''' <summary>
    ''' Goes to the controller only while the cache still holds -1; after that it returns the stored
    ''' value. If the controller itself yields -1, every read queries again.
    ''' </summary>
    Public ReadOnly Property ServoInterruptTimeBuffered() As Double Implements IController.ServoInterruptTimeBuffered
        Get
            If _servoInterruptTimeBuffered = -1 Then
                Return ServoInterruptTime()
            Else
                Return _servoInterruptTimeBuffered
            End If
        End Get
    End Property

    Public ReadOnly Property GlobalStatusRegister() As IGlobalStatusRegister Implements IController.GlobalStatusRegister
        Get
            Dim sres As String : Dim hres As String
            ' PPMAC needs two replies, Gather.Enable and "?"; if either Send fails the property
            ' returns Nothing. The '$' prefix is removed only from the "?" reply before both
            ' strings go to GlobalStatusRegisterPpmac.
            If CpuType = PmacTypes.PPMAC Then
                sres = Send("Gather.Enable")
                If sres Is Nothing Then Return Nothing
                sres = sres.Replace(vbCr, "") : sres = sres.Replace(vbLf, "") : sres = sres.Replace(" ", "") : sres = sres.Replace(vbTab, "")
                sres = sres.Replace(Chr(6), "")
                hres = Send("?")
                If hres Is Nothing Then Return Nothing
                hres = hres.Replace(vbCr, "") : hres = hres.Replace(vbLf, "") : hres = hres.Replace(" ", "") : hres = hres.Replace(vbTab, "")
                hres = hres.Replace(Chr(6), "") : hres = hres.Replace("$", "")
                Return New GlobalStatusRegisterPpmac(hres, sres)
            Else
                hres = Send("???")
                If hres Is Nothing Then Return Nothing
                hres = hres.Replace(vbCr, "") : hres = hres.Replace(vbLf, "") : hres = hres.Replace(" ", "") : hres = hres.Replace(vbTab, "")
                hres = hres.Replace(Chr(6), "")
                ' A reply that reads BOOTSTRAPPROM once spaces and line breaks are removed gives
                ' no register object.
                If hres = "BOOTSTRAPPROM" Then
                    Return Nothing
                End If
                Return New GlobalStatusRegisterTurbo(hres)
            End If

        End Get
    End Property


#End Region

#Region "Methods"

    ''' <summary>
    ''' Sends "typ" command and check the result to see if it is TURBO or PPMAC PMAC
    ''' </summary>
    ''' <returns>Returns the CPU type as string</returns>
    ''' <remarks></remarks>
    Public Function CpuTypeToString() As String Implements IController.CpuTypeToString

        Dim result As String = ""
        Dim type As PmacType

        ' Calls Device.Send directly and ignores its Boolean result. Returns Nothing only when
        ' there is no device object; otherwise the cleaned reply is handed to PmacType.
        Dim d As Communication.DeviceBase = _communication.Device
        If Not d Is Nothing Then
            d.Send("typ", result)
            result = Replace(result, vbCr, "")
            result = Replace(result, vbLf, "")
            result = Replace(result, " ", "")
            result = Replace(result, vbTab, "")
            result = Replace(result, Chr(6), "")
            type = New PmacType(result)
            Return type.ToString
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' The Send overloads return Nothing whenever Device.Send reports failure, so every caller
    ''' parsing the reply depends on that check. SendRaw returns the buffer whatever the device did.
    ''' </summary>
    Public Function Send(ByVal command As String) As String Implements IController.Send
        Dim res As String = ""
        If _communication.Device.Send(command, res) Then
            Return res
        End If
        Return Nothing
    End Function
    Public Function Send(ByVal command As String, ByVal timeOut As Int64) As String Implements IController.Send
        Dim res As String = ""
        If _communication.Device.Send(command, res, timeOut) Then
            Return res
        End If
        Return Nothing
    End Function

    Public Function Send(ByVal command As String, ByVal timeOut As Int64, ByVal protocol As Integer, ByVal retries As Integer) As String Implements IController.Send

        Dim res As String = ""
        If _communication.Device.Send(command, res, timeOut, protocol, retries) Then
            Return res
        End If
        Return Nothing
    End Function

    Public Function SendRaw(command As String) As String Implements IController.SendRaw

        Dim res As String = ""
        _communication.Device.SendRaw(command, res)
        Return res

    End Function

    ''' <summary>
    ''' Line feeds, spaces and tabs are removed but carriage returns are kept, so line separators
    ''' survive. The text is then cut into chunks no longer than WriteBufferSize. A Nothing buffer
    ''' returns Nothing without sending.
    ''' </summary>
    Public Function SendBuffer(ByVal buffer As String) As String Implements IController.SendBuffer

        Dim finalRes As String = Nothing
        If (Not buffer Is Nothing) Then

            '1. Get length of send buffer of device
            Dim maxLen As Integer = _communication.Device.WriteBufferSize

            '2. Remove all \n, tabs and spaces
            buffer = Replace(buffer, vbLf, "")
            buffer = Replace(buffer, " ", "")
            buffer = Replace(buffer, vbTab, "")

            '3. Get total lenght of buffer and split into several commands if exceeds TCP buffer send size
            Dim done As Long = 0
            Dim tobesent As Integer
            Dim total As Long = buffer.Length

            ' Chunks split at fixed character counts, not at line ends. With 2500 characters and a
            ' buffer size of 1024, the device receives 1024, 1024 and 452.
            Do While done <> total

                ' Get size of next command to be sent
                tobesent = CInt(System.Math.Min(total - done, maxLen))

                Dim res As String
                res = buffer.Substring(done, tobesent)
                done += tobesent

                ' Stops at the first chunk the device rejects; finalRes keeps whatever the last
                ' Device.SendBuffer call wrote into it.
                If Not _communication.Device.SendBuffer(res, finalRes) Then
                    Exit Do
                End If

            Loop

        End If

        Return finalRes

    End Function

    ''' <summary>
    ''' Sends a query command to the Pmac, it returns double instead of string
    ''' </summary>
    ''' <param name="variable">the variable to query</param>
    ''' <returns>value of the variable in double format.</returns>
    ''' <remarks></remarks>
    Public Function SendQuery(ByVal variable As String) As Double Implements IController.SendQuery

        Dim res As String
        Dim s As Double
        res = Me.Send(variable)
        s = StringToDouble(res)

        Return s

    End Function

    ''' <summary>
    ''' Sends a query command to the Pmac, it returns integer instead of string
    ''' </summary>
    ''' <param name="variable">the variable to query</param>
    ''' <returns>value of the variable in integer format.</returns>
    ''' <remarks></remarks>
    Public Function SendQueryInt(ByVal variable As String) As Integer Implements IController.SendQueryInt

        Dim res As String
        Dim s As Integer
        res = Me.Send(variable)
        s = StringToInteger(res)

        Return s

    End Function

    ''' <summary>
    ''' Joins variable names with no separator and inserts a CR before any name that would push the
    ''' total string past 159 times the current row count. The inserted CRs count toward the length.
    ''' With 60-character names: 60, then 120, then 180 &gt; 159, so a CR is added and the length
    ''' becomes 181.
    ''' </summary>
    Private Function GetQueryCommand(ByVal vars() As String) As String

        Dim cmd As String = "" 'variable for concatenating string from the received vars array.
        Dim maxrows As Integer = 1
        For Each s As String In vars
            If (cmd & s).Length > 159 * maxrows Then
                cmd &= vbCr
                maxrows += 1
            End If

            cmd &= s
        Next
        Return cmd

    End Function

    ''' <summary>
    ''' Sends all names in one command and splits the reply on CR, skipping empty parts. The array
    ''' length follows the reply, not the number of names requested, and any non-numeric part
    ''' throws.
    ''' </summary>
    Public Function SendQuery(ByVal ParamArray vars() As String) As Double() Implements IController.SendQuery

        Dim element As Double
        Dim result As New List(Of Double)
        Dim res As String = Me.Send(GetQueryCommand(vars))
        For Each e As String In Split(res, vbCr)
            If e = "" Then Continue For
            element = StringToDouble(e)
            result.Add(element)
        Next

        Return result.ToArray()

    End Function

    Public Function SendQueryInt(ByVal ParamArray vars() As String) As Integer() Implements IController.SendQueryInt

        Dim element As Integer
        Dim result As New List(Of Integer)
        Dim res As String = Me.Send(GetQueryCommand(vars))
        For Each e As String In Split(res, vbCr)
            If e = "" Then Continue For
            element = StringToInteger(e)
            result.Add(element)
        Next

        Return result.ToArray()

    End Function

    ''' <summary>
    ''' Builds "variable=value" with DoubleToString and returns the raw reply, or Nothing if the
    ''' send failed.
    ''' </summary>
    Public Function SendAssignment(ByVal variable As String, ByVal value As Double) As String Implements IController.SendAssignment
        Dim s As String
        s = variable & "=" & Me.DoubleToString(value)
        Return Me.Send(s)

    End Function

    Public Function SendAssignmentInt(ByVal variable As String, ByVal value As Integer) As String Implements IController.SendAssignmentInt

        Dim s As String
        s = variable & "=" & Me.IntegerToString(value)
        Return Me.Send(s)
    End Function

    ''' <summary>
    ''' Reads vars as name/value pairs. A String after a name is appended verbatim as the value; any
    ''' other object must follow a name, is converted to Double and formatted. Pairs are
    ''' concatenated with no separator, so ("P1", 2.5, "P2", "Q3") gives "P1=2.5P2=Q3". A trailing
    ''' name without a value is dropped, and a value arriving with no pending name throws. A Nothing
    ''' element throws on GetType.
    ''' </summary>
    Private Function GetAssignmentCommand(ByVal vars() As Object) As String

        Dim var_cache As Boolean
        Dim cmd As String = ""
        Dim scmd As String = ""
        Dim value As Double
        Dim temp As Object

        For Each temp In vars

            If temp.GetType Is GetType(String) Then
                If var_cache Then
                    scmd &= cmd & "=" & temp
                    var_cache = False
                Else
                    cmd = temp
                    var_cache = True
                End If
            Else

                If var_cache Then
                    value = temp
                    scmd &= cmd & "=" & Me.DoubleToString(value)
                    var_cache = False
                Else
                    Throw New Communication.Exception(Me.baseId, "vars() one of the parameters is not in the right format, object: " & temp.ToString,
                         "GetAssignmentCommand()")
                End If
            End If
        Next

        Return scmd

    End Function

    ''' <summary>
    ''' Same pairing rules as GetAssignmentCommand, but non-string values go through an implicit
    ''' Integer conversion, so non-integral numbers are rounded by Visual Basic's conversion rules
    ''' before formatting.
    ''' </summary>
    Private Function GetAssignmentCommandInt(ByVal vars() As Object) As String

        Dim var_cache As Boolean
        Dim cmd As String = ""
        Dim scmd As String = ""
        Dim value As Integer
        Dim temp As Object

        For Each temp In vars

            If temp.GetType Is GetType(String) Then
                If var_cache Then
                    scmd &= cmd & "=" & temp
                    var_cache = False
                Else
                    cmd = temp
                    var_cache = True
                End If
            Else

                If var_cache Then
                    value = temp
                    scmd &= cmd & "=" & Me.IntegerToString(value)
                    var_cache = False
                Else
                    Throw New Communication.Exception(Me.baseId, "vars() one of the parameters is not in the right format, object: " & temp.ToString,
                         "GetAssignmentCommandInt()")
                End If
            End If
        Next

        Return scmd

    End Function

    ''' <summary>
    ''' The reply is split on CR and resized to vars.Length entries, which counts names and values
    ''' together: four arguments give four slots. Missing entries stay Nothing, and extra lines are
    ''' cut off.
    ''' </summary>
    Public Function SendAssignment(ByVal ParamArray vars() As Object) As String() Implements IController.SendAssignment

        Dim var_max As Integer = vars.Length
        Dim res() As String

        Dim r As String = Me.Send(GetAssignmentCommand(vars))

        res = Split(r, vbCr)
        ReDim Preserve res(var_max - 1)

        Return res

    End Function

    Public Function SendAssignmentInt(ByVal ParamArray vars() As Object) As String() Implements IController.SendAssignmentInt

        Dim var_max As Integer = vars.Length
        Dim res() As String

        Dim r As String = Me.Send(GetAssignmentCommandInt(vars))

        res = Split(r, vbCr)
        ReDim Preserve res(var_max - 1)

        Return res

    End Function

    ''' <summary>
    ''' Routes through Decimal, so the text has no exponent notation: 1E-07 becomes "0.0000001".
    ''' NaN, infinities and values outside Decimal's range throw OverflowException.
    ''' </summary>
    Public Function DoubleToString(ByVal d As Double) As String Implements IController.DoubleToString

        Dim ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim dec As Decimal

        dec = CType(d, Decimal)

        Return dec.ToString(ci)

    End Function

    Public Function IntegerToString(ByVal d As Integer) As String Implements IController.IntegerToString
        Return d.ToString("d", _ci)
    End Function

    ''' <summary>
    ''' "nan" in any letter case maps to NaN; anything else must be an invariant-format number.
    ''' Other text throws FormatException, and Nothing throws when ToLower is called.
    ''' </summary>
    Public Function StringToDouble(ByVal s As String) As Double Implements IController.StringToDouble

        If s.ToLower = "nan" Then
            Return Double.NaN
        Else
            Return Double.Parse(s, _ci)
        End If

    End Function

    ''' <summary>
    ''' Accepts only invariant decimal integers; a reply with a fraction or a '$' prefix throws
    ''' FormatException.
    ''' </summary>
    Public Function StringToInteger(ByVal s As String) As Integer Implements IController.StringToInteger
        Return Integer.Parse(s, _ci)
    End Function

#End Region

#End Region

#Region "Private core"

#Region "Variables"


#End Region

#Region "Methods"

    Private Sub communication_CommunicationClosed(ByVal sender As IDevice, ByVal e As System.EventArgs)

    End Sub

    Private Sub communication_CommunicationOpened(ByVal sender As IDevice, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Throws away the previous motor collection and builds a new one numbered from 1. Types
    ''' ordered at or above TURBO1 get 32 motors; earlier types get 8. CpuType is read from the
    ''' device here, so the device must already report the new type.
    ''' </summary>
    Private Sub communication_ControllerTypeChanged(ByVal sender As IDevice, ByVal e As System.EventArgs)

        Me._motors = Nothing
        Me._motors = New Motors

        If CpuType >= PmacTypes.TURBO1 Then
            For i As Integer = 1 To 32
                _motors.Add(i, New Motor(Me, i))
            Next
        Else
            For i As Integer = 1 To 8
                _motors.Add(i, New Motor(Me, i))
            Next
        End If
    End Sub


#End Region

#End Region

#Region "Service Overrides"

    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Vallerix.BrileLin.Driver.Controller"
        End Get
    End Property

    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Int64
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides Sub Service_OnTimerEnabled(ByRef value As Boolean)
        value = False
    End Sub

    ''' <summary>
    ''' The runtime type of this object selects the XmlSerializer in load and unload. If the
    ''' settings object is Nothing, GetType throws inside those Try blocks: OnLoad then leaves the
    ''' settings unchanged, and OnUnload stores Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Service_Settings() As Object
        Get
            Return Communication.CommunicationSetting
        End Get
    End Property

    ''' <summary>
    ''' A missing dictionary or missing key leaves the current settings untouched. Any
    ''' deserialization error is swallowed, so bad XML also keeps the previous settings.
    ''' </summary>
    Protected Overrides Sub Service_OnLoad(ByVal configs As System.Collections.Generic.Dictionary(Of String, String))

        If configs Is Nothing OrElse Not configs.ContainsKey(Service_Name) Then Return

        Using reader As New System.IO.StringReader(configs(Service_Name))

            Try
                Dim ser As New System.Xml.Serialization.XmlSerializer(Service_Settings.GetType())
                Communication.CommunicationSetting = DirectCast(ser.Deserialize(reader), Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Controller)
            Catch ex As System.Exception
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Adds the key when absent, then always writes the result. A serialization failure therefore
    ''' stores Nothing over any earlier text for this service.
    ''' </summary>
    Protected Overrides Sub Service_OnUnload(ByVal configs As System.Collections.Generic.Dictionary(Of String, String))

        If configs Is Nothing Then Return

        Dim result As String = Nothing
        Using sw As New System.IO.StringWriter
            Try
                Dim ser As New System.Xml.Serialization.XmlSerializer(Service_Settings.GetType())
                ser.Serialize(sw, Communication.CommunicationSetting)
                result = sw.ToString
            Catch ex As System.Exception
            End Try
        End Using
        If Not configs.ContainsKey(Service_Name) Then
            configs.Add(Service_Name, Nothing)
        End If
        configs(Service_Name) = result

    End Sub

    ''' <summary>
    ''' Get data captured/stored during an gather session.
    ''' </summary>
    ''' <param name="samples">list where to fill the samples.</param>
    ''' <param name="length">number of samples to retrieve from the buffer.</param>
    ''' <param name="maxBufSize">maximum size of the buffer to slice</param>
    ''' <returns>
    ''' The number of samples retrieved.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function GatherGetData(ByRef samples As List(Of Double), ByVal length As Integer, ByVal maxBufSize As Integer) As Integer Implements IController.GatherGetData
        ' Forwards straight to the device; the sample count and the list contents come from its
        ' GetGatheredData.
        Return _communication.Device.GetGatheredData(samples, length, maxBufSize)
    End Function

    ''' <summary>
    ''' Get the list of processing that can be applied to the data gathered.
    ''' </summary>
    ''' <returns>
    ''' A list containing the processings as string.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function GatherGetDataMathOperations() As List(Of String) Implements IController.GatherGetDataMathOperations
        ' Names are added one by one in a fixed order rather than taken from the enum's full list,
        ' so a new DataMathOperations member appears here only if a line is added.
        Dim list As New List(Of String)
        list.Add([Enum].GetName(GetType(DataMathOperations), DataMathOperations.None))
        list.Add([Enum].GetName(GetType(DataMathOperations), DataMathOperations.Addition))
        list.Add([Enum].GetName(GetType(DataMathOperations), DataMathOperations.Multiplication))
        list.Add([Enum].GetName(GetType(DataMathOperations), DataMathOperations.Subtraction))
        list.Add([Enum].GetName(GetType(DataMathOperations), DataMathOperations.Division))
        list.Add([Enum].GetName(GetType(DataMathOperations), DataMathOperations.Exponentiation))
        list.Add([Enum].GetName(GetType(DataMathOperations), DataMathOperations.Differentiation))
        list.Add([Enum].GetName(GetType(DataMathOperations), DataMathOperations.Constant))
        list.Add([Enum].GetName(GetType(DataMathOperations), DataMathOperations.FFT))
        Return list
    End Function

#Region "Data collectors"

    ''' <summary>
    ''' Both protection calls pass straight through to the device, with no checks in this class.
    ''' </summary>
    Public Function GetServiceProtection(ByRef cfg As Integer) As Integer Implements IController.GetServiceProtection
        Return _communication.Device.GetServiceProtection(cfg)
    End Function

    Public Function SetServiceProtection(ByVal cfg As Integer) As Integer Implements IController.SetServiceProtection
        Return _communication.Device.SetServiceProtection(cfg)
    End Function

#End Region

#End Region

End Class
