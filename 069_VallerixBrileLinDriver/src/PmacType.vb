' Describes a controller's family and clock multiplier, either built directly or parsed from the
' controller's type reply text. Parse is shared: it can just check a string, or fill an instance
' passed through the ByRef obj. The String constructor passes itself to Parse, so the parsed
' values land in its own fields. ToString writes the family name followed by ", X" and the
' multiplier.
Imports System.Runtime.InteropServices

Namespace Vallerix.BrileLin.Driver
<ComClass(PmacType.ClassId, PmacType.InterfaceId, PmacType.EventsId)> _
Public Class PmacType

  Public Const ClassId As String = "62AA27A8-4E63-44d6-8CB6-4868A03B2653"
  Public Const InterfaceId As String = "8724FE93-51CD-499d-8AAC-937D085B5671"
  Public Const EventsId As String = "56F25D94-4B01-40fa-82AA-B16867BBD8A5"

  Private mType As PmacTypes = PmacTypes.Unknown
  Private mClk As Short

  Public Sub New()
  End Sub

  Public Sub New(ByVal type As PmacTypes, ByVal clk As Short)
    mType = type
    mClk = clk
  End Sub

  Public Sub New(ByVal type As String)
    Parse(type, Me)
  End Sub

  ''' <summary>
  ''' Returns False only when type is Nothing, leaving obj unchanged; any other string returns True,
  ''' and an unrecognised first field gives Unknown with multiplier 0.
  ''' </summary>
  Public Shared Function Parse(ByVal type As String, Optional ByRef obj As PmacType = Nothing) As Boolean
    Dim ptype As PmacTypes
    Dim pdata() As String
    Dim clk As Short

    If Not type Is Nothing Then
      ' Line breaks, spaces, tabs and the ASCII ACK character are stripped and the text is
      ' upper-cased before splitting, so "pmac2, clkx2" reads the same as "PMAC2,CLKX2".
      type = Replace(type, vbCr, "")
      type = Replace(type, vbLf, "")
      type = Replace(type, " ", "")
      type = Replace(type, vbTab, "")
      type = Replace(type, Chr(6), "")
      type = UCase(type)

      pdata = type.Split(New Char() {","C})

      If pdata.Length > 0 Then
        If pdata(0) = "PMAC1" Then
          ptype = PmacTypes.PMAC1
        ElseIf pdata(0) = "PMAC2" Then
          ptype = PmacTypes.PMAC2
        ElseIf pdata(0) = "PMACUL" Then
          ptype = PmacTypes.PMACUL
        ElseIf pdata(0) = "TURBO1" Then
          ptype = PmacTypes.TURBO1
        ElseIf pdata(0) = "TURBO2" Then
          ptype = PmacTypes.TURBO2
        ElseIf pdata(0) = "TURBOU" Then
          ptype = PmacTypes.TURBOU
        Else
          ptype = PmacTypes.Unknown
        End If

        Select Case ptype
          Case PmacTypes.PMAC1, PmacTypes.PMAC2, PmacTypes.PMACUL
            ' PMAC replies carry the multiplier in any field containing CLK: "CLKX2" becomes "X2",
            ' then "2", so Val yields 2. If several fields match the last wins, and if none
            ' matches the multiplier stays 0.
            For Each pd As String In pdata
              If InStr(pd, "CLK") > 0 Then
                pd = pd.Replace("CLK", "")
                clk = CType(Val(pd.Replace("X", "")), Short)
              End If
            Next
          Case PmacTypes.TURBO1, PmacTypes.TURBO2, PmacTypes.TURBOU
            ' Turbo replies take the multiplier from the second field, e.g. "TURBO2,X4" gives 4,
            ' so the reply must contain a comma.
            clk = CType(Val(pdata(1).Replace("X", "")), Short)
        End Select

        If Not obj Is Nothing Then
          obj.mType = ptype
          obj.mClk = clk
        End If
        Parse = True
      Else
        Parse = False
      End If
    End If

    Return CType(Parse, Boolean)
  End Function

#Region "Properties"
  Public Property [Type]() As PmacTypes
    Get
      Return mType
    End Get
    Set(ByVal value As PmacTypes)
      mType = value
    End Set
  End Property
  Public Property ClockMultiplier() As Short
    Get
      Return mClk
    End Get
    Set(ByVal value As Short)
      mClk = value
    End Set
  End Property
#End Region

#Region "Methods"
  Public Overrides Function ToString() As String
    Dim typ As String

    Select Case mType
      Case PmacTypes.PMAC1
        typ = "PMAC1"
      Case PmacTypes.PMAC2
        typ = "PMAC2"
      Case PmacTypes.PMACUL
        typ = "PMACUL"
      Case PmacTypes.TURBO1
        typ = "TURBO1"
      Case PmacTypes.TURBO2
        typ = "TURBO2"
      Case PmacTypes.TURBOU
        typ = "TURBOU"
      Case Else
        typ = "UNKNOWN"
    End Select

    Return typ & ", " & "X" & mClk
  End Function
#End Region

End Class

End Namespace
