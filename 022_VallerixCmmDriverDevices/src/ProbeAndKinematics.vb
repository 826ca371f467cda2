' Holds two types: Probe exposes probe and kinematics settings as properties that read and write
' controller variables through the inherited CmcHelper helpers, and ProbePoint wraps a tProbePoint
' record behind the IProbePoint interface. The calibration matrix is stored row by row in
' Q640–Q642, Q660–Q662 and Q680–Q682; SetCalibrationMatrix and GetCalibrationMatrix only repack
' nine scalars and go through the CalibrationMatrix property. ProbePoint is built from raw integer
' readings with fixed or caller-supplied scales, from ready values, or from a record. It writes
' itself as a tab-separated row whose column order matches ToStringFields.
Imports Vallerix.Cmm.Server.Interface
Imports Vallerix.Cmm.Driver.Interface

''' <summary>This class contains the properties of the probe system and kinematics</summary>
Public Class Probe : Inherits CmcHelper
#Region "constructor"
    Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub
#End Region

#Region "main properties"
    ''' <summary>
    ''' Deflections and home offsets are M variables and are read-only here, returned as SendQuery
    ''' gives them.
    ''' </summary>
    Public ReadOnly Property ActualDeflectionX() As Double
        Get
            Return SendQuery("M355")
        End Get
    End Property
    Public ReadOnly Property ActualDeflectionY() As Double
        Get
            Return SendQuery("M356")
        End Get
    End Property
    Public ReadOnly Property ActualDeflectionZ() As Double
        Get
            Return SendQuery("M357")
        End Get
    End Property
    Public ReadOnly Property HomeOffsetX() As Double
        Get
            Return SendQuery("M361")
        End Get
    End Property
    Public ReadOnly Property HomeOffsetY() As Double
        Get
            Return SendQuery("M362")
        End Get
    End Property
    Public ReadOnly Property HomeOffsetZ() As Double
        Get
            Return SendQuery("M363")
        End Get
    End Property
    Public Property MinimumDeflectionPos() As Double
        Get
            Return SendQuery("P816")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P816", value)
        End Set
    End Property


    Public Property MinimumDeflectionMes() As Double
        Get
            Return SendQuery("P817")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P817", value)
        End Set
    End Property


    Public Property MaximumDeflectionX() As Double
        Get
            Return SendQuery("P833")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P833", value)
        End Set
    End Property

    Public Property MaximumDeflectionY() As Double
        Get
            Return SendQuery("P834")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P834", value)
        End Set
    End Property


    Public Property MaximumDeflectionZ() As Double
        Get
            Return SendQuery("P835")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P835", value)
        End Set
    End Property

    Public Property ZeroDeflectionProbePoint() As Boolean
        Get
            If SendQuery("P556") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then Send("P556=1") Else Send("P556=0")
        End Set
    End Property

    Public Sub SetCalibrationMatrix(ByVal x1 As Double, ByVal x2 As Double, ByVal x3 As Double, _
                              ByVal y1 As Double, ByVal y2 As Double, ByVal y3 As Double, _
                              ByVal z1 As Double, ByVal z2 As Double, ByVal z3 As Double)
        ' Row 0, 1 and 2 of the array hold the x, y and z triples, matching the row layout the
        ' CalibrationMatrix setter sends.
        Dim cm(2, 2) As Double
        cm(0, 0) = x1
        cm(0, 1) = x2
        cm(0, 2) = x3
        cm(1, 0) = y1
        cm(1, 1) = y2
        cm(1, 2) = y3
        cm(2, 0) = z1
        cm(2, 1) = z2
        cm(2, 2) = z3
        ' Assigning goes through the property setter, which sends nine separate writes.
        CalibrationMatrix = cm
    End Sub

    Public Sub GetCalibrationMatrix(ByRef x1 As Double, ByRef x2 As Double, ByRef x3 As Double, _
                                      ByRef y1 As Double, ByRef y2 As Double, ByRef y3 As Double, _
                                      ByRef z1 As Double, ByRef z2 As Double, ByRef z3 As Double)
        ' One batched query fills the array, which is then unpacked row-major into the nine ByRef
        ' arguments.
        Dim cm(,) As Double = CalibrationMatrix
        x1 = cm(0, 0)
        x2 = cm(0, 1)
        x3 = cm(0, 2)
        y1 = cm(1, 0)
        y2 = cm(1, 1)
        y3 = cm(1, 2)
        z1 = cm(2, 0)
        z2 = cm(2, 1)
        z3 = cm(2, 2)
    End Sub

    ''' <summary>Get or set calibration matrix</summary>
    ''' <value>[3,3] matrix of doubles</value>
    ''' <remarks>Get or set calibration matrix</remarks>
    Public Property CalibrationMatrix() As Double(,)
        Get
            ' The nine variable names are requested in a single SendQuery call, and result index n
            ' lands at row n \ 3, column n Mod 3, e.g. result(5), from Q662, goes to cm(1, 2).
            Dim cm(2, 2) As Double
            Dim result() As Double = SendQuery(New String(8) _
                                                         {"Q640", "Q641", "Q642", "Q660", "Q661", "Q662", "Q680", "Q681", "Q682"})
            cm(0, 0) = result(0)
            cm(0, 1) = result(1)
            cm(0, 2) = result(2)
            cm(1, 0) = result(3)
            cm(1, 1) = result(4)
            cm(1, 2) = result(5)
            cm(2, 0) = result(6)
            cm(2, 1) = result(7)
            cm(2, 2) = result(8)
            Return cm
        End Get
        Set(ByVal cm As Double(,))
            ' ReDim Preserve can only change the last dimension, so a 3×2 array gains a zero third
            ' column, but an array whose first dimension is not 3 raises an exception before
            ' anything is sent; the caller's own array is left as it was.
            ReDim Preserve cm(2, 2)
            ' Each element is a separate assignment, so a failure partway leaves the stored matrix
            ' mixing old and new rows.
            SendAssignment("Q640", cm(0, 0))
            SendAssignment("Q641", cm(0, 1))
            SendAssignment("Q642", cm(0, 2))
            SendAssignment("Q660", cm(1, 0))
            SendAssignment("Q661", cm(1, 1))
            SendAssignment("Q662", cm(1, 2))
            SendAssignment("Q680", cm(2, 0))
            SendAssignment("Q681", cm(2, 1))
            SendAssignment("Q682", cm(2, 2))
        End Set
    End Property

    Public Property LedFunctionChina() As Boolean
        Get
            If SendQuery("P676") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then Send("P676=1") Else Send("P676=0")
        End Set
    End Property
    Public Property MeasuringEnabled() As Boolean
        Get
            ' Unlike the other switches this one is an M variable, and the setter writes M916
            ' directly with Send rather than SendAssignment.
            If SendQuery("M916") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then Send("M916=1") Else Send("M916=0")
        End Set
    End Property

    Public Property DebounceTime() As Double
        Get
            Return SendQuery("P614")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P614", value)
        End Set
    End Property

