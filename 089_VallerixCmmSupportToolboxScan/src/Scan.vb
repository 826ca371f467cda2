' Hosts a wizard made of pages that are found by reflection at load and stored by integer key,
' showing one page at a time in a panel with a tree and Back/Next navigation. At load, and again
' each time controller communication opens, the form collects the condition variable names from
' every page, reads their values from the controller, and then rebuilds the sorted list of visible
' page keys. SetContent unloads the current page, shows the new one and updates the navigation
' buttons from the shared pointer, which is the index of the shown page in that key list. Page
' events feed back into this flow: a changed condition value recomputes visibility, generated data
' opens or reuses one chart per category, and an exclusive block locks the navigation controls
' until it ends.
Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Server.Devices
Imports Vallerix.Cmm.Support.Toolbox.Chart
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Wizzard
Imports tr = Vallerix.Diagnostics.Trace

Public Class Scan
    Inherits ServiceUI

#Region " Constructors "
    ''' <summary>
    ''' source is the caption prefix for message boxes; version and baseId go to every trace call,
    ''' whose event ids are baseId plus an offset (10001, 10002, 10029).
    ''' </summary>
    Public Shared source As String = Reflection.Assembly.GetExecutingAssembly.GetName.Name
    Public Shared version As String = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    Public Shared baseId As Int32 = 10000

    ''' <summary>
    ''' Captions and tooltips come from Service_Name, which is "Scan", and the menu item opens the
    ''' service with F2.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        tsb.Image = My.Resources.Toolbox_Scan
        tsb.ImageTransparentColor = Color.Silver
        tsb.Name = "tsbScan"
        tsb.Size = New Size(23, 22)
        tsb.ToolTipText = Service_Name

        tsmi.Image = My.Resources.Toolbox_Scan
        tsmi.ImageTransparentColor = Color.Silver
        tsmi.Name = "tsmiScan"
        tsmi.ShortcutKeyDisplayString = ""
        tsmi.ShortcutKeys = Keys.F2
        tsmi.Size = New Size(157, 22)
        tsmi.Text = Service_Name

        tsmiSettings.Name = "tsmiSettingsScan"
        tsmiSettings.Size = New Size(150, 22)
        tsmiSettings.Text = Service_Name & " ..."
    End Sub

#End Region

#Region "Enums"
    Enum ScanKeys
        SCANKEY_ANALOG_PROBE = 1
        SCANKEY_PROBE = 2
        SCANKEY_SETUP = 3
        SCANKEY_TUNING = 4
    End Enum
#End Region

#Region " Form declarations "
    ''' <summary>
    ''' Index into wPointers of the page in the panel, or -1 when none is shown; it starts at 0
    ''' until the first SetContent or SetVisibleContent sets it.
    ''' </summary>
    Private pointer As Int32

    ''' <summary>
    ''' Last page passed to SetContent; a call with an unknown key clears the panel but leaves this
    ''' set, so it can refer to an unloaded page.
    ''' </summary>
    Private wActual As IWizzardContent
    ''' <summary>
    ''' Keys of the visible pages, sorted ascending by SetVisibleContent; Back and Next step through
    ''' this order.
    ''' </summary>
    Private wPointers As New ArrayList
    ''' <summary>
    ''' Every page created at load, by key; a duplicate key makes Add throw, and the catch traces
    ''' it, so that page is skipped.
    ''' </summary>
    Private wContents As New Dictionary(Of Int32, IWizzardContent)

    ''' <summary>
    ''' Condition variable names, upper-cased, mapped to the controller's last reply with carriage
    ''' returns removed; the value is "" until refreshed.
    ''' </summary>
    Private wConditionVariables As New Dictionary(Of String, String)

    ''' <summary>
    ''' One open chart per data category; closing a chart removes its entry.
    ''' </summary>
    Private mToolBoxCharts As New Dictionary(Of String, ToolBoxChart)

    Private _usr_flag As Boolean

    ''' <summary>
    ''' Bounds recorded only in the Normal window state, so saving them on close never stores
    ''' maximized or minimized bounds.
    ''' </summary>
    Private pWizzardLocation As Point
    Private pWizzardSize As Size

#End Region


