' Hosts a service form where the user defines data sources, groups them into named data item sets,
' sets sampling options, starts gathering and sees the results in chart windows. A source is built
' either from a memory address (address type, address, start bit, bit count, signed flag) or from
' a math operation over one or two other sources. Service_OnLoad restores sources and sets from
' ServiceSettings and attaches handlers to the shared source and set collections and to TalkDG;
' Service_OnUnload detaches them and writes the state back. Each collection event handler re-posts
' itself to the UI thread with BeginInvoke and then mirrors the change into a list box or combo
' box. Gathered data reaches DataGathering_GatherDataCallBack, which builds a sorted series list
' and passes it to Dispatch_DataGenerated, which opens or updates one ToolBoxChart per category.
' The shared mutex m serializes the button handlers.
Imports Vallerix.Services
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Toolbox.Chart
Imports Vallerix.Cmm.Support.Toolbox.MacroDefinitions

Public Class ToolBoxPlot
    Inherits ServiceUI

#Region "ToolBox"
    ''' <summary>
    ''' Name and version of the executing assembly, read once when the class is first used.
    ''' </summary>
    Private Shared source As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
    ''' <summary>
    ''' Passed to the trace call when source creation fails, so each log entry carries the assembly
    ''' version.
    ''' </summary>
    Private Shared version As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    ''' <summary>
    ''' Base for trace event ids; a failure in source creation is logged as baseId + 1, which is
    ''' 40001.
    ''' </summary>
    Private Shared baseId As Integer = 40000
    ''' <summary>
    ''' Shared across all instances, so every mutex-guarded handler in the process runs one at a
    ''' time. A Mutex can be re-acquired by the thread that owns it, which matters here:
    ''' bCreate_Click calls itself through PerformClick, and tbName_TextChanged can set
    ''' lbSources.SelectedIndex, which runs lbSources_SelectedIndexChanged. Both nested calls happen
    ''' on the UI thread while it already holds m. Each handler releases m in Finally, so every
    ''' acquisition is matched by one release.
    ''' </summary>
    Private Shared m As New System.Threading.Mutex
    ''' <summary>
    ''' Open chart windows keyed by category name. Dispatch_DataGenerated adds entries and
    ''' DataChart_FormClosing removes them. Removal looks the window up by its Text, so an entry is
    ''' dropped only when that Text equals the category it was stored under.
    ''' </summary>
    Private mToolBoxCharts As New Dictionary(Of String, Vallerix.Cmm.Support.Toolbox.Chart.ToolBoxChart)
    ''' <summary>
    ''' Maps a cbAddressType index to its address type. Service_OnLoad adds the combo items in the
    ''' same order, so index i and key i always mean the same type. Any lookup with index -1 raises
    ''' KeyNotFoundException.
    ''' </summary>
    Private mAddressTypes As New Dictionary(Of Integer, PmacAddressTypes)
    ''' <summary>
    ''' Maps a cbOperation index to its math operation, filled in the same order as the cbOperation
    ''' items.
    ''' </summary>
    Private mMathOperations As New Dictionary(Of Integer, DataMathOperations)
    ''' <summary>
    ''' Set only while the macro definitions service is loaded and Nothing otherwise. bReadDef_Click
    ''' checks it before resolving macro names.
    ''' </summary>
    Private _macrodefinitions As ToolBox.MacroDefinitions.MacroDefinitions

    ''' <summary>
    ''' Category override for gathered plots. While it is empty, DataGathering_GatherDataCallBack
    ''' uses the data set's name instead. Every change of the selected set resets it to empty.
    ''' </summary>
    Dim _plot_category As String = ""
    Dim _plot_subcategory As String = ""

    ''' <summary>
    ''' Last bounds seen while the window was Normal. Bounds from a maximized or minimized window
    ''' are never recorded here, so shutdown saves the restored geometry.
    ''' </summary>
    Private pToolBoxLocation As Point
    Private pToolBoxSize As Size
    Private pSplitVerticalDistance As Integer
    Private pSplitHorizontalPlotDistance As Integer
    Private pSplitHorizontalSourcesDistance As Integer

    ''' <summary>
    ''' Sets up the toolbar button, the menu item and the settings menu item, all captioned with
    ''' Service_Name. All three start hidden; Service_OnAdvancedUser is what shows them.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        'PlcW--------------------------------------------------------------------
        tsb.DisplayStyle = ToolStripItemDisplayStyle.Image
        tsb.Image = My.Resources.Toolbox_Plot
        tsb.ImageTransparentColor = Color.Silver
        tsb.Name = "tsbPlot"
        tsb.Size = New Drawing.Size(23, 22)
        tsb.ToolTipText = Service_Name

        tsmi.Image = My.Resources.Toolbox_Plot
        tsmi.ImageTransparentColor = Color.Silver
        tsmi.Name = "tsmiPlot"
        tsmi.Size = New Drawing.Size(157, 22)
        tsmi.Text = Service_Name
        tsmi.ToolTipText = Service_Name

        tsmiSettings.Name = "tsmiSettingsPlot"
        tsmiSettings.Size = New System.Drawing.Size(150, 22)
        tsmiSettings.Text = Service_Name & " ..."
        'PlcW--------------------------------------------------------------------
        tsmi.Visible = False
        tsb.Visible = False
        tsmiSettings.Visible = False

        ' Widening the range to the full Decimal span lets the factor take any value, negative
        ' values included, without the control clamping it.
        nudFactor.Maximum = Decimal.MaxValue
        nudFactor.Minimum = Decimal.MinValue
    End Sub
    ''' <summary>
    ''' Restores geometry from the settings. Setting cbDataItemSets.SelectedIndex to 0 raises
    ''' cbDataItemSets_SelectedIndexChanged, which makes the first listed set the gatherer's
    ''' selection. This needs at least one item in the combo, because index 0 on an empty list
    ''' throws ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub ToolBox_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Location = ServiceSettings.Default.Location
        Me.Size = ServiceSettings.Default.Size
        Me.WindowState = ServiceSettings.Default.WindowState
        cbDataItemSets.SelectedIndex = 0
        Me.Text = Service_Name
    End Sub
    ''' <summary>
    ''' When the user closes the window, the close is cancelled and the form is only hidden, so its
    ''' handlers and lists stay alive for the next Show. Closes for any other reason store the
    ''' window state and the tracked Normal-state bounds instead of the current bounds.
    ''' </summary>
    Private Sub ToolBox_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        Else
            ServiceSettings.Default.WindowState = Me.WindowState
            ServiceSettings.Default.Size = pToolBoxSize
            ServiceSettings.Default.Location = pToolBoxLocation
        End If
        ' Runs in both branches, so a hidden or closing form leaves the first set selected.
        cbDataItemSets.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Location is tracked only while the window is Normal. A move caused by maximizing therefore
    ''' does not overwrite the restore position.
    ''' </summary>
    Private Sub ToolBox_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        If Me.WindowState = FormWindowState.Normal Then
            pToolBoxLocation = Me.Location
        End If
    End Sub
    Private Sub ToolBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If Me.WindowState = FormWindowState.Normal Then
            pToolBoxSize = Me.Size
        End If
    End Sub
    ''' <summary>
    ''' The three splitter handlers record distances under the same Normal-only rule as the window
    ''' bounds.
    ''' </summary>
    Private Sub SplitVertical_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitVertical.SplitterMoved
        If Me.WindowState = FormWindowState.Normal Then
            pSplitVerticalDistance = Me.SplitVertical.SplitterDistance
        End If
    End Sub
    Private Sub SplitHorizontalPlot_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitHorizontalPlot.SplitterMoved
        If Me.WindowState = FormWindowState.Normal Then
            pSplitHorizontalPlotDistance = Me.SplitHorizontalPlot.SplitterDistance
        End If
    End Sub
    Private Sub SplitHorizontalSources_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitHorizontalSources.SplitterMoved
        If Me.WindowState = FormWindowState.Normal Then
            pSplitHorizontalSourcesDistance = Me.SplitHorizontalSources.SplitterDistance
        End If
    End Sub
#End Region 'ToolBox

