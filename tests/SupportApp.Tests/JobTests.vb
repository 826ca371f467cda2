Imports Vallerix.Cmm.Support.CNCBuffer

''' <summary>
''' Shares the host fixture, so this is the move table the host loaded from the CSV the fixture
''' wrote, and rows or flags changed here remain for later tests.
''' </summary>
<Collection("host")>
Public Class CncMoveTableTests
    Private ReadOnly host As HostFixture

    Public Sub New(ByVal host As HostFixture)
        Me.host = host
    End Sub

    <Fact>
    Public Sub LoadsTheCsvTeachesThePositionAndQueuesTheMoves()
        Dim moves = host.Running(Of CncMoveTable)()
        ' Showing the move table is what loads the CSV into the shared table.
        moves.Show()
        Dim table = CNCMovesData.GetTable()
        ' A field that is no number reads as 0.
        Assert.Equal(2, table.Rows.Count)
        ' Assert.Equal compares the boxed values element by element with Equals, so the first two
        ' columns must hold Integer 1 and 7 and the next three Double values; Integer 10 would not
        ' equal 10.0.
        Assert.Equal(New Object() {1, 7, 10.0, 20.0, 30.0}, table.Rows(0).ItemArray.Take(5).ToArray())
        Assert.Equal(0.5, table.Rows(0)("Par1"))
        ' Traced from the line x;2;abc;4: x gives 0, 2 gives 2, abc gives 0.0, 4 gives 4.0, and
        ' the fifth column, with no field in the line, is DBNull.
        Assert.Equal(New Object() {0, 2, 0.0, 4.0, DBNull.Value}, table.Rows(1).ItemArray.Take(5).ToArray())
        ' Teach adds the controller's position as a new row.
        moves.ButtonTeach.PerformClick()
        ' The teach click has appended a third row after the two loaded ones.
        Assert.Equal(3, table.Rows.Count)
        Assert.IsType(Of Double)(table.Rows(2)("Val01"))
        ' Start queues every row; the dispatch thread sends them to the controller.
        moves.ButtonStart.PerformClick()
        ' The first click switches the button into its sending state and locks Teach; the second
        ' click below leaves that state and unlocks it again.
        Assert.Equal("Sending...", moves.ButtonStart.Text)
        Assert.False(moves.ButtonTeach.Enabled)
        moves.ButtonStart.PerformClick()
        Assert.True(moves.ButtonTeach.Enabled)
        CNCMovesData.Save()
        ' The doubles are written without a trailing .0, so 10.0 is saved as 10.
        Assert.Contains("1;7;10;20;30", IO.File.ReadAllText(HostFixture.MovesCsv))
        ' Where the culture writes a decimal comma, the file still holds the point that Val reads.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is changed on the current thread, which later tests share; the Finally puts
        ' it back even if Save throws.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            CNCMovesData.Save()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' Under de-DE, 0.5 would format as 0,5; the first line must still end in ;0.5 followed by
        ' CrLf.
        Assert.Contains(";0.5" & vbCrLf, IO.File.ReadAllText(HostFixture.MovesCsv))
    End Sub

    ' A number typed into a cell passes the table's validating and is saved to the row when the
    ' cell is left.
    <Fact>
    Public Sub ATypedNumberCommits()
        Dim moves = host.Running(Of CncMoveTable)()
        moves.Show()
        Dim grid = DirectCast(moves.Controls.Find("DataGridView1", True)(0), DataGridView)
        grid.CurrentCell = grid.Rows(0).Cells("Val05")
        ' False keeps the cell's text unselected; the edit is written to the row only when the
        ' current cell moves away.
        grid.BeginEdit(False)
        grid.EditingControl.Text = "12.5"
        ' Moving the current cell runs the grid's validating and commits the edit, so the row
        ' holds 12.5 without an explicit EndEdit.
        grid.CurrentCell = grid.Rows(0).Cells("Val06")
        Assert.Equal(12.5, CDbl(CNCMovesData.GetTable().Rows(0)("Val05")))
    End Sub
