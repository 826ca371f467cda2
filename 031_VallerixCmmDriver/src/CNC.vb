Namespace Vallerix.Cmm.Driver
''' <summary>
''' Exposes the CNC-move parameters to COM clients. Every getter and setter makes one Send call and
''' nothing is cached, so a read always returns what the controller holds now.
''' </summary>
<Microsoft.VisualBasic.ComClass(CNC.ClassId, CNC.InterfaceId, CNC.EventsId)> Public Class CNC
    Inherits CmcHelper
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "AC59ED93-953F-4002-9539-F771F6604873"
    Public Const InterfaceId As String = "F123CF99-1FC1-4cbc-839C-5AD06C3491BD"
    Public Const EventsId As String = "39DFF50B-753D-4fc8-B545-AC666D39C6A4"
#End Region

    Public Sub New(ByRef controller As BrileLin.Driver.Controller)
        MyBase.New(controller)
    End Sub

#Region "COM Interface Functions"

    ''' <summary>
    ''' DispIds are part of the COM interface. Late-bound clients that stored a number would reach
    ''' the wrong member if it were renumbered, so new members take new numbers.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(1)> Public Property MovesBufferLocked() As Boolean
        Get
            ' Only a reply of exactly 1 counts as locked. Val yields 0 for an empty or non-numeric
            ' reply, so a failed read reports unlocked instead of raising an error.
            If Val(Send("P144")) = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If (value) Then
                ' Written as 1 or 0 so the value matches the test in the getter.
                Send("P144=1")
            Else
                Send("P144=0")
            End If
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(2)> Public Property MaxMesAcc() As Double
        Get
            ' Val reads only the leading number of the reply. A reply of 12.5 followed by text
            ' gives 12.5, and a reply with no digits gives 0, so a read error looks like a zero
            ' limit.
            Dim value As Double = Val(Send("P100"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P100=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(3)> Public Property MaxMesVel() As Double
        Get
            Dim value As Double = Val(Send("P101"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P101=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(4)> Public Property MaxPosAcc() As Double
        Get
            Dim value As Double = Val(Send("P102"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P102=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(5)> Public Property MaxPosVel() As Double
        Get
            Dim value As Double = Val(Send("P103"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P103=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(6)> Public Property FastSlowFact() As Double
        Get
            Dim value As Double = Val(Send("P104"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P104=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(7)> Public Property UserStopDistanzX() As Double
        Get
            Dim value As Double = Val(Send("P108"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P108=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(8)> Public Property MinDistBlendingMov() As Double
        Get
            Dim value As Double = Val(Send("P109"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P109=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(9)> Public Property MinTA() As Double
        Get
            Dim value As Double = Val(Send("P137"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P137=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(10)> Public Property TaExt() As Double
        Get
            Dim value As Double = Val(Send("P138"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P138=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(11)> Public Property ShortMoves() As Double
        Get
            Dim value As Double = Val(Send("P139"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P139=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(12)> Public Property PosWindow() As Double
        Get
            Dim value As Double = Val(Send("P209"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P209=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' The CNC back-move pair is P965 and P966. Joystick has its own pair at P967 and P968, and
    ''' changing one pair leaves the other as it was.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(13)> Public Property BackmoveAcc() As Double
        Get
            Dim value As Double = Val(Send("P965"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P965=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    <System.Runtime.InteropServices.DispId(14)> Public Property BackMoveVel() As Double
        Get
            Dim value As Double = Val(Send("P966"))
            Return value
        End Get
        Set(ByVal value As Double)
            Send("P966=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

#End Region

End Class
End Namespace
