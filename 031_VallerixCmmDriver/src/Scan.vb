Imports System.Runtime.InteropServices
Imports System.IO.Ports
Imports Vallerix.Geometry

Namespace Vallerix.Cmm.Driver
    ''' <summary>
    ''' Implementation of the ScanInterface for all CMMs. Called from ICmc.ScanInPlaneEndIsSphere
    ''' </summary>
    ''' <remarks></remarks>
    <ComClass(Scan.ClassId, Scan.InterfaceId, Scan.EventsId)> _
    Public Class Scan
        Inherits CmcHelper

        ''' <summary>
        ''' These GUIDs are the COM identity of Scan. Registered COM clients find the class, its
        ''' interface and its events by these values, so changing any of them breaks existing
        ''' clients. Shadows hides any same-named constants in CmcHelper, so ComClass picks up these
        ''' values.
        ''' </summary>
        Public Shadows Const ClassId As String = "0597053F-74FE-42f2-AFF5-5742E6EB070F"
        Public Shadows Const InterfaceId As String = "E124C809-E69E-4237-97B6-1537BB70C9B3"
        Public Shadows Const EventsId As String = "198235D3-4D3D-41b3-B721-CF578463B053"
        ''' <summary>
        ''' constructor
        ''' </summary>
        ''' <param name="controller"></param>
        ''' <remarks></remarks>
        Public Sub New(ByRef controller As BrileLin.Driver.Controller)
            MyBase.New(controller)
        End Sub
        ''' <summary>
        ''' Initializes the Scan Macro (M916) for G/G1 Programm execution
        ''' </summary>
        ''' <param name="Sx">start x</param>
        ''' <param name="Sy">start y</param>
        ''' <param name="Sz">start z</param>
        ''' <param name="Si">surface i</param>
        ''' <param name="Sj">surface j</param>
        ''' <param name="Sk">surface k</param>
        ''' <param name="Ni">plane i</param>
        ''' <param name="Nj">plane j</param>
        ''' <param name="Nk">plane k</param>
        ''' <param name="Dx">rather not used distance go through this object</param>
        ''' <param name="Dy">rather not used distance go through this object</param>
        ''' <param name="Dz">rather not used distance go through this object</param>
        ''' <param name="Ex">end x</param>
        ''' <param name="Ey">end y</param>
        ''' <param name="Ez">end z (0)</param>
        ''' <param name="Dia">Diameter of the G1 command</param>
        ''' <remarks>
        ''' Base on inspectc does not vary. </remarks>
        Public Sub ScanInPlaneEndIsSphere(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double, _
                                          ByVal Si As Double, ByVal Sj As Double, ByVal Sk As Double, _
                                          ByVal Ni As Double, ByVal Nj As Double, ByVal Nk As Double, _
                                          ByVal Dx As Double, ByVal Dy As Double, ByVal Dz As Double, _
                                          ByVal Ex As Double, ByVal Ey As Double, ByVal Ez As Double, ByVal Dia As Double)
            ' SetSurfaceDirection must run after SetStartPoint. It reads the new start back from
            ' P153-P155 and writes the absolute point start + surface vector into P150-P152,
            ' replacing what SetStartPoint put there. For example, start (10, 20, 30) with surface
            ' (0, 0, 1) leaves P150-P152 at 10, 20, 31.
            Me.SetStartPoint(Sx, Sy, Sz)
            Me.SetSurfaceDirection(Si, Sj, Sk)
            Me.SetScanningPlane(Ni, Nj, Nk)
            ' Dx, Dy and Dz are passed ByVal, so reusing them for the difference to the start
            ' point does not change the caller's values.
            Dx = (Sx - Dx)
            Dy = (Sy - Dy)
            Dz = (Sz - Dz)
            ' The length of the start-to-D difference goes to P334 through the D property. For
            ' example, S = (0, 0, 0) and D = (3, 4, 0) give 5.
            D = System.Math.Sqrt(((Dx * Dx) + (Dy * Dy) + (Dz * Dz)))
            Me.Ex = Ex
            Me.Ey = Ey
            Me.Ez = Ez
            ' The Dia setter halves the value, so P94 holds the radius. Dia = 10 writes P94 = 5.
            Me.Dia = Dia
            Me.Distance = 0
            Me.PathDistance = 0
            ' Writes M945 = 0 through the Type property.
            Me.Type = Types.Unknown_Path
        End Sub

        ''' <summary>
        ''' Not Inuse. The distance through this object obtains by soleving the circle
        ''' </summary>
        Public Property OverTravel() As Double
            Get
                ' Val parses only the leading numeric part of the controller reply, so a
                ' non-numeric reply reads as 0. The same holds for every getter built on
                ' Val(Send(...)).
                Return Val(Send("P329"))
            End Get
            Set(ByVal value As Double)
                Send("P329=" + CStr(value))
            End Set
        End Property
        ''' <summary>
        ''' Not Inuse. The distance through this object obtains by soleving the circle
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Distance() As Double
            Get
                Return Val(Send("P320"))
            End Get
            Set(ByVal value As Double)
                Send("P320=" + CStr(value))
            End Set
        End Property
        ''' <summary>
        ''' not in use variable
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property PathDistance() As Double
            Get
                Return Val(Send("P93"))
            End Get
            Set(ByVal value As Double)
                Send("P93=" + CStr(value))
            End Set
        End Property
        ''' <summary>
        ''' not in use limit the measuring time
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ProbePointsPerSecond() As Double
            Get
                Return Val(Send("P330"))
            End Get
            Set(ByVal value As Double)
                Send("P330=" + CStr(value))
            End Set
        End Property
        ''' <summary>
        ''' ScanInPlaneEndIsSphere writes the start-to-D distance here (P334).
        ''' </summary>
        Public Property D() As Double
            Get
                Return Val(Send("P334"))
            End Get
            Set(ByVal value As Double)
                Send("P334=" + CStr(value))
            End Set
        End Property
        ''' <summary>
        ''' gets or sets the feedback velocity  "P98"
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Velocity() As Double
            Get
                Return Val(Send("P98"))
            End Get
            Set(ByVal value As Double)
                Send("P98=" + CStr(value))
            End Set
        End Property

        ''' <summary>
        ''' gets or sets the feedback velocity or rotary table of CMM  "P804"
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property VelocityRotaryTable() As Double
            Get
                Return Val(Send("P804"))
            End Get
            Set(ByVal value As Double)
                Send("P804=" + CStr(value))
            End Set
        End Property


