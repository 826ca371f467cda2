' Wraps a Communication object and exposes the controller device behind it. Each Send overload
' forwards a command to the communication's Device and turns a failed send into Nothing, and
' properties such as ServoInterruptTime and GlobalStatusRegister are built on those sends. The
' Motors dictionary is shared state that is rebuilt whenever the communication opens, closes or
' reports a new controller type. CPU properties cast the Device to DeviceBase and read the type,
' model and version cached there.
Option Explicit On
Option Strict On
Imports System.Math
Imports System.Globalization
Imports Vallerix.BrileLin.Driver.Communication.PmacCpuTypes
Imports Vallerix.BrileLin.Driver.Communication
Imports Vallerix.Diagnostics

Namespace Vallerix.BrileLin.Driver
'Version 2.0.0.5 14.09.2009

<Microsoft.VisualBasic.ComClass(Controller.ClassId, Controller.InterfaceId, Controller.EventsId)> _
Public Class Controller
    Inherits Services.Service
    Implements IController

#Region "Decls"
    'Hard coded strings
    Public Const ClassId As String = "17121BBD-4C8F-4c07-88D6-5D40AF3818E8"
    Public Const InterfaceId As String = "9E739EEA-4A5D-4ae4-943D-0E73730200E3"
    Public Const EventsId As String = "48D980FB-121E-4876-AED4-EF69472D0E73"
    ''' <summary>
    ''' Name and version are read once from the executing assembly, which is the assembly that
    ''' contains this class.
    ''' </summary>
    Public Shared source As String = Reflection.Assembly.GetExecutingAssembly.GetName().Name
    Public Shared version As String = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    'Base Id for the log events
    Public Shared baseId As Integer = 4000
    'Sub classes
    Private _communication As Communication.Communication
    Private _memorymap As MemoryMap
    'Simple vars
    Private _path As String
    'Properties for Controls that are accessed frequently!
    Private _motors As Motors
    ''' <summary>
    ''' Fixed to en-us so that numbers sent by SendAssignment use a period as decimal separator
    ''' whatever the machine's regional settings are.
    ''' </summary>
    Private _ci As CultureInfo
    ''' <summary>
    ''' -1 means "not read yet"; ServoInterruptTimeBuffered queries the device while the field holds
    ''' this value.
    ''' </summary>
    Private _servoInterruptTimeBuffered As Double = -1
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Chains to the path constructor with Nothing, so Communication decides how a missing path is
    ''' handled.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub
    ''' <summary>
    ''' Motors are not created here; _motors stays Nothing until a communication event fires, so
    ''' Motor returns Nothing right after construction.
    ''' </summary>
    Public Sub New(ByVal path As String)
        'Create new communication class
        Me._communication = New Communication.Communication(path)
        ' All three events go to the same handler, so opening, closing and a type change each
        ' rebuild the motor set from the current CpuType.
        AddHandler Me._communication.CommunicationClosed, AddressOf Me.communication_ControllerTypeChanged
        AddHandler Me._communication.CommunicationOpened, AddressOf Me.communication_ControllerTypeChanged
        AddHandler Me._communication.ControllerTypeChanged, AddressOf Me.communication_ControllerTypeChanged
        'Create the new sublasses
        Me._memorymap = New MemoryMap(Me)
        Me._ci = New CultureInfo("en-us")
    End Sub
#End Region

#Region "Properties"
    Public Property Configuration() As String
        Get
            Return Me._communication.CommunicationSetting.Path
        End Get
        Set(ByVal value As String)
            ' A new Settings is built from the string on every set; the getter reports that
            ' settings object's Path.
            Me._communication.CommunicationSetting = New Communication.Settings(value)
        End Set
    End Property
    Public ReadOnly Property Communication() As Communication.Communication
        Get
            Return Me._communication
        End Get
    End Property
    Public ReadOnly Property MemoryMap() As MemoryMap
        Get
            Return Me._memorymap
        End Get
    End Property
    Public ReadOnly Property Motor(ByVal n As MotorsEnum) As Motor Implements IController.Motor
        Get
            If Me._motors IsNot Nothing Then
                ' Numbers that were not built give Nothing, e.g. motor 9 when only motors 1 to 8
                ' exist because the CPU type is below tUTiMC.
                Return If(Me._motors.ContainsKey(n), Me._motors(n), Nothing)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property CpuModel() As String Implements IController.CpuModel
        Get
            ' CType throws an InvalidCastException unless the Device derives from DeviceBase;
            ' CpuType, CpuVersion and CpuTypeToString share this precondition.
            Dim dev As DeviceBase = CType(Me._communication.Device, DeviceBase)
            Return dev.pmacCpuModel
        End Get
    End Property
    Public ReadOnly Property CpuType() As PmacCpuTypes.PmacTypes Implements IController.CpuType
        Get
            Dim dev As DeviceBase = CType(Me._communication.Device, DeviceBase)
            Return dev.PmacType.Type
        End Get
    End Property
    Public ReadOnly Property CpuVersion() As String Implements IController.CpuVersion
        Get
            Dim dev As DeviceBase = CType(Me._communication.Device, DeviceBase)
            Return dev.pmacVersion.ToString()
        End Get
    End Property
    Public ReadOnly Property ServoInterruptTime() As Double Implements IController.ServoInterruptTime
        Get
            ' I10 is queried on every read and the parsed number overwrites the buffer; Val keeps
            ' only the leading numeric part of the reply, so trailing line endings do not break
            ' parsing.
            Me._servoInterruptTimeBuffered = Val(Me.Send("I10"))
            Return Me._servoInterruptTimeBuffered
        End Get
    End Property
    Public ReadOnly Property ServoInterruptTimeBuffered() As Double Implements IController.ServoInterruptTimeBuffered
        Get
            ' Only the sentinel triggers a device read; after the first read the cached value is
            ' returned without any traffic.
            If (Me._servoInterruptTimeBuffered = -1) Then
                Return Me.ServoInterruptTime
            Else
                Return Me._servoInterruptTimeBuffered
            End If
        End Get
    End Property
    Public ReadOnly Property GlobalStatusRegister() As GlobalStatusRegister Implements IController.GlobalStatusRegister
        Get
            ' A failed send yields Nothing, which is passed on instead of being parsed.
            Dim motstring As String = Me.Send("???")
            If motstring Is Nothing Then Return Nothing
            ' CR, LF, space, tab and ACK are stripped so that the parser receives one continuous
            ' token, e.g. a reply "12 34" followed by CR and ACK becomes "1234".
            motstring = motstring.Replace(Chr(13), "")
            motstring = motstring.Replace(Chr(10), "")
            motstring = motstring.Replace(Chr(32), "")
            motstring = motstring.Replace(Chr(9), "")
            motstring = motstring.Replace(Chr(6), "")
            ' A reply that is exactly BOOTSTRAPPROM after stripping is not treated as a register
            ' and gives Nothing.
            If (motstring <> "BOOTSTRAPPROM") Then
                Return New GlobalStatusRegister(motstring)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Vallerix.BrileLin.Driver.Controller"
        End Get
    End Property
#End Region

#Region "Functions"
    Public Function CpuTypeToString() As String Implements IController.CpuTypeToString
        Dim poll As String = ""
        Dim dev As DeviceBase = CType(Me._communication.Device, DeviceBase)
        ' Sends typ straight to the device; if that fails, the type already cached on the device
        ' is reported unchanged.
        If Not dev.Send("typ", poll) Then Return dev.PmacType.ToString
        ' The same characters as in GlobalStatusRegister are removed before parsing. The new
        ' PmacType replaces the cached one on the device, so CpuType reflects it afterwards.
        poll = Replace(poll, Chr(13), "")
        poll = Replace(poll, Chr(10), "")
        poll = Replace(poll, Chr(32), "")
        poll = Replace(poll, Chr(9), "")
        poll = Replace(poll, Chr(6), "")
        dev.PmacType = New PmacType(poll)
        Return dev.PmacType.ToString
    End Function
    '*****************************************************************************
    'Comment : Send a string to the Device
    'Returns : Return the response string
    '*****************************************************************************
    Public Function Send(ByVal command As String) As String Implements IController.Send
        Dim response As String = ""
        ' The response is returned only when the device reports success; on failure callers get
        ' Nothing rather than whatever response holds.
        Dim success As Boolean = Me._communication.Device.Send(command, response)
        If success Then
            Return response
        Else
            Return Nothing
        End If
    End Function
    '*****************************************************************************
    'Comment : Send a string to the Device
    'Returns : Return the response string
    '*****************************************************************************
    Public Function Send(ByVal command As String, ByVal timeOut As Long) As String Implements IController.Send
        Dim response As String = ""
        Dim success As Boolean = Me._communication.Device.Send(command, response, timeOut)
        If success Then
            Return response
        Else
            Return Nothing
        End If
    End Function
    '*****************************************************************************
    'Comment : Send a string to the Device
    'Returns : Return the response string
    '*****************************************************************************
    Public Function Send(ByVal command As String, ByVal timeOut As Long, ByVal protocol As Communication.Protocols, ByVal retries As Integer) As String Implements IController.Send
        Dim response As String = ""
        ' Protocol and retry count are handed straight to Device.Send; the Nothing-on-failure rule
        ' is the same as in the other overloads.
        Dim success As Boolean = Me._communication.Device.Send(command, response, timeOut, protocol, retries)
        If success Then
            Return response
        Else
            Return Nothing
        End If
    End Function
    '*****************************************************************************
    'Comment : Send a string to the Device
    'Returns : Return the response (everything between "1[cr]" and "2[etx]")
    '*****************************************************************************
    Public Function SendRaw(ByVal command As String) As String Implements IController.SendRaw
        Dim response As String = ""
        ' Unlike Send, the result of the device call is not checked, so the caller gets whatever
        ' the device left in response.
        Me._communication.Device.SendRaw(command, response)
        Return response
    End Function
    '*****************************************************************************
    'Comment : Sends the text of a plc, compiled with KeepSpaces = TRUE to the controller
    '          The first character of each line will always be replaced by <lf> 
    'Returns : Returns the text of the last line sent to the controller, for debugging purposes
    '*****************************************************************************
    Public Function SendBuffer(ByVal buffer As String) As String Implements IController.SendBuffer
        Dim subString As String
        Dim stringLength As Integer
        Dim subStringLength As Integer
        Dim subStringBegin As Long
        Dim response As String = Nothing
        If buffer IsNot Nothing Then
            'Read the maximal ASCII string length that can be used currently
            stringLength = Me._communication.Device.WriteBufferSize
            'Remove spaces
            buffer = Replace(buffer, Chr(10), "")
            buffer = Replace(buffer, Chr(32), "")
            buffer = Replace(buffer, Chr(9), "")
            'Read length of string that shall be send
            Dim stringEnd As Long = buffer.Length
            ' Splits the text into chunks of at most WriteBufferSize characters. With 250
            ' characters and a size of 100, the chunks are 100, 100 and 50, after which
            ' subStringBegin equals stringEnd.
            While subStringBegin <> stringEnd
                'Read the max available substring length
                subStringLength = CInt(System.Math.Min(stringEnd - subStringBegin, stringLength))
                'Read the next substring
                subString = buffer.Substring(CInt(subStringBegin), CInt(subStringLength))
                'Set the new subStringBegin var
                subStringBegin = subStringBegin + subStringLength
                'Send per line
                If Not Me._communication.Device.SendBuffer(subString, response) Then
                    ' A rejected chunk ends the loop, so later chunks are never sent and response
                    ' keeps what the device left from the last attempt.
                    Exit While
                End If
            End While
        End If
        ' Nothing when buffer is Nothing or empty, because no chunk is sent.
        Return response
    End Function
    '*****************************************************************************
    'Comment : Send a character to the PMAC (see enum for valid chars)
    'Returns : Returns the response of the PMAC
    '*****************************************************************************
    Public Function SendCtrlChar(ByVal ctrlChar As CtrlChars) As String Implements IController.SendCtrlChar
        ' The enum's numeric value is used as the character code, and the reply follows the
        ' Nothing-on-failure rule of Send.
        Return Me.Send(Chr(CInt(ctrlChar)))
    End Function
    '*****************************************************************************
    'Comment : General sub to send value to the PMAC
    'Returns : Returns the response of the PMAC
    '*****************************************************************************
    Public Function SendAssignment(ByVal variable As String, ByVal value As Double) As String Implements IController.SendAssignment
        ' No separator is inserted, so variable must carry any assignment sign, e.g. "P1=" and
        ' 0.25 give "P1=0.25". Going through Decimal keeps "G" output in fixed-point form. CDec
        ' throws an OverflowException for NaN, infinities and magnitudes beyond Decimal's range.
        Dim cmd As String = variable + CDec(value).ToString("G", _ci)
        Return Me.Send(cmd)
    End Function
#End Region

#Region "Private routines"
    Private Sub communication_CommunicationClosed(ByVal sender As Communication.IDevice, ByVal e As System.EventArgs)
        ' Drops all Motor objects, so Motor returns Nothing for every number.
        Me._motors = Nothing
    End Sub
    Private Sub communication_CommunicationOpened(ByVal sender As Communication.IDevice, ByVal e As System.EventArgs)
    End Sub
    Private Sub communication_ControllerTypeChanged(ByVal sender As Communication.IDevice, ByVal e As System.EventArgs)
        ' Each call discards the previous Motor objects and builds new ones, so references that
        ' callers still hold point to the old set.
        Me._motors = Nothing
        Me._motors = New Motors
        ' Relies on the PmacTypes ordering: any type at or after tUTiMC gets motors 1 to 32, and
        ' earlier types get motors 1 to 8.
        If CInt(Me.CpuType) >= CInt(PmacTypes.tUTiMC) Then
            For i As Integer = 1 To 32
                Me._motors.Add(CType(i, MotorsEnum), New Motor(Me, CType(i, MotorsEnum)))
            Next i
        Else
            For i As Integer = 1 To 8
                Me._motors.Add(CType(i, MotorsEnum), New Motor(Me, CType(i, MotorsEnum)))
            Next i
        End If
    End Sub
#End Region

End Class
End Namespace
