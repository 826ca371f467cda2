''' <summary>
''' Two readings of a controller's global status register behind IGlobalStatusRegister. Each
''' constructor stores the hex text and parses it at once, so malformed input fails in the
''' constructor and the flags stay fixed afterwards. The Turbo variant derives both flags from mask
''' tests on the register. The Ppmac variant takes NoClocks from a mask test and
''' DataGatheringFunctionOn from a separate gather-enable value. ToString returns the hex text
''' exactly as given.
''' </summary>
Public Class GlobalStatusRegisterTurbo
  Implements IGlobalStatusRegister

  Private _rhex As String
  Private _rxbit19 As Boolean
  Private _rxbit3 As Boolean

  Public Sub New(ByVal rhex As String)
    _rhex = rhex
    Parse()
  End Sub

  Private Sub Parse()
    ' Convert.ToUInt64 with base 16 throws FormatException on non-hex characters. The result is
    ' narrowed implicitly to Int64, which throws OverflowException when it exceeds
    ' 7FFFFFFFFFFFFFFF.
    Dim rxi As Int64 = Convert.ToUInt64(_rhex, 16)

    ' Each flag is True only when every bit of its mask is also set in the register value; all
    ' other bits are ignored.
    _rxbit19 = ((rxi And 8796093022208) = 8796093022208)
    _rxbit3 = ((rxi And 134217728) = 134217728)
  End Sub

  ReadOnly Property DataGatheringFunctionOn() As Boolean Implements IGlobalStatusRegister.DataGatheringFunctionOn
    Get
      Return _rxbit19
    End Get
  End Property
  ReadOnly Property NoClocks() As Boolean Implements IGlobalStatusRegister.NoClocks
    Get
      Return _rxbit3
    End Get
  End Property
  Public Overrides Function ToString() As String
    Return _rhex
  End Function
End Class

Public Class GlobalStatusRegisterPpmac
  Implements IGlobalStatusRegister

  Private _rhex As String
  Private _rgather_enable As String
  Private _r0bit8 As Boolean
  Private _gather_enable As Integer

  Public Sub New(ByVal rhex As String, ByVal gather_enable As String)
    _rhex = rhex
    _rgather_enable = gather_enable
    Parse()
  End Sub

  Private Sub Parse()
    ' Same parse and narrowing to Int64 as the Turbo variant, with the same exceptions on bad or
    ' oversized input.
    Dim rxi As Int64 = Convert.ToUInt64(_rhex, 16)

    _r0bit8 = ((rxi And 16777216) = 16777216)
    ' Convert.ToInt32 on a string gives 0 for Nothing and throws FormatException for non-numeric
    ' text, so a malformed gather value fails in the constructor.
    _gather_enable = Convert.ToInt32(_rgather_enable)
  End Sub

  ReadOnly Property DataGatheringFunctionOn() As Boolean Implements IGlobalStatusRegister.DataGatheringFunctionOn
    Get
      ' Only the value 2 counts as gathering on: "2" gives True, while "0", "1" or "3" give False.
      Select Case _gather_enable
        Case 2
          Return True
        Case Else
          Return False
      End Select
    End Get
  End Property
  ReadOnly Property NoClocks() As Boolean Implements IGlobalStatusRegister.NoClocks
    Get
      Return _r0bit8
    End Get
  End Property
  Public Overrides Function ToString() As String
    Return _rhex
  End Function
End Class
