' Hosts a configuration wizard whose pages are found by reflection in this assembly and shown one
' at a time in a panel, driven by a navigation bar, a tree and an axis selector. Every page lives
' in wContents by integer key, while wPointers holds the sorted keys of the pages currently
' visible and pointer indexes into it, so Back, Next and Finish follow ascending key order.
' Visibility depends on condition variables whose values are read from the controller when the
' form loads or communication opens, and are updated by page events. Other page events open one
' chart window per category or are passed on to the base service dispatchers. Closing by the user
' only hides the form, saving its normal-state placement and unloading the current page.
Imports System.Reflection
Imports Vallerix.Cmm.Driver.Devices

Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Toolbox.Chart
Imports Vallerix.Cmm.Support.Toolbox.PropertyViewer
Imports Vallerix.BrileLin.Driver

Public Class Wizzard
    Inherits ServiceUI

    Public Const CONFIG_FILE_NAME = "Vallerix.Cmm.Support.Config.ini"
    ''' <summary>
    ''' Used as the message box title prefix in SetControllerState.
    ''' </summary>
    Public Shared source As String = Assembly.GetExecutingAssembly.GetName.Name
    Public Shared version As String = Assembly.GetExecutingAssembly.GetName.Version.ToString
    ''' <summary>
    ''' Offset for trace event ids: +1 when a page is created, +2 when creating one fails, +29 when
    ''' the firmware is not running.
    ''' </summary>
    Public Shared baseId As Integer = 10000


    ''' <summary>
    ''' Index into wPointers of the shown page, or -1 when none is shown or the shown page is
    ''' hidden.
    ''' </summary>
    Private pointer As Integer
    Private wActual As IWizzardContent
    ''' <summary>
    ''' Keys of the visible pages. Load fills it with every created page in type order, and
    ''' SetVisibleContent then rebuilds it with only visible keys, sorted.
    ''' </summary>
    Private wPointers As ArrayList = New ArrayList()
    ''' <summary>
    ''' Every created page by its key, visible or not. A second page with an existing key makes Add
    ''' throw inside Load's Try, so it is traced and left out.
    ''' </summary>
    Public wContents As New Dictionary(Of Integer, IWizzardContent)
    ''' <summary>
    ''' Upper-case variable names mapped to the controller's last reply with carriage returns
    ''' removed; a name holds "" until its value is read.
    ''' </summary>
    Private wConditionVariables As New Dictionary(Of String, String)
    ''' <summary>
    ''' One chart window per data category, reused for later data of that category.
    ''' </summary>
    Private mToolBoxCharts As New Dictionary(Of String, ToolBoxChart)
    ''' <summary>
    ''' Advanced-user flag last passed to Service_OnAdvancedUser; False until then.
    ''' </summary>
    Private _usr_flag As Boolean

    ''' <summary>
    ''' When True, closing the form first asks whether to return to the wizard.
    ''' </summary>
    Public Shared FW_SaveRequired As Boolean = False

    Public Enum WizzardKeys As Integer
        WIZZKEY_START               'ist nur der Einstiegspoint in den Assistenten
        WIZZKEY_FIRMWARE
        WIZZKEY_GENERAL_OPTIONS
        WIZZKEY_DRIVER_SETTINGS
        WIZZKEY_AXIS_SETTINGS
        WIZZKEY_MOVE_SETTINGS
        WIZZKEY_TACHO_MOTOR_CHECK

        WIZZKEY_MOTOR_OPEN_LOOP
        WIZZKEY_MOTOR_OPEN_LOOP_2040
        WIZZKEY_BLDC_COMMUTATION
        WIZZKEY_MOTOR_CURRENT_LOOP
        WIZZKEY_MOTOR_VELOCITY_LOOP
        WIZZKEY_MOTOR_POSITION_LOOP
        WIZZKEY_MOTOR_CURRENT_LIMITS

        WIZZKEY_EMERGENCY_IO
        WIZZKEY_EMERGENCY_IO_2040
        WIZZKEY_OPTIONAL_IO
        WIZZKEY_ENCODER_IO
        WIZZKEY_OPTO_IF_IO
        WIZZKEY_8_IN_8_OUT_IO

        WIZZKEY_PROBE
        WIZZKEY_HARDWARE_LIMITS
        WIZZKEY_JOYSTICK
        WIZZKEY_HOME_SETTINGS
        WIZZKEY_HOME_MOVE
        WIZZKEY_PHS
        WIZZKEY_MILLING
        WIZZKEY_ROTARY_TABLE
        WIZZKEY_SOFTWARE_LIMITS
        WIZZKEY_TWIN_DRIVE_PROBE

        WIZZKEY_FINISH
    End Enum

    ''' <summary>
    ''' Kept only while the window state is Normal, so the saved placement is never that of a
    ''' maximized or minimized window.
    ''' </summary>
    Private pWizzardLocation As System.Drawing.Point
    Private pWizzardSize As System.Drawing.Size

    Private Const helpFile As String = "Vallerix.Cmm.Support.Help.chm"
    ''' <summary>
    ''' Visual Basic strings have no escape sequences, so each "\\" places two backslash characters
    ''' in the path.
    ''' </summary>
    Private helpFilePath As String = My.Application.Info.DirectoryPath & "\\Help\\" & helpFile

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The toolbar button, the menu item (shortcut F5) and the settings menu item all take
        ' their text from Service_Name.
        tsb.Image = My.Resources.ControllerSettingsWizzard
        tsb.ImageTransparentColor = Color.Silver
        tsb.Name = "tsbWizzard"
        tsb.Size = New System.Drawing.Size(23, 22)
        tsb.ToolTipText = Service_Name

        tsmi.Image = My.Resources.ControllerSettingsWizzard
        tsmi.ImageTransparentColor = Color.Silver
        tsmi.Name = "tsmiWizzard"
        tsmi.ShortcutKeyDisplayString = ""
        tsmi.ShortcutKeys = Keys.F5
        tsmi.Size = New System.Drawing.Size(157, 22)
        tsmi.Text = Service_Name

        tsmiSettings.Name = "tsmiSettingsWizzard"
        tsmiSettings.Size = New System.Drawing.Size(150, 22)
        tsmiSettings.Text = Service_Name & " ..."


        ' Add any initialization after the InitializeComponent() call.

    End Sub 'New

    ''' <summary>
    ''' The order matters: placement is restored, pages are created and wired, condition variable
    ''' names are collected, their values are read, and only then is the visible list built, since
    ''' IsVisible reads those values.
    ''' </summary>
    Private Sub Wizzard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Location = ServiceSettings.Default.WizzardLocation
        Me.Size = ServiceSettings.Default.WizzardSize
        Me.WindowState = ServiceSettings.Default.WizzardWindowState

        'Search for Content Classes
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        Dim contentType As Type
        For Each contentType In asm.GetTypes()
            ' Only types whose direct base is WizzContent are taken; a class deriving from such a
            ' page is skipped. Activator needs a public parameterless constructor, and any failure
            ' is traced as a warning.
            If contentType.BaseType Is GetType(WizzContent) Then
                Try
                    Dim content As IWizzardContent = Activator.CreateInstance(contentType)
                    wContents.Add(content.Key, content)
                    wPointers.Add(content.Key)
                    Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Information, baseId + 1, content.Title & " Wizard created")
                Catch ex As System.Exception
                    Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Warning, baseId + 2, ex)
                End Try
            End If
        Next

        Dim s As String

        For Each content As IWizzardContent In wContents.Values

            AddHandler content.DataGenerated, AddressOf WizzardContent_DataGenerated
            AddHandler content.VisibleConditionVariableValueChanged, AddressOf WizzardContent_VisibleConditionVariableValueChanged
            AddHandler content.DownloadFile, AddressOf WizzardContent_DownloadFile
            AddHandler content.ExclusiveBlockBegin, AddressOf WizzardContent_ExclusiveBlockBegin
            AddHandler content.ExclusiveBlockEnd, AddressOf WizzardContent_ExclusiveBlockEnd

            Dim variables As String() = content.GetVisibleConditionVariableNames
            If variables IsNot Nothing Then
                For Each variable As String In variables
                    ' Names are upper-cased so pages naming the same variable in different case
                    ' share one entry.
                    s = UCase(variable)
                    If Not wConditionVariables.ContainsKey(s) Then wConditionVariables.Add(s, "")
                Next
            End If
        Next

        RefreshConditionVariables()
        SetVisibleContent(_usr_flag)
    End Sub

    Private Sub Wizzard_LocationChanged(sender As Object, e As EventArgs) Handles MyBase.LocationChanged
        If Me.WindowState = FormWindowState.Normal Then
            pWizzardLocation = Me.Location
        End If
    End Sub

    Private Sub Wizzard_SizeChanged(sender As Object, e As EventArgs) Handles MyBase.SizeChanged
        If Me.WindowState = FormWindowState.Normal Then
            pWizzardSize = Me.Size
        End If
    End Sub

    Private Sub Wizzard_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' Answering Yes cancels the close and returns before placement is saved or the page is
        ' unloaded.
        If FW_SaveRequired Then

            Dim result = MessageBox.Show("You have downloaded a FW/WPDAT to the controller but did not save it. To avoid that all changes will be lost after restarting the controller please save the FW/WPDAT!" & vbCrLf & _
                                         "Do you want to return to the Wizard?", "Warning", MessageBoxButtons.YesNo)
            If result = Windows.Forms.DialogResult.Yes Then
                e.Cancel = True
                Return
            End If
        End If

        ' A user close is cancelled and the form hidden, so this instance and its pages stay alive
        ' for reuse; other close reasons go on closing.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
        ServiceSettings.Default.WizzardWindowState = Me.WindowState()
        ServiceSettings.Default.WizzardSize = pWizzardSize
        ServiceSettings.Default.WizzardLocation = pWizzardLocation
        ' Key -1 unloads the current page with True and clears the panel. It loads nothing unless
        ' a page uses -1 as its key.
        SetContent(-1)
    End Sub

    ''' <summary>
    ''' Unloads the current page, then shows the page for key if one exists, and updates Back and
    ''' Finish. It always returns True.
    ''' </summary>
    Public Function SetContent(ByVal key As Integer) As Boolean
        If wActual IsNot Nothing Then

            ' While Unload runs, communication events it raises do not reach this form's handlers,
            ' one of which calls SetContent again. The handlers are added back afterwards so the
            ' count attached by Service_OnLoad stays one.
            RemoveHandler TalkCmc.CommunicationOpened, AddressOf talkCmc_CommunicationOpened
            RemoveHandler TalkCmc.CommunicationClosed, AddressOf talkCmc_CommunicationClosed
            wActual.Unload(IIf(key < 0, True, False))
            AddHandler TalkCmc.CommunicationOpened, AddressOf talkCmc_CommunicationOpened
            AddHandler TalkCmc.CommunicationClosed, AddressOf talkCmc_CommunicationClosed
        End If
        wPanelContent.Controls.Clear()
        Me.Text = Service_Name
        pointer = -1
        If wContents.ContainsKey(key) Then
            If Not TalkCmc.SoftwareVersion = 0 Then
                SetControllerState()
            End If
            wActual = wContents.Item(key)
            ' wActual is set from wContents even for a hidden page, in which case IndexOf gives -1
            ' and pointer stays -1.
            pointer = wPointers.IndexOf(key)
            ' The axis selector is set up and the current axis passed to the page before it is
            ' added and loaded, so Load already knows the selected axis.
            wAxisSelection.Needed = wActual.IsMotorSelectionNeeded()
            wAxisSelection.VisibleAxisTypes = wActual.VisibleAxisType
            wAxisSelection.CombMainAxisNeeded = wActual.CombMainAxisNeeded()
            wActual.MotorSelected(wAxisSelection.SelectedAxis)
            wNavigationBar.ModeControlsNeeded = wActual.IsModeControlsNeeded()
            wPanelContent.Controls.Add(wActual)
            Me.Text = Service_Name & " - [" & wActual.Title & "]"
            wTree.SetNode(wActual.Key)
            wActual.Load()
        End If
        ' Back is enabled only when pointer > 0. With three visible pages, pointer 2 sets Finish
        ' True and pointer 1 sets it False; pointer -1 always gives False.
        wNavigationBar.cmdBack.Enabled = False
        If pointer > 0 Then wNavigationBar.cmdBack.Enabled = True

        If pointer < wPointers.Count - 1 Or pointer < 0 Then
            wNavigationBar.Finish = False
        Else
            wNavigationBar.Finish = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' Always returns True. A running controller outside mode 0 prompts to switch to Emergency, and
    ''' a firmware not running is reported and traced.
    ''' </summary>
    Private Function SetControllerState() As Boolean
        'Set Controller to emergency if Software is running
        If Wizzard.TalkCmc.SoftwareRunning Then
            Dim result As MsgBoxResult
            Dim mode = Wizzard.TalkCmc.Mode
            If Not mode = 0 Then 'Wenn der Controller im Emergency ist, dann kann es direkt weitergehen ...
                result = MsgBox("The controller is in " & Wizzard.TalkCmc.GetModeName(mode) & ", do you want to change to Emergency?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Wizzard.source & "-Wizard")
                If result = MsgBoxResult.Yes Then
                    Wizzard.TalkCmc.Mode() = CmcModes.Emergency
                End If
            End If
        Else
            MsgBox("The controller firmware application is not running", MsgBoxStyle.Exclamation, Wizzard.source & "-Wizard")
            Vallerix.Diagnostics.Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Warning, baseId + 29, "The controller firmware application is not running")
        End If
        Return True
    End Function

    Private Sub wPanelContent_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles wPanelContent.ControlAdded
        ' Each page added to the panel fills it.
        e.Control.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Hides the form without calling SetContent, so wActual and the panel keep the current page.
    ''' </summary>
    Private Sub wNavigationBar_CloseClick() Handles wNavigationBar.CloseClick
        If wActual IsNot Nothing Then wActual.Unload(False)
        Me.Hide()
    End Sub

    Private Sub wNavigationBar_GoBack() Handles wNavigationBar.GoBack
        If pointer - 1 > wPointers.Count - 1 Then
            SetContent(wPointers.Item(wPointers.Count - 1))
            ' After SetContent, pointer refers to the page just shown, so the tree is set to that
            ' page.
            wTree.SetNode(wPointers.Item(pointer))
        Else
            ' Back is only enabled when pointer > 0, so pointer - 1 is a valid index here.
            SetContent(wPointers.Item(pointer - 1))
            wTree.SetNode(wPointers.Item(pointer))
        End If
    End Sub

    Private Sub wNavigationBar_GoNext() Handles wNavigationBar.GoNext
        ' On the last visible page Next ends the wizard. With pages [2, 5, 9] and pointer 2, the
        ' page is unloaded and the form hidden.
        If pointer + 1 > wPointers.Count - 1 Then
            If wActual IsNot Nothing Then wActual.Unload(False)
            Me.Hide()
        Else
            SetContent(wPointers.Item(pointer + 1))
            wTree.SetNode(wPointers.Item(pointer))
        End If
    End Sub

    Private Sub wTree_NodeSelected(ByVal key As String) Handles wTree.NodeSelected
        ' Visual Basic converts the string key to the Integer parameter; a non-numeric key throws.
        SetContent(key)
    End Sub

    Private Sub wAxisSelection_AxisSelected(ByVal axis As Vallerix.Cmm.Driver.Devices.CmcAxes) Handles wAxisSelection.MotorSelected
        If wActual IsNot Nothing Then
            ' The page gets the new axis first, because whether it needs mode controls can depend
            ' on it.
            wActual.MotorSelected(axis)
            wNavigationBar.ModeControlsNeeded = wActual.IsModeControlsNeeded
        End If
    End Sub

    Private Sub wAxisSelection_AxisSelecting() Handles wAxisSelection.MotorSelecting
        If wActual IsNot Nothing Then wActual.MotorSelecting()
    End Sub

    ''' <summary>
    ''' Shows the generated series in the chart window for category, creating it on first use, and
    ''' restores and raises it.
    ''' </summary>
    Private Sub WizzardContent_DataGenerated(sender As IWizzardContent, category As String, subCategory As String, serieslist As List(Of LineChartSeries), plot_name As String)
        Dim src As ToolBoxChart
        If mToolBoxCharts.ContainsKey(category) Then
            src = mToolBoxCharts.Item(category)
            src.SetData(category, subCategory, serieslist, plot_name)
        Else
            ' 030's PlotTypes has no PRIO (priority) type: every set it gathers is sampled, so FFT stays available.
            src = New ToolBoxChart(True)
            ' The chart window shares the wizard's MDI parent.
            src.MdiParent = MdiParent
            src.SetData(category, subCategory, serieslist, plot_name)
            mToolBoxCharts.Add(category, src)
            ' The close handler removes the entry by the window's Text, so it goes only if that
            ' Text equals the category key.
            AddHandler src.FormClosed, AddressOf DataChart_FormClosed
        End If
        src.Show()
        If src.WindowState = FormWindowState.Minimized Then src.WindowState = FormWindowState.Normal
        src.BringToFront()
    End Sub

    Private Sub WizzardContent_DownloadFile(sender As IWizzardContent, ByRef e As DownloadFileEventArgs)
        ' Passes the event on with this form as sender; e is ByRef, so changes made by handlers
        ' reach the page.
        Dispatch_DownloadFile(Me, e)
    End Sub

    ''' <summary>
    ''' Rebuilds the visible page list and tree. pointer is looked up again from the shown page's key,
    ''' so it keeps referring to that page, or becomes -1 if that page is now hidden.
    ''' </summary>
    Private Sub SetVisibleContent(usr_flag As Boolean)
        ' Visible pages get a tree node and hidden ones lose theirs; each page also receives
        ' usr_flag.
        wPointers.Clear()
        For Each content As IWizzardContent In wContents.Values
            If content.IsVisible(wConditionVariables) Then
                wPointers.Add(content.Key)
                wTree.AddNode(content.Key, content.Title)
            Else
                wTree.RemoveNode(content.Key)
            End If
            content.Service_AdvancedUser(usr_flag)
        Next
        ' Sorting makes navigation follow key order rather than type order: visible keys 5, 2, 9
        ' become [2, 5, 9].
        wPointers.Sort()
        ' Only a page still in the panel updates pointer; after SetContent(-1) the panel is empty
        ' and pointer stays -1.
        If wActual IsNot Nothing AndAlso wPanelContent.Controls.Contains(wActual) Then
            pointer = wPointers.IndexOf(wActual.Key)
            wNavigationBar.cmdBack.Enabled = pointer > 0
        End If
        If pointer >= 0 And pointer < wPointers.Count Then wTree.SetNode(wPointers.Item(pointer))

        ' With no visible pages pointer -1 is not below -1, so Finish is True; with pages present,
        ' pointer -1 gives False.
        If pointer < wPointers.Count - 1 Then
            wNavigationBar.Finish = False
        Else
            wNavigationBar.Finish = True
        End If
    End Sub

    ''' <summary>
    ''' Sends each variable name to the controller as a command and stores the reply without
    ''' carriage returns. Values are written in a second pass because changing a dictionary while
    ''' enumerating its keys can throw.
    ''' </summary>
    Private Sub RefreshConditionVariables()
        Dim tmp As String
        Dim values As New Dictionary(Of String, String)
        For Each variable In wConditionVariables.Keys
            tmp = TalkCmc.Controller.Send(variable)
            tmp = tmp.Replace(vbCr, "")
            values.Add(variable, tmp)
        Next
        For Each variable In values.Keys
            wConditionVariables.Item(variable) = values.Item(variable)
        Next
    End Sub

    Private Sub WizzardContent_VisibleConditionVariableValueChanged(sender As IWizzardContent, variable As String, value As String)
        Dim s As String
        s = UCase(variable)
        ' Names not collected from the pages, or any name after communication closed, are ignored.
        If wConditionVariables.ContainsKey(s) Then
            ' Carriage returns are removed before comparing, so "1" followed by a carriage return
            ' equals the stored "1" and causes no rebuild.
            value = value.Replace(vbCr, "")
            If Not wConditionVariables.Item(s) = value Then
                wConditionVariables.Item(s) = value
                SetVisibleContent(_usr_flag)
            End If
        End If
    End Sub

    Private Sub DataChart_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' The cast below needs sender to be a ToolBoxChart.
        If sender.GetType Is GetType(ToolBoxChart) Then
            Dim src As ToolBoxChart = sender
            If mToolBoxCharts.ContainsKey(src.Text) Then mToolBoxCharts.Remove(src.Text)
        End If
    End Sub

    ''' <summary>
    ''' Passes the event on first, then disables navigation, axis selection and the tree so the user
    ''' cannot switch pages during the block. Refresh repaints the disabled controls at once.
    ''' </summary>
    Private Sub WizzardContent_ExclusiveBlockBegin(sender As IWizzardContent, ByRef e As System.EventArgs)
        Dispatch_ExclusiveBlockBegin(Me, e)
        wNavigationBar.Enabled = False
        wAxisSelection.Enabled = False
        wTree.Enabled = False
        Me.Refresh()
    End Sub

    Private Sub WizzardContent_ExclusiveBlockEnd(sender As IWizzardContent, ByRef e As System.EventArgs)
        ' Reverses ExclusiveBlockBegin and enables all three controls regardless of their earlier
        ' state.
        Dispatch_ExclusiveBlockEnd(Me, e)
        wNavigationBar.Enabled = True
        wAxisSelection.Enabled = True
        wTree.Enabled = True
        Me.Refresh()
    End Sub

    Protected Overrides Sub Service_TsmiSettingsOnClick(sender As Object, e As System.EventArgs)
        ' The settings menu opens the running property viewer on ServiceSettings.Default,
        ' restoring it if minimized.
        Dim propertyViewer As ToolBoxPropertyViewer = CType(Service_GetRunningService(GetType(ToolBoxPropertyViewer)), ToolBoxPropertyViewer)
        propertyViewer.Show()
        If propertyViewer.WindowState = FormWindowState.Minimized Then propertyViewer.WindowState = FormWindowState.Normal
        propertyViewer.SelectedObject = ServiceSettings.Default
    End Sub

    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Wizard"
        End Get
    End Property

    Public Overrides Sub Service_OnDispatchThread()
        ' Each dispatch tick is forwarded to the shown page and the navigation bar.
        If wActual IsNot Nothing Then wActual.Dispatch_Thread()
        If wNavigationBar IsNot Nothing Then wNavigationBar.Dispatch_Thread()
    End Sub

    Protected Overrides Sub Service_TsmiOnClick(sender As Object, e As EventArgs)
        MyBase.Service_TsmiOnClick(sender, e)
        ' Opening the wizard from its menu item or F5 always starts at the WizzardStart page.
        SetContent(WizzardStart.ClassKey)
    End Sub

    Protected Overrides Sub Service_OnLoad()
        ' These handlers stay attached for the service's lifetime, apart from the short detach
        ' around Unload in SetContent.
        AddHandler TalkCmc.CommunicationOpened, AddressOf talkCmc_CommunicationOpened
        AddHandler TalkCmc.CommunicationClosed, AddressOf talkCmc_CommunicationClosed
    End Sub

    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return ServiceSettings.Default.DispatchThreadTime
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property

    Protected Overrides Sub Service_OnAdvancedUser(flag As Boolean)
        ' The flag is pushed to every page now, and SetVisibleContent passes it again when the
        ' visible list changes.
        MyBase.Service_OnAdvancedUser(flag)
        _usr_flag = flag
        For Each content In wContents.Values
            content.Service_AdvancedUser(_usr_flag)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds everything that depends on the controller: names are collected again because
    ''' CommunicationClosed cleared them, IO items are refreshed, values are read, and the visible
    ''' list is rebuilt.
    ''' </summary>
    Private Sub talkCmc_CommunicationOpened(sender As Cmc, e As Vallerix.Services.CommunicationOpenedEventArgs)
        Dim variables As String()
        Dim s As String

        For Each content As IWizzardContent In wContents.Values
            variables = content.GetVisibleConditionVariableNames
            If variables IsNot Nothing Then
                For Each variable As String In variables
                    s = UCase(variable)
                    If Not wConditionVariables.ContainsKey(s) Then
                        wConditionVariables.Add(s, "")
                    End If
                Next
            End If
            content.RefreshIOItems()
        Next

        RefreshConditionVariables()
        ' The controller's AdvancedUser flag is used here, not _usr_flag.
        SetVisibleContent(TalkCmc.AdvancedUser)
        ' The shown page is reloaded through SetContent, which unloads and loads it again; nothing
        ' happens when pointer is -1.
        If pointer >= 0 And pointer < wPointers.Count Then SetContent(wPointers.Item(pointer))
    End Sub

    Private Sub talkCmc_CommunicationClosed(sender As Cmc, e As EventArgs)
        ' With the dictionary empty, value-change events are ignored until communication opens
        ' again. The visible list is not rebuilt here and keeps its pages.
        wConditionVariables.Clear()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        ' Opens the help file's keyword index at the given keyword.
        Help.ShowHelp(Me, helpFilePath, HelpNavigator.KeywordIndex, "CMM Tuning Wizard")
    End Sub
End Class