#Region "vector3d"

        Public Property Sx() As Double
            Get
                Return Val(Send("P153"))
            End Get
            Set(ByVal value As Double)
                ' P150 moves by the same amount as the start, so the surface offset P150 - P153
                ' stays the same. For example, with start 10 and P150 = 11, setting 15 writes P150
                ' = 15 + 11 - 10 = 16. It costs two reads before the single combined write.
                Dim di As Double
                di = Val(Send("P150"))
                Dim dx As Double
                dx = Val(Send("P153"))
                ' Both assignments are concatenated into one Send with no separator, so the two
                ' variables change in one request.
                Send("P153=" + CStr(value) + "P150=" + CStr(value + di - dx))
            End Set
        End Property
        Public Property Sy() As Double
            Get
                Return Val(Send("P154"))
            End Get
            Set(ByVal value As Double)
                ' Same rule as Sx, applied to P154 and P151.
                Dim dy As Double
                dy = Val(Send("P151"))
                Dim dy1 As Double
                dy1 = Val(Send("P154"))
                Send("P154=" + CStr(value) + "P151=" + CStr(value + dy - dy1))
            End Set
        End Property
        Public Property Sz() As Double
            Get
                Return Val(Send("P155"))
            End Get
            Set(ByVal value As Double)
                ' Same rule as Sx, applied to P155 and P152.
                Dim dz As Double
                dz = Val(Send("P152"))
                Dim dz1 As Double
                dz1 = Val(Send("P155"))
                Send("P155=" + CStr(value) + "P152=" + CStr(value + dz - dz1))
            End Set
        End Property

        ''' <summary>
        ''' P150-P152 hold an absolute point, not a vector. The i component is that point minus the
        ''' start, for example P150 = 11 and P153 = 10 give 1. The setter adds the current start
        ''' back.
        ''' </summary>
        Public Property Si() As Double
            Get
                Dim t As Double
                t = Val(Send("P150"))
                Dim s As Double
                s = Val(Send("P153"))
                Return (t - s)
            End Get
            Set(ByVal value As Double)
                Dim startX As Double
                startX = Val(Send("P153"))
                Send("P150=" + CStr((value + startX)))
            End Set
        End Property
        Public Property Sj() As Double
            Get
                Dim t As Double
                t = Val(Send("P151"))
                Dim s As Double
                s = Val(Send("P154"))
                Return (t - s)
            End Get
            Set(ByVal value As Double)
                Dim startY As Double
                startY = Val(Send("P154"))
                Send("P151=" + CStr((value + startY)))
            End Set
        End Property
        Public Property Sk() As Double
            Get
                Dim t As Double
                t = Val(Send("P152"))
                Dim s As Double
                s = Val(Send("P155"))
                Return (t - s)

            End Get
            Set(ByVal value As Double)
                Dim startZ As Double
                startZ = Val(Send("P155"))
                Send("P152=" + CStr((value + startZ)))

            End Set
        End Property
        ''' <summary>
        ''' write the startpoint to PMAC 
        ''' </summary>
        ''' <param name="sx">startpoint x</param>
        ''' <param name="sy">startpoint y</param>
        ''' <param name="sz">startpoint z</param>
        ''' <remarks>
        ''' SetStartPoint(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double)
        '''</remarks>
        Public Sub SetStartPoint(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double)
            Dim dirI As Double
            Dim dirJ As Double
            Dim dirK As Double
            GetSurfaceDirection(dirI, dirJ, dirK)
            ' All six variables go out in one Send, so the start point and P150-P152 are written
            ' together.
            Send("P150=" + CStr((sx + dirI)) + "P151=" + CStr((sy + dirJ)) + "P152=" + CStr((sz + dirK)) + _
                                  "P153=" + CStr(sx) + "P154=" + CStr(sy) + "P155=" + CStr(sz))
        End Sub
        ''' <summary>
        ''' gets the startpoint from PMAC realy in use
        ''' </summary>
        ''' <param name="sx">startpoint x</param>
        ''' <param name="sy">startpoint y</param>
        ''' <param name="sz">startpoint z</param>
        ''' <remarks></remarks>
        Public Sub GetStartPoint(ByRef sx As Double, ByRef sy As Double, ByRef sz As Double)
            Dim s As String
            s = Send("P153P154P155")

            Dim dc() As String
            ' The reply carries one value per line, in request order. A reply with fewer than
            ' three lines makes the indexing below throw IndexOutOfRangeException.
            dc = Split(s, Chr(13))

            sx = Val(dc(0))
            sy = Val(dc(1))
            sz = Val(dc(2))
        End Sub
        ''' <summary>
        ''' sets the surface vector at the start point
        ''' </summary>
        ''' <param name="si"></param>
        ''' <param name="sj"></param>
        ''' <param name="sk"></param>
        ''' <remarks></remarks>
        Public Sub SetSurfaceDirection(ByVal si As Double, ByVal sj As Double, ByVal sk As Double)


            Dim s As String
            ' The start is read from the controller, not from arguments, so SetStartPoint must
            ' already have run for the same scan.
            s = Send("P153P154P155")
            Dim dc() As String = Split(s, Chr(13))
            Dim startX As Double
            Dim startY As Double
            Dim startZ As Double

            startX = Val(dc(0))
            startY = Val(dc(1))
            startZ = Val(dc(2))
            Send("P150=" + CStr(startX + si) + "P151=" + CStr(startY + sj) + "P152=" + CStr(startZ + sk))

        End Sub
        ''' <summary>
        ''' gets the surface vector at the start point
        ''' </summary>
        ''' <param name="si">surface vector i</param>
        ''' <param name="sj">surface vector j</param>
        ''' <param name="sk">surface vector k</param>
        ''' <remarks></remarks>
        Public Sub GetSurfaceDirection(ByRef si As Double, ByRef sj As Double, ByRef sk As Double)
            Dim s As String
            ' Indexes 0-2 are P150-P152 and 3-5 are P153-P155, matching the request order. Fewer
            ' than six reply lines throw IndexOutOfRangeException.
            s = Send("P150P151P152P153P154P155")
            Dim dc() As String
            dc = Split(s, Chr(13))
            Dim surfaceX As Double
            surfaceX = Val(dc(0))
            Dim surfaceY As Double
            surfaceY = Val(dc(1))
            Dim surfaceZ As Double
            surfaceZ = Val(dc(2))
            Dim startX As Double
            startX = Val(dc(3))
            Dim startY As Double
            startY = Val(dc(4))
            Dim startZ As Double
            startZ = Val(dc(5))

            Dim vs As New Vector3D(New Point3D(startX, startY, startZ), New Point3D(surfaceX, surfaceY, surfaceZ))
            si = vs.I
            sj = vs.J
            sk = vs.K

        End Sub
        ''' <summary>
        ''' sets the scanning plane by setting the angle position. Conversion to normal vector
        ''' by  PMAC
        ''' </summary>
        ''' <param name="sx"></param>
        ''' <param name="sy"></param>
        ''' <param name="sz"></param>
        ''' <param name="ex"></param>
        ''' <param name="ey"></param>
        ''' <param name="ez"></param>
        ''' <remarks></remarks>
        Public Overloads Sub SetScanningPlane(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal ex As Double, ByVal ey As Double, ByVal ez As Double)
            Dim s As New Point3D(sx, sy, sz)
            Dim e As New Point3D(ex, ey, ez)
            ' The plane normal is the Vector3D built from the two points. It then goes through the
            ' same Euler conversion as the three-component overload.
            Dim n As New Vector3D(s, e)
            SetScanningPlane(n.I, n.J, n.K)
        End Sub
        ''' <summary>
        ''' sets the scanning plane by setting the angle position. Conversion to normal vector
        ''' by  PMAC
        ''' </summary>
        ''' <param name="ni"></param>
        ''' <param name="nj"></param>
        ''' <param name="nk"></param>
        ''' <remarks></remarks>
        Public Overloads Sub SetScanningPlane(ByVal ni As Double, ByVal nj As Double, ByVal nk As Double)
            Dim angleA As Double
            Dim angleB As Double
            Dim angleC As Double


            TransformNormalVectorToEuler(ni, nj, nk, angleA, angleB, angleC)
            ' The conversion returns radians, and P420-P422 are stored in degrees. An angle of
            ' Math.PI / 2 is written as 90. GetScanningPlane reverses this.
            Me.Na = angleA * 180 / Math.PI
            Me.Nb = angleB * 180 / Math.PI
            Me.Nc = angleC * 180 / Math.PI


        End Sub
        ''' <summary>
        ''' gets the scanning plane by translating the angle position`s
        ''' </summary>
        ''' <param name="ni"></param>
        ''' <param name="nj"></param>
        ''' <param name="nk"></param>
        ''' <remarks></remarks>
        Public Sub GetScanningPlane(ByRef ni As Double, ByRef nj As Double, ByRef nk As Double)

            ' Na, Nb and Nc come back from P420-P422 in degrees and are converted to radians
            ' before the rotation.
            Dim angleA As Double = Me.Na * Math.PI / 180
            Dim angleB As Double = Me.Nb * Math.PI / 180
            Dim angleC As Double = Me.Nc * Math.PI / 180

            TransformEulerToNormalVector(angleA, angleB, angleC, ni, nj, nk)

        End Sub

        Private Sub TransformEulerToNormalVector(ByVal ox As Double, ByVal oy As Double, ByVal oz As Double, _
                                                  ByRef ni As Double, ByRef nj As Double, ByRef nk As Double)
            ' The plane normal starts as +Z. When all three angles are zero, the rotation below is
            ' skipped and (0, 0, 1) is returned as is.
            ni = 0 : nj = 0 : nk = 1
            Dim v1 As New Vector3D(ni, nj, nk)
            Dim a1 As New EulerAngle(ox, oy, oz)
            TransformEulerToNormalVector(a1, v1)
            ni = v1.I : nj = v1.J : nk = v1.K
        End Sub
        Private Sub TransformEulerToNormalVector(ByVal ea As EulerAngle, ByRef vn As Vector3D)

            ' Or does not short-circuit, so all three angles are always compared. With every angle
            ' at zero, vn is returned unchanged.
            If ea.O1 <> 0 Or ea.O2 <> 0 Or ea.O3 <> 0 Then

                Dim m As New Matrix3D
                m.SetToRotation(ea)
                m.Transpose()
                vn.TransformBy(m)
            End If

        End Sub


        Private Sub TransformNormalVectorToEuler(ByVal ni As Double, ByVal nj As Double, ByVal nk As Double, _
                                                 ByRef ox As Double, ByRef oy As Double, ByRef oz As Double)
            Dim vn As New Vector3D(ni, nj, nk)
            ' ea starts at zero angles. When the guard below fails, for example for a normal along
            ' +Z where the angle to Z is 0, the output angles stay (0, 0, 0).
            Dim ea As New EulerAngle(0, 0, 0)

            TransformNormalVectorToEuler(vn, ea)
            ox = ea.O1
            oy = ea.O2
            oz = ea.O3

        End Sub

        Private Sub TransformNormalVectorToEuler(ByVal vn As Vector3D, ByRef ea As EulerAngle)

            Dim zAxis As Vector3D = Vector3D.zAxis
            Dim m As New Matrix3D
            ' The rotation axis is Z crossed with the normal, and the rotation angle is the angle
            ' between them. Together they define the rotation that turns +Z onto the requested
            ' normal.
            Dim CrosstoZ2 As Vector3D = zAxis.CrossProduct(vn)
            ' A normal along -Z has no cross product with Z, so any axis perpendicular to Z is used.
            If CrosstoZ2.Magnitude = 0 And vn.K < 0 Then CrosstoZ2 = New Vector3D(1, 0, 0)
            CrosstoZ2.Normalize()
            Dim radAngle As Double = zAxis.Angle(vn)


            ' And does not short-circuit. Both the angle and the axis length must be non-zero
            ' before a rotation is built; otherwise ea is left as passed in.
            If radAngle <> 0 And CrosstoZ2.Magnitude <> 0 Then

                m.SetToRotation(radAngle, CrosstoZ2)
                ea = New EulerAngle(m)
            End If

        End Sub
#End Region

        Public Property Ex() As Double
            Get
                Return Val(Send("P321"))
            End Get
            Set(ByVal value As Double)
                Send("P321=" + CStr(value))
            End Set
        End Property
        Public Property Ey() As Double
            Get
                Return Val(Send("P322"))
            End Get
            Set(ByVal value As Double)
                Send("P322=" + CStr(value))
            End Set
        End Property
        Public Property Ez() As Double
            Get
                Return Val(Send("P323"))
            End Get
            Set(ByVal value As Double)
                Send("P323=" + CStr(value))
            End Set
        End Property
        ''' <summary>
        ''' diameter of the distance in millimeters
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Dia() As Double
            Get
                ' P94 stores the radius, so the getter doubles it. P94 = 5 reads as Dia = 10.
                Return Val(Send("P94")) * 2
            End Get
            Set(ByVal value As Double)
                Send("P94=" + CStr((value / 2)))
            End Set
        End Property


        ''' <summary>
        ''' Na, Nb and Nc are in degrees and are written by SetScanningPlane.
        ''' </summary>
        Public Property Na() As Double
            Get
                Return Val(Send("P420"))
            End Get
            Set(ByVal value As Double)
                Send("P420=" + CStr(value))
            End Set
        End Property
        Public Property Nb() As Double
            Get
                Return Val(Send("P421"))
            End Get
            Set(ByVal value As Double)
                Send("P421=" + CStr(value))
            End Set
        End Property
        Public Property Nc() As Double
            Get
                Return Val(Send("P422"))
            End Get
            Set(ByVal value As Double)
                Send("P422=" + CStr(value))
            End Set
        End Property
        ''' <summary>
        ''' type of macro known path or unkown path
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Type() As Types
            Get
                Dim r As String
                ' Val reads a non-numeric reply as 0, which is Unknown_Path. CType does not check
                ' membership, so any value other than 0 or 3 comes back as an unnamed Types value.
                r = _controller.Send("M945")
                Return CType(Val(r), Types)


            End Get
            Set(ByVal value As Types)
                _controller.Send("M945=" + CStr(value))

            End Set
        End Property

        ''' <summary>
        ''' These numbers are written to M945 as they stand. Unknown_Path = 0 is the value
        ''' ScanInPlaneEndIsSphere always sets.
        ''' </summary>
        Public Enum Types As Short
            Unknown_Path = 0
            Known_Path = 3
        End Enum

    End Class
End Namespace