#Region "Help File"

    Private Const helpFile As String = "Vallerix.Cmm.Support.Help.chm"
    ''' <summary>
    ''' Help file expected in a Help folder under the application directory.
    ''' </summary>
    Private helpFilePath As String = String.Format("{0}\\Help\\{1}", My.Application.Info.DirectoryPath, helpFile)

#End Region

#Region " Form loaded/closing "

    ''' <summary>
    ''' Bounds are restored from settings before the pages are built.
    ''' </summary>
    Private Sub Wizzard_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Location = ServiceSettings.Default.Location
        Me.Size = ServiceSettings.Default.Size
        Me.WindowState = ServiceSettings.Default.WindowState

        Dim a As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        For Each ITable As Type In a.GetTypes
            ' Only types whose direct base type is WizzContent are taken, and each needs a
            ' parameterless constructor; any failure is traced as a warning and the scan
            ' continues.
            If ITable.BaseType Is GetType(WizzContent) Then
                Try
                    Dim cont As IWizzardContent = CType(System.Activator.CreateInstance(ITable), IWizzardContent)
                    wContents.Add(cont.Key, cont)
                    wPointers.Add(cont.Key)
                    tr.TraceData(Me.GetType.FullName, version, TraceEventType.Information, baseId + 1, cont.Title & " scan created")
                Catch ex As Exception
                    tr.TraceData(Me.GetType.FullName, version, TraceEventType.Warning, baseId + 2, ex)
                End Try
            End If
        Next

        For Each cont As IWizzardContent In wContents.Values
            AddHandler cont.DataGenerated, AddressOf WizzardContent_DataGenerated
            AddHandler cont.VisibleConditionVariableValueChanged, AddressOf WizzardContent_VisibleConditionVariableValueChanged
            AddHandler cont.DownloadFile, AddressOf WizzardContent_DownloadFile
            AddHandler cont.ExclusiveBlockBegin, AddressOf WizzardContent_ExclusiveBlockBegin
            AddHandler cont.ExclusiveBlockEnd, AddressOf WizzardContent_ExclusiveBlockEnd

            ' Names are upper-cased, so "abc" and "ABC" share one entry, and a name used by
            ' several pages is stored once.
            Dim names() As String = cont.GetVisibleConditionVariableNames
            If names IsNot Nothing Then
                For Each name As String In names
                    Dim key As String = UCase(name)
                    If Not wConditionVariables.ContainsKey(key) Then
                        wConditionVariables.Add(key, "")
                    End If
                Next
            End If

        Next

        ' Values must be read before visibility is computed, because IsVisible tests pages against
        ' this dictionary.
        RefreshConditionVariables()
        SetVisibleContent(_usr_flag)
    End Sub

    Private Sub Wizzard_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LocationChanged
        If Me.WindowState = FormWindowState.Normal Then
            pWizzardLocation = Me.Location
        End If
    End Sub

    Private Sub Wizzard_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        If Me.WindowState = FormWindowState.Normal Then
            pWizzardSize = Me.Size
        End If
    End Sub

    ''' <summary>
    ''' A user close only hides the form so it can be reopened; other close reasons go ahead.
    ''' </summary>
    Private Sub Wizzard_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If

        ServiceSettings.Default.WindowState = Me.WindowState
        ServiceSettings.Default.Size = pWizzardSize
        ServiceSettings.Default.Location = pWizzardLocation

        ' A negative key unloads the current page with True and leaves the panel empty, unless a
        ' page uses -1 as its key.
        SetContent(-1)
    End Sub

#End Region

#Region " Content manipulation "
    ''' <summary>
    ''' Switches the panel to the page with the given key and always returns True.
    ''' </summary>
    Public Function SetContent(ByVal key As Int32) As Boolean

        If wActual IsNot Nothing Then
            ' The communication handlers are detached while the page unloads, so open or close
            ' events raised meanwhile do not reach this form; re-adding them afterwards keeps one
            ' attachment.
            RemoveHandler talkCmc.CommunicationOpened, AddressOf talkCmc_CommunicationOpened
            RemoveHandler talkCmc.CommunicationClosed, AddressOf talkCmc_CommunicationClosed

            wActual.Unload(IIf(key < 0, True, False))

            AddHandler talkCmc.CommunicationOpened, AddressOf talkCmc_CommunicationOpened
            AddHandler talkCmc.CommunicationClosed, AddressOf talkCmc_CommunicationClosed
        End If

        ' The panel, title and pointer are reset before the key is checked, so an unknown key ends
        ' with an empty page.
        wPanelContent.Controls.Clear()
        Me.Text = Service_Name
        pointer = -1

        If wContents.ContainsKey(key) Then
            ' Only warns when the firmware is not running; the page is still loaded.
            If talkCmc.SoftwareVersion <> 0 Then
                SetControllerState()
            End If

            wActual = wContents(key)

            ' A page that is hidden is not in wPointers, so pointer becomes -1.
            pointer = wPointers.IndexOf(key)

            ' The axis selector is set up and the page gets the current axis before it is added
            ' and loaded.
            wAxisSelection.Needed = wActual.IsMotorSelectionNeeded
            wAxisSelection.VisibleAxisTypes = wActual.VisibleAxisType
            wActual.MotorSelected(wAxisSelection.SelectedAxis)
            wPanelContent.Controls.Add(wActual)

            Me.Text = String.Format("{0} - [{1}]", Service_Name, wActual.Title)
            wTree.SetNode(wActual.Key)

            wActual.Load()
        End If
        ' Back is enabled only when the page is not the first. Finish is set when pointer is the
        ' last index: with 3 visible pages, pointer 2 gives Finish and pointer 1 gives Back
        ' without Finish. With no visible pages, -1 is not below -1, so Finish is set.
        wNavigationBar.cmdBack.Enabled = False
        If pointer > 0 Then
            wNavigationBar.cmdBack.Enabled = True
        End If
        If pointer < wPointers.Count - 1 Then
            wNavigationBar.Finish = False
        Else
            wNavigationBar.Finish = True
        End If

        Return True
    End Function

