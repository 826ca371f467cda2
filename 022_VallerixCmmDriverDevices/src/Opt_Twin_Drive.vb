' Exposes twin drive settings as properties that each read or write controller variables through
' the CmcHelper query and assignment helpers, with no local state. The twin modes share variable
' P360 with the rotary table: Y twin is stored as 2, X twin as 3 and the rotary table as 1, so at
' most one of TwinYEnabled, TwinXEnabled and OptRotary.RotEnable reads True at a time.
Imports Vallerix.Cmm.Server.Interface
Imports Vallerix.Cmm.Driver.Interface

''' <summary>This class contains properties of optional device x/y (x1/y1) twin drive of the machine</summary>
Public Class OptTwinDrive : Inherits CmcHelper

#Region "constructor"
    Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub
#End Region

#Region "main properties"
    Public Property TwinYEnabled() As Boolean
        Get
            ' True only while P360 holds exactly 2; with the X twin (3) or the rotary table (1)
            ' active it reads False.
            If SendQuery("P360") = 2 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            ' Setting False writes 0 regardless of the current mode, so turning off the Y twin
            ' while the X twin or the rotary table is active also switches those off.
            If value Then Send("P360=2") Else Send("P360=0")
        End Set
    End Property
    Public Property TwinXEnabled() As Boolean
        Get
            If SendQuery("P360") = 3 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            ' Same rule as TwinYEnabled: False writes 0 whatever mode is active.
            If value Then Send("P360=3") Else Send("P360=0")
        End Set
    End Property
    Public Property YYAxisDist() As Double
        Get
            Return SendQuery("P445")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P445", value)
        End Set
    End Property
    Public Property XY1AxisDist() As Double
        Get
            Return SendQuery("P442")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P442", value)
        End Set
    End Property
    Public Property YX1AxisDist() As Double
        Get
            Return SendQuery("P572")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P572", value)
        End Set
    End Property
    Public Property HomeSettlingTime() As Double
        Get
            Return SendQuery("P448")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P448", value)
        End Set
    End Property
    Public Property YYCompOn() As Boolean
        Get
            ' Stored as 1/0; any other value reads as False.
            If SendQuery("P465") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then Send("P465=1") Else Send("P465=0")
        End Set
    End Property
    Public Property YYProbePointtoP181() As Boolean
        Get
            If SendQuery("P466") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then Send("P466=1") Else Send("P466=0")
        End Set
    End Property
    Public Property YYToYFollErr() As Double
        Get
            Return SendQuery("P447")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P447", value)
        End Set
    End Property
    Public Property HomeProcedure() As Double
        Get
            Return SendQuery("P664")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P664", value)
        End Set
    End Property
    Public Property HomeOffsetRefMarks() As Double
        Get
            Return SendQuery("P665")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P665", value)
        End Set
    End Property
    Public ReadOnly Property HomeSetPosition() As Double
        Get
            ' Read-only: P663 is reported but cannot be assigned through this class.
            Return SendQuery("P663")
        End Get
    End Property
    Public Property MaxErrorDiff() As Double
        Get
            Return SendQuery("P673")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P673", value)
        End Set
    End Property
#End Region


End Class
