' Wraps one controller motor axis, identified by a CmcMotors value. It reads and writes that
' axis's settings by sending P-variable commands through the inherited Send and parsing the
' replies with Val. Which P-variable is used depends on the axis and on Cmc.pmacSwVersion. For R
' it also depends on whether P360 reads 1, in which case R uses its own variables. ScaleRes
' queries the controller on every get and caches the answer; ScaleResBuffered returns that cache,
' and setting ScaleRes clears it. Axes with no mapping throw "Not implemented".
Imports System.Runtime.InteropServices
Imports System.Math
Imports Vallerix
Imports Vallerix.Geometry
Imports Vallerix.Library
Imports Vallerix.Library.Axis3
Imports Vallerix.Library.Diagnostics
Imports Vallerix.BrileLin.Driver

Namespace Vallerix.Cmm.Driver
    <ComClass("BC248C17-982C-461d-AF10-DCEB0926813E", "E200FB30-999D-44e4-964B-39F7D894A695", "4B8589B3-6F51-4f53-B7E4-E1114F4C8238")> _
    Public Class Motor
        Inherits CmcHelper

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class
        ' and its COM interfaces. If you change them, existing
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "BC248C17-982C-461d-AF10-DCEB0926813E"
        Public Const InterfaceId As String = "E200FB30-999D-44e4-964B-39F7D894A695"
        Public Const EventsId As String = "4B8589B3-6F51-4f53-B7E4-E1114F4C8238"
