' Wraps the hex text of a global status register reply and decodes it once in the constructor into
' the single flag exposed as DataGatheringFunctionOn, while ToString returns the original text.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Namespace Vallerix.BrileLin.Driver
<ComClass(GlobalStatusRegister.ClassId, GlobalStatusRegister.InterfaceId, GlobalStatusRegister.EventsId)> _
Public Class GlobalStatusRegister

  Public Const ClassId As String = "AB826709-1CF4-4986-9179-5CB56D9C999F"
  Public Const InterfaceId As String = "28146F51-F419-4cba-A064-861EE2CF2A20"
  Public Const EventsId As String = "43121A7C-8806-484d-8B6A-74A317B8C485"

  Private _rhex As String
  Private _rxbit19 As Boolean

  Public Sub New(ByVal rhex As String)
    _rhex = rhex
    Parse()
  End Sub

  Private Sub Parse()
    Dim r As Long
    ' Convert.ToUInt64 with base 16 throws on text that is not hex or exceeds 64 bits, so
    ' construction fails on such input.
    r = CType(Convert.ToUInt64(_rhex, 16), Long)
    _rxbit19 = (r And 8796093022208L) = 8796093022208L
  End Sub

  Public ReadOnly Property DataGatheringFunctionOn() As Boolean
    Get
      Return _rxbit19
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return _rhex
  End Function

End Class
End Namespace
