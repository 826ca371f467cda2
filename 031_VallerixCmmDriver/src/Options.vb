' Groups the controller's option settings. The constructor builds one helper per option area, all
' on the same controller, and the read-only properties return those same instances on every call.
' The other properties read and write single controller parameters directly: the probe types as
' ProbeType values and three flags as 1 or 0.
Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
<ComClass(Options.ClassId, Options.InterfaceId, Options.EventsId)> Public Class Options
  Inherits CmcHelper
  Public Const ClassId As String = "C21F3821-F983-4861-85A5-189763C3D821"
  Public Const InterfaceId As String = "25112582-C194-48c9-9E7D-74947CA1FE91"
  Public Const EventsId As String = "AF16513D-2344-4b45-80C8-BF8BCE9EE399"

  Private _errorMap As OptErrorMap
  Private _phs As OptPHS
  Private _rotary As OptRotary
  Private _twinDrive As OptTwinDrive
  Private _probe As Probe
  ''' <summary>
  ''' Every sub-helper is created here, so each exists for this object's whole life and shares its
  ''' controller.
  ''' </summary>
  Public Sub New(ByRef controller As Controller)
    MyBase.New(controller)
    _errorMap = New OptErrorMap(controller)
    _phs = New OptPHS(controller)
    _rotary = New OptRotary(controller)
    _twinDrive = New OptTwinDrive(controller)
    _probe = New Probe(controller)
  End Sub

  Public ReadOnly Property ErrorMap() As OptErrorMap
    Get
      ErrorMap = _errorMap
    End Get
  End Property

  Public ReadOnly Property PHS() As OptPHS
    Get
      PHS = _phs
    End Get
  End Property

  Public ReadOnly Property Rotary() As OptRotary
    Get
      Rotary = _rotary
    End Get
  End Property

  Public ReadOnly Property TwinDrive() As OptTwinDrive
    Get
      TwinDrive = _twinDrive
    End Get
  End Property

  Public ReadOnly Property Probe() As Probe
    Get
      Probe = _probe
    End Get
  End Property
  Public Property ProbeType1() As ProbeType
    Get
      ' The Double from Val is converted to ProbeType, so a value with no named member still comes
      ' back, and a reply not starting with a number gives 0.
      ProbeType1 = Val(Send("P781"))
    End Get
    Set(ByVal value As ProbeType)
      Send("P781=" + CStr(value))
    End Set
  End Property
  Public Property ProbeType2() As ProbeType
    Get
      ProbeType2 = Val(Send("P783"))
    End Get
    Set(ByVal value As ProbeType)
      Send("P783=" + CStr(value))
    End Set
  End Property
  Public Property ProbeType3() As ProbeType
    Get
      ProbeType3 = Val(Send("P784"))
    End Get
    Set(ByVal value As ProbeType)
      Send("P784=" + CStr(value))
    End Set
  End Property
  ''' <summary>
  ''' Callers get a compiler warning, but the parameter is still read and written.
  ''' </summary>
  <Obsolete("PHC10 option not implemented any more")> _
  Public Property PHC10() As Boolean
    Get
      ' Only a reply of exactly 1 returns True; any other value, 2 included, leaves the default
      ' False, unlike the nonzero test in OptPHS.
      If Val(Send("P298")) = 1 Then PHC10 = True
    End Get
    Set(ByVal value As Boolean)
      ' IIf returns 1 or 0 as an Object, which & turns into the text "1" or "0".
      Send("P298=" & IIf(value, 1, 0))
    End Set
  End Property
  Public Property ProbeInterface() As Boolean
    Get
      If Val(Send("P782")) = 1 Then ProbeInterface = True
    End Get
    Set(ByVal value As Boolean)
      Send("P782=" & IIf(value, 1, 0))
    End Set
  End Property
  Public Property MillMode() As Boolean
    Get
      If Val(Send("P996")) = 1 Then MillMode = True
    End Get
    Set(ByVal value As Boolean)
      Send("P996=" & IIf(value, 1, 0))
    End Set
  End Property
End Class
End Namespace
