Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Driver.Interface.v400
Imports Devices = Vallerix.Cmm.Driver.Devices

' Devices.Cmc (machine driver) and Driver.Cmc (v400 front end) on the OffLine controller.
Public Class CmcTests

    ''' <summary>
    ''' Builds a controller and machine driver pair under parentID and opens the OffLine link, which
    ''' is connection type 2, the value the front-end test reads back as "2". opt and type set the
    ''' offline controller's options and variant. In the I/O tests, opt 1 is what makes
    ''' ProBoardDetected true. Only the machine driver is returned.
    ''' </summary>
    Friend Shared Function OpenCmc(ByVal parentID As Integer, Optional ByVal opt As Integer = 0, Optional ByVal type As Integer = 4) As Devices.Cmc
        Dim c As New Controller(parentID)
        Dim m As New Devices.Cmc(parentID)
        ' Each service is handed the other before the link is configured and opened, so the driver
        ' is already wired to this controller when opening the link builds the machine.
        m.Service_ServiceLoaded(c)
        c.Service_ServiceLoaded(m)
        Dim s = c.Communication.CommunicationSetting
        s.Connection.Type = 2
        s.Connection.OffLine.Controller_Opt = opt
        s.Connection.OffLine.Controller_Type = type
        ' The edited settings are assigned back through the property before Open, as every link
        ' setup in these tests does.
        c.Communication.CommunicationSetting = s
        Assert.True(c.Communication.Device.Open())
        Return m
    End Function

    <Fact>
    Public Sub MachineDriverStatusBuffersAndModes()
        ' Each test in this class opens under its own parent id, from 501 to 508, so their
        ' services do not share a registry entry.
        Dim m = OpenCmc(501)
        ' Opening the link builds the machine for this controller variant.
        Assert.Equal(8, m.Motors.Count)
        Assert.Equal(Devices.Cmc.HardwareLimitInputs.N_NoLimit, m.HardwareLimit(Devices.Cmc.HardwareLimits.HL_Xp))
        Dim mode As Devices.CmcModes = Devices.CmcModes.CNC
        Dim x As Double = -1
        ' GetStatus fills only the optional ByRef arguments it is given by name. mode starts at
        ' CNC and x at -1, so the asserts prove both were written: offline the machine reports
        ' Emergency and an X of 0.
        m.GetStatus(mode:=mode, x:=x)
        Assert.Equal(Devices.CmcModes.Emergency, mode)
        Assert.Equal(0.0, x)
        Dim count As Integer = -1
        ' count starts at -1, so 0 shows the moves buffer was read and is empty.
        m.GetXtdStatus(movesBufferCount:=count)
        Assert.Equal(0, count)
        Dim pps As New List(Of Devices.IProbePoint)
        m.GetProbePoints(pps)
        Assert.Empty(pps)
        ' No controller program answers the mode request offline: the change times out.
        m.ModeChangeTimeout = 300
        Dim ex = Assert.ThrowsAny(Of System.Exception)(Sub() m.Mode = Devices.CmcModes.Joystick)
        Assert.Contains("Timeout changing mode", ex.Message)
        Assert.Equal(Devices.CmcModes.Emergency, m.Mode)
    End Sub

    <Fact>
    Public Sub IoMapFollowsControllerVariant()
        ' With opt left at 0 the basic board has 8 plugs and no Emergency plug. With opt 1 the PRO
        ' board is detected and the Emergency plug appears.
        Dim basic = CType(OpenCmc(503).IOs.Plugs, Devices.IO.Plugs)
        Assert.Equal(8, basic.Count)
        Assert.False(basic.ContainsKey("Emergency"))
        Dim pro = OpenCmc(504, 1)
        Assert.True(pro.ProBoardDetected)
        Assert.True(CType(pro.IOs.Plugs, Devices.IO.Plugs).ContainsKey("Emergency"))
    End Sub

    ' On the PRO board's Emergency plug, the R limit contact (pin 15) has its own marker and is
    ' not a second reading of the air sensor on pin 16; type 5 is the CONDOR (AVBoard) variant.
    <Fact>
    Public Sub EmergencyLimitRReadsItsOwnMarker()
        ' Parent ids 506 and 507 keep the two variants apart. Only type 5 adds the AVBoard Motor
        ' X8 plug, and on both variants pins 15 and 16 of Emergency map to different hardware
        ' variables.
        For Each type As Integer In {4, 5}
            Dim plugs = CType(OpenCmc(502 + type, 1, type).IOs.Plugs, Devices.IO.Plugs)
            Assert.Equal(type = 5, plugs.ContainsKey("AVBoard Motor X8"))
            Dim emerg = plugs("Emergency").Pins
            Assert.Equal("M844", emerg.Pin(15).Item.ValueHwVariable)
            Assert.Equal("M976", emerg.Pin(16).Item.ValueHwVariable)
        Next
    End Sub

    ' A touch read through the fast probe-point queue (P2480=1) of the controller stand-in, with
    ' no rotary table (P360=0), keeps its R as the P-variable path does.
    <Fact>
    Public Sub FastQueueTouchKeepsRWithoutRotaryTable()
        ' The PmacController device listens on a local port and is reached with connection type 1
        ' plus an IP and port, not through the OffLine link. Using disposes it at the end.
        Using stand As New PmacController.PmacController(0)
            Dim c As New Controller(508)
            Dim m As New Devices.Cmc(508)
            m.Service_ServiceLoaded(c)
            c.Service_ServiceLoaded(m)
            Dim s = c.Communication.CommunicationSetting
            s.Connection.Type = 1
            s.Connection.Ethernet.IP = "127.0.0.1"
            s.Connection.Ethernet.Port = stand.Port
            c.Communication.CommunicationSetting = s
            Assert.True(c.Communication.Device.Open())
            m.RotaryAxisUnitDefinition = Devices.RotaryAxisUnit.Degrees
            ' The CNC move is sent only after the home flag is seen, polled for up to 5 s, as the
            ' gather test also does.
            m.Mode = Devices.CmcModes.Home
            Dim homeFlag As Boolean
            Assert.True(Threading.SpinWait.SpinUntil(Function()
                                                         m.GetStatus(homeFlag:=homeFlag)
                                                         Return homeFlag
                                                     End Function, 5000))
            m.Mode = Devices.CmcModes.CNC
            Dim moves As New Queue(Of Devices.IMovePoint)
            ' A single measuring move. The 0.25 given as its fourth argument is the value the
            ' returned probe point's R must equal. SendMoves answers with how many moves it took,
            ' here 1.
            moves.Enqueue(New Devices.MovePoint(10, 0, 0, 0.25, Devices.CncMoveTypes.Measuring, 50, 0, 0, 0, 1))
            Assert.Equal(1, m.SendMoves(moves))
            Dim pps As New List(Of Devices.IProbePoint)
            ' GetProbePoints returns True because a point arrived. Single also fails if more than
            ' one came back.
            Assert.True(m.GetProbePoints(pps))
            Assert.Equal(0.25, pps.Single().R)
        End Using
    End Sub

    <Fact>
    Public Sub FrontEndSessionPropertiesMovesAndPoints()
        ' Driver.Cmc wraps the machine driver and answers with RETURN_CODES. Properties go by
        ' dotted path with string values: "2.5" set on the stop distance parses back as 2.5 in the
        ' invariant culture, and an unknown path gives RC_ERROR rather than an exception.
        Dim d As New Vallerix.Cmm.Driver.Cmc(OpenCmc(502))
        Assert.Equal(RETURN_CODES.RC_OK, d.StartSession().Code)
        Dim v As String = Nothing
        Assert.Equal(RETURN_CODES.RC_OK, d.GetProp("Configuration.Devices.Controller.Connection.Type", v).Code)
        Assert.Equal("2", v)
        Assert.Equal(RETURN_CODES.RC_OK, d.SetProp("CNC.StopDistance.MeasurementMove", "2.5").Code)
        Assert.Equal(RETURN_CODES.RC_OK, d.GetProp("CNC.StopDistance.MeasurementMove", v).Code)
        Assert.Equal(2.5, Double.Parse(v, Globalization.CultureInfo.InvariantCulture))
        Assert.Equal(RETURN_CODES.RC_ERROR, d.GetProp("CNC.NoSuchProperty", v).Code)
        Dim props() As tProperty = Nothing
        Assert.Equal(RETURN_CODES.RC_OK, d.EnumProp("Configuration.Version", props).Code)
        Assert.Contains(props, Function(p) p.Name = "Configuration.Version.Firmware")
        Dim st As New tCmcStatus
        Assert.Equal(RETURN_CODES.RC_OK, d.GetStatus(st).Code)
        Assert.Equal(CMM_MODES.CM_000_EMERGENCY, st.ModeNumber)
        ' Dim mps(1) gives two default move points, so n is 2. n is then reused by GetProbePoints
        ' as the point count and comes back 0, since nothing was measured.
        Dim mps(1) As tMovePoint
        Dim n As Integer = 2
        Assert.Equal(RETURN_CODES.RC_OK, d.SetMoves(mps, n).Code)
        Dim pps() As tProbePoint = Nothing
        Assert.Equal(RETURN_CODES.RC_OK, d.GetProbePoints(pps, n).Code)
        Assert.Equal(0, n)
        Assert.Equal(RETURN_CODES.RC_OK, d.EndSession().Code)
    End Sub

    <Fact>
    Public Sub ProbeMinimumDeflectionForMeasReadsBackAsStored()
        Dim d As New Vallerix.Cmm.Driver.Cmc(OpenCmc(505))
        ' A value set through the probe front end must read back unchanged, 2.5 in and 2.5 out.
        Assert.Equal(RETURN_CODES.RC_OK, d.Probe.SetMinimumDeflectionForMeas(2.5).Code)
        Dim v As Double
        Assert.Equal(RETURN_CODES.RC_OK, d.Probe.GetMinimumDeflectionForMeas(v).Code)
        Assert.Equal(2.5, v)
    End Sub

    ' A three-entry table ending at zero: entries 0, 1, 2 correct -2, -1 and 0 steps; the start
    ' between grid points is interpolated on its own segment.
    <Fact>
    Public Sub CompTableEndingAtZeroDecodesOntoItsGrid()
        ' Column 0 of the result holds positions and column 1 the decoded values. The positions
        ' -15, -10, 0 put the last entry at zero, the middle one a step of 10 below it, and the
        ' first at the start -15, between grid points.
        Dim map = Devices.CompTable1D.Decipher({16, 48, 32}, 1, -15, 0, 10, 3)
        Assert.Equal({-15.0, -10.0, 0.0}, {map(0, 0), map(1, 0), map(2, 0)})
        Assert.Equal({2.0, 3.0, 2.0}, {map(0, 1), map(1, 1), map(2, 1)})
    End Sub

End Class