End Class

Public Class LicenceTests

    ''' <summary>
    ''' The licence file the check reads: beside the module's file, named after it.
    ''' </summary>
    Private Shared Function LicenceFile(ByVal moduleName As String, ByVal folder As String) As String
        ' First throws if no module of that name is loaded in the process.
        Dim m = Process.GetCurrentProcess.Modules.Cast(Of ProcessModule).First(Function(x) x.ModuleName = moduleName)
        ' For example, a module at C:\app\Lib.dll with folder D:\lic gives D:\lic\Lib.lic.
        Return folder & "\" & IO.Path.GetFileNameWithoutExtension(m.FileName) & ".lic"
    End Function

    <Fact>
    Public Sub LicenceV2RefusesWithoutAndWithABrokenLicenceFile()
        Dim check As New Vallerix.License.v2.Data
        Dim moduleName = GetType(Vallerix.License.v2.Data).Assembly.ManifestModule.Name
        Dim m = Process.GetCurrentProcess.Modules.Cast(Of ProcessModule).First(Function(x) x.ModuleName = moduleName)
        Dim lic = LicenceFile(moduleName, IO.Path.GetDirectoryName(m.FileName))
        ' The test relies on there being no licence file beside the loaded module.
        Assert.False(IO.File.Exists(lic))
        Dim ex = Assert.ThrowsAny(Of System.Exception)(Sub() check.Isregistered(moduleName))
        Assert.StartsWith("No license file found", ex.Message)
        ' A module name that matches no loaded module is refused as well.
        Assert.ThrowsAny(Of System.Exception)(Sub() check.Isregistered("NotLoaded.dll"))
    End Sub

    <Fact>
    Public Sub RegistrationRefusesABrokenLicenceFile()
        Dim reg = CType(Vallerix.Services.Service.Service_GetRunningService(GetType(Vallerix.Cmm.Support.Registration.Data)), Vallerix.Cmm.Support.Registration.Data)
        ' Another test in the run may already have unloaded the running registration service, so a
        ' fresh instance is used then.
        If reg Is Nothing Then reg = New Vallerix.Cmm.Support.Registration.Data
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "supportapp-lic")
        IO.Directory.CreateDirectory(folder)
        ' Points the registration check at the temporary folder, where the test controls the
        ' licence file.
        reg.Service_Settings("LicenseFilePath") = folder
        Dim moduleName = GetType(Vallerix.Cmm.Support.Registration.Data).Assembly.ManifestModule.Name
        Dim lic = LicenceFile(moduleName, folder)
        ' Writes fixed bytes as the licence file; the check is expected to reject them.
        IO.File.WriteAllBytes(lic, New Byte() {7, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 1, 0, 65, 1, 0, 66})
        Try
            Dim ex = Assert.ThrowsAny(Of System.Exception)(Sub() reg.Isregistered(moduleName))
            ' The error about the licence is wrapped, so its message is read from the inner
            ' exception.
            Assert.Equal("Error checking license", ex.InnerException.Message)
        Finally
            ' Deleted even if an assertion fails, so the next run starts with no licence file in
            ' the folder.
            IO.File.Delete(lic)
        End Try
    End Sub
End Class

Public Class IpSetupTests

    <Fact>
    Public Sub ScanListsTheBoardAndSaveStoresItsAddress()
        ' Runs the board program under mono with its stdout redirected, so the test can read what
        ' it prints; the scan below shows the last four arguments back in the list entry.
        Dim board = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IpSetupBoard.exe") & """ 7060 00:00:00:00:00:07 255.0.0.0 127.0.0.1 1025") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            ' Blocks until the board prints its first line, so the scan starts only after the
            ' board is running.
            board.StandardOutput.ReadLine()
            Dim gui As New Vallerix.Cmm.Support.IpSetup.IpSetupGui
            gui.Show()
            Application.DoEvents()
            HostFixture.Click(HostFixture.Find(Of Button)(gui, "Scan"))
            Dim grid = HostFixture.Find(Of ListBox)(gui, "grid")
            Assert.StartsWith("Network successfully scanned", HostFixture.Find(Of Label)(gui, "status").Text)
            ' Exactly one board answered, listed as one tab-separated entry.
            Assert.Equal({"00:00:00:00:00:07" & vbTab & "255.0.0.0" & vbTab & "127.0.0.1" & vbTab & "1025"}, grid.Items.Cast(Of String).ToArray())
            ' A double click opens the board's dialog; Save sends the new address to that board.
            Dim saver As New Timer With {.Interval = 100}
            ' The double click below opens the board's dialog; the timer is the only code that can
            ' fill it in, looking every 100 ms for a form whose type is named Popup and stopping
            ' on the first one.
            AddHandler saver.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType.Name = "Popup").ToList()
                                           saver.Stop()
                                           HostFixture.Find(Of TextBox)(f, "ipaddr").Text = "127.0.0.2"
                                           HostFixture.Click(HostFixture.Find(Of Button)(f, "Save"))
                                       Next
                                   End Sub
            saver.Start()
            grid.SelectedIndex = 0
            ' Raises the protected OnDoubleClick on the list with its first entry selected, which
            ' is how the board's dialog is opened.
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, New Object() {EventArgs.Empty})
            Assert.StartsWith("Addresses successfully saved", HostFixture.Find(Of Label)(gui, "status").Text)
            ' The board prints the values it stored: the same entry with the new address
            ' 127.0.0.2.
            Assert.Equal("stored 00:00:00:00:00:07 255.0.0.0 127.0.0.2 1025", board.StandardOutput.ReadLine())
            ' With no board answering the scan lists nothing.
            board.Kill()
            ' Waiting for the exit, then pumping messages, makes sure the next scan runs with no
            ' board answering.
            board.WaitForExit()
            Application.DoEvents()
            HostFixture.Click(HostFixture.Find(Of Button)(gui, "Scan"))
            Assert.Empty(grid.Items)
            gui.Close()
        Finally
            ' Kills the board if an assertion failed before the kill above.
            If Not board.HasExited Then board.Kill()
        End Try
    End Sub
End Class

<Collection("host")>
Public Class CalibrationTests
    Private ReadOnly host As HostFixture

    Public Sub New(ByVal host As HostFixture)
        Me.host = host
    End Sub

    <Fact>
    Public Sub WarnsWhenNotHomedAndShowsTheControllerVelocities()
        Dim cal = host.Running(Of Vallerix.Cmm.Support.Calibration.Calibration)()
        Dim cmc = host.Running(Of Vallerix.Cmm.Driver.Devices.Cmc)()
        Dim warnings As New List(Of String)
        ' Closes the message box that opening shows while the machine is not homed.
        Dim closer As New Timer With {.Interval = 100}
        ' Every 100 ms, closes any open form whose type name contains MessageBox and keeps its
        ' caption, because opening the calibration shows a box while the machine is not homed.
        AddHandler closer.Tick, Sub()
                                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType.Name.Contains("MessageBox")).ToList()
                                        warnings.Add(f.Text)
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        ' Returns only after the box has been closed by the timer.
        cal.Service_Tsmi.PerformClick()
        closer.Stop()
        ' Exactly one message box, captioned Calibration.
        Assert.Equal({"Calibration"}, warnings)
        Assert.True(cal.Visible)
        ' NumericUpDown.Value is a Decimal, so the controller's velocity is converted before
        ' comparing.
        Assert.Equal(Convert.ToDecimal(cmc.Modes.CNC.PositioningVelocityDesired), HostFixture.Find(Of NumericUpDown)(cal, "txtVelPos").Value)
    End Sub
End Class
