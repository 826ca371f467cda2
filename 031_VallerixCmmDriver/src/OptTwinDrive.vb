Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
''' <summary>
''' This class shares P360 with OptRotary.RotEnable, which treats only 1 as enabled. Use just the
''' class that matches the machine, or each will read the other's setting as off.
''' </summary>
<ComClass(OptTwinDrive.ClassId, OptTwinDrive.InterfaceId, OptTwinDrive.EventsId)> _
Public Class OptTwinDrive
    Inherits CmcHelper

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "1254CA39-4075-4ed3-98C0-7937CF1978D7"

    ' The interface ID is the IID for the _OptTwinDrive interface.
    Public Const InterfaceId As String = "253A8EA1-43A2-4303-9F0D-BA60500C7C0D"

    ' The event interface ID is the IID for the OptTwinDrive events, which cannot
    ' be used as the source of events again under COM+.
    Public Const EventsId As String = "D7316156-6CC5-45e4-AE80-BAB96C6E1EF6"
#End Region

#Region "Twin Drive"

    Sub New(ByRef controller As BrileLin.Driver.Controller)
        MyBase.New(controller)
    End Sub


    ''' <summary>
    ''' Gets or sets the "twin enable" parameter from the CNC of 
    ''' the driver.   Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property TwinEnable() As Boolean
        Get
            ' Only 3 reads as enabled. Values 1 or 2 enable just one of the two stages, so they
            ' read False.
            Return (Val(Send("P360")) = 3)
        End Get
        Set(ByVal Value As Boolean)
            'P360 in a twindrive machine is an init then RS274 option
            '0 = C axis disable 1=RS274 enable 2=init enable 3=init then RS274 enable
            If Value = True Then
                ' Writing 3 turns on both stages. False writes 0, which disables the axis
                ' completely rather than leaving 1 or 2 in place.
                Send("P360=3")
            Else
                Send("P360=0")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "YY axis distance" parameter from the CNC of 
    ''' the driver.   Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property YYAxisDist() As Double
        Get
            ' Distances, timer and follow error are passed through unscaled, in whatever units the
            ' controller holds.
            Return Val(Send("P445"))
        End Get
        Set(ByVal Value As Double)
            Send("P445=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the "XY1 axis distance" parameter from the CNC of 
    ''' the driver.   Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property XY1AxisDist() As Double
        Get
            Return Val(Send("P442"))
        End Get
        Set(ByVal Value As Double)
            Send("P442=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the "YY home timer" parameter from the CNC of 
    ''' the driver.   Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property YYHomeTimer() As Double
        Get
            Return Val(Send("P448"))
        End Get
        Set(ByVal Value As Double)
            Send("P448=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the "YY comp on" parameter from the CNC of 
    ''' the driver.   Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property YYCompOn() As Boolean
        Get
            ' Any nonzero reply counts as on, unlike the "= 1" test in OptRotary. A reply with no
            ' leading number reads as off.
            Return (Val(Send("P465")) <> 0)
        End Get
        Set(ByVal Value As Boolean)

            Send("P465=" & If(Value, "1", "0"))
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the "YY probe point to 181" parameter from the CNC of 
    ''' the driver.   Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property YYProbePointtoP181() As Boolean
        Get
            Return (Val(Send("P466")) <> 0)
        End Get
        Set(ByVal Value As Boolean)

            Send("P466=" & If(Value, "1", "0"))
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the "YY to Y follow error" parameter from the CNC of 
    ''' the driver.   Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property YYToYFollErr() As Double
        Get
            Return Val(Send("P447"))
        End Get
        Set(ByVal Value As Double)
            Send("P447=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

#End Region

End Class
End Namespace