#Region " Mitteilungen und Meldungen "

    ''' <summary>
    ''' Only warns when the firmware is not running, and always returns True.
    ''' </summary>
    Private Function SetControllerState() As Boolean

        Dim AppState As Boolean = talkCmc.SoftwareRunning

        If AppState = True Then
        Else
            Dim msg As String = "The controller firmware application is not running"
            MsgBox(msg, MsgBoxStyle.Exclamation, source & "-Wizard")
            tr.TraceData(Me.GetType.FullName, version, TraceEventType.Warning, baseId + 29, msg)
        End If

        Return True
    End Function

#End Region
#End Region

#Region " Panel adaptions "
    ''' <summary>
    ''' Every control added to the panel, including each page, is docked to fill it.
    ''' </summary>
    Private Sub wPanelContent_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) Handles wPanelContent.ControlAdded
        e.Control.Dock = DockStyle.Fill
    End Sub
#End Region

#Region " Navigation Control "
    ''' <summary>
    ''' The page is unloaded with False and stays in wActual while the form is hidden.
    ''' </summary>
    Private Sub wNavigationBar_CloseClick() Handles wNavigationBar.CloseClick
        If wActual IsNot Nothing Then wActual.Unload(False)
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Relies on Back being enabled only when pointer is above 0. After SetContent, pointer holds
    ''' the new index, so the tree is set to the page just shown.
    ''' </summary>
    Private Sub wNavigationBar_GoBack() Handles wNavigationBar.GoBack
        SetContent(CInt(wPointers.Item(pointer - 1)))
        wTree.SetNode(CStr(wPointers.Item(pointer)))
    End Sub

    Private Sub wNavigationBar_GoNext() Handles wNavigationBar.GoNext
        ' On the last page, or past it, Next finishes by unloading and hiding; with pointer -1 it
        ' moves to index 0.
        If pointer + 1 > wPointers.Count - 1 Then
            If wActual IsNot Nothing Then wActual.Unload(False)
            Me.Hide()
        Else
            SetContent(CInt(wPointers.Item(pointer + 1)))
            wTree.SetNode(CStr(wPointers.Item(pointer)))
        End If
    End Sub

#End Region

#Region " Tree selection changed "
    ''' <summary>
    ''' Tree node keys are page keys held as strings.
    ''' </summary>
    Private Sub wTree_NodeSelected(ByVal key As String) Handles wTree.NodeSelected
        SetContent(CInt(key))
    End Sub

