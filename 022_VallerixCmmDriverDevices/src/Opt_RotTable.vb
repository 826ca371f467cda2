' Exposes rotary table settings and state as properties, each turning into a read or write of one
' or two controller variables through the SendQuery, SendQueryInt, Send and SendAssignment helpers
' inherited from CmcHelper. Nothing is cached, so every get is a fresh query and every set is sent
' at once. Boolean settings are stored as 1 or 0. Each Maximum property reads a desired variable
' and an override variable together and prefers the override when it is nonzero. Variable P360 is
' shared with OptTwinDrive, which stores its own mode values 2 and 3 there.
Imports Vallerix.Cmm.Server.Interface
Imports Vallerix.Cmm.Driver.Interface

''' <summary>This class contains properties of the rotary table</summary>
Public Class OptRotary : Inherits CmcHelper

#Region "constructor"
    ''' <summary>
    ''' The cmc object is handed to CmcHelper, through which every property below sends its queries.
    ''' </summary>
    Sub New(ByRef cmc As Cmc)
        MyBase.New(cmc)
    End Sub
#End Region

#Region "main properties"
    ''' <summary>Set property for rotary table use</summary>
    ''' <value><b>True</b>/<b>False</b> select rotary table use</value>
    ''' <remarks>Set property for rotary table use</remarks>
    Public Property RotEnable() As Boolean
        Get
            ' Only a stored value of exactly 1 reads as True; 0 and the twin drive modes 2 and 3
            ' all read as False.
            If SendQuery("P360") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            ' Writing False stores 0 in P360, which also clears a twin drive mode set through
            ' OptTwinDrive, since both share this variable.
            If value Then Send("P360=1") Else Send("P360=0")
        End Set
    End Property

    Public Property RotScaleRes() As Double
        Get
            Return SendQuery("P361")
        End Get
        Set(ByVal nr As Double)
            SendAssignment("P361", nr)
        End Set
    End Property

    Public ReadOnly Property Position() As Double
        Get
            ' P178 is scaled by 360, so a reading of 1.25 returns 450; no wrap into a single turn
            ' is applied here, unlike PositionMod360.
            Return SendQuery("P178") * 360.0
        End Get
    End Property

    Public ReadOnly Property PositionMod360() As Double
        Get
            ' Returned as read, with no scaling, in contrast to Position.
            Return SendQuery("P378")
        End Get
    End Property

    Public Property JoystickVelocityFastMaximum() As Double
        Get
            Dim result() As Double
            ' P364 and Q1009 are fetched in one call and a nonzero Q1009 wins, otherwise the
            ' desired fast velocity is returned, e.g. P364 = 50 with Q1009 = 0 gives 50, while
            ' Q1009 = 80 gives 80.
            result = SendQuery(New String(1) {"P364", "Q1009"})
            If result(1) <> 0 Then Return result(1) Else Return result(0)
        End Get
        Set(ByVal value As Double)
            ' Only the override Q1009 is written; assigning 0 makes the getter fall back to
            ' JoystickVelocityFastDesired.
            SendAssignment("Q1009", value)
        End Set
    End Property
    Public Property JoystickVelocityFastDesired() As Double
        Get
            Return SendQuery("P364")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P364", value)
        End Set
    End Property
    Public Property JoystickVelocitySlowMaximum() As Double
        Get
            Dim result() As Double
            ' Same fallback as the fast maximum: Q1010 when nonzero, otherwise P365.
            result = SendQuery(New String(1) {"P365", "Q1010"})
            If result(1) <> 0 Then Return result(1) Else Return result(0)
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q1010", value)
        End Set
    End Property
    Public Property JoystickVelocitySlowDesired() As Double
        Get
            Return SendQuery("P365")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P365", value)
        End Set
    End Property
    Public Property JoystickAccelerationMaximum() As Double
        Get
            Dim result() As Double
            result = SendQuery(New String(1) {"P351", "Q1011"})
            If result(1) <> 0 Then Return result(1) Else Return result(0)
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q1011", value)
        End Set
    End Property
    Public Property JoystickAccelerationDesired() As Double
        Get
            Return SendQuery("P351")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P351", value)
        End Set
    End Property
    Public Property CNCPositioningAccelerationMaximum() As Double
        Get
            Dim result() As Double
            ' Same override rule with Q1008 over P363; as the setter writes only Q1008, assigning
            ' 0 brings back the desired value as the result.
            result = SendQuery(New String(1) {"P363", "Q1008"})
            If result(1) <> 0 Then Return result(1) Else Return result(0)
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q1008", value)
        End Set
    End Property
    Public Property CNCPositioningAccelerationDesired() As Double
        Get
            Return SendQuery("P363")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P363", value)
        End Set
    End Property
    Public Property CNCPositioningVelocityMaximum() As Double
        Get
            Dim result() As Double
            result = SendQuery(New String(1) {"P362", "Q1007"})
            If result(1) <> 0 Then Return result(1) Else Return result(0)
        End Get
        Set(ByVal value As Double)
            SendAssignment("Q1007", value)
        End Set
    End Property
    Public Property CNCPositioningVelocityDesired() As Double
        Get
            Return SendQuery("P362")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P362", value)
        End Set
    End Property
    Public Property RotHomeVel() As Double
        Get
            Return SendQuery("P368")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P368", value)
        End Set
    End Property
    Public Property RotHomeFastVel() As Double
        Get
            Return SendQuery("P369")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P369", value)
        End Set
    End Property
    Public Property RotHomeAcc() As Double
        Get
            Return SendQuery("P370")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P370", value)
        End Set
    End Property
    Public Property RotClampEnabled() As Boolean
        Get
            ' Clamp enable follows the 1/0 convention; any other stored value reads as False.
            If SendQuery("P357") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then Send("P357=1") Else Send("P357=0")
        End Set
    End Property
    Public Property RotClampOpenTimeDelay() As Double
        Get
            ' The open delay lives in P359 and the close delay in P358, so the pair is numbered in
            ' reverse order of the property names.
            Return SendQuery("P359")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P359", value)
        End Set
    End Property
    Public Property RotClampCloseTimeDelay() As Double
        Get
            Return SendQuery("P358")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P358", value)
        End Set
    End Property
    Public Property RotClampLogicInverted() As Boolean
        Get
            If SendQuery("P366") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then Send("P366=1") Else Send("P366=0")
        End Set
    End Property
    Public Property BackmoveEnabled() As Boolean
        Get
            If SendQuery("P973") = 1 Then Return True Else Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then Send("P973=1") Else Send("P973=0")
        End Set
    End Property
    Public Property BackmoveWindow() As Double
        Get
            Return SendQuery("P367")
        End Get
        Set(ByVal value As Double)
            SendAssignment("P367", value)
        End Set
    End Property
    Public Property RHomeDirection() As Short
        Get
            ' Read with SendQueryInt, unlike the Double properties around it, and returned as
            ' Short.
            Return SendQueryInt("P288")
        End Get
        Set(ByVal value As Short)
            SendAssignment("P288", value)
        End Set
    End Property

#End Region

#Region "special properties"
    Public ReadOnly Property RotClampOpen() As Boolean
        Get
            ' M178 is read-only state here; only exactly 1 reports the clamp as open, and no
            ' setter exists.
            If SendQuery("M178") = 1 Then Return True Else Return False
        End Get
    End Property

#End Region


End Class
