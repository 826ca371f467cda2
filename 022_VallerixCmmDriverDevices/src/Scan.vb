' Configures a scan by reading and writing controller variables through the CmcHelper helpers,
' with nothing cached in the object. The start point is held twice: P153–P155 store the nominal
' point and P150–P152 store that point plus the scan direction. The direction is therefore read
' back as their difference, and setters that move one triple adjust the other. The plane normal is
' stored as degrees in Na, Nb and Nc, found from the rotation that turns the Z axis onto it.
' ScanInPlaneEndIsSphere sets these in a required order, and Maximum properties prefer a nonzero
' override over the desired value.
Imports Vallerix.Cmm.Server.Interface
Imports Vallerix.Cmm.Driver.Interface
Public Class Scan : Inherits CmcHelper
#Region "constructor"
    Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub
#End Region

    ''' <summary>Defines a nominal scan vector</summary>
    ''' <param name="Sx">X-component of nominal start point</param>
    ''' <param name="Sy">Y-component of nominal start point</param>
    ''' <param name="Sz">Z-component of nominal start point</param>
    ''' <param name="Si">I-component of nominal scan direction</param>
    ''' <param name="Sj">J-component of nominal scan direction</param>
    ''' <param name="Sk">K-component of nominal scan direction</param>
    ''' <param name="Ni">I-component of surface normal</param>
    ''' <param name="Nj">J-component of surface normal</param>
    ''' <param name="Nk">K-component of surface normal</param>
    ''' <param name="Dx">X-component of desired end position</param>
    ''' <param name="Dy">Y-component of desired end position</param>
    ''' <param name="Dz">Z-component of desired end position</param>
    ''' <param name="Ex">Safecheck X-component</param>
    ''' <param name="Ey">Safecheck Y-component</param>
    ''' <param name="Ez">Safecheck Z-component</param>
    ''' <param name="Dia">Maximum diameter of the scan</param>
    ''' <remarks>Defines the properties in case of input definition:</remarks>
    Public Sub ScanInPlaneEndIsSphere(ByVal Sx As Double, ByVal Sy As Double, ByVal Sz As Double,
                                      ByVal Si As Double, ByVal Sj As Double, ByVal Sk As Double,
                                      ByVal Ni As Double, ByVal Nj As Double, ByVal Nk As Double,
                                      ByVal Dx As Double, ByVal Dy As Double, ByVal Dz As Double,
                                      ByVal Ex As Double, ByVal Ey As Double, ByVal Ez As Double, ByVal Dia As Double)
        ' scan meas. definition parameters
        ' - points to scan surface
        ' - scan vector / direction
        ' - scan plane definition
        ' - scan position of clearance circle (or plane)
        SetStartPoint(Sx, Sy, Sz)
        ' The direction must be written after the start point, because SetSurfaceDirection adds it
        ' to the P153–P155 values just stored; SetStartPoint keeps the old direction, which this
        ' call then replaces.
        SetSurfaceDirection(Si, Sj, Sk)
        SetScanningPlane(Ni, Nj, Nk)
        ' The Dx, Dy, Dz parameters are reused to hold the start-minus-end difference, and D
        ' becomes its length, e.g. start (0, 0, 0) and end (3, 4, 0) give D = 5.
        Dx = Sx - Dx
        Dy = Sy - Dy
        Dz = Sz - Dz
        D = System.Math.Sqrt((Dx * Dx) + (Dy * Dy) + (Dz * Dz))
        Me.Ex = Ex
        Me.Ey = Ey
        Me.Ez = Ez
        Me.Dia = Dia

        ' no relative coordinates
        Distance = 0
        PathDistance = 0
    End Sub

    Public Property OverTravel() As Double
        Get
            Return SendQuery("P329")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P329", value)
        End Set
    End Property


    Public Property Distance() As Double
        Get
            ' Set to 0 by ScanInPlaneEndIsSphere; otherwise the value is passed through unchanged.
            Return SendQuery("P320")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P320", value)
        End Set
    End Property

    Public Property PathDistance() As Double
        Get
            Return SendQuery("P93")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P93", value)
        End Set
    End Property


    Public Property ProbePointsPerSecond() As Double
        Get
            Return SendQuery("P330")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P330", value)
        End Set
    End Property

    ''' <summary>
    ''' The five ProbeResponseScan_ settings map one-to-one to P1472–P1476 with no conversion.
    ''' </summary>
    Public Property ProbeResponseScan_PointsOnOutMove() As Double
        Get
            Return SendQuery("P1472")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P1472", value)
        End Set
    End Property

    Public Property ProbeResponseScan_MoveOuterLimitInward() As Double
        Get
            Return SendQuery("P1473")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P1473", value)
        End Set
    End Property

    Public Property ProbeResponseScan_MoveInnerLimit() As Double
        Get
            Return SendQuery("P1474")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P1474", value)
        End Set
    End Property

    Public Property ProbeResponseScan_MoveStopLimit() As Double
        Get
            Return SendQuery("P1475")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P1475", value)
        End Set
    End Property

    Public Property ProbeResponseScan_MoveOuterLimitOutward() As Double
        Get
            Return SendQuery("P1476")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P1476", value)
        End Set
    End Property

    ''' <summary>
    ''' Written by ScanInPlaneEndIsSphere as the distance from start to desired end point.
    ''' </summary>
    Public Property D() As Double
        Get
            Return SendQuery("P334")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P334", value)
        End Set
    End Property

    Public ReadOnly Property VelocityMaximum() As Double
        Get
            Dim result() As Double
            ' P98 and Q1015 are read together; a nonzero Q1015 is returned, otherwise the desired
            ' velocity P98, e.g. P98 = 20 with Q1015 = 0 gives 20.
            result = SendQuery(New String(1) {"P98", "Q1015"})
            If result(1) <> 0 Then Return result(1) Else Return result(0)
        End Get
    End Property
    Public ReadOnly Property AccelerationMaximum() As Double
        Get
            Dim result() As Double
            ' Same fallback: Q1016 when nonzero, else P99.
            result = SendQuery(New String(1) {"P99", "Q1016"})
            If result(1) <> 0 Then Return result(1) Else Return result(0)
        End Get
    End Property
    Public ReadOnly Property DeccelerationMaximum() As Double
        Get
            Dim result() As Double
            ' Same fallback: Q1017 when nonzero, else P341; these Maximum values cannot be set
            ' through this class.
            result = SendQuery(New String(1) {"P341", "Q1017"})
            If result(1) <> 0 Then Return result(1) Else Return result(0)
        End Get
    End Property

    ''' <summary>
    ''' Writing the desired value also changes VelocityMaximum whenever Q1015 is 0, since that
    ''' getter then returns P98.
    ''' </summary>
    Public Property VelocityDesired() As Double
        Get
            Return SendQuery("P98")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P98", Value)
        End Set
    End Property

    Public Property AccelerationDesired() As Double
        Get
            Return SendQuery("P99")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P99", Value)
        End Set
    End Property

    Public Property DeccelerationDesired() As Double
        Get
            Return SendQuery("P341")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P341", Value)
        End Set
    End Property

    Public Property VelocityRotaryTable() As Double
        Get
            Return SendQuery("P804")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P804", value)
        End Set
    End Property

    Public Property Sx() As Double
        Get
            Return SendQuery("P153")
        End Get
        Set(ByVal value As Double)
            ' Moves the nominal X while keeping the direction: both old values are read before
            ' P153 is overwritten, then P150 is shifted by the same amount. Example: P150 = 11 and
            ' P153 = 10 (Si = 1); setting Sx = 25 writes P153 = 25 and P150 = 26.
            Dim Pvx As Double, Vx1 As Double, Vx3 As Double
            Pvx = SendQuery("P150")
            Vx3 = SendQuery("P153")
            SendAssignment("P153", value)
            Vx1 = value + Pvx - Vx3
            SendAssignment("P150", Vx1)
        End Set
    End Property


    Public Property Sy() As Double
        Get
            Return SendQuery("P154")
        End Get
        Set(ByVal value As Double)
            ' Same rule for Y, using P151 and P154.
            Dim Pvy As Double, Vy1 As Double, Vy3 As Double
            Pvy = SendQuery("P151")
            Vy3 = SendQuery("P154")
            SendAssignment("P154", value)
            Vy1 = value + Pvy - Vy3
            SendAssignment("P151", Vy1)
        End Set
    End Property


    Public Property Sz() As Double
        Get
            Return SendQuery("P155")
        End Get
        Set(ByVal value As Double)
            ' Same rule for Z, using P152 and P155.
            Dim Pvz As Double, Vz1 As Double, Vz3 As Double
            Pvz = SendQuery("P152")
            Vz3 = SendQuery("P155")
            SendAssignment("P155", value)
            Vz1 = value + Pvz - Vz3
            SendAssignment("P152", Vz1)
        End Set
    End Property


    Public Property Si() As Double
        Get
            ' The direction component is not stored itself; it is the current difference between
            ' P150 and P153.
            Dim Pi As Double, Qi As Double
            Pi = SendQuery("P150")
            Qi = SendQuery("P153")
            Return Pi - Qi 'unit vector / direction
        End Get
        Set(ByVal value As Double)
            ' Only P150 is written, offset from the current nominal X so that the getter then
            ' returns value, e.g. P153 = 10 and Si = 0.5 stores 10.5.
            Dim BasePointI As Double = SendQuery("P153")
            SendAssignment("P150", value + BasePointI)
        End Set
    End Property

    Public Property Sj() As Double
        Get
            Dim Pj As Double, Qj As Double
            Pj = SendQuery("P151")
            Qj = SendQuery("P154")
            Return Pj - Qj 'unit vector / direction
        End Get
        Set(ByVal value As Double)
            ' Same offset rule with P151 and P154.
            Dim BasePointJ As Double = SendQuery("P154")
            SendAssignment("P151", value + BasePointJ)
        End Set
    End Property

    Public Property Sk() As Double
        Get
            Dim Pk As Double, Qk As Double
            Pk = SendQuery("P152")
            Qk = SendQuery("P155")
            Return Pk - Qk 'unit vector / direction
        End Get
        Set(ByVal value As Double)
            ' Same offset rule with P152 and P155.
            Dim BasePointK As Double = SendQuery("P155")
            SendAssignment("P152", value + BasePointK)
        End Set
    End Property

    ''' <summary>
    ''' Keeps the current direction while moving the start: the direction is read first, then both
    ''' triples are rewritten. Example: if GetSurfaceDirection yields (0, 0, 1), SetStartPoint(10,
    ''' 20, 30) stores P150–P152 = (10, 20, 31) and P153–P155 = (10, 20, 30).
    ''' </summary>
    Public Sub SetStartPoint(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double)
        ' This method sets a start point of scan.
        ' For assignment the nominal value corresponds with the calibrated value.
        Dim ni As Double, nj As Double, nk As Double
        Dim Pvx As Double, Pvy As Double, Pvz As Double
        ' Must run before any write below, since it reads the old P150–P155.
        GetSurfaceDirection(ni, nj, nk)
        ' calibrated coordinate
        Pvx = sx + ni
        Pvy = sy + nj
        Pvz = sz + nk
        SendAssignment("P150", Pvx)
        SendAssignment("P151", Pvy)
        SendAssignment("P152", Pvz)
        ' nominal coordinate
        SendAssignment("P153", sx)
        SendAssignment("P154", sy)
        SendAssignment("P155", sz)
    End Sub
    ''' <summary>
    ''' Returns only the nominal triple P153–P155 from one batched query; P150–P152 are not read.
    ''' </summary>
    Public Sub GetStartPoint(ByRef sx As Double, ByRef sy As Double, ByRef sz As Double)
        ' get coordinates of nominal start point
        Dim result() As Double = SendQuery(New String(2) {"P153", "P154", "P155"})
        sx = result(0)
        sy = result(1)
        sz = result(2)
    End Sub

    Public Sub SetSurfaceDirection(ByVal si As Double, ByVal sj As Double, ByVal sk As Double)
        ' Define properties based on present start point
        Dim result() As Double = SendQuery(New String(2) {"P153", "P154", "P155"})
        Dim nx As Double = result(0)
        Dim ny As Double = result(1)
        Dim nz As Double = result(2)
        SendAssignment("P150", nx + si)
        SendAssignment("P151", ny + sj)
        SendAssignment("P152", nz + sk)
    End Sub
    Public Sub GetSurfaceDirection(ByRef si As Double, ByRef sj As Double, ByRef sk As Double)
        ' get surface direction
        Dim result() As Double = SendQuery(New String(5) {"P150", "P151", "P152", _
                                                          "P153", "P154", "P155"})
        Dim ex As Double = result(0)
        Dim ey As Double = result(1)
        Dim ez As Double = result(2)
        Dim sx As Double = result(3)
        Dim sy As Double = result(4)
        Dim sz As Double = result(5)
        ' The direction is taken from a Vector3d built from the nominal point P153–P155 and the
        ' point P150–P152, all fetched in one batched query.
        Dim pvSurface As New Vallerix.Math.Geometry.Vector3d( _
            New Vallerix.Math.Geometry.Point3d(sx, sy, sz), _
            New Vallerix.Math.Geometry.Point3d(ex, ey, ez))
        si = pvSurface.X
        sj = pvSurface.Y
        sk = pvSurface.Z
    End Sub

    Public Sub SetScanningPlane(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, _
                                ByVal ex As Double, ByVal ey As Double, ByVal ez As Double)
        Dim pTmpStartPoint As New Vallerix.Math.Geometry.Point3d(sx, sy, sz)
        Dim pTmpEndPoint As New Vallerix.Math.Geometry.Point3d(ex, ey, ez)
        ' The normal is the Vector3d built from the two given points, then handled as in the
        ' three-component overload.
        Dim pTmpPvNormal As New Vallerix.Math.Geometry.Vector3d(pTmpStartPoint, pTmpEndPoint)
        SetScanningPlane(pTmpPvNormal.X, pTmpPvNormal.Y, pTmpPvNormal.Z)
    End Sub
    Public Sub SetScanningPlane(ByVal ni As Double, ByVal nj As Double, ByVal nk As Double)
        ' Only the three angles are stored; GetScanningPlane rebuilds the normal from Na, Nb and
        ' Nc, e.g. an angle of π/2 is stored as 90.
        Dim ox As Double, oy As Double, oz As Double
        ' for pre-definition of surface direction status for scan condition
        TransformNormalVectorToEuler(ni, nj, nk, ox, oy, oz)
        ' Transform rad into degree   deg= rad * 180 / Pi
        Na = ox * 180.0 / System.Math.PI
        Nb = oy * 180.0 / System.Math.PI
        Nc = oz * 180.0 / System.Math.PI
    End Sub
    Public Sub GetScanningPlane(ByRef ni As Double, ByRef nj As Double, ByRef nk As Double)
        ' Transform degree into rad   rad= deg * Pi / 180
        Dim ox As Double = Na * System.Math.PI / 180
        Dim oy As Double = Nb * System.Math.PI / 180
        Dim oz As Double = Nc * System.Math.PI / 180
        ' Rotates the Z unit vector by the stored angles, so all-zero angles give the normal (0,
        ' 0, 1).
        TransformEulerToNormalVector(ox, oy, oz, ni, nj, nk)
    End Sub

    ''' <summary>transforms the euler angles into an normal vector</summary>
    ''' <param name="ox">euler angle x-axis</param>
    ''' <param name="oy">euler angle y-axis</param>
    ''' <param name="oz">euler angle z-axis</param>
    ''' <param name="ni">I-component of surface normal</param>
    ''' <param name="nj">J-component of surface normal</param>
    ''' <param name="nk">K-component of surface normal</param>
    ''' <remarks>This method rotate a unit vector in Z-direction</remarks>
    Private Sub TransformEulerToNormalVector(ByVal ox As Double, ByVal oy As Double, ByVal oz As Double, _
                                               ByRef ni As Double, ByRef nj As Double, ByRef nk As Double)
        ' The incoming ni, nj, nk are ignored; the rotation always starts from the Z unit vector.
        ni = 0
        nj = 0
        nk = 1
        Dim p As New Vallerix.Math.Geometry.Vector3d(ni, nj, nk)
        Dim ea As New Vallerix.Math.Geometry.EulerAngle(ox, oy, oz)
        TransformEulerToNormalVector(ea, p)
        ni = p.X
        nj = p.Y
        nk = p.Z
    End Sub
    Private Sub TransformEulerToNormalVector(ByVal ea As Vallerix.Math.Geometry.EulerAngle, _
                               ByRef vn As Vallerix.Math.Geometry.Vector3d)
        ' v = v.A * v
        If ea.O1 <> 0 Or ea.O2 <> 0 Or ea.O3 <> 0 Then
            ' Rotation is skipped when all three angles are zero, leaving vn unchanged; otherwise
            ' it follows the angle order carried by ea.
            Dim pTmpRotation As Vallerix.Math.Geometry.Rotation = _
                Vallerix.Math.Geometry.Rotation.FromEulerAngles( _
                ea.O1, ea.O2, ea.O3, ea.Order.ToString)

            vn = vn.Rotate(pTmpRotation)
        End If
    End Sub

    ''' <summary>transforms a normal vector into euler angles</summary>
    ''' <param name="ni">I-component of surface normal</param>
    ''' <param name="nj">J-component of surface normal</param>
    ''' <param name="nk">K-component of surface normal</param>
    ''' <param name="ox">euler angle x-axis</param>
    ''' <param name="oy">euler angle y-axis</param>
    ''' <param name="oz">euler angle z-axis</param>
    Private Sub TransformNormalVectorToEuler(ByVal ni As Double, ByVal nj As Double, ByVal nk As Double _
                                                  , ByRef ox As Double, ByRef oy As Double, ByRef oz As Double)
        ' The angles start at zero, so a normal for which no rotation is found reports (0, 0, 0),
        ' the same as +Z.
        Dim ea As New Vallerix.Math.Geometry.EulerAngle(0, 0, 0)
        Dim t As New Vallerix.Math.Geometry.Vector3d(ni, nj, nk)
        TransformNormalVectorToEuler(t, ea)
        ox = ea.O1
        oy = ea.O2
        oz = ea.O3
    End Sub
    Private Sub TransformNormalVectorToEuler(ByVal vn As Vallerix.Math.Geometry.Vector3d, _
                                             ByRef ea As Vallerix.Math.Geometry.EulerAngle)
        Dim v0 As Vallerix.Math.Geometry.Vector3d = Vallerix.Math.Geometry.Vector3d.zAxis
        Dim r As New Vallerix.Math.Geometry.Matrix3d
        ' The rotation axis is perpendicular to both Z and the normal; for a normal parallel to Z
        ' the cross product is zero, e.g. (1, 0, 0) gives axis (0, 1, 0) but (0, 0, 5) gives none.
        Dim vRotAxe As Vallerix.Math.Geometry.Vector3d = v0.Cross(vn)
        vRotAxe.Normalize()
        ' A normal along -Z has no unique axis; any axis perpendicular to Z turns Z onto it.
        If (vRotAxe.Norm = 0) And (vn.Z < 0) Then vRotAxe = New Vallerix.Math.Geometry.Vector3d(1, 0, 0)
        ' For (0, 0, -1) the substituted X axis, combined with the angle between Z and -Z,
        ' describes a half turn about X.
        Dim Angle As Double = v0.AngleTo(vn)
        ' With a zero angle or no axis, ea is left as the caller passed it.
        If (Angle <> 0) And (vRotAxe.Norm <> 0) Then
            ' normed normal vector defined?
            Dim ro As New Vallerix.Math.Geometry.Quaternion(vRotAxe, Angle)
            ' The axis-angle rotation is turned into Euler angles, which the callers read as O1,
            ' O2 and O3.
            ea = New Vallerix.Math.Geometry.EulerAngle(ro)
        End If
    End Sub

    ''' <summary>
    ''' Ex, Ey and Ez receive the safecheck values from ScanInPlaneEndIsSphere unchanged.
    ''' </summary>
    Public Property Ex() As Double
        Get
            Return SendQuery("P321")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P321", value)
        End Set
    End Property

    Public Property Ey() As Double
        Get
            Return SendQuery("P322")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P322", value)
        End Set
    End Property

    Public Property Ez() As Double
        Get
            Return SendQuery("P323")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P323", value)
        End Set
    End Property

    Public Property Dia() As Double
        Get
            ' P94 holds half the diameter: the getter doubles it and the setter halves it, e.g.
            ' Dia = 20 stores 10.
            Return SendQuery("P94") * 2
        End Get
        Set(ByVal value As Double)
            SendAssignment("P94", value / 2)
        End Set
    End Property

    Public Property DesiredDeflection() As Double
        Get
            Return SendQuery("P327")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P327", value)
        End Set
    End Property
    ''' <remarks>In case of azimuth angle Na the base vector is the X-axis  
    ''' while rotating Z-axis!
    ''' In case of elevation angle Nb the base vector is the Y-axis while rotating X-axis!
    ''' In case of azimuth angle Nc the base vector is the Z-axis while rotating Z-axis!
    ''' </remarks>
    Public Property Na() As Double
        Get
            Return SendQuery("P420")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P420", value)
        End Set
    End Property
    Public Property Nb() As Double
        Get
            Return SendQuery("P421")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P421", value)
        End Set
    End Property
    Public Property Nc() As Double
        Get
            Return SendQuery("P422")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P422", value)
        End Set
    End Property
    Public Property Kp() As Double
        Get
            ' Kp through Ts map straight to Q variables with no check of the controller type,
            ' unlike Kp2, Ks2 and Kd2.
            Return SendQuery("Q860")
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q860", value)
        End Set
    End Property
    Public Property Vfff() As Double
        Get
            Return SendQuery("Q2160")
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q2160", value)
        End Set
    End Property
    Public Property Ks() As Double
        Get
            Return SendQuery("Q868")
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q868", value)
        End Set
    End Property
    Public Property Kn() As Double
        Get
            Return SendQuery("Q861")
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q861", value)
        End Set
    End Property
    Public Property Kd() As Double
        Get
            Return SendQuery("Q863")
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q863", value)
        End Set
    End Property
    Public Property Ts() As Double
        Get
            Return SendQuery("Q862")
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q862", value)
        End Set
    End Property

    Public Property Kp2() As Double
        Get
            ' Kp2 is only read when CpuType is TURBO1 or later in the PmacTypes order; on older
            ' types the getter returns 0 and the setter does nothing, without raising an error.
            If Controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                Return SendQuery("Q2151")
            Else : Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then SendAssignment("Q2151", value)
        End Set
    End Property
    Public Property Ks2() As Double
        Get
            ' Same CpuType guard as Kp2.
            If Controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                Return SendQuery("Q2152")
            Else : Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then SendAssignment("Q2152", value)
        End Set
    End Property
    Public Property Kd2() As Double
        Get
            ' Same CpuType guard as Kp2.
            If Controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then
                Return SendQuery("Q2153")
            Else : Return 0
            End If
        End Get
        Set(ByVal value As Double)
            If Controller.CpuType >= BrileLin.Driver.PmacTypes.TURBO1 Then SendAssignment("Q2153", value)
        End Set
    End Property

    ''' <summary>
    ''' Unknown_Path is 0, so it is the value an uninitialised field of this type holds.
    ''' </summary>
    Public Enum Types
        Unknown_Path = 0
        Known_Path = &H30000
        Mix_Path = &HA0000
    End Enum

End Class