#End Region

End Class

''' <summary>This class provides properties of a probe point (not processed)</summary>
Public Class ProbePoint : Implements IProbePoint
    ' Declare variables to hold property values.
    Private _pp As [Interface].v400.tProbePoint
    Private _r11 As Double
    Private _r12 As Double
    Private _r13 As Double
    Private _r14 As Double
    Private _r15 As Double

    ''' <summary>
    ''' Converts raw integer readings with fixed divisors: positions r0–r2 are divided by 10000 (r0
    ''' = 123456 gives X = 12.3456), while r6, r7 and r8 are divided by 10000000 for A, R and B. The
    ''' direction components r3–r5 are copied unscaled, and PointID and TimeStamp are not set by
    ''' this overload.
    ''' </summary>
    Public Sub New(ByVal r0 As Long, _
            ByVal r1 As Long, _
            ByVal r2 As Long, _
            ByVal r3 As Double, _
            ByVal r4 As Double, _
            ByVal r5 As Double, _
            ByVal r6 As Long, _
            ByVal r7 As Long, _
            ByVal r8 As Long)
        With _pp
            .X = r0 / 10000.0
            .Y = r1 / 10000.0
            .Z = r2 / 10000.0
            .R = r7 / 10000000.0
            ' X2 comes from the same raw r7 as R but with the position divisor, e.g. r7 = 25000
            ' gives R = 0.0025 and X2 = 2.5; Y2 is a copy of X2.
            .X2 = r7 / 10000.0
            .Y2 = .X2
            .A = r6 / 10000000.0
            .B = r8 / 10000000.0
            .I = r3
            .J = r4
            .K = r5
            ' MoveID is taken from r6, the same raw value that feeds A.
            .MoveID = r6 And &HFFFFFFFF
        End With
    End Sub
    ''' <summary>
    ''' Same field layout as the Long overload, but every scale is supplied by the caller, and r9
    ''' and r10 also fill the identifiers and the time stamp.
    ''' </summary>
    Public Sub New(ByVal x_scale As Double, ByVal y_scale As Double, ByVal z_scale As Double, ByVal r_scale As Double, ByVal d_scale As Double, ByVal e_scale As Double, _
        ByVal r0 As Integer, ByVal r1 As Integer, ByVal r2 As Integer, ByVal r3 As Integer, ByVal r4 As Integer, ByVal r5 As Integer, _
        ByVal r6 As Integer, ByVal r7 As Integer, ByVal r8 As Integer, ByVal r9 As Integer, ByVal r10 As Integer, ByVal r11 As Integer, _
        ByVal r12 As Integer, ByVal r13 As Integer, ByVal r14 As Integer, ByVal r15 As Integer)
        With _pp
            .X = r0 * x_scale
            .Y = r1 * y_scale
            .Z = r2 * z_scale
            .R = r7 * r_scale
            ' R, X2 and Y2 all derive from r7, scaled by r_scale, x_scale and y_scale
            ' respectively.
            .X2 = r7 * x_scale
            .Y2 = r7 * y_scale
            .A = r6 * d_scale
            .B = r8 * e_scale
            .I = r3
            .J = r4
            .K = r5
            ' r9 packs two 16-bit identifiers: the high half becomes MoveID and the low half
            ' PointID, e.g. r9 = &H50012 gives MoveID 5 and PointID 18. The mask keeps MoveID
            ' within 0 to 65535 even when r9 is negative.
            .MoveID = (r9 >> 16) And &HFFFF
            .PointID = r9 And &HFFFF
            .TimeStamp = r10
            _r11 = r11
            _r12 = r12
            _r13 = r13
            _r14 = r14
            _r15 = r15
        End With
    End Sub
    ''' <summary>
    ''' Takes values that are already scaled; d and e map to A and B, and pid comes before mid in
    ''' the parameter list. TimeStamp is not set.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, _
                   ByVal r As Double, ByVal x2 As Double, ByVal y2 As Double, _
                   ByVal d As Double, ByVal e As Double, ByVal i As Double, _
                   ByVal j As Double, ByVal k As Double, ByVal pid As Integer, ByVal mid As Integer)
        With _pp
            .X = x
            .Y = y
            .Z = z
            .R = r
            .X2 = x2
            .Y2 = y2
            .A = d
            .B = e
            .I = i
            .J = j
            .K = k
            .MoveID = mid
            .PointID = pid
        End With
    End Sub
    Public Sub New(ByVal tpp As [Interface].v400.tProbePoint)
        ' Uses the record as given, with no scaling.
        _pp = tpp
    End Sub

    Public Property X() As Double Implements IProbePoint.X
        Get
            Return _pp.X
        End Get
        Set(ByVal Value As Double)
            _pp.X = Value
        End Set
    End Property
    Public Property Y() As Double Implements IProbePoint.Y
        Get
            Return _pp.Y
        End Get
        Set(ByVal Value As Double)
            _pp.Y = Value
        End Set
    End Property
    Public Property Z() As Double Implements IProbePoint.Z
        Get
            Return _pp.Z
        End Get
        Set(ByVal Value As Double)
            _pp.Z = Value
        End Set
    End Property
    Public Property R() As Double Implements IProbePoint.R
        Get
            Return _pp.R
        End Get
        Set(ByVal Value As Double)
            _pp.R = Value
        End Set
    End Property
    ''' <summary>
    ''' PHS_A and PHS_B expose the record's A and B fields.
    ''' </summary>
    Public Property PHS_A() As Double Implements IProbePoint.PHS_A
        Get
            Return _pp.A
        End Get
        Set(ByVal Value As Double)
            _pp.A = Value
        End Set
    End Property
    Public Property PHS_B() As Double Implements IProbePoint.PHS_B
        Get
            Return _pp.B
        End Get
        Set(ByVal Value As Double)
            _pp.B = Value
        End Set
    End Property

    Public Property I() As Double Implements IProbePoint.I
        Get
            Return _pp.I
        End Get
        Set(ByVal Value As Double)
            _pp.I = Value
        End Set
    End Property
    Public Property J() As Double Implements IProbePoint.J
        Get
            Return _pp.J
        End Get
        Set(ByVal Value As Double)
            _pp.J = Value
        End Set
    End Property
    Public Property K() As Double Implements IProbePoint.K
        Get
            Return _pp.K
        End Get
        Set(ByVal Value As Double)
            _pp.K = Value
        End Set
    End Property

    Public Property X2() As Double Implements IProbePoint.X2
        Get
            Return _pp.X2
        End Get
        Set(ByVal Value As Double)
            _pp.X2 = Value
        End Set
    End Property
    Public Property Y2() As Double Implements IProbePoint.Y2
        Get
            Return _pp.Y2
        End Get
        Set(ByVal Value As Double)
            _pp.Y2 = Value
        End Set
    End Property

    Public Property MoveID() As Integer Implements IProbePoint.MoveID
        Get
            Return _pp.MoveID
        End Get
        Set(ByVal Value As Integer)
            _pp.MoveID = Value
        End Set
    End Property

    Public Property PointID() As Integer Implements IProbePoint.PointID
        Get
            Return _pp.PointID
        End Get
        Set(ByVal Value As Integer)
            _pp.PointID = Value
        End Set
    End Property
    Public Property TimeStamp() As Integer Implements IProbePoint.TimeStamp
        Get
            Return _pp.TimeStamp
        End Get
        Set(ByVal Value As Integer)
            _pp.TimeStamp = Value
        End Set
    End Property


    Public Function ToStringFields() As String Implements IProbePoint.ToStringFields
        Return "X" & vbTab & "Y" & vbTab & "Z" & vbTab & "R" & vbTab & "I" & vbTab & "J" & vbTab & _
               "K" & vbTab & "Move ID" & vbTab & "Point ID" & vbTab & "X2" & vbTab & "Y2" & vbTab & "A" & vbTab & "B" & vbTab & "TimeStamp"
    End Function

    Public Overrides Function ToString() As String Implements IProbePoint.ToString
        ' Column order matches ToStringFields. TimeStamp is formatted as hex and parsed back as
        ' UInt32, so its bits print as an unsigned number, e.g. -1 prints as 4294967295.
        Return _pp.X & vbTab & _pp.Y & vbTab & _pp.Z & vbTab & _pp.R & vbTab & _
               _pp.I & vbTab & _pp.J & vbTab & _pp.K & vbTab & _pp.MoveID & vbTab & _
               _pp.PointID & vbTab & _pp.X2 & vbTab & _pp.Y2 & vbTab & _pp.A & vbTab & _
               _pp.B & vbTab & Convert.ToUInt32(_pp.TimeStamp.ToString("X"), 16)
    End Function
End Class