#End Region

        ''' <summary>
        ''' Set once by the constructor; every property selects its P-variable by switching on this
        ''' value.
        ''' </summary>
        Private n As CmcMotors

        ''' <summary>
        ''' Both tables are indexed by the motor's numeric value, so only values 0 to 4 have a name.
        ''' Any higher value is named by its CmcMotors member name instead.
        ''' </summary>
        Private Shared motorNamesWpc2030() As String = {"None", "X", "Y", "Z", "R"}
        ''' <summary>
        ''' Both tables currently hold the same names, so the version switch in MotorToString does
        ''' not change the text.
        ''' </summary>
        Private Shared motorNamesWpc2040() As String = {"None", "X", "Y", "Z", "R"}

        ''' <summary>
        ''' A motor value of 5 or more is past the end of both tables and falls back to its enum
        ''' member name.
        ''' </summary>
        Private Shared Function MotorToString(ByVal motor As CmcMotors) As String
            If CInt(motor) >= motorNamesWpc2030.Length OrElse CInt(motor) >= motorNamesWpc2040.Length Then
                Return motor.ToString()
            End If
            ' Cmc.pmacSwVersion is shared state read on every call; version 30 or higher selects
            ' the second table.
            If Cmc.pmacSwVersion >= 30 Then
                Return motorNamesWpc2040(motor)
            Else
                Return motorNamesWpc2030(motor)
            End If
        End Function


        Public Sub New(ByRef controller As Vallerix.BrileLin.Driver.Controller, ByVal motor As CmcMotors)
            MyBase.New(controller)
            n = motor
        End Sub

        Public ReadOnly Property Number As CmcMotors
            Get
                Return n
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return MotorToString(n)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return MotorToString(n)
        End Function

        ''' <summary>
        ''' X, Y and Z read P175 to P177. R reads P378 when P360 is 1, otherwise P178. Each call is
        ''' one or two controller round trips.
        ''' </summary>
        Public ReadOnly Property ActualPosition As Double
            Get
                Select Case n
                    Case CmcMotors.X
                        Return Val(Send("P175"))
                    Case CmcMotors.Y
                        Return Val(Send("P176"))
                    Case CmcMotors.Z
                        Return Val(Send("P177"))
                    Case CmcMotors.R
                        ' Val returns a Double and the "1" is converted to a number for the
                        ' comparison, so a reply of "1.0" also selects P378.
                        If Val(Send("P360")) = "1" Then
                            Return Val(Send("P378"))
                        Else
                            Return Val(Send("P178"))
                        End If
                    Case Else
                        Throw New Exception("Not implemented")
                End Select
            End Get
        End Property


        ''' <summary>
        ''' Positive limits use the even variables P250, P252 and P254, and negative limits use the
        ''' odd ones after them. For R the getter returns 0 without asking the controller, while the
        ''' setter throws.
        ''' </summary>
        Public Property SoftwareLimitPositive As Double
            Get
                Select Case n
                    Case CmcMotors.X
                        Return Val(Send("P250"))
                    Case CmcMotors.Y
                        Return Val(Send("P252"))
                    Case CmcMotors.Z
                        Return Val(Send("P254"))
                    Case CmcMotors.R
                        Return 0
                    Case Else
                        Throw New Exception("Not implemented")
                End Select
            End Get
            Set(ByVal Value As Double)
                Select Case n
                    Case CmcMotors.X
                        ' Invariant culture keeps a point as the decimal separator, so 12.5 is
                        ' always sent as "P250=12.5" whatever the locale.
                        Send("P250=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    Case CmcMotors.Y
                        Send("P252=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    Case CmcMotors.Z
                        Send("P254=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    Case Else
                        Throw New Exception("Not implemented")
                End Select
            End Set
        End Property

        Public Property SoftwareLimitNegative As Double
            Get
                Select Case n
                    Case CmcMotors.X
                        Return Val(Send("P251"))
                    Case CmcMotors.Y
                        Return Val(Send("P253"))
                    Case CmcMotors.Z
                        Return Val(Send("P255"))
                    Case CmcMotors.R
                        Return 0
                    Case Else
                        Throw New Exception("Not implemented")
                End Select
            End Get
            Set(ByVal Value As Double)
                Select Case n
                    Case CmcMotors.X
                        Send("P251=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    Case CmcMotors.Y
                        Send("P253=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    Case CmcMotors.Z
                        Send("P255=" & Value.ToString(System.Globalization.CultureInfo.InvariantCulture))
                    Case Else
                        Throw New Exception("Not implemented")
                End Select
            End Set
        End Property

        ''' <summary>
        ''' -1 marks "nothing cached", so a stored resolution of exactly -1 would be queried again
        ''' on every read.
        ''' </summary>
        Private _scaleResBuffered As Decimal = -1

        ''' <summary>
        ''' From version 20.09, Y and Z have their own variables (P292 and P293); before that, X, Y
        ''' and Z all share P290. R uses P361 when P360 is 1, otherwise the same variable as Y. U,
        ''' V, W and A always use P290, and D and E use P195.
        ''' </summary>
        Public Property ScaleRes() As Decimal
            Get
                Select Case n
                    Case CmcMotors.X
                        _scaleResBuffered = Val(Send("P290"))
                    Case CmcMotors.Y
                        ' With version 20.08, Y reads P290 and so reports the same value as X.
                        If Cmc.pmacSwVersion >= 20.09 Then
                            _scaleResBuffered = Val(Send("P292"))
                        Else
                            _scaleResBuffered = Val(Send("P290"))
                        End If
                    Case CmcMotors.Z
                        If Cmc.pmacSwVersion >= 20.09 Then
                            _scaleResBuffered = Val(Send("P293"))
                        Else
                            _scaleResBuffered = Val(Send("P290"))
                        End If
                    Case CmcMotors.R
                        If Val(Send("P360")) = "1" Then
                            _scaleResBuffered = Val(Send("P361"))
                        Else
                            If Cmc.pmacSwVersion >= 20.09 Then
                                _scaleResBuffered = Val(Send("P292"))
                            Else
                                _scaleResBuffered = Val(Send("P290"))
                            End If
                        End If
                    Case CmcMotors.U, CmcMotors.V, CmcMotors.W, CmcMotors.A
                        _scaleResBuffered = Val(Send("P290"))
                    Case CmcMotors.D, CmcMotors.E
                        _scaleResBuffered = Val(Send("P195"))
                    Case Else
                        Throw New Exception("Not implemented")
                End Select
                ' Every get refreshes the cache, so ScaleResBuffered afterwards returns this value
                ' without a controller call.
                Return _scaleResBuffered
            End Get
            Set(ByVal Value As Decimal)
                Select Case n
                    Case CmcMotors.X
                        ' Value is appended with &, which formats the Decimal using the current
                        ' culture.
                        Send("P290=" & Value)
                    Case CmcMotors.Y
                        If Cmc.pmacSwVersion >= 20.09 Then
                            Send("P292=" & Value)
                        Else
                            Send("P290=" & Value)
                        End If
                    Case CmcMotors.Z
                        If Cmc.pmacSwVersion >= 20.09 Then
                            Send("P293=" & Value)
                        Else
                            Send("P290=" & Value)
                        End If
                    Case CmcMotors.R
                        If Val(Send("P360")) = "1" Then
                            Send("P361=" & Value)
                        Else
                            If Cmc.pmacSwVersion >= 20.09 Then
                                Send("P292=" & Value)
                            Else
                                Send("P290=" & Value)
                            End If
                        End If
                    Case CmcMotors.U, CmcMotors.V, CmcMotors.W, CmcMotors.A
                        Send("P290=" & Value)
                    Case CmcMotors.D, CmcMotors.E
                        Send("P195=" & Value)
                    Case Else
                        Throw New Exception("Not implemented")
                End Select
                ' Clears the cache so that the next ScaleResBuffered read asks the controller for
                ' the newly written value.
                _scaleResBuffered = -1
            End Set
        End Property

        Public ReadOnly Property ScaleResBuffered As Decimal
            Get
                ' On a cache miss this calls the ScaleRes getter, which both queries the
                ' controller and fills the cache.
                If _scaleResBuffered = -1 Then
                    Return ScaleRes
                Else
                    Return _scaleResBuffered
                End If
            End Get
        End Property

    End Class

End Namespace
