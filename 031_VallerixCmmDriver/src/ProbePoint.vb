' ProbePoint extends the Point3D coordinates with one probe reading's extra values: R, D and E,
' two direction triplets (I/J/K and P/Q/R), X2Y2 and a move ID. The Int64 constructor scales raw
' controller integers into doubles, while the Double constructor stores values exactly as given.
' Every other member is a plain accessor over those fields, except PointID, which holds nothing.
' ToStringFields and ToString together produce a tab-separated header and a data row with matching
' column order.
Imports System.Runtime.InteropServices
Imports Vallerix.Geometry

Namespace Vallerix.Cmm.Driver
''' <summary>
''' Provides a Probe Point class to record
''' control performance
''' </summary>
<ComClass(ProbePoint.ClassId, ProbePoint.InterfaceId, ProbePoint.EventsId)> _
Public Class ProbePoint
    Inherits Vallerix.Geometry.Point3D
    Implements IProbePoint

    Public Const ClassId As String = "D7D8B4EE-E303-476f-9BC4-15AE3527B963"
    Public Const InterfaceId As String = "4550553B-3093-4ea7-8D60-F5C8D8D1E6C0"
    Public Const EventsId As String = "A956F11D-D081-46cc-86AA-A8B599B66F49"


#Region " Cmm Prob "




    ''' <summary>
    ''' pX2Y2 is never set by either constructor, so it stays 0 until the X2Y2 property is written.
    ''' </summary>
    Dim pR, pX2Y2, pD, pE, pIv, pJv, pKv, pPv, pQv, pRv As Double

    'Added Move ID [29/04/04]
    Dim pMoveID As Integer


    'Add columns for Calibration [23/07/04]
    Public Sub New(ByVal x As Int64, ByVal y As Int64, ByVal z As Int64, ByVal iv As Int64, ByVal jv As Int64, ByVal kv As Int64, ByVal d As Int64, ByVal r As Int64, ByVal e As Int64)
        ' Coordinates are divided by 10000, so x = 1234567 gives 123.4567. The raw, unscaled d is
        ' also copied into pMoveID further down.
        _x = x / 10000
        _y = y / 10000
        _z = z / 10000
        ' R, D and E are divided by 10000000 instead, so r = 25000000 gives 2.5. The I/J/K
        ' components are stored without any scaling.
        pR = r / 10000000
        pD = d / 10000000
        pE = e / 10000000
        pIv = iv
        pJv = jv
        pKv = kv

        ' P/Q/R start as unscaled copies of I/J/K. After this, the two triplets only differ if
        ' their properties are set separately.
        pPv = iv
        pQv = jv
        pRv = kv

        'Add columns for Calibration
        pMoveID = d
    End Sub

    ''' <summary>
    ''' This constructor takes r, d and e before iv, jv and kv, which is the reverse of the Int64
    ''' overload. It leaves Pv, Qv, Rv, X2Y2 and MoveID at 0.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal r As Double, ByVal d As Double, ByVal e As Double, ByVal iv As Double, ByVal jv As Double, ByVal kv As Double)
        _x = x
        _y = y
        _z = z
        pR = r
        pD = d
        pE = e
        pIv = iv
        pJv = jv
        pKv = kv
    End Sub

    Public Property R() As Double Implements IProbePoint.R
        Get
            Return pR
        End Get
        Set(ByVal value As Double)
            pR = value
        End Set
    End Property
    Public Property D() As Double Implements IProbePoint.D
        Get
            Return pD
        End Get
        Set(ByVal value As Double)
            pD = value
        End Set
    End Property

    Public Property E() As Double Implements IProbePoint.E
        Get
            Return pE
        End Get
        Set(ByVal value As Double)
            pE = value
        End Set
    End Property

    Public Property Iv() As Double Implements IProbePoint.Iv
        Get
            Return pIv
        End Get
        Set(ByVal value As Double)
            pIv = value
        End Set
    End Property

    Public Property Jv() As Double Implements IProbePoint.Jv
        Get
            Return pJv
        End Get
        Set(ByVal value As Double)
            pJv = value
        End Set
    End Property

    Public Property Kv() As Double Implements IProbePoint.Kv
        Get
            Return pKv
        End Get
        Set(ByVal value As Double)
            pKv = value
        End Set
    End Property

    Public Property Pv() As Double Implements IProbePoint.Pv
        Get
            Return pPv
        End Get
        Set(ByVal value As Double)
            pPv = value
        End Set
    End Property

    Public Property Qv() As Double Implements IProbePoint.Qv
        Get
            Return pQv
        End Get
        Set(ByVal value As Double)
            pQv = value
        End Set
    End Property

    Public Property Rv() As Double Implements IProbePoint.Rv
        Get
            Return pRv
        End Get
        Set(ByVal value As Double)
            pRv = value
        End Set
    End Property

    Public Property X2Y2() As Double Implements IProbePoint.X2Y2
        Get
            Return pX2Y2
        End Get
        Set(ByVal value As Double)
            pX2Y2 = value
        End Set
    End Property

    Public Property MoveID() As Integer Implements IProbePoint.MoveID
        Get
            Return pMoveID
        End Get
        Set(ByVal value As Integer)
            pMoveID = value
        End Set
    End Property

    ''' <summary>
    ''' PointID always reads 0, and any value assigned to it is discarded.
    ''' </summary>
    Public Property PointID() As Integer Implements IProbePoint.PointID
        Get
            Return 0

        End Get
        Set(ByVal value As Integer)
            'Do nothing

        End Set
    End Property

    ''' <summary>
    ''' The header has eight columns, in the same order as the values that ToString writes.
    ''' </summary>
    Public Function ToStringFields() As String Implements IProbePoint.ToStringFields
        Return "X" & vbTab & "Y" & vbTab & "Z" & vbTab & "R" & vbTab & "I/P" & vbTab & "J/Q" & vbTab & "K/R" & vbTab & _
        "Move ID"

    End Function

    Public Overrides Function ToString() As String Implements IProbePoint.ToString
        ' The I/P, J/Q and K/R columns print only the I/J/K values. Doubles are converted by
        ' string concatenation, so decimal separators follow the current culture.
        Return _x & vbTab & _y & vbTab & _z & vbTab & pR & _
        vbTab & pIv & vbTab & pJv & vbTab & pKv & vbTab & pMoveID

    End Function
#End Region

End Class
End Namespace
