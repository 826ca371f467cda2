' Holds one motion move as a 3D point plus radius, velocity, type, move ID, puncture count, and
' current and target rotations about each axis, and converts it to and from a block of 32-bit
' integer registers. The integer constructor and ToRegisters32Int mirror each other: same slot
' order and same scale, dividing on the way in and multiplying with rounding on the way out.
' ToString and ToStringFields give matching tab-separated data and header lines.
Imports Vallerix.Geometry

Namespace Vallerix.Cmm.Driver
<ComClass(MovePoint2.ClassId, MovePoint2.InterfaceId, MovePoint2.EventsId)> Public Class MovePoint2
  Inherits Vallerix.Geometry.Point3D
  Implements Vallerix.Cmm.Driver.IMovePoint
  Public Const ClassId As String = "D0B18501-3D7F-4183-B225-D66F2886B61B"
  Public Const InterfaceId As String = "DB97F3BD-1197-46bf-9D3F-5937CB916884"
  Public Const EventsId As String = "9FF4B5DB-9874-4f93-8F6A-33A36ADAB074"
  Private pR As Double
  Private pType As Long
  Private pVelocity As Double
  ''' <summary>
  ''' Kept as Double but carried unscaled in the register block, so it is only rounded, never
  ''' multiplied or divided by scale.
  ''' </summary>
  Private pPunctureCount As Double
  Private pXRotation As Double
  Private pYRotation As Double
  Private pZRotation As Double
  Private pXRotationTarget As Double
  Private pYRotationTarget As Double
  Private pZRotationTarget As Double
  Private pMoveID As Integer
  ''' <summary>
  ''' Reads a register block in the slot order ToRegisters32Int writes, dividing every slot but the
  ''' puncture count and the packed type word by scale; r13 is never read. The division is floating
  ''' point, so a zero scale gives infinity or NaN rather than an exception.
  ''' </summary>
  Public Sub New( _
      ByVal r0 As Integer, _
      ByVal r1 As Integer, _
      ByVal r2 As Integer, _
      ByVal r3 As Integer, _
      ByVal r4 As Integer, _
      ByVal r5 As Integer, _
      ByVal r6 As Integer, _
      ByVal r7 As Integer, _
      ByVal r8 As Integer, _
      ByVal r9 As Integer, _
      ByVal r10 As Integer, _
      ByVal r11 As Integer, _
      ByVal r12 As Integer, _
      ByVal r13 As Integer, _
      ByVal scale As Integer)
    MyBase.New
    MyBase._x = r0 / scale
    MyBase._y = r1 / scale
    MyBase._z = r2 / scale
    ' Slot 3 packs two values, with the type in the low 12 bits and the move ID in the top 16: r3
    ' = 327683 (5 << 16 plus 3) gives type 3 and ID 5, and bits 12 to 15 are dropped.
    pType = r3 And 4095
    pMoveID = (r3 >> 16) And 65535
    pR = r4 / scale
    pVelocity = r5 / scale
    pPunctureCount = r6
    pXRotation = r7 / scale
    pYRotation = r8 / scale
    pZRotation = r9 / scale
    pXRotationTarget = r10 / scale
    pYRotationTarget = r11 / scale
    pZRotationTarget = r12 / scale
  End Sub
  ''' <summary>
  ''' Values are taken as already in user units, so nothing is scaled; the puncture count and the
  ''' three rotation targets stay at zero until their properties are set.
  ''' </summary>
  Public Sub New( _
  ByVal x As Double, _
  ByVal y As Double, _
  ByVal z As Double, _
  ByVal r As Double, _
  ByVal typ As CncMoveTypes, _
  ByVal vel As Double, _
  ByVal xr As Double, _
  ByVal yr As Double, _
  ByVal zr As Double, _
  ByVal id As Integer)
    MyBase._x = x
    MyBase._y = y
    MyBase._z = z
    pR = r
    pType = CInt(typ)
    pVelocity = vel
    pXRotation = xr
    pYRotation = yr
    pZRotation = zr
    pMoveID = id
  End Sub
  Public Property R() As Double _
      Implements Vallerix.Cmm.Driver.IMovePoint.R
    Get
      R = pR
    End Get
    Set(ByVal Value As Double)
      pR = Value
    End Set
  End Property
  Public Property PunctureCount() As Double _
    Implements Vallerix.Cmm.Driver.IMovePoint.PunctureCount
    Get
      PunctureCount = pPunctureCount
    End Get
    Set(ByVal value As Double)
      pPunctureCount = value
    End Set
  End Property
  Public Property XRT() As Double _
      Implements Vallerix.Cmm.Driver.IMovePoint.XRotationTarget
    Get
      XRT = pXRotationTarget
    End Get
    Set(ByVal Value As Double)
      pXRotationTarget = Value
    End Set
  End Property
  Property YRT() As Double _
      Implements Vallerix.Cmm.Driver.IMovePoint.YRotationTarget
    Get
      YRT = pYRotationTarget
    End Get
    Set(ByVal Value As Double)
      pYRotationTarget = Value
    End Set
  End Property
  Property ZRT() As Double _
      Implements Vallerix.Cmm.Driver.IMovePoint.ZRotationTarget
    Get
      ZRT = pZRotationTarget
    End Get
    Set(ByVal Value As Double)
      pZRotationTarget = Value
    End Set
  End Property
  Property XR() As Double _
      Implements Vallerix.Cmm.Driver.IMovePoint.XRotation
    Get
      XR = pXRotation
    End Get
    Set(ByVal Value As Double)
      pXRotation = Value
    End Set
  End Property
  Property YR() As Double _
      Implements Vallerix.Cmm.Driver.IMovePoint.YRotation
    Get
      YR = pYRotation
    End Get
    Set(ByVal Value As Double)
      pYRotation = Value
    End Set
  End Property
  Property ZR() As Double _
      Implements Vallerix.Cmm.Driver.IMovePoint.ZRotation
    Get
      ZR = pZRotation
    End Get
    Set(ByVal Value As Double)
      pZRotation = Value
    End Set
  End Property
  Property Type() As CncMoveTypes _
      Implements Vallerix.Cmm.Driver.IMovePoint.Type
    Get
      Type = pType
    End Get
    Set(ByVal Value As CncMoveTypes)
      pType = CInt(Value)
    End Set
  End Property
  Property Velocity() As Double _
      Implements Vallerix.Cmm.Driver.IMovePoint.Velocity
    Get
      Velocity = pVelocity
    End Get
    Set(ByVal Value As Double)
      pVelocity = Value
    End Set
  End Property
  Property MoveID() As Integer _
    Implements Vallerix.Cmm.Driver.IMovePoint.MoveID
    Get
      MoveID = pMoveID
    End Get
    Set(ByVal Value As Integer)
      pMoveID = Value
    End Set
  End Property
  ''' <summary>
  ''' Builds 14 integers, indexes 0 to 13. CInt rounds halves to even and throws OverflowException
  ''' when a product leaves the Integer range; x = 12.3456 with scale 1000 becomes 12346.
  ''' </summary>
  Public Function ToRegisters32Int(ByVal scale As Integer) As Integer() Implements Vallerix.Cmm.Driver.IMovePoint.ToRegisters32Int
    Dim tmp As Integer()
    ReDim tmp(13)
    tmp(0) = CInt(Me._x * scale)
    tmp(1) = CInt(Me._y * scale)
    tmp(2) = CInt(Me._z * scale)
    ' An ID above 32767 lands in the sign bit, so the word reads negative; the mask in the integer
    ' constructor recovers the ID.
    tmp(3) = (Me.pType And 4095) + ((Me.pMoveID And 65535) << 16)
    tmp(4) = CInt(Me.pR * scale)
    tmp(5) = CInt(Me.pVelocity * scale)
    tmp(6) = CInt(Me.pPunctureCount)
    tmp(7) = CInt(Me.pXRotation * scale)
    tmp(8) = CInt(Me.pYRotation * scale)
    tmp(9) = CInt(Me.pZRotation * scale)
    tmp(10) = CInt(Me.pXRotationTarget * scale)
    tmp(11) = CInt(Me.pYRotationTarget * scale)
    tmp(12) = CInt(Me.pZRotationTarget * scale)
    ' The last slot carries no data and is always zero.
    tmp(13) = 0
    ToRegisters32Int = tmp
  End Function
  ''' <summary>
  ''' Same column order as ToStringFields, with the type as its number; &amp; formats the numbers in
  ''' the current culture.
  ''' </summary>
  Overrides Function ToString() As String
    ToString = pMoveID & vbTab & _
    _x & vbTab & _
    _y & vbTab & _
    _z & vbTab & _
    pR & vbTab & _
    pVelocity & vbTab & _
    pType & vbTab & _
    pXRotation & vbTab & _
    pYRotation & vbTab & _
    pZRotation & vbTab & _
    pXRotationTarget & vbTab & _
    pYRotationTarget & vbTab & _
    pZRotationTarget & vbTab & _
    pPunctureCount
  End Function
  Public Function ToStringFields() As String _
      Implements Vallerix.Cmm.Driver.IMovePoint.ToStringFields
    ToStringFields = "Move ID" & vbTab & _
    "X" & vbTab & _
    "Y" & vbTab & _
    "Z" & vbTab & _
    "R" & vbTab & _
    "Velocity" & vbTab & _
    "Type" & vbTab & _
    "X rotation" & vbTab & _
    "Y rotation" & vbTab & _
    "Z rotation" & vbTab & _
    "X rotation target" & vbTab & _
    "Y rotation target" & vbTab & _
    "Z rotation target" & vbTab & _
    "Puncture count"
  End Function
End Class
End Namespace
