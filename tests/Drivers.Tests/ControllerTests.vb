Imports Vallerix.BrileLin.Driver

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The OffLine link (PmacOffLine over ClientOffLine) is the controller here.
Public Class ControllerTests

    Friend Shared Function OpenOffLine(ByVal parentID As Integer) As Controller
        Dim c As New Controller(parentID)
        Dim s = c.Communication.CommunicationSetting
        s.Connection.Type = 2
        c.Communication.CommunicationSetting = s
        Assert.True(c.Communication.Device.Open())
        Return c
    End Function

    <Fact>
    Public Sub OpenReadsTypeVersionAndCloses()
        Dim c = OpenOffLine(101)
        Assert.True(c.Communication.Device.IsOpen)
        Assert.Equal(PmacTypes.TURBO2, c.CpuType)
        Assert.Equal("1.945", c.CpuVersion)
        Assert.Equal("DSP56311", c.CpuModel)
        Assert.NotNull(c.Motor(32))
        Assert.True(c.Communication.Device.Close())
        Assert.False(c.Communication.Device.IsOpen)
    End Sub

    <Fact>
    Public Sub SendQueryAndAssignVariables()
        Dim c = OpenOffLine(102)
        c.SendAssignment("P100", 12.5)
        c.SendAssignmentInt("Q7", -3)
        c.SendAssignment("M5", 2, "I130", 40)
        Assert.Equal(12.5, c.SendQuery("P100"))
        Assert.Equal(-3, c.SendQueryInt("Q7"))
        Assert.Equal(New Double() {2, 40}, c.SendQuery("M5", "I130"))
        Assert.Equal("0 0 0 0 0 0 0 0", c.Send(Chr(CtrlChars.F)).Trim())
        c.Communication.Device.Close()
    End Sub

    <Fact>
    Public Sub ErrorReplyUnknownVariableAndClosedLinkFail()
        Dim c = OpenOffLine(103)
        ' The emulator refuses an unknown command: the link raises its error code.
        Dim ex = Assert.Throws(Of Communication.Exception)(Function() c.Send("FOO"))
        Assert.Equal(-1, ex.Code)
        Assert.ThrowsAny(Of System.Exception)(Function() c.SendQuery("P9999"))
        c.Communication.Device.Close()
        Assert.ThrowsAny(Of System.Exception)(Function() c.Send("P1"))
    End Sub

    ' A program goes out as the Plot toolbox sends PLC 30: one line a statement. The emulator holds
    ' its lines until CLOSE and then takes commands again.
    <Fact>
    Public Sub ProgramSentLineByLineIsHeldUntilClose()
        Dim c = OpenOffLine(104)
        c.Send("OPEN PLC 30 CLEAR" & vbCrLf & "IF (P175>5) CMD""GATHER"" ENDIF" & vbCrLf & "CLOSE")
        c.SendAssignment("P101", 7)
        Assert.Equal(7, c.SendQuery("P101"))
        c.Communication.Device.Close()
    End Sub

End Class
