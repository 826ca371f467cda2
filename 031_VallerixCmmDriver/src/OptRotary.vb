Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
''' <summary>
''' Every get and set calls Send on the controller, and nothing is cached here. A value read back
''' reflects whatever the controller holds at that moment.
''' </summary>
<ComClass(OptRotary.ClassId, OptRotary.InterfaceId, OptRotary.EventsId)> _
Public Class OptRotary
    Inherits CmcHelper

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "ADC5065A-E4B7-4ef7-9F92-A9C06B14EA13"

    ' The interface ID is the IID for the _OptRotary interface.
    Public Const InterfaceId As String = "3C413245-8E9B-43fb-AEBA-EEA8DCE4AEC4"

    ' The event interface ID is the IID for the OptRotary events, which cannot
    ' be used as the source of events again under COM+.
    Public Const EventsId As String = "29E58483-16ED-441f-813C-A2107A2B25B0"
#End Region

#Region "Rotary Axis"

    Sub New(ByRef controller As BrileLin.Driver.Controller)
        MyBase.New(controller)
    End Sub

    ''' <summary>
    ''' Gets or sets the "Rotary enable" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotEnable() As Boolean
        Get
            ' Val reads the leading number of the reply and gives 0 when there is none. Only an
            ' exact 1 reads as enabled, so replies of 2 or 3 read False.
            If Val(Send("P360")) = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)

            ' P360 is also written by OptTwinDrive.TwinEnable with 3 or 0. A 3 reads False here,
            ' and writing 1 here makes TwinEnable read False, so the two classes must not both
            ' drive this parameter.
            If Value Then
                Send("P360=1")
            Else
                Send("P360=0")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot Scale Factor" parameter from the CNC of 
    ''' the driver. Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotScaleRes() As Double
        Get
            ' Val always takes a period as the decimal separator, whatever the current culture, so
            ' a reply such as "1.5" parses as 1.5.
            Return Val(Send("P361"))
        End Get
        Set(ByVal Value As Double)
            Send("P361=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot Jog Vel 1 [C axis]" parameter from the CNC of 
    ''' the driver.   Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotJoyVel1() As Double
        Get
            Return Val(Send("P364"))
        End Get
        Set(ByVal Value As Double)
            Send("P364=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot Jog Vel 2 [C axis]" parameter from the CNC of 
    ''' the driver. Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotJoyVel2() As Double
        Get
            Return Val(Send("P365"))
        End Get
        Set(ByVal Value As Double)
            Send("P365=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot Jog Acc [C axis]" parameter from the CNC of 
    ''' the driver. Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotJoyAcc() As Double
        Get
            Return Val(Send("P351"))
        End Get
        Set(ByVal Value As Double)
            Send("P351=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot CNC Pos Accuracy [C axis]" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotCNCPosAcc() As Double
        Get
            Return Val(Send("P363"))
        End Get
        Set(ByVal Value As Double)
            Send("P363=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot CNC pos velocity" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotCNCPosVel() As Double
        Get
            Return Val(Send("P362"))
        End Get
        Set(ByVal Value As Double)
            Send("P362=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot home velocity" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotHomeVel() As Double
        Get
            Return Val(Send("P368"))
        End Get
        Set(ByVal Value As Double)
            Send("P368=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot fast home velocity" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotHomeFastVel() As Double
        Get
            Return Val(Send("P369"))
        End Get
        Set(ByVal Value As Double)
            Send("P369=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot home acceleration" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotHomeAcc() As Double
        Get
            Return Val(Send("P370"))
        End Get
        Set(ByVal Value As Double)
            Send("P370=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

#End Region

#Region "Rotary Clamp"
    ''' <summary>
    ''' Gets or sets the "Rot Clamp enable" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotClampEnabled() As Boolean
        Get
            ' This uses the same rule as RotEnable: any reply other than exactly 1, including one
            ' with no number, reads False.
            If Val(Send("P357")) = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)

            ' The setter writes only 0 or 1, so any value it stored is read back by the getter as
            ' the same Boolean.
            If Value Then
                Send("P357=1")
            Else
                Send("P357=0")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot Clamp open delay" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotClampOpenTimeDelay() As Double
        Get
            Return Val(Send("P358"))
        End Get
        Set(ByVal Value As Double)
            Send("P358=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot Clamp close delay" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotClampCloseTimeDelay() As Double
        Get
            Return Val(Send("P359"))
        End Get
        Set(ByVal Value As Double)
            Send("P359=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "Rot Clamp logic invert" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RotClampLogicInverted() As Boolean
        Get
            If Val(Send("P366")) = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)

            If Value Then
                Send("P366=1")
            Else
                Send("P366=0")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the "R home direction" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public Property RHomeDirection() As Short
        Get
            ' Val returns a Double that is converted to Short on return. Fractional replies are
            ' rounded, and replies outside the Short range raise an overflow error.
            Return Val(Send("P288"))
        End Get
        Set(ByVal Value As Short)
            Send("P288=" & Value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the "Rot Clamp open state" parameter from the CNC of 
    ''' the driver.  Whether this option is valid depends on the model 
    ''' of CNC machine.
    ''' </summary>
    Public ReadOnly Property RotClampOpen() As Boolean
        Get
            ' This is read-only because the state is only queried. It uses an M variable, unlike
            ' the P parameters in the rest of the class.
            If Val(Send("M178")) = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

#End Region

End Class
End Namespace
