' Lets callers read and choose the machine's hardware limit switch wiring through one enumerated
' setting, and hooks the Cmc into the service framework. On firmware newer than 30.28 the setting
' is stored as eight input-number variables matched against fixed patterns; on older firmware it
' is stored as three flags of which at most one may be 1. The service hooks capture the
' controller, probe head and hand terminal services as they load, attach to the communication open
' and close events of the last two, and detach again on their unload. When the Cmc itself unloads,
' it drops every cached reference.
Partial Public Class Cmc
    Inherits Vallerix.Services.Service

#Region " Members "

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' These are the input numbers written into P1211 to P1218, and the getter's patterns compare
    ''' against the same raw values (5 to 7, 9 to 11, 13 to 15, 17 to 19, 21 to 23), so changing a
    ''' number here means changing it there as well; no pattern uses the R or M04 entries.
    ''' </summary>
    Public Enum HardwareLimitInputs As Integer
        N_NoLimit = 0
        N_OptXPosLimit = 5
        N_OptYPosLimit = 6
        N_OptZPosLimit = 7
        N_OptRPosLimit = 8
        N_OptXNegLimit = 9
        N_OptYNegLimit = 10
        N_OptZNegLimit = 11
        N_OptRNegLimit = 12
        N_OptXHomeFlag = 13
        N_OptYHomeFlag = 14
        N_OptZHomeFlag = 15
        N_OptRHomeFlag = 16
        N_M01_EXELimit = 17
        N_M02_EXELimit = 18
        N_M03_EXELimit = 19
        N_M04_EXELimit = 20
        N_M01_EXELimitP = 21
        N_M02_EXELimitP = 22
        N_M03_EXELimitP = 23
        N_M04_EXELimitP = 24
    End Enum

    Public Enum HardwareLimits As Integer
        HL_Xp = 0
        HL_Xn = 1
        HL_Yp = 2
        HL_Yn = 3
        HL_Zp = 4
        HL_Zn = 5
        HL_Rp = 6
        HL_Rn = 7
    End Enum

    Public Enum HomeLimits As Integer
        HL_X = 1
        HL_Y = 2
        HL_Z = 3
        HL_R = 4
    End Enum

#End Region

#Region " Properties "

    ''' <summary>
    ''' Maps the controller's limit variables to one HardwareLimitConfigurations value; any state
    ''' that matches no known pattern comes back as Unknown rather than raising.
    ''' </summary>
    Public Property HardwareLimitConfiguration() As HardwareLimitConfigurations
        Get
            Dim index As Integer
            Dim conflict As Boolean
            Dim result As HardwareLimitConfigurations
            Dim counter As Integer = 1
            Dim values() As Double

            ' The test is strictly greater, so firmware at exactly 30.28 still takes the
            ' three-flag path below, unlike the >= checks in CNC.
            If Me.SoftwareVersion > 30.28 Then
                ' Indices 0 to 3 hold P1215 to P1218 and 4 to 7 hold P1211 to P1214; every pattern
                ' below and the setter rely on this order.
                values = Me.Controller.SendQuery("P1215", "P1216", "P1217", "P1218", "P1211", "P1212", "P1213", "P1214")

                ' A branch matches only when all eight values match, and the fourth slot of each
                ' group (P1218, P1214) is 0 in every known pattern. Example: 5,6,7,0 then
                ' 9,10,11,0 is Standard, and swapping the two groups gives Inverted.
                If values(0) = 0 And values(1) = 0 And values(2) = 0 And values(3) = 0 And
                   values(4) = 0 And values(5) = 0 And values(6) = 0 And values(7) = 0 Then
                    result = HardwareLimitConfigurations.None
                ElseIf values(0) = 5 And values(1) = 6 And values(2) = 7 And values(3) = 0 And
                       values(4) = 9 And values(5) = 10 And values(6) = 11 And values(7) = 0 Then
                    result = HardwareLimitConfigurations.Standard
                ElseIf values(0) = 9 And values(1) = 10 And values(2) = 11 And values(3) = 0 And
                       values(4) = 5 And values(5) = 6 And values(6) = 7 And values(7) = 0 Then
                    result = HardwareLimitConfigurations.Inverted
                ElseIf values(0) = 5 And values(1) = 6 And values(2) = 7 And values(3) = 0 And
                       values(4) = 13 And values(5) = 14 And values(6) = 15 And values(7) = 0 Then
                    result = HardwareLimitConfigurations.HomeFlag
                ElseIf values(0) = 21 And values(1) = 22 And values(2) = 23 And values(3) = 0 And
                       values(4) = 17 And values(5) = 18 And values(6) = 19 And values(7) = 0 Then
                    result = HardwareLimitConfigurations.EXELimit
                Else
                    ' Any other combination reports Unknown; for example, Standard with 8 in P1218
                    ' no longer matches any branch.
                    result = HardwareLimitConfigurations.Unknown
                End If
            Else
                ' Older firmware keeps one flag per configuration in P260, P291 and P685, and that
                ' order gives the 1-based index the Select below maps.
                values = Me.Controller.SendQuery("P260", "P291", "P685")

                For Each value As Double In values
                    ' Only an exact 1 counts as set; index stays 0 until the first set flag, which
                    ' records its 1-based position from counter.
                    If Val(value) = 1 Then
                        If index = 0 Then
                            index = counter
                        Else
                            ' A second set flag makes the state ambiguous, so the loop stops and
                            ' the result becomes Unknown. Example: 1,0,1 gives Unknown, 0,1,0
                            ' gives index 2 and Inverted, and 0,0,0 leaves index 0 and gives None.
                            conflict = True
                            Exit For
                        End If
                    End If
                    counter += 1
                Next

                If conflict Then
                    result = HardwareLimitConfigurations.Unknown
                Else
                    Select Case index
                        Case 0
                            result = HardwareLimitConfigurations.None
                        Case 1
                            result = HardwareLimitConfigurations.Standard
                        Case 2
                            result = HardwareLimitConfigurations.Inverted
                        Case 3
                            result = HardwareLimitConfigurations.HomeFlag
                        Case 4
                            result = HardwareLimitConfigurations.EXELimit
                        Case Else
                            result = HardwareLimitConfigurations.Unknown
                    End Select
                End If
            End If

            Return result
        End Get
        Set(ByVal value As HardwareLimitConfigurations)
            ' Uses the same strict threshold as the getter, so writes go to the variables that the
            ' next read checks.
            If Me.SoftwareVersion > 30.28 Then
                Select Case value
                    Case HardwareLimitConfigurations.None
                        ' Names and values alternate in one ParamArray call, and the enum members
                        ' supply the raw input numbers that the getter compares against.
                        Me.Controller.SendAssignment("P1215", HardwareLimitInputs.N_NoLimit,
                                                     "P1216", HardwareLimitInputs.N_NoLimit,
                                                     "P1217", HardwareLimitInputs.N_NoLimit,
                                                     "P1218", HardwareLimitInputs.N_NoLimit,
                                                     "P1211", HardwareLimitInputs.N_NoLimit,
                                                     "P1212", HardwareLimitInputs.N_NoLimit,
                                                     "P1213", HardwareLimitInputs.N_NoLimit,
                                                     "P1214", HardwareLimitInputs.N_NoLimit)
                    Case HardwareLimitConfigurations.Standard
                        ' Positive-limit inputs go to P1215 to P1217 and negative ones to P1211 to
                        ' P1213. Inverted swaps the two groups, HomeFlag puts home flags in the
                        ' negative group, and the R slots stay N_NoLimit in every case.
                        Me.Controller.SendAssignment("P1215", HardwareLimitInputs.N_OptXPosLimit,
                                                     "P1216", HardwareLimitInputs.N_OptYPosLimit,
                                                     "P1217", HardwareLimitInputs.N_OptZPosLimit,
                                                     "P1218", HardwareLimitInputs.N_NoLimit,
                                                     "P1211", HardwareLimitInputs.N_OptXNegLimit,
                                                     "P1212", HardwareLimitInputs.N_OptYNegLimit,
                                                     "P1213", HardwareLimitInputs.N_OptZNegLimit,
                                                     "P1214", HardwareLimitInputs.N_NoLimit)
                    Case HardwareLimitConfigurations.Inverted
                        Me.Controller.SendAssignment("P1215", HardwareLimitInputs.N_OptXNegLimit,
                                                     "P1216", HardwareLimitInputs.N_OptYNegLimit,
                                                     "P1217", HardwareLimitInputs.N_OptZNegLimit,
                                                     "P1218", HardwareLimitInputs.N_NoLimit,
                                                     "P1211", HardwareLimitInputs.N_OptXPosLimit,
                                                     "P1212", HardwareLimitInputs.N_OptYPosLimit,
                                                     "P1213", HardwareLimitInputs.N_OptZPosLimit,
                                                     "P1214", HardwareLimitInputs.N_NoLimit)
                    Case HardwareLimitConfigurations.HomeFlag
                        Me.Controller.SendAssignment("P1215", HardwareLimitInputs.N_OptXPosLimit,
                                                     "P1216", HardwareLimitInputs.N_OptYPosLimit,
                                                     "P1217", HardwareLimitInputs.N_OptZPosLimit,
                                                     "P1218", HardwareLimitInputs.N_NoLimit,
                                                     "P1211", HardwareLimitInputs.N_OptXHomeFlag,
                                                     "P1212", HardwareLimitInputs.N_OptYHomeFlag,
                                                     "P1213", HardwareLimitInputs.N_OptZHomeFlag,
                                                     "P1214", HardwareLimitInputs.N_NoLimit)
                    Case HardwareLimitConfigurations.EXELimit
                        Me.Controller.SendAssignment("P1215", HardwareLimitInputs.N_M01_EXELimitP,
                                                     "P1216", HardwareLimitInputs.N_M02_EXELimitP,
                                                     "P1217", HardwareLimitInputs.N_M03_EXELimitP,
                                                     "P1218", HardwareLimitInputs.N_NoLimit,
                                                     "P1211", HardwareLimitInputs.N_M01_EXELimit,
                                                     "P1212", HardwareLimitInputs.N_M02_EXELimit,
                                                     "P1213", HardwareLimitInputs.N_M03_EXELimit,
                                                     "P1214", HardwareLimitInputs.N_NoLimit)
                End Select
            Else
                ' EXELimit and Unknown have no case here, and Unknown has none above either, so
                ' those values send nothing and leave the stored configuration as it was.
                Select Case value
                    Case HardwareLimitConfigurations.None
                        ' All three flags go in one command string with at most one set to 1,
                        ' which keeps the getter from seeing a conflict.
                        Me.Controller.Send("P260=0P291=0P685=0")
                    Case HardwareLimitConfigurations.Standard
                        Me.Controller.Send("P260=1P291=0P685=0")
                    Case HardwareLimitConfigurations.Inverted
                        Me.Controller.Send("P260=0P291=1P685=0")
                    Case HardwareLimitConfigurations.HomeFlag
                        Me.Controller.Send("P260=0P291=0P685=1")
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property has no version check; it reads P522 as True only when the value is exactly 1,
    ''' and it writes 1.0 or 0.0.
    ''' </summary>
    Public Property HardwareLimitBackMoveEnabled() As Boolean
        Get
            If Me.Controller.SendQuery("P522") = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me.Controller.SendAssignment("P522", 1.0)
            Else
                Me.Controller.SendAssignment("P522", 0.0)
            End If
        End Set
    End Property

#End Region

#Region " Service methods "

    ''' <summary>
    ''' Fixed name this driver reports to the service framework.
    ''' </summary>
    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Vallerix.Cmm.Driver.Cmc"
        End Get
    End Property

    ''' <summary>
    ''' Runs for each other service that loads. The exact type comparison means a subclass of one of
    ''' these three types is not captured.
    ''' </summary>
    Protected Overrides Sub Service_OnServiceLoaded(ByVal s As Vallerix.Services.IService)
        If s.GetType() = GetType(Vallerix.BrileLin.Driver.Controller) Then
            Me._controller = CType(s, Vallerix.BrileLin.Driver.Controller)
        End If

        If s.GetType() = GetType(Vallerix.BrileLin.Driver.ProbeHead) Then
            Me._probehead = CType(s, Vallerix.BrileLin.Driver.ProbeHead)

            ' The handlers attach to the probe head's communication object, so the Cmc hears when
            ' that link opens or closes; the controller gets no handlers.
            AddHandler Me._probehead.Communication.CommunicationOpened, AddressOf Me.ph_CommunicationOpened
            AddHandler Me._probehead.Communication.CommunicationClosed, AddressOf Me.ph_CommunicationClosed
        End If

        If s.GetType() = GetType(Vallerix.BrileLin.Driver.HandTerminal) Then
            Me._handterminal = CType(s, Vallerix.BrileLin.Driver.HandTerminal)

            AddHandler Me._handterminal.Communication.CommunicationOpened, AddressOf Me.ht_CommunicationOpened
            AddHandler Me._handterminal.Communication.CommunicationClosed, AddressOf Me.ht_CommunicationClosed
        End If
    End Sub

    ''' <summary>
    ''' Detaches through the stored fields rather than through s, and the Nothing checks skip the
    ''' detach when that service was never captured; the controller needs none because nothing was
    ''' attached to it.
    ''' </summary>
    Protected Overrides Sub Service_OnServiceUnLoaded(ByVal s As Vallerix.Services.IService)
        If s.GetType = GetType(Vallerix.BrileLin.Driver.ProbeHead) AndAlso Not Me._probehead Is Nothing Then
            RemoveHandler Me._probehead.Communication.CommunicationOpened, AddressOf Me.ph_CommunicationOpened
            RemoveHandler Me._probehead.Communication.CommunicationClosed, AddressOf Me.ph_CommunicationClosed
        End If

        If s.GetType = GetType(Vallerix.BrileLin.Driver.HandTerminal) AndAlso Not Me._handterminal Is Nothing Then
            RemoveHandler Me._handterminal.Communication.CommunicationOpened, AddressOf Me.ht_CommunicationOpened
            RemoveHandler Me._handterminal.Communication.CommunicationClosed, AddressOf Me.ht_CommunicationClosed
        End If
    End Sub

    ''' <summary>
    ''' Drops the cached helper objects and the three service references, then forces a full garbage
    ''' collection; any later access through these fields finds Nothing.
    ''' </summary>
    Protected Overrides Sub Service_OnUnload(ByVal configs As System.Collections.Generic.Dictionary(Of String, String))
        Me._options = Nothing
        Me._modes = Nothing
        Me._motors = Nothing
        Me._leds = Nothing
        Me._tBus = Nothing

        Me._ios = Nothing

        Me._axes = Nothing

        Me._controller = Nothing
        Me._probehead = Nothing
        Me._handterminal = Nothing

        GC.Collect()
    End Sub

    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return Vallerix.Services.SERVICE_PRIORITY.VALLERIX_CMM_DRIVER_CMC
        End Get
    End Property

    ''' <summary>
    ''' Sets the ByRef flag to False whatever the caller passed in, so this service never reports
    ''' its timer as enabled.
    ''' </summary>
    Public Overrides Sub Service_OnTimerEnabled(ByRef value As Boolean)
        value = False
    End Sub

    ''' <summary>
    ''' No settings object is exposed.
    ''' </summary>
    Public Overrides ReadOnly Property Service_Settings() As Object
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region " Events "

#Region "Service events"

    ''' <summary>
    ''' Signatures for the service's communication events; the opened and opening events carry
    ''' framework event arguments, while closed uses plain EventArgs.
    ''' </summary>
    Public Delegate Sub CommunicationClosedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub CommunicationOpenedEventHandler(ByVal sender As Object, ByVal e As Vallerix.Services.CommunicationOpenedEventArgs)
    Public Delegate Sub CommunicationOpeningEventHandler(ByVal sender As Object, ByVal e As Vallerix.Services.CommunicationOpeningEventArgs)
    Public Delegate Sub ControllerContextChangedEventHandler(ByVal sender As Object, ByVal e As Vallerix.Services.ControllerContextEventArgs)

#End Region

#Region "HandTerminal events"

    ''' <summary>
    ''' The hand terminal events, and the probe head events below, carry plain EventArgs for both
    ''' opened and closed.
    ''' </summary>
    Public Delegate Sub HTCommunicationClosedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub HTCommunicationOpenedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region

#Region "Probehead events"

    Public Delegate Sub PHCommunicationClosedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub PHCommunicationOpenedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

#End Region

#End Region

End Class