#End Region

#Region " Axis selection changed "

    Private Sub wAxisSelection_AxisSelected(ByVal axis As Vallerix.Cmm.Driver.Devices.CmcAxes) Handles wAxisSelection.MotorSelected
        If wActual IsNot Nothing Then
            wActual.MotorSelected(axis)
        End If
    End Sub

    Private Sub wAxisSelection_AxisSelecting() Handles wAxisSelection.MotorSelecting
        If wActual IsNot Nothing Then
            wActual.MotorSelecting()
        End If
    End Sub

#End Region

#Region " Chart data changed "

    ''' <summary>
    ''' Data from a page is routed to the chart for its category, and the chart is shown, restored
    ''' if minimized and brought to front.
    ''' </summary>
    Private Sub WizzardContent_DataGenerated(ByVal sender As IWizzardContent, ByVal category As String, ByVal subCategory As String, ByVal serieslist As List(Of LineChartSeries), ByVal plot_name As String)
        Dim chart As ToolBoxChart
        If mToolBoxCharts.ContainsKey(category) Then
            chart = mToolBoxCharts(category)
            chart.SetData(category, subCategory, serieslist, plot_name)
        Else
            ' The constructor flag is True unless the selected data item set plots in continuous
            ' mode; it is fixed when the chart is created.
            chart = New ToolBoxChart(talkDG.DataItemSetSelected.PlotType <> Vallerix.BrileLin.Driver.PlotTypes.CONTINUOUS_MODE)
            chart.MdiParent = Me.MdiParent
            chart.SetData(category, subCategory, serieslist, plot_name)
            mToolBoxCharts.Add(category, chart)
            ' Only new charts get the closed handler, so each chart is attached once.
            AddHandler chart.FormClosed, AddressOf DataChart_FormClosed
        End If

        chart.Show()
        If chart.WindowState = FormWindowState.Minimized Then
            chart.WindowState = FormWindowState.Normal
        End If
        chart.BringToFront()
    End Sub

#End Region

