Imports Vallerix.Cmm.Support.Toolbox.MacroDefinitions
Imports Vallerix.Cmm.Support.Toolbox.Watch
Imports Vallerix.Cmm.Support.Toolbox.PropertyViewer

<Collection("host")>
Public Class MacroWatchTests
    Private ReadOnly host As HostFixture

    Public Sub New(ByVal host As HostFixture)
        Me.host = host
    End Sub

    ''' <summary>
    ''' Returns the shared running service, so loaded macros pile up across calls until the list is
    ''' cleared.
    ''' </summary>
    Private Shared Function LoadMacros(ByVal text As String) As MacroDefinitions
        Dim macros = HostFixture.Running(Of MacroDefinitions)()
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, text)
        HostFixture.Call_(macros, "LoadMacroFile", file)
        Return macros
    End Function

    <Fact>
    Public Sub MacroFileKeepsOnlyValidLines()
        ' Probe1 is kept with the comment after ; dropped, its key lower-cased and its variable
        ' upper-cased; Home=M100 is kept without spaces; Bad, Long, NoVar and Twice must leave no
        ' key.
        Dim macros = LoadMacros("Probe1 = p12 ; comment" & vbCrLf & "Bad = X12" & vbCrLf & "Long = P123456" & vbCrLf & "NoVar" & vbCrLf & "Twice,P12a" & vbCrLf & "Home=M100")
        Assert.Equal("P12", macros.Macros("probe1 (p12)").Variable)
        Assert.Equal("M100", macros.Macros("home (m100)").Variable)
        Assert.False(macros.Macros.Keys.Any(Function(k) k.StartsWith("bad") OrElse k.StartsWith("long") OrElse k.StartsWith("twice") OrElse k.StartsWith("novar")))
        ' A missing file is reported, not thrown.
        Assert.Equal(1, HostFixture.ClosingMessageBoxes(Sub() HostFixture.Call_(macros, "LoadMacroFile", "/nonexistent.tbl")))
        ' Lines may also end in a bare line feed.
        HostFixture.Click(macros, "bClear")
        ' After the clear, only the two macros from this file remain, in file order, though their
        ' lines end in a bare LF.
        Assert.Equal(New String() {"probe2 (p13)", "home2 (m101)"}, LoadMacros("Probe2 = p13" & vbLf & "Home2=M101").Macros.Keys.ToArray())
    End Sub

    <Fact>
    Public Sub MacroListRepaintsWhenCodeAddsOrRemovesItems()
        Dim macros = HostFixture.Running(Of MacroDefinitions)()
        macros.Service_Tsmi.PerformClick()
        Dim lb = HostFixture.Find(Of Vallerix.Cmm.Support.Forms.ListBox)(macros, "lbMacros")
        Dim invalidated As Integer
        ' The custom list box must invalidate once per Add and once per Remove: 1 after the add, 2
        ' after the remove.
        AddHandler lb.Invalidated, Sub() invalidated += 1
        lb.Items.Add("Added (P7)")
        Assert.Equal(1, invalidated)
        lb.Items.Remove("Added (P7)")
        Assert.Equal(2, invalidated)
    End Sub

    ' Deleting the only item with the Delete key leaves nothing selected, also once an item is added.
    <Fact>
    Public Sub MacroListSelectsNothingAfterItsOnlyItemIsDeleted()
        Using lb As New Vallerix.Cmm.Support.Forms.ListBox
            lb.Items.Add("Only (P7)")
            lb.SelectedIndex = 0
            ' Raises the protected OnKeyUp with Delete on a list box made just for this test, not
            ' the toolbox's.
            GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lb, {New KeyEventArgs(Keys.Delete)})
            lb.Items.Add("Added (P8)")
            Assert.Equal(-1, lb.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub WatchAddsMacroPollsControllerSavesAndOpensWatchFiles()
        LoadMacros("Speed = P1")
        Dim watch = HostFixture.Running(Of ToolBoxViewWatch)()
        watch.Service_Tsmi.PerformClick()
        Assert.True(watch.Visible)
        Dim tbAdd = CType(watch.Controls.Find("tbAdd", True)(0), TextBox)
        Dim grid = CType(watch.Controls.Find("ListBoxViewWatch", True)(0), DataGridView)
        ' The Watch looked the macro list up when the services were loaded.
        Assert.Same(HostFixture.Running(Of MacroDefinitions)().MacroStringCollection, tbAdd.AutoCompleteCustomSource)
        tbAdd.Text = "Speed (P1)"
        ' The macro display text Speed (P1) becomes variable P1 with that name, and I10 is added
        ' as a plain variable.
        CType(watch.Controls.Find("bAdd", True)(0), Button).PerformClick()
        tbAdd.Text = "I10"
        CType(watch.Controls.Find("bAdd", True)(0), Button).PerformClick()
        Dim list = CType(grid.DataSource, DataItemList)
        Assert.Equal(New String() {"P1", "I10"}, list.Select(Function(d) d.Variable).ToArray())
        Assert.Equal("Speed (P1)", list(0).Name)
        Assert.True(list.DataModified)
        ' The dispatch thread asks the (OffLine) controller for every variable.
        watch.Service_OnDispatchThread()
        Assert.All(list, Sub(d) Assert.False(String.IsNullOrEmpty(d.Value)))
        ' GetTempFileName creates an empty file; adding the extension makes a separate path that
        ' the save creates.
        Dim file = IO.Path.GetTempFileName() & ".pswatch"
        HostFixture.Call_(watch, "SaveFile", file)
        ' A successful save clears the modified flag.
        Assert.False(list.DataModified)
        HostFixture.Call_(watch, "CloseFile")
        HostFixture.Call_(watch, "OpenFile", file)
        ' Opening a file replaces the grid's list, so the data source is read again.
        list = CType(grid.DataSource, DataItemList)
        Assert.Equal("Speed (P1)", list(0).Macro)
        Assert.Equal("I10", list(1).Variable)
        ' A malformed watch file is reported and keeps the list; a .WTB imports name=variable lines.
        Dim bad = IO.Path.GetTempFileName() & ".pswatch"
        IO.File.WriteAllText(bad, "<ArrayOfDataItem><DataItem>")
        ' A truncated watch file gives one message box, and the list that was loaded stays at its
        ' two items.
        Assert.Equal(1, HostFixture.ClosingMessageBoxes(Sub() HostFixture.Call_(watch, "OpenFile", bad)))
        Assert.Equal(2, CType(grid.DataSource, DataItemList).Count)
        Dim wtb = IO.Path.GetTempFileName() & ".WTB"
        IO.File.WriteAllText(wtb, "X=m12;x pos" & vbCrLf & "no pair" & vbCrLf & "m13=m13")
        HostFixture.Call_(watch, "OpenFile", wtb)
        list = CType(grid.DataSource, DataItemList)
        ' The WTB lines give X (m12) with the comment after ; dropped, skip the line without =,
        ' and give plain m13 when the name equals the variable; the import replaces the earlier
        ' list.
        Assert.Equal(New String() {"X (m12)", "m13"}, list.Select(Function(d) d.Name).ToArray())
    End Sub

    <Fact>
    Public Sub SettingsItemShowsTheToolboxSettingsInTheViewer()
        Dim watch = HostFixture.Running(Of ToolBoxViewWatch)()
        watch.Service_TsmiSettings.PerformClick()
        Dim viewer = HostFixture.Running(Of ToolBoxPropertyViewer)()
        Assert.True(viewer.Visible)
        Assert.Same(watch.Service_Settings, viewer.SelectedObject)
    End Sub

    Private Shared Function WatchGrid(ParamArray variables() As String) As DataGridView
        Dim watch = HostFixture.Running(Of ToolBoxViewWatch)()
        watch.Service_Tsmi.PerformClick()
        Dim grid = CType(watch.Controls.Find("ListBoxViewWatch", True)(0), DataGridView)
        Dim list As New DataItemList
        list.AddRange(variables.Select(Function(v) New DataItem With {.Variable = v}))
        ' Gives the watch grid a fresh list of the given variables, replacing whatever it showed;
        ' the tests set the source back to Nothing when done.
        grid.DataSource = list
        Return grid
    End Function

    <Fact>
    Public Sub WatchRemovesTheSelectedRows()
        Dim grid = WatchGrid()
        Dim remove = grid.ContextMenuStrip.Items("RemoveItemToolStripMenuItem")
        ' Nothing to remove from an empty list.
        remove.PerformClick()
        ' The empty list above only has to accept the remove click without throwing.
        grid = WatchGrid("P1", "P2", "P3")
        grid.CurrentCell = grid.Rows(0).Cells(0)
        grid.Rows(1).Selected = True
        ' With row 0 current and row 1 also selected, both are removed and only P3 remains.
        remove.PerformClick()
        Assert.Equal(New String() {"P3"}, CType(grid.DataSource, DataItemList).Select(Function(d) d.Variable).ToArray())
        grid.DataSource = Nothing
    End Sub

    <Fact>
    Public Sub WatchKeepsTheChangesWhenSavingFails()
        Dim grid = WatchGrid("P1")
        Dim watch = HostFixture.Running(Of ToolBoxViewWatch)()
        ' The directory does not exist, so the save fails; it must be reported by one message box.
        Assert.Equal(1, HostFixture.ClosingMessageBoxes(Sub() HostFixture.Call_(watch, "SaveFile", "/nonexistent/list.pswatch")))
        ' The failed save must leave the changes marked as not saved.
        Assert.True(CType(grid.DataSource, DataItemList).DataModified)
        grid.DataSource = Nothing
    End Sub
End Class
