' Holds one CNC move as a 3D point with radius, velocity, move type, move ID, puncture count, and
' current and target rotations about three axes. It converts to and from a block of 14 integer
' registers. The register constructor divides each scaled register by scale, and ToRegisters32Int
' multiplies by scale again, so a round trip only gives back the same values when both sides use
' the same scale. Register 3 packs the type into its low 12 bits and the move ID into bits 16 to
' 27. ToString and ToStringFields give a tab-separated row and its header in the same column
' order, so the two must be changed together.
Imports System.Runtime.InteropServices
Imports System.Math
Imports Vallerix
Imports Vallerix.Geometry
Imports Vallerix.Library
Imports Vallerix.Library.Axis3
Imports Vallerix.Library.Diagnostics
Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
    <ComClass("38D97359-E31A-479e-9BE5-56656D1EFC93", "13A60F2A-6753-4c56-9ECB-D032948A3BE2", "1050EE6E-8EC2-4eda-BF4C-D28C51CC0D96")> _
    Public Class MovePoint
        Inherits Geometry.Point3D
        Implements IMovePoint

#Region "COM GUIDs"
        ''' <summary>
        ''' These three constants repeat the GUIDs in the ComClass attribute above and must stay
        ''' identical to them.
        ''' </summary>
        Public Const ClassId As String = "38D97359-E31A-479e-9BE5-56656D1EFC93"
        Public Const InterfaceId As String = "13A60F2A-6753-4c56-9ECB-D032948A3BE2"
        Public Const EventsId As String = "1050EE6E-8EC2-4eda-BF4C-D28C51CC0D96"
