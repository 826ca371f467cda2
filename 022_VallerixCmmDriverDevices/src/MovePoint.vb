' Holds one CNC trajectory point in a single tMovePoint value and converts it between engineering
' values, scaled integer register arrays and tab-separated text. The named properties are views
' onto generic fields: X, Y, Z and R map to Val01 to Val04, the rotations to Val05 to Val07, their
' targets to Val08 to Val10, velocity to Val11 and the puncture count to Par01. With the same
' scale, the register constructor reverses the packing of ToRegisters24Int.
Imports Vallerix.Cmm.Driver.Interface.v400
''' <summary>
''' Represents a cnc trajectory Point
''' </summary>
Public Class MovePoint
    Implements IMovePoint
    ''' <summary>
    ''' Every constructor writes into this one value without replacing it. Fields a constructor
    ''' skips keep what Nothing initialised them to.
    ''' </summary>
    Private _mp As tMovePoint = Nothing

    ''' <summary>
    ''' Decodes a 14-register block by dividing each coordinate register by scale, so r0 = 12345 at
    ''' scale 1000 gives X = 12.345. r6 is taken unscaled as the puncture count, and r13 is ignored.
    ''' A scale of 0 gives infinities or NaN from the Double division, not an exception.
    ''' </summary>
    Public Sub New(ByVal r0 As Integer, ByVal r1 As Integer, ByVal r2 As Integer, _
                   ByVal r3 As Integer, ByVal r4 As Integer, ByVal r5 As Integer, _
                   ByVal r6 As Integer, ByVal r7 As Integer, ByVal r8 As Integer, _
                   ByVal r9 As Integer, ByVal r10 As Integer, ByVal r11 As Integer, _
                   ByVal r12 As Integer, ByVal r13 As Integer, ByVal scale As Integer)

        _mp.Val01 = CDbl(r0) / scale
        _mp.Val02 = CDbl(r1) / scale
        _mp.Val03 = CDbl(r2) / scale
        ' r3 packs two values: the low 12 bits are the move type and the bits above are the move
        ' ID. For example, r3 = 8195 (2 × 4096 + 3) gives Type 3 and MoveID 2.
        _mp.Type = r3 And 4095
        _mp.MoveID = r3 >> 12
        _mp.Val04 = CDbl(r4) / scale
        _mp.Val11 = CDbl(r5) / scale
        _mp.Par01 = CInt(r6)
        _mp.Val05 = CDbl(r7) / scale
        _mp.Val06 = CDbl(r8) / scale
        _mp.Val07 = CDbl(r9) / scale
        _mp.Val08 = CDbl(r10) / scale
        _mp.Val09 = CDbl(r11) / scale
        _mp.Val10 = CDbl(r12) / scale

    End Sub

    ''' <summary>
    ''' Builds a point from engineering values. The rotation targets and the puncture count are not
    ''' set here.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, _
                   ByVal r As Double, ByVal typ As CncMoveTypes, ByVal vel As Double, _
                   ByVal xr As Double, ByVal yr As Double, ByVal zr As Double, ByVal id As Integer)
        _mp.Val01 = x
        _mp.Val02 = y
        _mp.Val03 = z
        _mp.Val04 = r
        _mp.Type = typ
        _mp.Val11 = vel
        _mp.Val05 = xr
        _mp.Val06 = yr
        _mp.Val07 = zr
        _mp.MoveID = id
    End Sub
    ''' <summary>
    ''' Takes already-scaled values. par01 goes through CInt, which rounds halves to even, so 2.5
    ''' becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public Sub New(ByVal val01 As Double, ByVal val02 As Double, ByVal val03 As Double, _
                   ByVal val04 As Double, ByVal val05 As Double, ByVal val06 As Double, _
                   ByVal val07 As Double, ByVal val08 As Double, ByVal val09 As Double, _
                   ByVal val10 As Double, ByVal val11 As Double, ByVal par01 As Double, _
                   ByVal moveID As Integer, ByVal type As Integer)

        _mp.Val01 = val01
        _mp.Val02 = val02
        _mp.Val03 = val03
        _mp.Val04 = val04
        _mp.Val11 = val11
        _mp.Par01 = CInt(par01)
        _mp.Val05 = val05
        _mp.Val06 = val06
        _mp.Val07 = val07
        _mp.Val08 = val08
        _mp.Val09 = val09
        _mp.Val10 = val10
        _mp.MoveID = moveID
        _mp.Type = type

    End Sub

    Public Property X As Double Implements IMovePoint.X
        Get
            Return _mp.Val01
        End Get
        Set(ByVal value As Double)
            _mp.Val01 = value
        End Set
    End Property
    Public Property Y As Double Implements IMovePoint.Y
        Get
            Return _mp.Val02
        End Get
        Set(ByVal value As Double)
            _mp.Val02 = value
        End Set
    End Property
    Public Property Z As Double Implements IMovePoint.Z
        Get
            Return _mp.Val03
        End Get
        Set(ByVal value As Double)
            _mp.Val03 = value
        End Set
    End Property
    Public Property R As Double Implements IMovePoint.R
        Get
            Return _mp.Val04
        End Get
        Set(ByVal value As Double)
            _mp.Val04 = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as an Integer, so a set value of 2.7 reads back as 3.
    ''' </summary>
    Public Property PunctureCount As Double Implements IMovePoint.PunctureCount
        Get
            Return _mp.Par01
        End Get
        Set(ByVal value As Double)
            _mp.Par01 = CInt(value)
        End Set
    End Property
    Public Property XRotationTarget As Double Implements IMovePoint.XRotationTarget
        Get
            Return _mp.Val08
        End Get
        Set(ByVal value As Double)
            _mp.Val08 = value
        End Set
    End Property
    Public Property YRotationTarget As Double Implements IMovePoint.YRotationTarget
        Get
            Return _mp.Val09
        End Get
        Set(ByVal value As Double)
            _mp.Val09 = value
        End Set
    End Property
    Public Property ZRotationTarget As Double Implements IMovePoint.ZRotationTarget
        Get
            Return _mp.Val10
        End Get
        Set(ByVal value As Double)
            _mp.Val10 = value
        End Set
    End Property
    Public Property XRotation As Double Implements IMovePoint.XRotation
        Get
            Return _mp.Val05
        End Get
        Set(ByVal value As Double)
            _mp.Val05 = value
        End Set
    End Property
    Public Property YRotation As Double Implements IMovePoint.YRotation
        Get
            Return _mp.Val06
        End Get
        Set(ByVal value As Double)
            _mp.Val06 = value
        End Set
    End Property
    Public Property ZRotation As Double Implements IMovePoint.ZRotation
        Get
            Return _mp.Val07
        End Get
        Set(ByVal value As Double)
            _mp.Val07 = value
        End Set
    End Property
    ''' <summary>
    ''' Move type
    ''' </summary>
    ''' <value>Movetypes of the controller</value>
    Public Property Type As CncMoveTypes Implements IMovePoint.Type
        Get
            Return _mp.Type
        End Get
        Set(ByVal value As CncMoveTypes)
            _mp.Type = value
        End Set
    End Property
    Public Property Velocity As Double Implements IMovePoint.Velocity
        Get
            Return _mp.Val11
        End Get
        Set(ByVal value As Double)
            _mp.Val11 = value
        End Set
    End Property
    Public Property MoveID As Integer Implements IMovePoint.MoveID
        Get
            Return _mp.MoveID
        End Get
        Set(ByVal value As Integer)
            _mp.MoveID = value
        End Set
    End Property

    ''' <summary>
    ''' Each Double is multiplied by scale and rounded with CInt, so X = 12.345 at scale 1000
    ''' becomes 12345. A product beyond the Integer range throws OverflowException. Register 13 is
    ''' always 0.
    ''' </summary>
    Public Function ToRegisters24Int(ByVal scale As Integer) As Integer() Implements IMovePoint.ToRegisters24Int
        Dim r(13) As Integer
        r(0) = CInt(_mp.Val01 * scale)
        r(1) = CInt(_mp.Val02 * scale)
        r(2) = CInt(_mp.Val03 * scale)
        ' Both Type and MoveID keep only their low 12 bits, with MoveID shifted into bits 12 to
        ' 23. Type 3 with MoveID 2 gives 8195, and MoveID 4097 is stored as 1.
        r(3) = (_mp.Type And 4095) + ((_mp.MoveID And 4095) << 12)
        r(4) = CInt(_mp.Val04 * scale)
        r(5) = CInt(_mp.Val11 * scale)
        r(6) = CInt(_mp.Par01)
        r(7) = CInt(_mp.Val05 * scale)
        r(8) = CInt(_mp.Val06 * scale)
        r(9) = CInt(_mp.Val07 * scale)
        r(10) = CInt(_mp.Val08 * scale)
        r(11) = CInt(_mp.Val09 * scale)
        r(12) = CInt(_mp.Val10 * scale)
        r(13) = 0

        Return r
    End Function
    ''' <summary>
    ''' Uses the same register order and scaling as ToRegisters24Int; only register 3 is packed
    ''' differently.
    ''' </summary>
    Public Function ToRegisters32Int(ByVal scale As Integer) As Integer() Implements IMovePoint.ToRegisters32Int
        Dim r(13) As Integer
        r(0) = CInt(_mp.Val01 * scale)
        r(1) = CInt(_mp.Val02 * scale)
        r(2) = CInt(_mp.Val03 * scale)
        ' Here MoveID keeps 16 bits and sits in bits 16 to 31, so MoveID 2 with Type 3 gives
        ' 131075. A MoveID of 32768 or more sets the sign bit and makes r(3) negative. The
        ' register constructor decodes with a 12-bit shift, which matches the 24-bit layout.
        r(3) = (_mp.Type And 4095) + ((_mp.MoveID And 65535) << 16)
        r(4) = CInt(_mp.Val04 * scale)
        r(5) = CInt(_mp.Val11 * scale)
        r(6) = CInt(_mp.Par01)
        r(7) = CInt(_mp.Val05 * scale)
        r(8) = CInt(_mp.Val06 * scale)
        r(9) = CInt(_mp.Val07 * scale)
        r(10) = CInt(_mp.Val08 * scale)
        r(11) = CInt(_mp.Val09 * scale)
        r(12) = CInt(_mp.Val10 * scale)
        r(13) = 0

        Return r
    End Function

    ''' <summary>
    ''' Columns follow the header order of ToStringFields, which differs from the register order.
    ''' Numbers are formatted with the current culture.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _mp.MoveID & vbTab & _
        _mp.Val01 & vbTab & _
        _mp.Val02 & vbTab & _
        _mp.Val03 & vbTab & _
        _mp.Val04 & vbTab & _
        _mp.Val11 & vbTab & _
        _mp.Type & vbTab & _
        _mp.Val05 & vbTab & _
        _mp.Val06 & vbTab & _
        _mp.Val07 & vbTab & _
        _mp.Val08 & vbTab & _
        _mp.Val09 & vbTab & _
        _mp.Val10 & vbTab & _
        _mp.Par01
    End Function

    Public Function ToStringFields() As String Implements IMovePoint.ToStringFields
        Return "Move ID" & vbTab & _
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

    Public Function ToStructMovePoint() As tMovePoint Implements IMovePoint.ToStructMovePoint
        Return _mp
    End Function
End Class