#Region "Toolbox Service"
    ''' <summary>
    ''' The caption used for the form title, tooltips, menu text and every message box title.
    ''' </summary>
    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Plot"
        End Get
    End Property
    Public Overrides ReadOnly Property Service_Visible() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Read from the settings on each access, so a changed setting takes effect without a restart.
    ''' </summary>
    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return ServiceSettings.Default.DispatchThreadTime
        End Get
    End Property
    ''' <summary>
    ''' Fills the lookup dictionaries and combos, attaches collection handlers, restores stored
    ''' sets, drops orphaned items, then restores the gatherer's selection and connects
    ''' ToolBoxPlotStatus. Handlers are attached before each restore step, so additions raised
    ''' during that step already reach the UI lists.
    ''' </summary>
    Protected Overrides Sub Service_OnLoad()

        'Load AddressTypes:
        mAddressTypes.Add(0, PmacAddressTypes.None)
        mAddressTypes.Add(1, PmacAddressTypes.Y)
        mAddressTypes.Add(2, PmacAddressTypes.X)
        mAddressTypes.Add(3, PmacAddressTypes.D)
        mAddressTypes.Add(4, PmacAddressTypes.L)
        mAddressTypes.Add(5, PmacAddressTypes.DP)

        cbAddressType.Items.Add("None")
        cbAddressType.Items.Add("Y")
        cbAddressType.Items.Add("X")
        cbAddressType.Items.Add("D")
        cbAddressType.Items.Add("L")
        cbAddressType.Items.Add("DP")

        ' Raises cbAddressType_SelectedIndexChanged, which recomputes which editor controls are
        ' enabled.
        cbAddressType.SelectedIndex = 0

        'Load MathOperation:
        mMathOperations.Add(0, DataMathOperations.None)
        mMathOperations.Add(1, DataMathOperations.Addition)
        mMathOperations.Add(2, DataMathOperations.Multiplication)
        mMathOperations.Add(3, DataMathOperations.Subtraction)
        mMathOperations.Add(4, DataMathOperations.Division)
        mMathOperations.Add(5, DataMathOperations.Exponentiation)
        mMathOperations.Add(6, DataMathOperations.Differentiation)
        mMathOperations.Add(7, DataMathOperations.Constant)
        mMathOperations.Add(8, DataMathOperations.FFT)
        mMathOperations.Add(9, DataMathOperations.PSD)

        cbOperation.Items.Add("None")
        cbOperation.Items.Add("Addition")
        cbOperation.Items.Add("Multiplication")
        cbOperation.Items.Add("Subtraction")
        cbOperation.Items.Add("Division")
        cbOperation.Items.Add("Exponentiation")
        cbOperation.Items.Add("Differentiation")
        cbOperation.Items.Add("Constant")
        cbOperation.Items.Add("FFT")
        cbOperation.Items.Add("PSD")

        cbOperation.SelectedIndex = 0

        'Load Data Item Sources
        AddHandler DataBaseSource.DataSources.KeyAdded, AddressOf DataSources_ItemAdded
        AddHandler DataBaseSource.DataSources.KeyRemoved, AddressOf DataSources_ItemRemoved
        AddHandler DataBaseSource.DataSources.ListCleared, AddressOf DataSources_Cleared

        'Load User-Defined sources from settings:
        Dim mdds As DataBaseSource()
        ' A missing or unreadable setting raises an exception on access. The empty Catch lets
        ' loading continue with the local left unset.
        Try
            mdds = ServiceSettings.Default.DataSources
        Catch ex As Exception

        End Try

        Dim ddis As DataBaseItem()
        Try
            ddis = ServiceSettings.Default.DataItems
        Catch ex As Exception

        End Try

        AddHandler Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.ItemAdded, AddressOf DataItemSets_ItemAdded
        AddHandler Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.ItemRemoved, AddressOf DataItemSets_ItemRemoved
        AddHandler Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.Cleared, AddressOf DataItemSets_Cleared

        Dim ddiss As DataItemSet()
        Dim ddis1 As DataItemSet
        ' Initialized to Nothing so the check below can tell a failed or empty read from a stored
        ' array.
        ddiss = Nothing
        Try
            ddiss = ServiceSettings.Default.DataItemSets
        Catch ex As Exception

        End Try

        If Not ddiss Is Nothing Then
            For Each ddis1 In ddiss
                ' Rebuilds each stored record as a live driver set. The stored record keeps the
                ' set's values and its item keys.
                Dim nds As New Vallerix.BrileLin.Driver.DataItemSet(ddis1.Name, ddis1.PlotType)

                nds.Time = ddis1.Time
                nds.Samples = ddis1.Samples
                nds.SampleRate = ddis1.SampleRate
                nds.Start_Condition = ddis1.Start_Condition
                nds.Stop_Condition = ddis1.Stop_Condition

                ' Stored entries are item keys, as written by Service_OnUnload. A key with no
                ' matching entry in DataBaseItem.DataItems is skipped without notice, so the
                ' rebuilt set can hold fewer items than were saved.
                For Each di_name In ddis1.Items
                    If DataBaseItem.DataItems.ContainsKey(di_name) Then
                        Dim di1 As IDataItem = DataBaseItem.DataItems(di_name)
                        nds.Add(di1.Name, di1.SortIndex, di1.Visible, di1.Hide, di1.Color)
                    End If
                Next
            Next
        End If

        ' Constructing a driver DataItemSet is relied on to register it under its name in
        ' DataItemSet.DataItemSets. The guard keeps a single "New..." placeholder entry; the same
        ' check recurs after a set is deleted or renamed.
        If Not Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.ContainsKey("New...") Then
            Dim sel_dis As New Vallerix.BrileLin.Driver.DataItemSet("New...")
        End If

        'Remove DataItems if are not present into any DataItemSets:
        Dim list_di_to_remove As New Generic.List(Of String)
        For Each di1 As IDataItem In DataBaseItem.DataItems.Values
            Dim flag As Boolean = False
            Dim di_name As String = di1.Name
            Dim di_key As String = di1.Key
            For Each temp_dis As Vallerix.BrileLin.Driver.DataItemSet In Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.Values
                If temp_dis.ContainsKey(di_key) Then
                    flag = True
                    Exit For
                End If
            Next
            If flag = False Then
                list_di_to_remove.Add(di_key)
            End If
        Next
        For Each di_key As String In list_di_to_remove
            Dim di1 = DataBaseItem.DataItems(di_key)
            di1.Dispose()
        Next

        'Gather DataItemSet Selected events:
        AddHandler TalkDG.DataItemSetSelected_Changing, AddressOf DataGathering_DataItemSet_SelectionChanging
        AddHandler TalkDG.DataItemSetSelected_Changed, AddressOf DataGathering_DataItemSet_SelectionChanged

        Dim di_selected_name As String = Nothing
        Try
            di_selected_name = ServiceSettings.Default.DataItemSet
        Catch ex As Exception

        End Try
        ' A null name, from a missing setting or a stored Nothing, leaves the gatherer's current
        ' selection as it is.
        If Not di_selected_name Is Nothing Then
            TalkDG.DataItemSetSelectedName = di_selected_name
        End If

        ' Gather abort callbacks, the gatherer's state changes and the start-gather callback are
        ' all routed through ToolBoxPlotStatus. The status component starts gathering by calling
        ' back into tps_StartGather on this form.
        TalkDG.GatherAbortTimeDelegate = AddressOf ToolBoxPlotStatus.talkDG_GatherAbort

        TalkDG.GatherUploadAbortDelegate = AddressOf ToolBoxPlotStatus.talkDG_UploadAbort

        AddHandler TalkDG.StateChanged, AddressOf ToolBoxPlotStatus.DataGathering_StateChanged

        ToolBoxPlotStatus.GatherStartCallBack = New ToolBoxPlotStatus.StartGatherDelegate(AddressOf tps_StartGather)
    End Sub
    ''' <summary>
    ''' The type is compared exactly, so only a MacroDefinitions instance itself enables macro-name
    ''' autocompletion in tbOnlineDef; a subclass does not.
    ''' </summary>
    Protected Overrides Sub Service_OnServiceLoaded(ByVal s As Vallerix.Services.IService)
        If s.GetType Is GetType(ToolBox.MacroDefinitions.MacroDefinitions) Then
            _macrodefinitions = s
            tbOnlineDef.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            tbOnlineDef.AutoCompleteSource = AutoCompleteSource.CustomSource
            tbOnlineDef.AutoCompleteCustomSource = _macrodefinitions.MacroStringCollection
        End If
    End Sub
    ''' <summary>
    ''' Clears autocompletion so tbOnlineDef no longer refers to the unloaded service's collection.
    ''' </summary>
    Protected Overrides Sub Service_OnServiceUnLoaded(ByVal s As Vallerix.Services.IService)
        If s.GetType Is GetType(ToolBox.MacroDefinitions.MacroDefinitions) Then
            _macrodefinitions = Nothing
            tbOnlineDef.AutoCompleteCustomSource = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Detaches every handler and delegate that Service_OnLoad attached, then persists the
    ''' selection, sources, items and sets. A handler attached in Service_OnLoad without a matching
    ''' RemoveHandler here would keep this form referenced from the shared collections.
    ''' </summary>
    Protected Overrides Sub Service_OnUnload()
        RemoveHandler DataBaseSource.DataSources.KeyAdded, AddressOf DataSources_ItemAdded
        RemoveHandler DataBaseSource.DataSources.KeyRemoved, AddressOf DataSources_ItemRemoved
        RemoveHandler DataBaseSource.DataSources.ListCleared, AddressOf DataSources_Cleared
        RemoveHandler Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.ItemAdded, AddressOf DataItemSets_ItemAdded
        RemoveHandler Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.ItemRemoved, AddressOf DataItemSets_ItemRemoved
        RemoveHandler Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.Cleared, AddressOf DataItemSets_Cleared
        RemoveHandler TalkDG.DataItemSetSelected_Changing, AddressOf DataGathering_DataItemSet_SelectionChanging
        RemoveHandler TalkDG.DataItemSetSelected_Changed, AddressOf DataGathering_DataItemSet_SelectionChanged
        RemoveHandler TalkDG.StateChanged, AddressOf ToolBoxPlotStatus.DataGathering_StateChanged
        TalkDG.GatherAbortTimeDelegate = Nothing
        TalkDG.GatherUploadAbortDelegate = Nothing
        ToolBoxPlotStatus.GatherStartCallBack = Nothing

        'Memorize user-decided sources into settings.
        Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
        If di_selected Is Nothing Then
            ' Nothing is stored when no set is selected; Service_OnLoad then skips restoring a
            ' selection.
            ServiceSettings.Default.DataItemSet = Nothing
        Else
            ServiceSettings.Default.DataItemSet = di_selected.Name
        End If
        'We can not use CollectionBase because we would loose inherited key and item.
        Dim al_srcs As New ArrayList
        ' One ArrayList is reused for the sources, the items and each set's keys. It is cleared
        ' after every use so a later array never carries earlier entries.
        For Each data_source In DataBaseSource.DataSources.Values
            al_srcs.Add(data_source)
        Next
        ' ToArray with an element type produces a typed array for the settings. An element that is
        ' not of that type makes ToArray throw InvalidCastException.
        ServiceSettings.Default.DataSources = al_srcs.ToArray(GetType(DataBaseSource))
        al_srcs.Clear()

        For Each data_item In DataBaseItem.DataItems.Values
            al_srcs.Add(data_item)
        Next
        ServiceSettings.Default.DataItems = al_srcs.ToArray(GetType(DataBaseItem))
        al_srcs.Clear()


        Dim al_srcs2 As New ArrayList
        ' Each live set becomes a settings record holding its values and its item keys. Example:
        ' set A holds k1 and k2, set B holds k3. Because al_srcs is cleared after each set, B
        ' stores only {k3}, not {k1, k2, k3}.
        For Each di_set As Vallerix.BrileLin.Driver.DataItemSet In Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.Values
            ' The unqualified DataItemSet here is the settings record type, not
            ' Vallerix.BrileLin.Driver.DataItemSet. It carries the set's values and its item keys as
            ' strings.
            Dim di_set1 As New DataItemSet
            di_set1.Name = di_set.Name
            di_set1.Time = di_set.Time
            di_set1.Samples = di_set.Samples
            di_set1.SampleRate = di_set.SampleRate
            di_set1.PlotType = di_set.PlotType
            di_set1.Start_Condition = di_set.Start_Condition
            di_set1.Stop_Condition = di_set.Stop_Condition
            For Each di In di_set.Values
                ' Keys, not names, are saved, and Service_OnLoad looks them up in
                ' DataBaseItem.DataItems when it restores.
                al_srcs.Add(di.Key)
            Next
            di_set1.Items = al_srcs.ToArray(GetType(String))
            al_srcs2.Add(di_set1)
            al_srcs.Clear()
        Next
        ServiceSettings.Default.DataItemSets = al_srcs2.ToArray(GetType(DataItemSet))

    End Sub
    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 13
        End Get
    End Property
    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property
    ''' <summary>
    ''' Opens the property viewer on ServiceSettings.Default. This expects Service_GetRunningService
    ''' to return a running viewer, and restores the viewer from minimized so the settings are
    ''' visible.
    ''' </summary>
    Protected Overrides Sub Service_TsmiSettingsOnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim instance_ToolBoxPropertyViewer As Vallerix.Cmm.Support.Toolbox.PropertyViewer.ToolBoxPropertyViewer = Service_GetRunningService(GetType(Vallerix.Cmm.Support.Toolbox.PropertyViewer.ToolBoxPropertyViewer))
        instance_ToolBoxPropertyViewer.Show()
        If instance_ToolBoxPropertyViewer.WindowState = FormWindowState.Minimized Then instance_ToolBoxPropertyViewer.WindowState = FormWindowState.Normal
        instance_ToolBoxPropertyViewer.SelectedObject = ServiceSettings.Default
    End Sub
    ''' <summary>
    ''' The toolbar button and both menu items are visible only in advanced user mode. Leaving that
    ''' mode also hides this window if it is showing.
    ''' </summary>
    Protected Overrides Sub Service_OnAdvancedUser(ByVal flag As Boolean)
        MyBase.Service_OnAdvancedUser(flag)
        'Managing Advanced User Mode:
        tsmi.Visible = flag
        tsb.Visible = flag
        tsmiSettings.Visible = flag
        If Me.Visible And Not flag Then
            Me.Hide()
        End If
    End Sub
#End Region 'Toolbox Service

#Region "Class Properties"
    ''' <summary>
    ''' Name of the gatherer's current set, or Nothing when no set is selected. Newly created chart
    ''' series take this name.
    ''' </summary>
    Private ReadOnly Property DataItemSetSelected() As String
        Get
            Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
            If Not di_selected Is Nothing Then Return di_selected.Name
            Return Nothing
        End Get
    End Property
#End Region 'Class Properties

#Region "DataSources Events"
    Private Delegate Sub DataSources_ItemAddedDelegate(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyEventArgs(Of String, Vallerix.BrileLin.Driver.IDataSource))
    Private _DataSources_ItemAddedDelegate As New DataSources_ItemAddedDelegate(AddressOf DataSources_ItemAdded)
    ''' <summary>
    ''' Every handler in the event regions follows one pattern. If the event comes from a thread
    ''' other than the UI thread, the handler posts itself with BeginInvoke, using the cached
    ''' delegate, and returns at once. The control update runs later on the UI thread, so the
    ''' raising thread never waits for it.
    ''' </summary>
    Private Sub DataSources_ItemAdded(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyEventArgs(Of String, Vallerix.BrileLin.Driver.IDataSource))
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataSources_ItemAddedDelegate, New Object() {sender, e})
        Else
            ' The new source goes into the source list and both operand combos. Only lbSources is
            ' re-sorted; cbF1 and cbF2 keep their insertion order.
            lbSources.Items.Add(e.Value)
            cbF1.Items.Add(e.Value)
            cbF2.Items.Add(e.Value)
            ' DirectCast requires lbSources.Items to be an ArrayList. ArrayList.Sort with no
            ' comparer orders the items by their own IComparable implementation.
            DirectCast(lbSources.Items, ArrayList).Sort()
            lbSources.Refresh()
            ' Re-runs the name check, so the button caption switches between Create and Modify
            ' when the typed name starts or stops matching a source.
            tbName_TextChanged(Me, New EventArgs())
        End If
    End Sub
    Private Delegate Sub DataSources_ItemRemovedDelegate(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyEventArgs(Of String, Vallerix.BrileLin.Driver.IDataSource))
    Private _DataSources_ItemRemovedDelegate As New DataSources_ItemRemovedDelegate(AddressOf DataSources_ItemRemoved)
    Private Sub DataSources_ItemRemoved(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyEventArgs(Of String, Vallerix.BrileLin.Driver.IDataSource))
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataSources_ItemRemovedDelegate, New Object() {sender, e})
        Else
            ' Removal matches by item equality in all three lists, then re-checks the typed name
            ' as above.
            lbSources.Items.Remove(e.Value)
            cbF1.Items.Remove(e.Value)
            cbF2.Items.Remove(e.Value)
            DirectCast(lbSources.Items, ArrayList).Sort()
            lbSources.Refresh()
            tbName_TextChanged(Me, New EventArgs())
        End If
    End Sub
    Private Delegate Sub DataSources_ClearedDelegate(ByVal sender As Object, ByVal e As EventArgs)
    Private _DataSources_ClearedDelegate As New DataSources_ClearedDelegate(AddressOf DataSources_Cleared)
    Private Sub DataSources_Cleared(ByVal sender As Object, ByVal e As EventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataSources_ClearedDelegate, New Object() {sender, e})
        Else
            ' Empties all three lists. The name check then sees no source, which sets the button
            ' to Create.
            lbSources.Items.Clear()
            cbF1.Items.Clear()
            cbF2.Items.Clear()
            DirectCast(lbSources.Items, ArrayList).Sort()
            lbSources.Refresh()
            tbName_TextChanged(Me, New EventArgs())
        End If
    End Sub
#End Region 'DataSources Events

#Region "DataGathering Events"
    Private Delegate Sub DataGathering_DataItemSet_SelectionChangingDelegate(ByVal sender As Object, ByVal e As DataItemSetEventArgs)
    Private _DataGathering_DataItemSet_SelectionChangingDelegate As New DataGathering_DataItemSet_SelectionChangingDelegate(AddressOf DataGathering_DataItemSet_SelectionChanging)
    ''' <summary>
    ''' Runs before the gatherer switches sets. It detaches this form from the outgoing set so that
    ''' set's later changes no longer write into the editor fields. Every AddHandler in
    ''' DataGathering_DataItemSet_SelectionChanged needs a matching RemoveHandler here; otherwise
    ''' reselecting a set would stack duplicate handlers and each event would update the UI several
    ''' times.
    ''' </summary>
    Private Sub DataGathering_DataItemSet_SelectionChanging(ByVal sender As Object, ByVal e As DataItemSetEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataGathering_DataItemSet_SelectionChangingDelegate, New Object() {sender, e})
        Else
            Dim ds As Vallerix.BrileLin.Driver.DataItemSet = e.ItemSet
            If Not ds Is Nothing Then
                RemoveHandler ds.KeyAdded, AddressOf DataItemSet_ItemAdded
                RemoveHandler ds.KeyRemoved, AddressOf DataItemSet_ItemRemoved
                RemoveHandler ds.ListCleared, AddressOf DataItemSet_Cleared
                RemoveHandler ds.Time_Changed, AddressOf DataItemSet_TimeChanged
                RemoveHandler ds.SampleRate_Changed, AddressOf DataItemSet_SampleRateChanged
                RemoveHandler ds.Samples_Changed, AddressOf DataItemSet_SamplesChanged
                RemoveHandler ds.PlotType_Changed, AddressOf DataItemSet_PlotTypeChanged
                RemoveHandler ds.StartCondition_Changed, AddressOf DataItemSet_StartConditionChanged
                RemoveHandler ds.StopCondition_Changed, AddressOf DataItemSet_StopConditionChanged
                lbPlotItems.Items.Clear()
            End If
            ' Resets the category override in every case, so a category set for one data set does
            ' not carry over to the next.
            _plot_category = ""
            _plot_subcategory = ""
        End If
    End Sub
    Private Delegate Sub DataGathering_DataItemSet_SelectionChangedDelegate(ByVal sender As Object, ByVal e As DataItemSetEventArgs)
    Private _DataGathering_DataItemSet_SelectionChangedDelegate As New DataGathering_DataItemSet_SelectionChangedDelegate(AddressOf DataGathering_DataItemSet_SelectionChanged)
    ''' <summary>
    ''' Attaches this form to the newly selected set and copies its items and settings into the
    ''' controls. Assigning each text box raises its TextChanged handler, which writes the parsed
    ''' value back to the same set; the set's change events then find equal values and leave the
    ''' text alone.
    ''' </summary>
    Private Sub DataGathering_DataItemSet_SelectionChanged(ByVal sender As Object, ByVal e As DataItemSetEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataGathering_DataItemSet_SelectionChangedDelegate, New Object() {sender, e})
        Else
            Dim ds As Vallerix.BrileLin.Driver.DataItemSet = e.ItemSet
            If Not ds Is Nothing Then
                AddHandler ds.KeyAdded, AddressOf DataItemSet_ItemAdded
                AddHandler ds.KeyRemoved, AddressOf DataItemSet_ItemRemoved
                AddHandler ds.ListCleared, AddressOf DataItemSet_Cleared
                AddHandler ds.Time_Changed, AddressOf DataItemSet_TimeChanged
                AddHandler ds.SampleRate_Changed, AddressOf DataItemSet_SampleRateChanged
                AddHandler ds.Samples_Changed, AddressOf DataItemSet_SamplesChanged
                AddHandler ds.PlotType_Changed, AddressOf DataItemSet_PlotTypeChanged
                AddHandler ds.StartCondition_Changed, AddressOf DataItemSet_StartConditionChanged
                AddHandler ds.StopCondition_Changed, AddressOf DataItemSet_StopConditionChanged
                lbPlotItems.Items.Clear()
                ' Keeps the combo in step when the selection was changed from outside, for example
                ' by Service_OnLoad restoring a name.
                cbDataItemSets.SelectedItem = ds
                For Each di In ds.Values
                    lbPlotItems.Items.Add(di)
                Next
                DirectCast(lbPlotItems.Items, ArrayList).Sort()
                lbPlotItems.Refresh()
                ' The plot type value is used directly as a combo index, so the cbPlotType items
                ' must follow the PlotType order handled in cbPlotType_Select (0 to 3).
                cbPlotType.SelectedIndex = ds.PlotType
                tbTime.Text = ds.Time
                tbSamples.Text = ds.Samples
                tbSampleRate.Text = ds.SampleRate
                tbStartCondition.Text = ds.Start_Condition
                tbStopCondition.Text = ds.Stop_Condition
            End If
        End If
    End Sub
    'GatheredData CallBack
    Private Delegate Sub DataGathering_GatherDataDelegate(ByVal sender As Object, ByVal e As GatheredDataEventArgs)
    Private _DataGathering_GatherDataDelegate As New DataGathering_GatherDataDelegate(AddressOf DataGathering_GatherDataCallBack)
    ''' <summary>
    ''' Turns one delivery of gathered data into a sorted list of series and hands it to the chart
    ''' for its category. Example: the override is empty, the set is named "Axis", it holds items a
    ''' and b, and the plot name is "P1". The category becomes "Axis", and the series are found or
    ''' created under GetKey(a, "P1") and GetKey(b, "P1").
    ''' </summary>
    Protected Sub DataGathering_GatherDataCallBack(ByVal sender As Object, ByVal e As GatheredDataEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataGathering_GatherDataDelegate, New Object() {sender, e})
        Else
            Dim newds As Vallerix.BrileLin.Driver.DataItemSet = e.Data
            Dim plot_name As String = e.Plot_Name
            ' A delivery with no data set is ignored and no chart is touched.
            If Not newds Is Nothing Then
                Dim category As String
                If _plot_category <> "" Then
                    category = _plot_category
                Else
                    category = newds.Name
                End If
                Dim subcategory As String = _plot_subcategory

                Dim slist As New Generic.List(Of LineChartSeries)
                For Each ds In newds.Values
                    Dim serie_key As String = LineChartSeries.GetKey(ds.Name, plot_name)
                    Dim serie As LineChartSeries
                    ' An existing series with the same item name and plot name is reused rather
                    ' than recreated. New series are labelled with the gatherer's selected set
                    ' name, which is not always newds.Name.
                    If LineChartSeries.Series.ContainsKey(serie_key) Then
                        serie = LineChartSeries.Series(serie_key)
                    Else
                        serie = New LineChartSeries(DataItemSetSelected, ds.Name, plot_name)
                    End If
                    slist.Add(serie)
                Next
                ' Sorting fixes the series order before the chart receives them, whatever the
                ' order of newds.Values.
                slist.Sort()
                Dispatch_DataGenerated(category, subcategory, slist, plot_name)
            End If
        End If
    End Sub