#End Region

        Private pR As Double
        ''' <summary>
        ''' Stored as Long although exposed as CncMoveTypes; only its low 12 bits reach the register
        ''' block.
        ''' </summary>
        Private pType As Long
        Private pVelocity As Double
        ''' <summary>
        ''' A Double, but it carries a plain count: it is never divided or multiplied by scale.
        ''' </summary>
        Private pPunctureCount As Double
        Private pXRotation As Double
        Private pYRotation As Double
        Private pZRotation As Double
        ''' <summary>
        ''' The three target rotations are filled only by the register constructor or their setters;
        ''' the Double constructor leaves them at zero.
        ''' </summary>
        Private pXRotationTarget As Double
        Private pYRotationTarget As Double
        Private pZRotationTarget As Double
        Private pMoveID As Integer

        'Kommando 522
        Public Sub New(ByVal r0 As Integer, ByVal r1 As Integer, ByVal r2 As Integer, ByVal r3 As Integer, ByVal r4 As Integer, ByVal r5 As Integer, ByVal r6 As Integer, ByVal r7 As Integer, ByVal r8 As Integer, ByVal r9 As Integer, ByVal r10 As Integer, ByVal r11 As Integer, ByVal r12 As Integer, ByVal r13 As Integer, ByVal scale As Integer)
            ' The / operator yields a Double, so r0 = 12345 with scale = 1000 gives X = 12.345. A
            ' scale of zero gives infinities or NaN here instead of an exception.
            _x = r0 / scale
            _y = r1 / scale
            _z = r2 / scale
            ' Unpacks register 3, for example r3 = 327683 (hex 50003): the low 12 bits give type
            ' 3, and shifting right by 16 then masking gives move ID 5. Bits 12 to 15 and those
            ' above bit 27 are discarded.
            pType = r3 And 4095
            pMoveID = (r3 >> 16) And 4095
            pR = r4 / scale
            pVelocity = r5 / scale
            ' The puncture count is taken raw, without dividing by scale.
            pPunctureCount = r6
            pXRotation = r7 / scale
            pYRotation = r8 / scale
            pZRotation = r9 / scale
            pXRotationTarget = r10 / scale
            pYRotationTarget = r11 / scale
            pZRotationTarget = r12 / scale
        End Sub

        ''' <summary>
        ''' Takes values already in their final units, with no scaling; puncture count and the
        ''' target rotations stay zero.
        ''' </summary>
        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal r As Double, ByVal typ As CncMoveTypes, ByVal vel As Double, ByVal xr As Double, ByVal yr As Double, ByVal zr As Double, ByVal id As Integer)
            _x = x
            _y = y
            _z = z
            pR = r
            pType = typ
            pVelocity = vel
            pXRotation = xr
            pYRotation = yr
            pZRotation = zr
            pMoveID = id
        End Sub
        Property R() As Double Implements IMovePoint.R
            Get
                Return pR
            End Get
            Set(ByVal Value As Double)
                pR = Value
            End Set
        End Property
        Property PunctureCount() As Double Implements IMovePoint.PunctureCount
            Get
                Return pPunctureCount
            End Get
            Set(ByVal Value As Double)
                pPunctureCount = Value
            End Set
        End Property
        Public Property XRT() As Double Implements IMovePoint.XRotationTarget
            Get
                Return pXRotationTarget
            End Get
            Set(ByVal Value As Double)
                pXRotationTarget = Value
            End Set
        End Property
        Public Property YRT() As Double Implements IMovePoint.YRotationTarget
            Get
                Return pYRotationTarget
            End Get
            Set(ByVal Value As Double)
                pYRotationTarget = Value
            End Set
        End Property
        Public Property ZRT() As Double Implements IMovePoint.ZRotationTarget
            Get
                Return pZRotationTarget
            End Get
            Set(ByVal Value As Double)
                pZRotationTarget = Value
            End Set
        End Property
        Public Property XR() As Double Implements IMovePoint.XRotation
            Get
                Return pXRotation
            End Get
            Set(ByVal Value As Double)
                pXRotation = Value
            End Set
        End Property
        Public Property YR() As Double Implements IMovePoint.YRotation
            Get
                Return pYRotation
            End Get
            Set(ByVal Value As Double)
                pYRotation = Value
            End Set
        End Property
        Public Property ZR() As Double Implements IMovePoint.ZRotation
            Get
                Return pZRotation
            End Get
            Set(ByVal Value As Double)
                pZRotation = Value
            End Set
        End Property
        ''' <summary>
        ''' The getter converts the stored Long back to the enum. The setter stores the whole value,
        ''' but ToRegisters32Int keeps only its low 12 bits.
        ''' </summary>
        Public Property Type() As CncMoveTypes Implements IMovePoint.Type
            Get
                Return pType
            End Get
            Set(ByVal Value As CncMoveTypes)
                pType = Value
            End Set
        End Property
        Public Property Velocity() As Double Implements IMovePoint.Velocity
            Get
                Return pVelocity
            End Get
            Set(ByVal Value As Double)
                pVelocity = Value
            End Set
        End Property
        ''' <summary>
        ''' Only 12 bits survive ToRegisters32Int, so IDs from 0 to 4095 round-trip, while 4097
        ''' comes back as 1.
        ''' </summary>
        Public Property MoveID() As Integer Implements IMovePoint.MoveID
            Get
                Return pMoveID
            End Get
            Set(ByVal Value As Integer)
                pMoveID = Value
            End Set
        End Property
        ''' <summary>
        ''' Each Double times scale is converted to Integer implicitly, which rounds to the nearest
        ''' integer (halves to even). A result outside the Integer range throws OverflowException,
        ''' for example X = 3000 with scale = 1000000.
        ''' </summary>
        Public Function ToRegisters32Int(ByVal scale As Integer) As Integer() Implements IMovePoint.ToRegisters32Int
            Dim regs(13) As Integer
            regs(0) = _x * scale
            regs(1) = _y * scale
            regs(2) = _z * scale
            ' Inverse of the constructor's unpacking: type 3 and ID 5 give 3 + (5 << 16) = 327683.
            regs(3) = (pType And 4095) + ((pMoveID And 4095) << 16)
            regs(4) = pR * scale
            regs(5) = pVelocity * scale
            ' Rounded to an integer but not scaled, matching the constructor's unscaled read of
            ' r6.
            regs(6) = pPunctureCount
            regs(7) = pXRotation * scale
            regs(8) = pYRotation * scale
            regs(9) = pZRotation * scale
            regs(10) = pXRotationTarget * scale
            regs(11) = pYRotationTarget * scale
            regs(12) = pZRotationTarget * scale
            ' Register 13 is always written as zero, and the register constructor never reads r13.
            regs(13) = 0
            Return regs
        End Function
        Public Overrides Function ToString() As String
            ' Doubles are concatenated with the current culture's number format, so the decimal
            ' separator depends on the locale.
            Return pMoveID & vbTab & _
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
        ''' <summary>
        ''' Header names follow ToString's column order one for one.
        ''' </summary>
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


    End Class 'MovePoint
End Namespace
