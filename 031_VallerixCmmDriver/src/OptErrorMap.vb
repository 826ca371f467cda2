' Maps the controller's error-map settings onto properties, where each read sends the bare
' parameter name through Send and parses the reply with Val and each write sends a name=value
' assignment. Nothing is cached, so every access talks to the controller.
Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
Public Class OptErrorMap
  Inherits CmcHelper
  Sub New(ByRef controller As Controller)
    MyBase.New(controller)
  End Sub
  Public Property ErrorMapSelect() As Boolean
    Get
      ' Shares its parameter with ErrorMapNumSelect; any nonzero map number reads as True.
      ErrorMapSelect = Not (Val(Send("P954")) = 0)
    End Get
    Set(ByVal Value As Boolean)
      If Not Value Then
        Send("P954=0")
      ElseIf Val(Send("P954")) = 0 Then
        Send("P954=1")
      End If
    End Set
  End Property
  Public Property ErrorMapNumSelect() As Double
    Get
      ErrorMapNumSelect = Val(Send("P954"))
    End Get
    Set(ByVal Value As Double)
      ' Invariant culture keeps a period as the decimal separator whatever the PC locale.
      Send("P954=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
    End Set
  End Property
  Public Property ErrorMapVolComp() As Double
    Get
      ErrorMapVolComp = Val(Send("P951"))
    End Get
    Set(ByVal Value As Double)
      Send("P951=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
    End Set
  End Property
  Public Property ErrorMapSquComp() As Double
    Get
      ErrorMapSquComp = Val(Send("P953"))
    End Get
    Set(ByVal Value As Double)
      Send("P953=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
    End Set
  End Property
  Public Property ErrorMapLinComp() As Double
    Get
      ErrorMapLinComp = Val(Send("P952"))
    End Get
    Set(ByVal Value As Double)
      Send("P952=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
    End Set
  End Property
End Class
End Namespace