#End Region 'DataGathering Events

#Region "DataItemSet Events"
    Private Delegate Sub DataItemSet_ItemAddedDelegate(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyEventArgs(Of String, Vallerix.BrileLin.Driver.IDataItem))
    Private _DataItemSet_ItemAddedDelegate As New DataItemSet_ItemAddedDelegate(AddressOf DataItemSet_ItemAdded)
    ''' <summary>
    ''' The three item handlers keep lbPlotItems in step with the selected set. Only that set's
    ''' events arrive here, because handlers are attached on selection and removed on deselection.
    ''' </summary>
    Private Sub DataItemSet_ItemAdded(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyEventArgs(Of String, Vallerix.BrileLin.Driver.IDataItem))
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSet_ItemAddedDelegate, New Object() {sender, e})
        Else
            lbPlotItems.Items.Add(e.Value)
            DirectCast(lbPlotItems.Items, ArrayList).Sort()
            lbPlotItems.Refresh()
        End If
    End Sub
    Private Delegate Sub DataItemSet_ItemRemovedDelegate(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyEventArgs(Of String, Vallerix.BrileLin.Driver.IDataItem))
    Private _DataItemSet_ItemRemovedDelegate As New DataItemSet_ItemRemovedDelegate(AddressOf DataItemSet_ItemRemoved)
    Private Sub DataItemSet_ItemRemoved(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyEventArgs(Of String, Vallerix.BrileLin.Driver.IDataItem))
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSet_ItemRemovedDelegate, New Object() {sender, e})
        Else
            lbPlotItems.Items.Remove(e.Value)
            DirectCast(lbPlotItems.Items, ArrayList).Sort()
            lbPlotItems.Refresh()
        End If
    End Sub
    Private Delegate Sub DataItemSet_ClearedDelegate(ByVal sender As Object, ByVal e As EventArgs)
    Private _DataItemSet_ClearedDelegate As New DataItemSet_ClearedDelegate(AddressOf DataItemSet_Cleared)
    Private Sub DataItemSet_Cleared(ByVal sender As Object, ByVal e As EventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSet_ClearedDelegate, New Object() {sender, e})
        Else
            lbPlotItems.Items.Clear()
            lbPlotItems.Refresh()
        End If
    End Sub
    Private Delegate Sub DataItemSet_TimeChangedDelegate(ByVal sender As Object, ByVal e As Vallerix.BrileLin.Driver.TimeEventArgs)
    Private _DataItemSet_TimeChangedDelegate As New DataItemSet_TimeChangedDelegate(AddressOf DataItemSet_TimeChanged)
    ''' <summary>
    ''' The text is overwritten only when it parses as a number that differs from the event's time.
    ''' Example: text "10" and time 10 leaves the text as it is, which stops a write-back loop with
    ''' tbTime_TextChanged. Text that does not parse, such as "" or "abc", is never overwritten
    ''' here.
    ''' </summary>
    Private Sub DataItemSet_TimeChanged(ByVal sender As Object, ByVal e As Vallerix.BrileLin.Driver.TimeEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSet_TimeChangedDelegate, New Object() {sender, e})
        Else
            Dim val_time As Double
            If Double.TryParse(tbTime.Text, val_time) Then
                If val_time <> e.Time Then
                    tbTime.Text = e.Time
                    tbTime.Refresh()
                End If
            End If
        End If
    End Sub
    Private Delegate Sub DataItemSet_SamplesChangedDelegate(ByVal sender As Object, ByVal e As SamplesEventArgs)
    Private _DataItemSet_SamplesChangedDelegate As New DataItemSet_SamplesChangedDelegate(AddressOf DataItemSet_SamplesChanged)
    ''' <summary>
    ''' Same guard as the time handler. The text is parsed as a Double and compared with the event's
    ''' sample count.
    ''' </summary>
    Private Sub DataItemSet_SamplesChanged(ByVal sender As Object, ByVal e As SamplesEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSet_SamplesChangedDelegate, New Object() {sender, e})
        Else
            Dim val_samples As Double
            If Double.TryParse(tbSamples.Text, val_samples) Then
                If val_samples <> e.Samples Then
                    tbSamples.Text = e.Samples
                    tbSamples.Refresh()
                End If
            End If
        End If
    End Sub
    Private Delegate Sub DataItemSet_SampleRateChangedDelegate(ByVal sender As Object, ByVal e As TimeEventArgs)
    Private _DataItemSet_SampleRateChangedDelegate As New DataItemSet_SampleRateChangedDelegate(AddressOf DataItemSet_SampleRateChanged)
    ''' <summary>
    ''' This event carries TimeEventArgs, and its Time field holds the new sample rate.
    ''' </summary>
    Private Sub DataItemSet_SampleRateChanged(ByVal sender As Object, ByVal e As TimeEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSet_SampleRateChangedDelegate, New Object() {sender, e})
        Else
            Dim val_sample_rate As Double
            If Double.TryParse(tbSampleRate.Text, val_sample_rate) Then
                If val_sample_rate <> e.Time Then
                    tbSampleRate.Text = e.Time
                    tbSampleRate.Refresh()
                End If
            End If
        End If
    End Sub
    Private Delegate Sub DataItemSet_PlotTypeChangedDelegate(ByVal sender As Object, ByVal e As PlotTypeEventArgs)
    Private _DataItemSet_PlotTypeChangedDelegate As New DataItemSet_PlotTypeChangedDelegate(AddressOf DataItemSet_PlotTypeChanged)
    ''' <summary>
    ''' Setting SelectedIndex in code raises SelectedValueChanged, which relays out the controls.
    ''' SelectionChangeCommitted is raised only by a user choice, so this assignment is not written
    ''' back to the set.
    ''' </summary>
    Private Sub DataItemSet_PlotTypeChanged(ByVal sender As Object, ByVal e As PlotTypeEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSet_PlotTypeChangedDelegate, New Object() {sender, e})
        Else
            cbPlotType.SelectedIndex = e.PlotType

        End If
    End Sub
    Private Delegate Sub DataItemSet_StartConditionChangedDelegate(ByVal sender As Object, ByVal e As TextEventArgs)
    Private _DataItemSet_StartConditionChangedDelegate As New DataItemSet_StartConditionChangedDelegate(AddressOf DataItemSet_StartConditionChanged)
    ''' <summary>
    ''' A plain string comparison keeps equal text from being reassigned, which would otherwise loop
    ''' through tbStartCondition_TextChanged.
    ''' </summary>
    Private Sub DataItemSet_StartConditionChanged(ByVal sender As Object, ByVal e As TextEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSet_StartConditionChangedDelegate, New Object() {sender, e})
        Else
            If tbStartCondition.Text <> e.Text Then
                tbStartCondition.Text = e.Text
                tbStartCondition.Refresh()
            End If
        End If
    End Sub
    Private Delegate Sub DataItemSet_StopConditionChangedDelegate(ByVal sender As Object, ByVal e As TextEventArgs)
    Private _DataItemSet_StopConditionChangedDelegate As New DataItemSet_StopConditionChangedDelegate(AddressOf DataItemSet_StopConditionChanged)
    ''' <summary>
    ''' Same guard as the start condition, for the stop condition box.
    ''' </summary>
    Private Sub DataItemSet_StopConditionChanged(ByVal sender As Object, ByVal e As TextEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSet_StopConditionChangedDelegate, New Object() {sender, e})
        Else
            If tbStopCondition.Text <> e.Text Then
                tbStopCondition.Text = e.Text
                tbStopCondition.Refresh()
            End If
        End If
    End Sub

    Private Delegate Sub DataItemSets_ItemAddedDelegate(ByVal sender As Object, ByVal e As Vallerix.BrileLin.Driver.DataItemSetEventArgs)
    Private _DataItemSets_ItemAddedDelegate As New DataItemSets_ItemAddedDelegate(AddressOf DataItemSets_ItemAdded)
    ''' <summary>
    ''' The three set-collection handlers mirror DataItemSet.DataItemSets into cbDataItemSets. Adds
    ''' are not sorted, so sets appear in the order they were added.
    ''' </summary>
    Private Sub DataItemSets_ItemAdded(ByVal sender As Object, ByVal e As Vallerix.BrileLin.Driver.DataItemSetEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSets_ItemAddedDelegate, New Object() {sender, e})
        Else
            cbDataItemSets.Items.Add(e.ItemSet)
            cbDataItemSets.Refresh()
        End If
    End Sub
    Private Delegate Sub DataItemSets_ItemRemovedDelegate(ByVal sender As Object, ByVal e As Vallerix.BrileLin.Driver.DataItemSetEventArgs)
    Private _DataItemSets_ItemRemovedDelegate As New DataItemSets_ItemRemovedDelegate(AddressOf DataItemSets_ItemRemoved)
    Private Sub DataItemSets_ItemRemoved(ByVal sender As Object, ByVal e As Vallerix.BrileLin.Driver.DataItemSetEventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSets_ItemRemovedDelegate, New Object() {sender, e})
        Else
            cbDataItemSets.Items.Remove(e.ItemSet)
            cbDataItemSets.Refresh()
        End If
    End Sub
    Private Delegate Sub DataItemSets_ClearedDelegate(ByVal sender As Object, ByVal e As EventArgs)
    Private _DataItemSets_ClearedDelegate As New DataItemSets_ClearedDelegate(AddressOf DataItemSets_Cleared)
    Private Sub DataItemSets_Cleared(ByVal sender As Object, ByVal e As EventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_DataItemSets_ClearedDelegate, New Object() {sender, e})
        Else
            cbDataItemSets.Items.Clear()
            cbDataItemSets.Refresh()
        End If
    End Sub
#End Region 'DataItemSet Events

#Region "New source creation"
    ''' <summary>
    ''' The button caption decides the mode: "Modify" when tbName names an existing source,
    ''' otherwise "Create". Exit Sub inside the Try still runs Finally, so m is released on every
    ''' path.
    ''' </summary>
    Private Sub bCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCreate.Click
        m.WaitOne()
        Try
            If bCreate.Text = "Modify" Then
                ' Both checks guard the index: it must be a selection (not -1) and must still fall
                ' inside the item list.
                If lbSources.SelectedIndex > -1 And DirectCast(lbSources.Items, ArrayList).Count > lbSources.SelectedIndex Then
                    Dim mtmp As IDataSource = DirectCast(lbSources.Items, ArrayList)(lbSources.SelectedIndex)
                    If MsgBox("Do you want to modify existent source?" & vbNewLine & "Source: " & mtmp.Name, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Service_Name) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                    ' The source changes kind when a gathering source now has a math operation
                    ' chosen, or a math source now has an address type chosen. The old source is
                    ' then removed and the click replayed as Create. The caption is set first so
                    ' the recursive PerformClick takes the Create branch, and it re-enters m on
                    ' the same thread. And/Or evaluate every operand, so both combos need a
                    ' selection; index -1 has no key in either dictionary.
                    If (mtmp.GetType Is GetType(DataGatheringSource) And mMathOperations(cbOperation.SelectedIndex) <> DataMathOperations.None) _
                           Or (mtmp.GetType Is GetType(DataMathSource) And mAddressTypes(cbAddressType.SelectedIndex) <> PmacAddressTypes.None) Then
                        bCreate.Text = "Create"
                        If DataBaseSource.DataSources.ContainsKey(mtmp.Name) Then
                            DataBaseSource.DataSources.Remove(mtmp.Name)
                        End If

                        mtmp = Nothing
                        bCreate.PerformClick()
                    ElseIf mtmp.GetType Is GetType(DataGatheringSource) Then
                        Dim tmp As DataGatheringSource = mtmp
                        ' The raw combo index is passed as the address type. This relies on the
                        ' index matching the type's value, which tbName_TextChanged also assumes
                        ' when it sets SelectedIndex from AddressType.
                        tmp.PmacAddress = New MemoryPmacAddress(cbAddressType.SelectedIndex, nudAddress.Value, nudStartBit.Value, nudCountBits.Value, cbSigned.Checked)
                        tmp.Factor = nudFactor.Value
                        tmp.YUnits = tbYUnits.Text
                        tmp.XUnits = tbXUnits.Text
                    ElseIf mtmp.GetType Is GetType(DataMathSource) Then
                        Dim tmp As DataMathSource = mtmp
                        ' The operation is likewise stored as the combo index, matching
                        ' tbName_TextChanged setting cbOperation.SelectedIndex from Operation.
                        tmp.Operation = cbOperation.SelectedIndex
                        tmp.Factor = nudFactor.Value
                        tmp.YUnits = tbYUnits.Text
                        tmp.XUnits = tbXUnits.Text
                        tmp.F1name = cbF1.Text
                        tmp.F2name = cbF2.Text
                    Else
                        MsgBox("You can not modify this source." & vbNewLine & "Source: " & mtmp.Name, MsgBoxStyle.Information, Service_Name)
                    End If
                End If
            Else
                Dim mtmp As IDataSource
                Try
                    ' An address type other than None takes precedence. If both combos are set, a
                    ' gathering source is built and the chosen operation is ignored. Nothing here
                    ' inserts the new source into DataBaseSource.DataSources; the lists change
                    ' only through the KeyAdded handler.
                    If mAddressTypes(cbAddressType.SelectedIndex) > 0 Then
                        'Gatherer
                        Dim tmp_name As String = tbName.Text
                        Dim tmp_PmacAddress = New MemoryPmacAddress(mAddressTypes(cbAddressType.SelectedIndex), nudAddress.Value, nudStartBit.Value, nudCountBits.Value, cbSigned.Checked)
                        mtmp = New DataGatheringSource(tmp_name, tmp_PmacAddress, 0, nudFactor.Value, tbYUnits.Text, tbXUnits.Text)
                    ElseIf mMathOperations(cbOperation.SelectedIndex) > 0 Then
                        'Math
                        mtmp = New DataMathSource(tbName.Text, mMathOperations(cbOperation.SelectedIndex), cbF1.Text, cbF2.Text, 0, nudFactor.Value, tbYUnits.Text, tbXUnits.Text)
                    Else
                        ' Neither kind is chosen, so nothing is created. The exit skips the name
                        ' re-check but still releases m.
                        MsgBox("Can not create or modify source" & vbNewLine & "Address type or Math operation not defined", MsgBoxStyle.Exclamation, Service_Name)
                        Exit Sub
                    End If

                Catch ex As Exception
                    ' Bad input, for example a name or values that a constructor rejects, is
                    ' traced with the full exception and reported to the user without rethrowing.
                    Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 1, ex)
                    MsgBox("An error occured during source creation" & vbNewLine & "Make sure data is in the right format" & vbNewLine & vbNewLine & "See log for more details", MsgBoxStyle.Critical, Service_Name)
                End Try
            End If
            ' Re-evaluates the name, so after a successful create the caption turns to Modify and
            ' the editor reloads from the stored source.
            tbName_TextChanged(Me, New EventArgs())
        Catch ex As Exception
            Throw ex
        Finally
            m.ReleaseMutex()
        End Try
    End Sub
    ''' <summary>
    ''' Clicking a plot item selects the source with the same name in lbSources. Handling Click as
    ''' well as SelectedIndexChanged re-syncs the source list even when the item clicked was already
    ''' selected.
    ''' </summary>
    Private Sub lbPlotItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbPlotItems.Click
        If lbPlotItems.SelectedIndex > -1 And DirectCast(lbPlotItems.Items, ArrayList).Count > lbPlotItems.SelectedIndex Then
            Dim IDI_Selected As IDataItem = DirectCast(lbPlotItems.Items, ArrayList)(lbPlotItems.SelectedIndex)
            lbSources_SelectSource(IDI_Selected.Name)
        End If
    End Sub
    Private Sub lbPlotItems_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbPlotItems.SelectedIndexChanged
        If lbPlotItems.SelectedIndex > -1 And DirectCast(lbPlotItems.Items, ArrayList).Count > lbPlotItems.SelectedIndex Then
            Dim IDI_Selected As IDataItem = DirectCast(lbPlotItems.Items, ArrayList)(lbPlotItems.SelectedIndex)
            lbSources_SelectSource(IDI_Selected.Name)
        End If
    End Sub
    ''' <summary>
    ''' Copies the selected source's text into tbName. That raises tbName_TextChanged, which loads
    ''' the source into the editor. With no valid selection the name is cleared, which disables the
    ''' editor.
    ''' </summary>
    Private Sub lbSources_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbSources.SelectedIndexChanged
        m.WaitOne()
        Try
            If lbSources.SelectedIndex > -1 And DirectCast(lbSources.Items, ArrayList).Count > lbSources.SelectedIndex Then
                tbName.Text = DirectCast(lbSources.Items, ArrayList)(lbSources.SelectedIndex).ToString
            Else
                tbName.Text = ""
            End If
        Catch ex As Exception
            Throw ex
        Finally
            m.ReleaseMutex()
        End Try
    End Sub
