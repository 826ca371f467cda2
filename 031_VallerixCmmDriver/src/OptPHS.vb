' Wraps the controller's PHS settings like the other option helpers: getters send a parameter or
' M-variable name and parse the reply with Val, and setters send a name=value assignment, with
' nothing cached. Booleans are written as 1 or 0 and read as True for any nonzero reply.
Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
<ComClass(OptPHS.ClassId, OptPHS.InterfaceId, OptPHS.EventsId)> Public Class OptPHS
  Inherits CmcHelper
  Public Const ClassId As String = "11A74F23-A3F7-4b8a-A2AF-8CC0C7BC2D78"
  Public Const InterfaceId As String = "C6235040-3C52-4540-8511-90DCAB3F7460"
  Public Const EventsId As String = "8C115B5A-3BD2-4cdd-ADAB-347F7A58384C"

  Public Sub New(ByRef controller As Controller)
    MyBase.New(controller)
  End Sub
  Public Property PHSEnable() As Double
    Get
      PHSEnable = Val(Send("P1009"))
    End Get
    Set(ByVal value As Double)
      ' CStr formats with the current culture, so the decimal separator sent follows the PC
      ' locale.
      Send("P1009=" + CStr(value))
    End Set
  End Property
  Public Property PHSScaleRes() As Double
    Get
      PHSScaleRes = Val(Send("P195"))
    End Get
    Set(ByVal value As Double)
      Send("P195=" + CStr(value))
    End Set
  End Property
  Public Property PHSCNCPosAcc() As Double
    Get
      PHSCNCPosAcc = Val(Send("P1001"))
    End Get
    Set(ByVal value As Double)
      Send("P1001=" + CStr(value))
    End Set
  End Property
  Public Property PHSCNCPosVel() As Double
    Get
      PHSCNCPosVel = Val(Send("P1000"))
    End Get
    Set(ByVal value As Double)
      Send("P1000=" + CStr(value))
    End Set
  End Property
  Public Property PHSTargetSmal() As Double
    Get
      PHSTargetSmal = Val(Send("P1015"))
    End Get
    Set(ByVal value As Double)
      Send("P1015=" + CStr(value))
    End Set
  End Property
  Public Property PHSTargetBig() As Double
    Get
      PHSTargetBig = Val(Send("P1014"))
    End Get
    Set(ByVal value As Double)
      Send("P1014=" + CStr(value))
    End Set
  End Property
  Public Property PHSRegTime() As Double
    Get
      PHSRegTime = Val(Send("P1016"))
    End Get
    Set(ByVal value As Double)
      Send("P1016=" + CStr(value))
    End Set
  End Property
  ''' <summary>
  ''' Read only; a reply that does not start with a number parses as 0 and reads False.
  ''' </summary>
  Public ReadOnly Property PHSHome() As Boolean
    Get
      PHSHome = Not (Val(Send("M859")) = 0)
    End Get
  End Property
  Public Property PHSSemapore() As Boolean
    Get
      PHSSemapore = Not (Val(Send("M873")) = 0)
    End Get
    Set(ByVal value As Boolean)
      ' The flag is sent as 1 or 0, as the Options flags write.
      Send("M873=" + CStr(IIf(value, 1, 0)))
    End Set
  End Property
  Public Property PHSMoveTimeExt() As Boolean
    Get
      ' Written as 1 or 0, yet any nonzero value the controller holds reads back as True.
      PHSMoveTimeExt = Not (Val(Send("P982")) = 0)
    End Get
    Set(ByVal value As Boolean)
      Send("P982=" + CStr(IIf(value, 1, 0)))
    End Set
  End Property
End Class
End Namespace