#Region " Download File "

    ''' <summary>
    ''' Forwarded to the base service dispatcher with this form as sender.
    ''' </summary>
    Private Sub WizzardContent_DownloadFile(ByVal sender As IWizzardContent, ByRef e As DownloadFileEventArgs)
        Dispatch_DownloadFile(Me, e)
    End Sub

#End Region

#Region " Condition variables and checks "

    ''' <summary>
    ''' Rebuilds wPointers from scratch: visible pages are added to the tree, hidden ones removed,
    ''' and every page gets the user flag. Sorting orders pages by key, not by discovery order:
    ''' visible keys 30, 10, 20 give 10, 20, 30.
    ''' </summary>
    Private Sub SetVisibleContent(ByVal usr_flag As Boolean)
        wPointers.Clear()
        For Each cont As IWizzardContent In wContents.Values
            If cont.IsVisible(wConditionVariables) Then
                wPointers.Add(cont.Key)
                wTree.AddNode(cont.Key, cont.Title)
            Else
                wTree.RemoveNode(cont.Key)
            End If
            cont.Service_AdvancedUser(usr_flag)
        Next

        wPointers.Sort()
        ' The pointer follows the shown page to its new index, or becomes -1 when that page is now
        ' hidden.
        If wActual IsNot Nothing AndAlso wPanelContent.Controls.Contains(wActual) Then
            pointer = wPointers.IndexOf(wActual.Key)
            wNavigationBar.cmdBack.Enabled = pointer > 0
        End If
        ' The tree is only pointed at a valid index, so -1 selects nothing.
        If pointer >= 0 And pointer < wPointers.Count Then
            wTree.SetNode(CStr(wPointers.Item(pointer)))
        End If
        If pointer < wPointers.Count - 1 Then
            wNavigationBar.Finish = False
        Else
            wNavigationBar.Finish = True
        End If
    End Sub

    ''' <summary>
    ''' Each variable name is sent to the controller as a command, and its reply is stored without
    ''' carriage returns; for example, "1" plus a carriage return becomes "1". Values are written in
    ''' a second pass because changing the dictionary while enumerating its Keys throws.
    ''' </summary>
    Private Sub RefreshConditionVariables()
        Dim newValues As New Dictionary(Of String, String)
        For Each variable As String In wConditionVariables.Keys
            Dim sVal As String = talkCmc.Controller.Send(variable)
            sVal = sVal.Replace(vbCr, "")
            newValues.Add(variable, sVal)
        Next
        For Each variable As String In newValues.Keys
            wConditionVariables(variable) = newValues(variable)
        Next
    End Sub

    Private Sub WizzardContent_VisibleConditionVariableValueChanged(ByVal sender As IWizzardContent, ByVal variable As String, ByVal value As String)
        ' Matched case-insensitively; variables no page declared are ignored, and visibility is
        ' recomputed only when the value actually changes.
        Dim key As String = UCase(variable)
        If wConditionVariables.ContainsKey(key) Then
            value = value.Replace(vbCr, "")

            If wConditionVariables(key) <> value Then
                wConditionVariables(key) = value
                SetVisibleContent(_usr_flag)
            End If
        End If
    End Sub

#End Region

#Region " Data charts closed "

    ' The data chart object has been closed
    Private Sub DataChart_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        ' The entry is found by the chart's Text, so it is removed only when that text equals the
        ' category it was stored under.
        If sender.GetType Is GetType(ToolBoxChart) Then
            Dim DataChart As ToolBoxChart = CType(sender, ToolBoxChart)
            If mToolBoxCharts.ContainsKey(DataChart.Text) Then
                mToolBoxCharts.Remove(DataChart.Text)
            End If
        End If
    End Sub

#End Region


#Region " Exclusive blocks "

    ''' <summary>
    ''' Navigation, axis selection and the tree are disabled so the page cannot be switched until
    ''' the block ends; Refresh repaints at once.
    ''' </summary>
    Private Sub WizzardContent_ExclusiveBlockBegin(ByVal sender As IWizzardContent, ByRef e As EventArgs)
        Dispatch_ExclusiveBlockBegin(Me, e)
        wNavigationBar.Enabled = False
        wAxisSelection.Enabled = False
        wTree.Enabled = False
        Me.Refresh()
    End Sub

    Private Sub WizzardContent_ExclusiveBlockEnd(ByVal sender As IWizzardContent, ByRef e As EventArgs)
        Dispatch_ExclusiveBlockEnd(Me, e)
        wNavigationBar.Enabled = True
        wAxisSelection.Enabled = True
        wTree.Enabled = True
        Me.Refresh()
    End Sub

#End Region

#Region " Service Overrides "

    Protected Overrides Sub Service_TsmiSettingsOnClick(sender As Object, e As EventArgs)
        ' Shows the property viewer on this service's settings, restoring it if minimized.
        Dim propertyViewer As PropertyViewer.ToolBoxPropertyViewer = CType(Service_GetRunningService(GetType(PropertyViewer.ToolBoxPropertyViewer)), PropertyViewer.ToolBoxPropertyViewer)
        propertyViewer.Show()
        If propertyViewer.WindowState = FormWindowState.Minimized Then
            propertyViewer.WindowState = FormWindowState.Normal
        End If
        propertyViewer.SelectedObject = ServiceSettings.Default
    End Sub

    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Scan"
        End Get
    End Property

    ''' <summary>
    ''' Only the page in wActual gets the dispatch thread tick.
    ''' </summary>
    Public Overrides Sub Service_OnDispatchThread()
        If wActual IsNot Nothing Then
            wActual.Dispatch_Thread()
        End If
    End Sub

    ''' <summary>
    ''' Opening the service always shows the ScanProbe page, then compares the controller's DPRAM
    ''' buffer flag with the fast queue flag.
    ''' </summary>
    Protected Overrides Sub Service_TsmiOnClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.Service_TsmiOnClick(sender, e)

        SetContent(ScanProbe.ClassKey)

        ' On a mismatch, OK sends control character A, sets the buffer flag to match, and restarts
        ' the server session; Cancel changes nothing.
        If talkCmc.DPRAMBufferEnabled And Not talkCmc.DprFastQueueGetEnabled Then
            Select Case MessageBox.Show("Controller seems to have DPRAM buffer enabled!" & vbNewLine & _
                                        "Do you want to use this setting?", "DPRAM Warning", MessageBoxButtons.OKCancel)
                Case MsgBoxResult.Ok
                    talkCmc.Controller.Send(Chr(Vallerix.BrileLin.Driver.CtrlChars.A))
                    talkCmc.DPRAMBufferEnabled = True
                    CmcServer.i_EndSession()
                    CmcServer.i_StartSession()
                Case MsgBoxResult.Cancel
            End Select
        ElseIf Not talkCmc.DPRAMBufferEnabled And talkCmc.DprFastQueueGetEnabled Then
            Select Case MessageBox.Show("Controller seems to have DPRAM buffer disabled!" & vbNewLine & _
                                        "Do you want to use this setting?", "DPRAM Warning", MessageBoxButtons.OKCancel)
                Case MsgBoxResult.Ok
                    talkCmc.Controller.Send(Chr(Vallerix.BrileLin.Driver.CtrlChars.A))
                    talkCmc.DPRAMBufferEnabled = False
                    CmcServer.i_EndSession()
                    CmcServer.i_StartSession()
                Case MsgBoxResult.Cancel
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Communication events are attached when the service loads; SetContent later detaches and
    ''' re-attaches them.
    ''' </summary>
    Protected Overrides Sub Service_OnLoad()
        AddHandler talkCmc.CommunicationOpened, AddressOf talkCmc_CommunicationOpened
        AddHandler talkCmc.CommunicationClosed, AddressOf talkCmc_CommunicationClosed
    End Sub

    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return ServiceSettings.Default.DispatchThreadTime
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 9
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property

    ''' <summary>
    ''' The flag is kept for later visibility rebuilds and pushed to every page, including hidden
    ''' ones.
    ''' </summary>
    Protected Overrides Sub Service_OnAdvancedUser(ByVal flag As Boolean)
        MyBase.Service_OnAdvancedUser(flag)
        _usr_flag = flag
        For Each cont As IWizzardContent In wContents.Values
            cont.Service_AdvancedUser(_usr_flag)
        Next
    End Sub

    ''' <summary>
    ''' Picks up condition variables of pages, which may be new since load, refreshes each page's IO
    ''' items and the variable values, and then rebuilds visibility using the controller's advanced
    ''' user flag.
    ''' </summary>
    Private Sub talkCmc_CommunicationOpened(ByVal sender As Cmc, ByVal e As Vallerix.Services.CommunicationOpenedEventArgs)
        For Each cont As IWizzardContent In wContents.Values
            Dim names() As String = cont.GetVisibleConditionVariableNames
            If names IsNot Nothing Then
                For Each name As String In names
                    Dim key As String = UCase(name)
                    If Not wConditionVariables.ContainsKey(key) Then
                        wConditionVariables.Add(key, "")
                    End If
                Next
            End If
            cont.RefreshIOItems()
        Next

        RefreshConditionVariables()
        SetVisibleContent(sender.AdvancedUser)

        ' Reloads the page at the current index so it starts against the new connection.
        If pointer >= 0 And pointer < wPointers.Count Then
            SetContent(CInt(wPointers.Item(pointer)))
        End If

        ' Below PMAC1 the form and all its toolbar and menu entries are hidden; otherwise they are
        ' shown again.
        If e.CpuType < Vallerix.BrileLin.Driver.PmacTypes.PMAC1 Then
            Me.Hide()
            tsb.Visible = False
            tsmi.Visible = False
            tsmiSettings.Visible = False
        Else
            tsb.Visible = True
            tsmi.Visible = True
            tsmiSettings.Visible = True
        End If
    End Sub

    Private Sub talkCmc_CommunicationClosed(ByVal sender As Cmc, e As EventArgs)
        ' Names are cleared too, so they are collected again from the pages when communication
        ' next opens.
        wConditionVariables.Clear()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHelp.Click

        ' Opens the help file's keyword index at "Unknown Scanning".
        Help.ShowHelp(Me, helpFilePath, HelpNavigator.KeywordIndex, "Unknown Scanning")

    End Sub

#End Region


End Class