#End Region 'New source creation

#Region "Plot Category and SubCategory"
    ''' <summary>
    ''' Sets the category that gathered plots are filed under, and so which chart window they go to.
    ''' Any change of the selected set resets it to empty.
    ''' </summary>
    Public Property Plot_Category() As String
        Get
            Return _plot_category
        End Get
        Set(ByVal value As String)
            _plot_category = value
        End Set
    End Property
    Public Property Plot_SubCategory() As String
        Get
            Return _plot_subcategory
        End Get
        Set(ByVal value As String)
            _plot_subcategory = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps one chart window per category. Example: two gathers under "Axis" update the same
    ''' window, while a gather under "Spindle" opens a second one. In continuous mode an existing
    ''' window gets ChangeData; otherwise SetData. Every path reads TalkDG.DataItemSetSelected, so
    ''' it must be set while data arrives.
    ''' </summary>
    Private Sub Dispatch_DataGenerated(ByVal category As String, ByVal subCategory As String, ByVal serieslist As List(Of LineChartSeries), ByVal plot_name As String)
        Dim tbc As ToolBoxChart = Nothing
        If mToolBoxCharts.ContainsKey(category) Then
            tbc = mToolBoxCharts(category)
            If TalkDG.DataItemSetSelected.PlotType = PlotTypes.CONTINUOUS_MODE Then
                tbc.ChangeData(category, subCategory, serieslist, plot_name)
            Else
                tbc.SetData(category, subCategory, serieslist, plot_name)
            End If
        Else
            ' After a chart has been closed during a continuous gather, the abort flag stops later
            ' deliveries from reopening the window.
            If ToolBoxPlotStatus.GatherAbortFlag And TalkDG.DataItemSetSelected.PlotType = PlotTypes.CONTINUOUS_MODE Then
                Exit Sub
            End If
            ' The constructor flag is True for every plot type except continuous mode.
            tbc = New ToolBoxChart(TalkDG.DataItemSetSelected.PlotType <> PlotTypes.CONTINUOUS_MODE)
            ' The chart shares this form's MDI parent, so it opens as a sibling window in the same
            ' container.
            tbc.MdiParent = Me.MdiParent
            tbc.SetData(category, subCategory, serieslist, plot_name)
            mToolBoxCharts.Add(category, tbc)
            AddHandler tbc.FormClosing, AddressOf DataChart_FormClosing
            tbc.Show()
        End If
        ' A window that is already open but minimized is restored, so new data is visible.
        If Not tbc Is Nothing Then
            If tbc.WindowState = FormWindowState.Minimized Then tbc.WindowState = FormWindowState.Normal
        End If
    End Sub
    ''' <summary>
    ''' Forgets the closed chart so the next delivery for its category opens a new window. Any chart
    ''' closing sets the abort flag, which Dispatch_DataGenerated checks before reopening a
    ''' continuous plot.
    ''' </summary>
    Private Sub DataChart_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If sender.GetType Is GetType(ToolBoxChart) Then
            Dim tdc As ToolBoxChart = sender
            If mToolBoxCharts.ContainsKey(tdc.Text) Then
                mToolBoxCharts.Remove(tdc.Text)
            End If
        End If
        ToolBoxPlotStatus.GatherAbortFlag = True
    End Sub
#End Region

#Region "Source Edition"
    ''' <summary>
    ''' Enables editor fields according to the kind of source chosen. With no name, everything
    ''' including the button is disabled. With an address type, the address fields are enabled, and
    ''' start bit and bit count only for X and Y. With a math operation, Constant needs no operands,
    ''' Differentiation needs F1, and the rest need F1 and F2. With neither, only the two type
    ''' combos are enabled.
    ''' </summary>
    Private Sub CreateSource_ControlsActivation()
        If tbName.Text <> "" Then
            bCreate.Enabled = True
            If cbAddressType.SelectedIndex > -1 Then
                If mAddressTypes(cbAddressType.SelectedIndex) <> PmacAddressTypes.None Then
                    cbAddressType.Enabled = True
                    nudAddress.Enabled = True
                    If mAddressTypes(cbAddressType.SelectedIndex) = PmacAddressTypes.X Or mAddressTypes(cbAddressType.SelectedIndex) = PmacAddressTypes.Y Then
                        nudStartBit.Enabled = True
                        nudCountBits.Enabled = True
                    Else
                        nudStartBit.Enabled = False
                        nudCountBits.Enabled = False
                    End If
                    nudFactor.Enabled = True
                    tbYUnits.Enabled = True
                    tbXUnits.Enabled = True
                    cbOperation.Enabled = False
                    cbF1.Enabled = False
                    cbF2.Enabled = False
                    ' An empty X unit is filled with "Time [ms]" for address sources; text the
                    ' user typed is never replaced.
                    If tbXUnits.Text = "" Then
                        tbXUnits.Text = "Time [ms]"
                    End If

                Else
                    If cbOperation.SelectedIndex > -1 Then
                        If mMathOperations(cbOperation.SelectedIndex) <> DataMathOperations.None Then
                            cbAddressType.Enabled = False
                            nudAddress.Enabled = False
                            nudStartBit.Enabled = False
                            nudCountBits.Enabled = False
                            nudFactor.Enabled = True
                            tbYUnits.Enabled = True
                            tbXUnits.Enabled = True
                            cbOperation.Enabled = True
                            Select Case mMathOperations(cbOperation.SelectedIndex)
                                Case DataMathOperations.Constant
                                    cbF1.Enabled = False
                                    cbF2.Enabled = False
                                Case DataMathOperations.Differentiation
                                    cbF1.Enabled = True
                                    cbF2.Enabled = False
                                Case Else
                                    cbF1.Enabled = True
                                    cbF2.Enabled = True
                            End Select
                        Else
                            cbAddressType.Enabled = True
                            nudAddress.Enabled = False
                            nudStartBit.Enabled = False
                            nudCountBits.Enabled = False
                            nudFactor.Enabled = False
                            tbYUnits.Enabled = False
                            tbXUnits.Enabled = False
                            cbOperation.Enabled = True
                            cbF1.Enabled = False
                            cbF2.Enabled = False
                        End If
                    Else
                        ' A -1 index is reset to 0. That raises the combo's SelectedIndexChanged,
                        ' which calls this method again with a valid index.
                        cbOperation.SelectedIndex = 0
                    End If
                End If
            Else
                cbAddressType.SelectedIndex = 0
            End If
        Else
            cbAddressType.Enabled = False
            nudAddress.Enabled = False
            nudStartBit.Enabled = False
            nudCountBits.Enabled = False
            nudFactor.Enabled = False
            tbYUnits.Enabled = False
            tbXUnits.Enabled = False
            cbOperation.Enabled = False
            cbF1.Enabled = False
            cbF2.Enabled = False
            bCreate.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' If the name matches an existing source, the button becomes Modify, the source is selected in
    ''' the list and its fields are loaded into the editor; otherwise the button becomes Create.
    ''' Each SelectedIndex assignment below re-runs CreateSource_ControlsActivation through the
    ''' combo handlers, and the final call settles the enabled state.
    ''' </summary>
    Private Sub tbName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbName.TextChanged
        Dim mtmp As IDataSource
        Dim mname As String = Nothing
        Dim tmp2 As DataGatheringSource
        Dim tmp3 As DataMathSource

        If DataBaseSource.DataSources.ContainsKey(tbName.Text) Then
            bCreate.Text = "Modify"
            lbSources_SelectSource(tbName.Text)
            mtmp = DataBaseSource.DataSources(tbName.Text)
            If mtmp.GetType Is GetType(DataGatheringSource) Then
                tmp2 = mtmp
                cbOperation.SelectedIndex = 0
                ' The stored address type is used as a combo index. This stays correct only while
                ' the combo order matches the type values, as in mAddressTypes.
                cbAddressType.SelectedIndex = tmp2.PmacAddress.AddressType
                nudAddress.Value = tmp2.PmacAddress.Address
                nudStartBit.Value = tmp2.PmacAddress.StartBit
                nudCountBits.Value = tmp2.PmacAddress.CountBits
                cbSigned.Checked = tmp2.PmacAddress.Signed
                nudFactor.Value = tmp2.Factor
                tbYUnits.Text = tmp2.YUnits
                tbXUnits.Text = tmp2.XUnits
                cbF1.SelectedIndex = -1
                cbF2.SelectedIndex = -1
            ElseIf mtmp.GetType Is GetType(DataMathSource) Then
                tmp3 = mtmp
                ' The operation value is used as a cbOperation index, so its order must match
                ' mMathOperations.
                cbOperation.SelectedIndex = tmp3.Operation
                cbAddressType.SelectedIndex = 0
                nudAddress.Value = 0
                nudStartBit.Value = 0
                nudCountBits.Value = 24
                cbSigned.Checked = False
                nudFactor.Value = tmp3.Factor
                tbYUnits.Text = tmp3.YUnits
                tbXUnits.Text = tmp3.XUnits
                ' The selection is cleared before the operand text is set, so the combos show the
                ' stored names even if no list entry is selected.
                cbF1.SelectedIndex = -1
                cbF2.SelectedIndex = -1
                cbF1.Text = tmp3.F1name
                cbF2.Text = tmp3.F2name
            Else
                ' A source of any other type loads neutral defaults; bCreate_Click refuses to
                ' modify such a source.
                cbOperation.SelectedIndex = 0
                cbAddressType.SelectedIndex = 0
                nudAddress.Value = 0
                nudStartBit.Value = 0
                nudCountBits.Value = 24
                cbSigned.Checked = False
                nudFactor.Value = 0
                tbYUnits.Text = ""
                tbXUnits.Text = ""
                cbF1.SelectedIndex = -1
                cbF2.SelectedIndex = -1
            End If
        Else
            bCreate.Text = "Create"
        End If
        CreateSource_ControlsActivation()

    End Sub
    ''' <summary>
    ''' Selects the list entry whose Name equals source_name. It does nothing when that entry is
    ''' already selected, which avoids another SelectedIndexChanged and another rewrite of tbName.
    ''' If no entry matches, the selection stays as it was. VB string comparison treats Nothing like
    ''' "", so an empty name with nothing selected triggers no search.
    ''' </summary>
    Private Sub lbSources_SelectSource(ByVal source_name As String)
        Dim mtmp As IDataSource
        Dim mname As String = Nothing
        If lbSources.SelectedIndex > -1 And DirectCast(lbSources.Items, ArrayList).Count > lbSources.SelectedIndex Then
            mtmp = DirectCast(lbSources.Items, ArrayList)(lbSources.SelectedIndex)
            mname = mtmp.Name
        End If
        If mname <> source_name Then
            For i = 0 To DirectCast(lbSources.Items, ArrayList).Count - 1
                mtmp = DirectCast(lbSources.Items, ArrayList)(i)
                mname = mtmp.Name
                If mname = source_name Then
                    lbSources.SelectedIndex = i
                    Exit For
                End If
            Next
        End If
    End Sub
    Private Sub cbAddressType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAddressType.SelectedIndexChanged
        CreateSource_ControlsActivation()
    End Sub
    Private Sub cbOperation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbOperation.SelectedIndexChanged
        CreateSource_ControlsActivation()
    End Sub
    ''' <summary>
    ''' Removes the selected plot item from the selected set by name through the shared RemoveItem,
    ''' then disposes the item. The lbPlotItems update arrives through the set's KeyRemoved handler.
    ''' </summary>
    Private Sub bRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRemove.Click
        m.WaitOne()
        Try
            Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
            If Not di_selected Is Nothing Then
                If lbPlotItems.SelectedIndex > -1 And DirectCast(lbPlotItems.Items, ArrayList).Count > lbPlotItems.SelectedIndex Then
                    Dim di As IDataItem = DirectCast(lbPlotItems.Items, ArrayList)(lbPlotItems.SelectedIndex)
                    Dim key As String = di.Name
                    Vallerix.BrileLin.Driver.DataItemSet.RemoveItem(di_selected.Name, key)
                    di.Dispose()
                End If
            End If
        Catch ex As Exception
            Throw ex

        Finally
            m.ReleaseMutex()
        End Try
    End Sub
    ''' <summary>
    ''' Appends the selected source to the selected set. The sort index is the current plot item
    ''' count, so a set with 3 items gives the new one index 3. The item starts visible, not hidden,
    ''' and with Color.Empty.
    ''' </summary>
    Private Sub bAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAdd.Click
        m.WaitOne()
        Try
            Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
            If Not di_selected Is Nothing Then
                If lbSources.SelectedIndex > -1 And DirectCast(lbSources.Items, ArrayList).Count > lbSources.SelectedIndex Then
                    Dim psi As IDataSource = DirectCast(lbSources.Items, ArrayList)(lbSources.SelectedIndex)
                    Vallerix.BrileLin.Driver.DataItemSet.AddItem(di_selected.Name, psi.Name, DirectCast(lbPlotItems.Items, ArrayList).Count, True, False, Color.Empty)
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            m.ReleaseMutex()
        End Try

    End Sub
    ''' <summary>
    ''' Disposes the selected source. The source list changes only if that raises
    ''' DataSources.KeyRemoved.
    ''' </summary>
    Private Sub bDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDelete.Click
        m.WaitOne()
        Try
            If lbSources.SelectedIndex > -1 And DirectCast(lbSources.Items, ArrayList).Count > lbSources.SelectedIndex Then
                Dim di As IDataSource = DirectCast(lbSources.Items, ArrayList)(lbSources.SelectedIndex)
                di.Dispose()
            End If
        Catch ex As Exception
            Throw ex
        Finally
            m.ReleaseMutex()
        End Try
    End Sub
    'Read online definition
    Private Sub bReadDef_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bReadDef.Click
        Dim original_text As String = tbOnlineDef.Text
        Dim mtext As String = original_text
        If Not _macrodefinitions Is Nothing AndAlso _macrodefinitions.Macros.ContainsKey(original_text.ToLower) Then
            mtext = _macrodefinitions.Macros(original_text.ToLower).Variable
        End If
        mtext = UCase(mtext)
        Dim c As Char
        Dim added_variable As String
        Dim str As Boolean
        Dim idx As Integer
        Dim is_var As Boolean
        Dim pad As MemoryPmacAddress
        If mtext.Length >= 2 Then
            is_var = True
            str = False
            If mtext.Length > 5 Then
                is_var = False
            Else
                ' The first character sets str to True after passing the letter test. Every later
                ' character must be a digit, so "Q12" passes and "QQ1" fails on its second Q.
                For Each c In mtext.ToCharArray
                    If str Then
                        If Char.IsNumber(c) Then
                            Continue For
                        Else
                            is_var = False
                            Exit For
                        End If
                    End If
                    If c = "P" Or c = "M" Or c = "Q" Then

                    Else
                        is_var = False
                        Exit For
                    End If
                    str = True
                Next
            End If 'length
            If is_var Then
                ' The matching letter is always at position 1, so Remove(0, idx) leaves only the
                ' digits. The later Q and M searches then run on digits-only text and match
                ' nothing, which means only one branch assigns pad.
                idx = InStr(mtext, "P")
                If idx > 0 Then
                    'P Variables can be only float
                    mtext = mtext.Remove(0, idx)
                    pad = TalkCmc.Controller.MemoryMap.Variable_DefAddress("P" & mtext)
                End If
                idx = InStr(mtext, "Q")
                If idx > 0 Then
                    mtext = mtext.Remove(0, idx)
                    pad = TalkCmc.Controller.MemoryMap.Variable_DefAddress("Q" & mtext)
                End If
                idx = InStr(mtext, "M")
                If idx > 0 Then
                    ' For M, the controller is first asked for the variable's definition
                    ' ("M123->"). A reply containing "*" falls back to the memory map's definition
                    ' address; any other reply is parsed as an address.
                    added_variable = TalkCmc.Controller.Send(mtext & "->")
                    mtext = mtext.Remove(0, idx)
                    idx = InStr(added_variable, "*")
                    If idx > 0 Then
                        pad = TalkCmc.Controller.MemoryMap.Variable_DefAddress("M" & mtext)
                    Else
                        pad = MemoryPmacAddress.FromString(added_variable)
                    End If
                End If
            End If 'is_var
        End If
        ' An address of any type other than None fills the editor with the original text as the
        ' name. Setting tbName.Text runs the name check first, and the address fields assigned
        ' afterwards then override whatever that check loaded.
        If pad.AddressType <> PmacAddressTypes.None Then
            tbName.Text = original_text
            cbOperation.SelectedIndex = 0
            ' The address type is used as a combo index, under the same index-equals-value rule as
            ' tbName_TextChanged.
            cbAddressType.SelectedIndex = pad.AddressType
            nudAddress.Value = pad.Address
            nudStartBit.Value = pad.StartBit
            nudCountBits.Value = pad.CountBits
            cbSigned.Checked = pad.Signed
            cbF1.SelectedIndex = -1
            cbF2.SelectedIndex = -1
        Else
            MsgBox("Variable not found or an error ocurred during on line reading", MsgBoxStyle.Exclamation, Service_Name)
        End If

    End Sub
    ''' <summary>
    ''' Disposes the selected set and clears the gatherer's selection. If the deleted set was the
    ''' "New..." placeholder, a fresh one is created.
    ''' </summary>
    Private Sub bDataItemSetDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDataItemSetDelete.Click
        m.WaitOne()
        Try
            If Not TalkDG.DataItemSetSelected Is Nothing Then
                TalkDG.DataItemSetSelected.Dispose()
                TalkDG.DataItemSetSelected = Nothing
            End If
            If Not Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.ContainsKey("New...") Then
                Dim sel_dis As New Vallerix.BrileLin.Driver.DataItemSet("New...")
            End If
        Catch ex As Exception
            Throw ex
        Finally
            m.ReleaseMutex()
        End Try
    End Sub
    ''' <summary>
    ''' The combo drives the gatherer's selection. TalkDG raises its Changing and Changed events,
    ''' which detach from the old set and attach to the new one.
    ''' </summary>
    Private Sub cbDataItemSets_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDataItemSets.SelectedIndexChanged
        If cbDataItemSets.SelectedIndex > -1 Then
            Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = cbDataItemSets.SelectedItem
            TalkDG.DataItemSetSelected = di_selected
        Else
            TalkDG.DataItemSetSelected = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Leaving the combo with a name that is not an existing set renames the selected set. The old
    ''' set is taken out of DataItemSet.DataItemSets, a set is created under the typed name and the
    ''' old items are copied into it. Only the items are copied; time, samples, sample rate, plot
    ''' type and conditions start from the new set's constructor. Example: with "New..." selected,
    ''' typing "Axis1" creates "Axis1" with the same items and then recreates the "New..."
    ''' placeholder.
    ''' </summary>
    Private Sub cbDataItemSets_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cbDataItemSets.Validating
        Dim selected_name As String = cbDataItemSets.Text
        Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
        If di_selected Is Nothing Then Exit Sub
        Dim di_selected_name As String = di_selected.Name
        ' Typing or picking an existing set's name is a plain selection, handled by
        ' SelectedIndexChanged.
        If Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.ContainsKey(selected_name) Then
            Exit Sub
        End If
        Dim dis_old As Vallerix.BrileLin.Driver.DataItemSet = Nothing
        If Not di_selected_name Is Nothing Then
            If Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.ContainsKey(di_selected_name) Then
                dis_old = Vallerix.BrileLin.Driver.DataItemSet.DataItemSets(di_selected_name)
                Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.Remove(di_selected_name)
            End If
        End If
        Dim dis_new As New Vallerix.BrileLin.Driver.DataItemSet(selected_name)
        If Not dis_old Is Nothing Then
            For Each di In dis_old.Values
                dis_new.Add(di.Name, di.SortIndex, di.Visible, di.Hide, di.Color)
            Next
        End If
        ' Clearing the selection first makes the gatherer raise a real change when it then selects
        ' the new set by name.
        TalkDG.DataItemSetSelected = Nothing
        TalkDG.DataItemSetSelectedName = selected_name
        If Not Vallerix.BrileLin.Driver.DataItemSet.DataItemSets.ContainsKey("New...") Then
            Dim sel_dis As New Vallerix.BrileLin.Driver.DataItemSet("New...")
        End If
    End Sub
    ''' <summary>
    ''' Relays out the controls on every value change, whether made in code or by the user.
    ''' </summary>
    Private Sub cbPlotType_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbPlotType.SelectedValueChanged
        cbPlotType_Select()
    End Sub
    ''' <summary>
    ''' Only a user's choice is written back to the selected set's PlotType; changes made in code do
    ''' not raise this event.
    ''' </summary>
    Private Sub cbPlotType_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbPlotType.SelectionChangeCommitted
        If cbPlotType.SelectedIndex > -1 Then
            Dim dis As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
            If Not dis Is Nothing Then
                dis.PlotType = cbPlotType.SelectedIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the fields that belong to each plot type index. 0 enables time and samples; 1 enables
    ''' samples and sample rate; 2 relabels the time field as polling time; 3 enables sample rate
    ''' and shows the start and stop condition boxes with their labels. Index -1 is reset to 0,
    ''' which re-raises SelectedValueChanged and lays out case 0.
    ''' </summary>
    Private Sub cbPlotType_Select()
        If (cbPlotType.SelectedIndex > -1) = False Then
            cbPlotType.SelectedIndex = 0
            Exit Sub
        End If
        Select Case cbPlotType.SelectedIndex
            Case 0
                lTime.Text = "Plot Time [ms]"
                tbTime.Enabled = True
                tbSamples.Enabled = True
                tbSampleRate.Enabled = False
                tbStartCondition.Visible = False
                tbStopCondition.Visible = False
                Label1.Visible = False
                Label2.Visible = False
            Case 1
                lTime.Text = "Plot Time [ms]"
                tbTime.Enabled = False
                tbSamples.Enabled = True
                tbSampleRate.Enabled = True
                tbStartCondition.Visible = False
                tbStopCondition.Visible = False
                Label1.Visible = False
                Label2.Visible = False
            Case 2
                lTime.Text = "Polling Time [ms]"
                tbTime.Enabled = True
                tbSamples.Enabled = True
                tbSampleRate.Enabled = False
                tbStartCondition.Visible = False
                tbStopCondition.Visible = False
                Label1.Visible = False
                Label2.Visible = False
            Case 3
                lTime.Text = "Plot Time [ms]"
                tbTime.Enabled = False
                tbSamples.Enabled = False
                tbSampleRate.Enabled = True
                tbStartCondition.Visible = True
                tbStopCondition.Visible = True
                Label1.Visible = True
                Label2.Visible = True
        End Select
    End Sub

    'DataGatheringStatus Events
    Private Delegate Sub tps_StateChangedDelegate(ByVal sender As Object, ByVal e As EventArgs)
    Private _tps_StateChangedDelegate As New tps_StateChangedDelegate(AddressOf tps_StateChanged)
    ''' <summary>
    ''' Editing groups are usable only while gathering is IDLE. In any other state the source lists
    ''' and the editor are locked, so a running gather cannot be changed.
    ''' </summary>
    Private Sub tps_StateChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.InvokeRequired Then
            Me.BeginInvoke(_tps_StateChangedDelegate, New Object() {sender, e})
        Else
            If tps.State = DataGatheringStates.IDLE Then
                gbPlotSources.Enabled = True
                gbSources.Enabled = True
                gbSourceEdition.Enabled = True
            Else
                gbPlotSources.Enabled = False
                gbSources.Enabled = False
                gbSourceEdition.Enabled = False
            End If
        End If
    End Sub
    Private Delegate Sub tps_StartGatherDelegate()
    Private _tps_StartGatherDelegate As New tps_StartGatherDelegate(AddressOf tps_StartGather)
    ''' <summary>
    ''' ToolBoxPlotStatus calls this through GatherStartCallBack. The call is moved to the UI
    ''' thread, and gathering then starts with DataGathering_GatherDataCallBack as the receiver of
    ''' each data delivery.
    ''' </summary>
    Private Sub tps_StartGather()
        If InvokeRequired Then
            BeginInvoke(_tps_StartGatherDelegate)
        Else
            TalkDG.Gather(New DataGathering.GatheredDataDelegate(AddressOf DataGathering_GatherDataCallBack))
        End If
    End Sub
    ''' <summary>
    ''' Val reads the leading numeric part of the text: "" gives 0 and "12abc" gives 12. Every
    ''' keystroke therefore updates the selected set's time.
    ''' </summary>
    Private Sub tbTime_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbTime.TextChanged
        Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
        If Not di_selected Is Nothing Then
            di_selected.Time = Val(tbTime.Text)
        End If
    End Sub
    Private Sub tbSamples_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSamples.TextChanged
        Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
        If Not di_selected Is Nothing Then
            ' CInt rounds the parsed value half to even. Example: "2.5" gives 2 and "3.5" gives 4.
            di_selected.Samples = CInt(Val(tbSamples.Text))
        End If
    End Sub
    Private Sub tbSampleRate_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSampleRate.TextChanged
        Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
        If Not di_selected Is Nothing Then
            ' Parsed with Val like the time box, so "" sets the sample rate to 0.
            di_selected.SampleRate = Val(tbSampleRate.Text)
        End If
    End Sub
    Private Sub tbStartCondition_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbStartCondition.TextChanged
        Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
        If Not di_selected Is Nothing Then
            ' The condition texts are stored exactly as typed, with no parsing.
            di_selected.Start_Condition = tbStartCondition.Text
        End If
    End Sub
    Private Sub tbStopCondition_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbStopCondition.TextChanged
        Dim di_selected As Vallerix.BrileLin.Driver.DataItemSet = TalkDG.DataItemSetSelected
        If Not di_selected Is Nothing Then
            di_selected.Stop_Condition = tbStopCondition.Text
        End If
    End Sub
#End Region
End Class
