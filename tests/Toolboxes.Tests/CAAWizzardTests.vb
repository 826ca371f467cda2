Imports Vallerix.Cmm.Support.Toolbox.CAAWizzard

Public Class CAAWizzardTests
    <Fact>
    Public Sub StepMovesWalkTheAxisGridAndStopAtItsEnd()
        ' Axis 0 of the wizard's shared data; the coordinates set here stay for later use of that
        ' data.
        Dim axis = Vallerix.Cmm.Support.Toolbox.CAAWizzard.CAAWizzard.CaaData.Axis(0)
        axis.SetCoordinates(0, 100, 25, 0, False, True)
        Dim op As New CmmOperation()
        Dim pos As Double, id As Integer
        ' With start 0, end 100 and step 25 the grid has the points 0, 25, 50, 75 and 100, ids 0
        ' to 4; -1 means no step taken yet, so forward gives id 0 at 0.0.
        Assert.Equal(CMM_OP_STATUS.OK, op.CalcStep(CAAData.CMMAxis.XAxis, axis.Dimension, 0, 100, 25, True, -1, pos, id))
        Assert.Equal(Tuple.Create(0.0, 0), Tuple.Create(pos, id))
        ' Forward from id 3 gives id 4 at 100.0, the last point; stepping forward again from 4
        ' reports the end.
        Assert.Equal(CMM_OP_STATUS.OK, op.CalcStep(CAAData.CMMAxis.XAxis, axis.Dimension, 0, 100, 25, True, 3, pos, id))
        Assert.Equal(Tuple.Create(100.0, 4), Tuple.Create(pos, id))
        Assert.Equal(CMM_OP_STATUS.REACHED_END_COORDINATE, op.CalcStep(CAAData.CMMAxis.XAxis, axis.Dimension, 0, 100, 25, True, 4, pos, id))
        ' Backward from -1 starts at the far end: id 4 at 100.0.
        Assert.Equal(CMM_OP_STATUS.OK, op.CalcStep(CAAData.CMMAxis.XAxis, axis.Dimension, 0, 100, 25, False, -1, pos, id))
        Assert.Equal(Tuple.Create(100.0, 4), Tuple.Create(pos, id))
    End Sub

    <Fact>
    Public Sub WaitingForAMoveWithoutAControllerReturns()
        Dim op As New CmmOperation()
        ' Runs on another task with a 5 s limit, so a wait that never returns fails the test
        ' instead of hanging it.
        Assert.True(Threading.Tasks.Task.Run(Sub() op.WaitUntilCmmMoves(10)).Wait(5000))
    End Sub
End Class

<Collection("host")>
Public Class CAACmmSetupTests
    <Fact>
    Public Sub SetToolOffsetWithAnEmptyBoxIsReportedNotThrown()
        Dim wizard = HostFixture.Running(Of Vallerix.Cmm.Support.Toolbox.CAAWizzard.CAAWizzard)()
        ' Its pages are made when the window first loads.
        HostFixture.ClosingMessageBoxes(Sub()
                                            wizard.Show()
                                            wizard.SetContent(CAACmmSetup.ClassKey)
                                        End Sub)
        HostFixture.Find(Of TextBox)(wizard, "tbToolOffsetY").Text = ""
        ' Exactly one message box for the empty tool offset, and no exception reaches the test.
        Assert.Equal(1, HostFixture.ClosingMessageBoxes(Sub() HostFixture.Click(wizard, "btnSetToolOffset")))
        wizard.Hide()
    End Sub
End Class
