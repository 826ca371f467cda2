' Exposes one motion axis of a controller as COM-visible properties, each reading or writing a
' per-axis I-variable by passing a text command to the inherited Send. A command is "I", then the
' axis's numeric value, then a two-digit suffix. A read sends the bare name; a write sends
' "name=value". Replies are parsed with Val, which returns 0 for text that doesn't begin with a
' number. Only ServoCyclePeriodExtension keeps a cached value. CountDir alone depends on the
' controller's CpuType, looking up a fixed register instead of following the per-axis pattern.
Imports System.Runtime.InteropServices
Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver

    <ComClass(Axis.ClassId, Axis.InterfaceId, Axis.EventsId)> _
    Public Class Axis
        Inherits CmcHelper

        ''' <summary>
        ''' COM clients bind to these three GUIDs, so they must stay unique and unchanged once the
        ''' class is registered.
        ''' </summary>
        Public Const ClassId As String = "C1C4A879-FC23-4c3c-AF92-526E4119C226"
        Public Const InterfaceId As String = "8DD4E632-E75A-4eae-B7FB-4547F5528C76"
        Public Const EventsId As String = "D590ADAB-6842-4f33-BC1C-D931D7A35B10"

        ''' <summary>
        ''' Axis number used in every command. VB's &amp; turns the enum into its numeric value
        ''' rather than its name, so an axis whose value is 3 builds commands like "I330".
        ''' </summary>
        Private n As CmcAxes

        ''' <summary>
        ''' The controller goes to CmcHelper, which supplies Send and _controller. The axis number
        ''' is assigned only here, so it is fixed for the object's lifetime.
        ''' </summary>
        Public Sub New(ByRef controller As Controller, ByVal axis As CmcAxes)
            MyBase.New(controller)
            n = axis
        End Sub

        ReadOnly Property Number() As CmcAxes
            Get
                Return n
            End Get
        End Property

        ''' <summary>
        ''' Built from the numeric axis value, e.g. "Axis 2"; ToString returns it, so lists and
        ''' debuggers show this text.
        ''' </summary>
        ReadOnly Property Name() As String
            Get
                Return "Axis " & n
            End Get
        End Property

        Overrides Function ToString() As String
            Return Name
        End Function

        Property Enabled() As Boolean
            Get
                ' Any nonzero reply counts as enabled. An empty or non-numeric reply makes Val
                ' return 0, so it reads as disabled.
                Return Val(Send("I" & n & "00")) <> 0
            End Get
            Set(ByVal value As Boolean)
                ' v is a String, so the integer assignments below become "1" or "0". For axis 1,
                ' setting True sends "I100=1".
                Dim v As String
                If value Then
                    v = 1
                Else
                    v = 0
                End If
                Send("I" & n & "00=" & v)
            End Set
        End Property

        Property CommutationEnabled() As Short
            Get
                ' Val returns a Double, which is narrowed to Short on return by VB's implicit
                ' conversion, rounding any fraction.
                Return Val(Send("I" & n & "01"))
            End Get
            Set(ByVal value As Short)
                ' A Short has no decimal part, so plain concatenation gives the same text in every
                ' culture, e.g. "I101=1" for axis 1.
                Send("I" & n & "01=" & value)
            End Set
        End Property

        Property ProportionalGain() As Double
            Get
                ' For axis 1 this queries "I130", and the reply text is parsed by Val.
                Return Val(Send("I" & n & "30"))
            End Get
            Set(ByVal value As Double)
                ' InvariantCulture forces a period as the decimal separator, matching Val, which
                ' reads only periods; under a comma culture 0.5 would otherwise become "0,5". For
                ' axis 1, 0.5 sends "I130=0.5".
                Send("I" & n & "30=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property DerivativeGain() As Double
            Get
                Return Val(Send("I" & n & "31"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "31=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property VelocityFF() As Double
            Get
                Return Val(Send("I" & n & "32"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "32=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property IntegralGain() As Double
            Get
                Return Val(Send("I" & n & "33"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "33=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property IntegralMode() As Double
            Get
                Return Val(Send("I" & n & "34"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "34=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property AccelerationFF() As Double
            Get
                Return Val(Send("I" & n & "35"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "35=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        ''' <summary>
        ''' Properties named IxxNN use NN as the suffix, so this one queries "I164" for axis 1.
        ''' </summary>
        Property Ixx64DeadbandGainFactor() As Double
            Get
                Return Val(Send("I" & n & "64"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "64=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property Ixx65DeadbandSize() As Double
            Get
                Return Val(Send("I" & n & "65"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "65=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property WarningFolErr() As Double
            Get
                Return Val(Send("I" & n & "12"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "12=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property FatalFE() As Double
            Get
                Return Val(Send("I" & n & "11"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "11=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property JogSpeed() As Double
            Get
                Return Val(Send("I" & n & "22"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "22=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property JogAccTime() As Double
            Get
                Return Val(Send("I" & n & "20"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "20=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property Ixx28InPositionBand() As Integer
            Get
                ' The Double from Val is rounded to Integer on return, and a reply outside the
                ' Integer range raises an OverflowException.
                Return Val(Send("I" & n & "28"))
            End Get
            Set(ByVal value As Integer)
                Send("I" & n & "28=" & value)
            End Set
        End Property

        Property DACOffset() As Double
            Get
                Return Val(Send("I" & n & "29"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "29=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property CountDir() As Double
            Get
                ' This register is not built from n but looked up in a fixed table per controller
                ' type. The setter repeats the same table, so both must be edited together.
                Dim cmd As String
                ' Brick maps the listed axes to I900 through I935 in steps of 5. PmacUMac uses
                ' I7010 to I7040 for the first four axes and I7110 to I7140 for axes 5 to 8. Every
                ' other CPU type throws.
                Select Case _controller.CpuType
                    Case PmacTypes.Brick
                        Select Case n
                            Case CmcAxes.X
                                cmd = "I900"
                            Case CmcAxes.Y
                                cmd = "I905"
                            Case CmcAxes.Z
                                cmd = "I910"
                            Case CmcAxes.R
                                cmd = "I915"
                            Case 5
                                cmd = "I920"
                            Case 6
                                cmd = "I925"
                            Case CmcAxes.D
                                cmd = "I930"
                            Case CmcAxes.E
                                cmd = "I935"
                            Case Else
                                ' An unlisted axis throws this namespace's Exception before
                                ' anything is sent, so a failed lookup never reaches the
                                ' controller.
                                Throw New Exception("Not implemented")
                        End Select
                    Case PmacTypes.PmacUMac
                        Select Case n
                            Case CmcAxes.X
                                cmd = "I7010"
                            Case CmcAxes.Y
                                cmd = "I7020"
                            Case CmcAxes.Z
                                cmd = "I7030"
                            Case CmcAxes.R
                                cmd = "I7040"
                            Case 5
                                cmd = "I7110"
                            Case 6
                                cmd = "I7120"
                            Case 7
                                cmd = "I7130"
                            Case 8
                                cmd = "I7140"
                            Case Else
                                Throw New Exception("Not implemented")
                        End Select
                    Case PmacTypes.KinematicUMac
                        Throw New Exception("Not implemented")
                    Case PmacTypes.Turbo
                        Throw New Exception("Not implemented")
                    Case Else
                        Throw New Exception("Not implemented")
                End Select

                ' Every path that reaches here has assigned cmd, because all the others throw. For
                ' example, a Brick controller with axis Y reads "I905".
                Return Val(Send(cmd))
            End Get
            Set(ByVal value As Double)
                Dim cmd As String
                Select Case _controller.CpuType
                    Case PmacTypes.Brick
                        Select Case n
                            Case CmcAxes.X
                                cmd = "I900"
                            Case CmcAxes.Y
                                cmd = "I905"
                            Case CmcAxes.Z
                                cmd = "I910"
                            Case CmcAxes.R
                                cmd = "I915"
                            Case 5
                                cmd = "I920"
                            Case 6
                                cmd = "I925"
                            Case CmcAxes.D
                                cmd = "I930"
                            Case CmcAxes.E
                                cmd = "I935"
                            Case Else
                                Throw New Exception("Not implemented")
                        End Select
                    Case PmacTypes.PmacUMac
                        Select Case n
                            Case CmcAxes.X
                                cmd = "I7010"
                            Case CmcAxes.Y
                                cmd = "I7020"
                            Case CmcAxes.Z
                                cmd = "I7030"
                            Case CmcAxes.R
                                cmd = "I7040"
                            Case 5
                                cmd = "I7110"
                            Case 6
                                cmd = "I7120"
                            Case 7
                                cmd = "I7130"
                            Case 8
                                cmd = "I7140"
                            Case Else
                                Throw New Exception("Not implemented")
                        End Select
                    Case PmacTypes.KinematicUMac
                        Throw New Exception("Not implemented")
                    Case PmacTypes.Turbo
                        Throw New Exception("Not implemented")
                    Case Else
                        Throw New Exception("Not implemented")
                End Select
                ' Uses the same invariant formatting as the per-axis setters, e.g. PmacUMac axis X
                ' set to 1 sends "I7010=1".
                Send(cmd & "=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        ''' <summary>
        ''' Cache of the last value read for suffix 60, with -1 meaning nothing is cached. Each Axis
        ''' object keeps its own copy.
        ''' </summary>
        Private _servoCyclePeriodExtensionBuffered As Double = -1

        Property ServoCyclePeriodExtension() As Double
            Get
                ' The getter always queries the controller and refreshes the cache, so a direct
                ' read never returns a stale value.
                _servoCyclePeriodExtensionBuffered = Val(Send("I" & n & "60"))
                Return _servoCyclePeriodExtensionBuffered
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "60=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                ' The cache is cleared rather than set to value, so the next buffered read fetches
                ' what the controller actually holds.
                _servoCyclePeriodExtensionBuffered = -1
            End Set
        End Property

        ''' <summary>
        ''' Returns the cached value when there is one; otherwise it falls back to the live getter,
        ''' which fills the cache.
        ''' </summary>
        ReadOnly Property ServoCyclePeriodExtensionBuffered() As Double
            Get
                ' If the controller really holds -1, the cache looks empty and every buffered read
                ' goes to the controller. Changes made outside this object aren't seen until the
                ' getter or setter runs.
                If _servoCyclePeriodExtensionBuffered = -1 Then
                    Return ServoCyclePeriodExtension
                Else
                    Return _servoCyclePeriodExtensionBuffered
                End If
            End Get
        End Property

        Property CountsPerNCommutationCycles() As Double
            Get
                Return Val(Send("I" & n & "71"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "71=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property Ixx61CurrentLoopIntegralGain() As Double
            Get
                Return Val(Send("I" & n & "61"))
            End Get
            Set(ByVal value As Double)
                ' This custom format writes fixed-point with up to 12 decimals and never uses
                ' exponent notation, so 0.00001 gives "0.00001" rather than "1E-05". Digits past
                ' the twelfth are rounded away, so values below 5E-13 become "0".
                Send("I" & n & "61=" & value.ToString("0.############"))
            End Set
        End Property

        Property Ixx62CurrentLoopForwardPathProportionalGain() As Double
            Get
                Return Val(Send("I" & n & "62"))
            End Get
            Set(ByVal value As Double)
                ' Uses the same 12-decimal fixed-point format as suffix 61, so small gains are
                ' never sent in exponent form.
                Send("I" & n & "62=" & value.ToString("0.############"))
            End Set
        End Property

        Property Ixx69OutputCommandLimit() As Double
            Get
                Return Val(Send("I" & n & "69"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "69=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        Property Ixx76CurrentLoopBackPathProportionalGain() As Double
            Get
                Return Val(Send("I" & n & "76"))
            End Get
            Set(ByVal value As Double)
                ' Formatted like suffixes 61 and 62; the current-loop gains are the only setters
                ' here that use this format.
                Send("I" & n & "76=" & value.ToString("0.############"))
            End Set
        End Property

        Property Ixx77MagnetizationCurrent() As Double
            Get
                Return Val(Send("I" & n & "77"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "77=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property


        Property Ixx16MaximumProgramVelocity() As Double
            Get
                Return Val(Send("I" & n & "16"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "16=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property

        ''' <summary>
        ''' Follows the per-axis pattern: for axis 1, a read sends "I117" and a write of 0.25 sends
        ''' "I117=0.25".
        ''' </summary>
        Property Ixx17MaximumProgramAcceleration() As Double
            Get
                Return Val(Send("I" & n & "17"))
            End Get
            Set(ByVal value As Double)
                Send("I" & n & "17=" & value.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property


    End Class

End Namespace
