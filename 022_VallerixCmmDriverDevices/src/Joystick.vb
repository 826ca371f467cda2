' Exposes joystick-mode settings and readings of the controller as properties, where each get or
' set is a round trip through the inherited SendQuery, Send or SendAssignment calls and nothing is
' cached locally. Boolean flags are stored on the controller as 1 or 0. Three of the maximum
' values are read from two parameters at once, and the second is preferred when it is nonzero. The
' coordinate plane is held on the controller as three Euler angles in degrees (Na, Nb, Nc).
' SetCoordinatePlane converts a normal vector, or a start and end point, into these angles, and
' GetCoordinatePlane turns them back into a normal vector.
Imports Vallerix.Cmm
Imports Vallerix.Math

Public Class Joystick
	Inherits CmcHelper

	Public Sub New(ByRef cmc As Cmc)
		MyBase.New(cmc)
	End Sub

#Region "Properties"

	Public Property VelOverride() As Boolean
		Get
			' Any value other than exactly 1 reads as False.
			If SendQuery("P121") = 1 Then
				Return True
			Else
				Return False
			End If
		End Get
		Set(ByVal value As Boolean)
			If value = True Then
				' The flag is written as a raw assignment string rather than through
				' SendAssignment.
				Send("P121=1")
			Else
				Send("P121=0")
			End If
		End Set
	End Property

	Public Property SCurveAccelerationEnabled() As Boolean
		Get
			If SendQuery("P123") = 1 Then
				Return True
			Else
				Return False
			End If
		End Get
		Set(ByVal value As Boolean)
			If value = True Then
				Send("P123=1")
			Else
				Send("P123=0")
			End If
		End Set
	End Property

	Public Property BackMoveTime() As Double
		Get
			Return SendQuery("P124")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P124", value)
		End Set
	End Property

	Public Property AccelerationFastMaximum() As Double
		Get
			' Queries both parameters at once; the second overrides the first unless it is 0. For
			' example, P200=500 and Q1004=0 returns 500, while Q1004=300 returns 300.
			Dim arr() As Double = SendQuery("P200", "Q1004")
			If arr(1) <> 0 Then
				Return arr(1)
			Else
				Return arr(0)
			End If
		End Get
		Set(ByVal value As Double)
			' Writes only the override parameter, so a nonzero value set here is what the getter
			' returns; setting 0 makes the getter fall back to P200.
			SendAssignment("Q1004", value)
		End Set
	End Property

	''' <summary>
	''' Reads and writes P203, the same parameter as AccelerationSlowDesired, so the two properties
	''' always hold the same value.
	''' </summary>
	Public Property AccelerationSlowMaximum() As Double
		Get
			Return SendQuery("P203")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P203", value)
		End Set
	End Property

	Public Property VelocityFastMaximum() As Double
		Get
			Dim arr() As Double = SendQuery("P201", "Q1005")
			' Same fallback as AccelerationFastMaximum: Q1005 wins when nonzero, otherwise P201 is
			' returned.
			If arr(1) <> 0 Then
				Return arr(1)
			Else
				Return arr(0)
			End If
		End Get
		Set(ByVal value As Double)
			SendAssignment("Q1005", value)
		End Set
	End Property

	Public Property VelocitySlowMaximum() As Double
		Get
			' Q1006 wins when nonzero, otherwise P202 is returned; the setter writes only Q1006.
			Dim arr() As Double = SendQuery("P202", "Q1006")
			If arr(1) <> 0 Then
				Return arr(1)
			Else
				Return arr(0)
			End If
		End Get
		Set(ByVal value As Double)
			SendAssignment("Q1006", value)
		End Set
	End Property

	Public Property AccelerationFastDesired() As Double
		Get
			Return SendQuery("P200")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P200", value)
		End Set
	End Property

	Public Property AccelerationSlowDesired() As Double
		Get
			Return SendQuery("P203")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P203", value)
		End Set
	End Property

	Public Property VelocityFastDesired() As Double
		Get
			Return SendQuery("P201")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P201", value)
		End Set
	End Property

	Public Property VelocitySlowDesired() As Double
		Get
			Return SendQuery("P202")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P202", value)
		End Set
	End Property

	Public Property ADGain() As Double
		Get
			Return SendQuery("P205")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P205", value)
		End Set
	End Property

	Public Property Window() As Double
		Get
			Return SendQuery("P206")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P206", value)
		End Set
	End Property

	Public Property RedDistSWLimit() As Double
		Get
			Return SendQuery("P210")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P210", value)
		End Set
	End Property

	Public Property RetractDistance() As Double
		Get
			Return SendQuery("P213")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P213", value)
		End Set
	End Property

	Public Property StopDistProbeHit() As Double
		Get
			Return SendQuery("P214")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P214", value)
		End Set
	End Property

		Public Property MinVelOverride() As Double
		Get
			Return SendQuery("P458")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P458", value)
		End Set
	End Property

	Public Property MaxVelOverride() As Double
		Get
			Return SendQuery("P459")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P459", value)
		End Set
	End Property

	Public Property XAssingnment() As Double
		Get
			Return SendQuery("P235")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P235", value)
		End Set
	End Property

	Public Property YAssingnment() As Double
		Get
			Return SendQuery("P236")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P236", value)
		End Set
	End Property

	Public Property ZAssingnment() As Double
		Get
			Return SendQuery("P237")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P237", value)
		End Set
	End Property

	Public Property RAssingnment() As Double
		Get
			Return SendQuery("P238")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P238", value)
		End Set
	End Property

	Public Property BackMoveAcc() As Double
		Get
			Return SendQuery("P967")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P967", value)
		End Set
	End Property

	Public Property BackMoveVel() As Double
		Get
			Return SendQuery("P968")
		End Get
		Set(ByVal value As Double)
			SendAssignment("P968", value)
		End Set
	End Property

	''' <summary>
	''' Read-only live values; each read queries the controller again.
	''' </summary>
	Public ReadOnly Property JoystickDeflectionX() As Double
		Get
			Return SendQuery("P461")
		End Get
	End Property

	Public ReadOnly Property JoystickDeflectionY() As Double
		Get
			Return SendQuery("P462")
		End Get
	End Property

	Public ReadOnly Property JoystickDeflectionZ() As Double
		Get
			Return SendQuery("P463")
		End Get
	End Property

	Public ReadOnly Property JoystickDeflectionR() As Double
		Get
			Return SendQuery("P464")
		End Get
	End Property

	Public ReadOnly Property JoystickAxesX() As Double
		Get
			Return SendQuery("P225")
		End Get
	End Property

	Public ReadOnly Property JoystickAxesY() As Double
		Get
			Return SendQuery("P226")
		End Get
	End Property

	Public ReadOnly Property JoystickAxesZ() As Double
		Get
			Return SendQuery("P227")
		End Get
	End Property

	Public ReadOnly Property JoystickAxesR() As Double
		Get
			Return SendQuery("P228")
		End Get
	End Property

	Public Property CoordinatePlaneEnabled() As Boolean
		Get
			' Any value other than exactly 1 reads as False.
			If SendQuery("P208") = 1 Then
				Return True
			Else
				Return (False)
			End If
		End Get
		Set(ByVal value As Boolean)
			If value = True Then
				Send("P208=1")
			Else
				Send("P208=0")
			End If
		End Set
	End Property

	''' <summary>
	''' Builds the plane normal as the vector from the start point to the end point, then passes it
	''' to the three-component overload; for example, (0,0,0) to (0,0,2) gives (0,0,2).
	''' </summary>
	Public Sub SetCoordinatePlane(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal ex As Double, ByVal ey As Double, ByVal ez As Double)
		Dim a As New Vallerix.Math.Geometry.Point3d(sx, sy, sz)
		Dim b As New Vallerix.Math.Geometry.Point3d(ex, ey, ez)
		Dim d As New Vallerix.Math.Geometry.Vector3d(a, b)
		SetCoordinatePlane(d.X, d.Y, d.Z)
	End Sub

    ''' <summary>
    ''' Turns the vector into Euler angles in radians, converts them to degrees and writes them to
    ''' P470, P471 and P472, one controller assignment each.
    ''' </summary>
    Public Sub SetCoordinatePlane(ByVal ni As Double, ByVal nj As Double, ByVal nk As Double)
        Dim ox, oy, oz As Double
        TransformNormalVectorToEuler(ni, nj, nk, ox, oy, oz)
        ' Radians to degrees; for example, PI/2 becomes 90.
        Na = ox * 180 / System.Math.PI
        Nb = oy * 180 / System.Math.PI
        Nc = oz * 180 / System.Math.PI
    End Sub

    ''' <summary>
    ''' Reverses SetCoordinatePlane: reads the three angles, converts them from degrees to radians
    ''' and rotates the z axis by them, so the result has unit length; for example, a plane set from
    ''' (0,0,2) reads back as (0,0,1).
    ''' </summary>
    Public Sub GetCoordinatePlane(ByRef ni As Double, ByRef nj As Double, ByRef nk As Double)
        Dim ox As Double = Na * System.Math.PI / 180
        Dim oy As Double = Nb * System.Math.PI / 180
        Dim oz As Double = Nc * System.Math.PI / 180
        TransformEulerToNormalVector(ox, oy, oz, ni, nj, nk)
    End Sub

    Private Sub TransformEulerToNormalVector(ByVal ox As Double, ByVal oy As Double, ByVal oz As Double, ByRef ni As Double, ByRef nj As Double, ByRef nk As Double)
        '' initialize the normal vector to z axis - the original coordinate
        ni = 0
        nj = 0
        ' Starts from the unrotated normal (0,0,1), which is returned unchanged when all three
        ' angles are zero.
        nk = 1
        Dim vn As New Vallerix.Math.Geometry.Vector3d(ni, nj, nk)

        '' initialize euler angles
        Dim ea As New Vallerix.Math.Geometry.EulerAngle(ox, oy, oz)

        '' get the normal vector from the euler angles
        TransformEulerToNormalVector(ea, vn)

        '' set the normal vector components
        ni = vn.X
        nj = vn.Y
        nk = vn.Z
    End Sub

    Private Sub TransformEulerToNormalVector(ByVal ea As Vallerix.Math.Geometry.EulerAngle, ByRef vn As Vallerix.Math.Geometry.Vector3d)
        '' rotate the vector: original coordinate
        If ea.O1 <> 0 Or ea.O2 <> 0 Or ea.O3 <> 0 Then
            ' The rotation order comes from the EulerAngle's Order and is passed by its name.
            Dim r As Vallerix.Math.Geometry.Rotation = Vallerix.Math.Geometry.Rotation.FromEulerAngles(ea.O1, ea.O2, ea.O3, ea.Order.ToString)
            vn = vn.Rotate(r)
        End If
    End Sub

    Private Sub TransformNormalVectorToEuler(ByVal ni As Double, ByVal nj As Double, ByVal nk As Double, ByRef ox As Double, ByRef oy As Double, ByRef oz As Double)
        Dim vn As New Vallerix.Math.Geometry.Vector3d(ni, nj, nk)
        ' The angles start at zero, so any normal for which no rotation is computed yields 0, 0,
        ' 0.
        Dim ea As New Vallerix.Math.Geometry.EulerAngle(0, 0, 0)

        '' from a normal FROM a original plane's normal vector
        TransformNormalVectorToEuler(vn, ea)

        '' set the euler angles
        ox = ea.O1
        oy = ea.O2
        oz = ea.O3
    End Sub

    Private Sub TransformNormalVectorToEuler(ByVal vn As Vallerix.Math.Geometry.Vector3d, ByRef ea As Vallerix.Math.Geometry.EulerAngle)
        Dim zaxis As Vallerix.Math.Geometry.Vector3d = Vallerix.Math.Geometry.Vector3d.zAxis
        Dim R As New Vallerix.Math.Geometry.Matrix3d
        ' The rotation axis is perpendicular to both the z axis and the normal, and the rotation
        ' angle is the angle between them.
        Dim axis As Vallerix.Math.Geometry.Vector3d = zaxis.Cross(vn)
        axis.Normalize()
        Dim angle As Double = zaxis.AngleTo(vn)
        ' Skips the conversion when the normal already points along z (angle 0) or the cross
        ' product is zero, which also covers a normal along -z; ea then keeps its incoming zero
        ' angles.
        If angle <> 0 And axis.Norm <> 0 Then
            ' Converts the axis-angle quaternion into Euler angles; for example, normal (1,0,0)
            ' gives the axis z × x = (0,1,0) and an angle of PI/2.
            Dim q As New Vallerix.Math.Geometry.Quaternion(axis, angle)
            ea = New Vallerix.Math.Geometry.EulerAngle(q)
        End If
    End Sub

    ''' <summary>
    ''' Plane angles in degrees, stored on the controller; SetCoordinatePlane writes them and
    ''' GetCoordinatePlane reads them.
    ''' </summary>
    Public Property Na() As Double
        Get
            Return SendQuery("P470")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P470", Value)
        End Set
    End Property

    Public Property Nb() As Double
        Get
            Return SendQuery("P471")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P471", Value)
        End Set
    End Property

    Public Property Nc() As Double
        Get
            Return SendQuery("P472")
        End Get
        Set(ByVal Value As Double)
            SendAssignment("P472", Value)
        End Set
    End Property

#End Region

End Class
