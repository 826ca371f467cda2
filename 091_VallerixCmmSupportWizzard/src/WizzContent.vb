Imports Vallerix.Cmm.Driver.Devices
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.BrileLin.Driver

Public Class WizzContent
    Implements IWizzardContent

    ''' <summary>
    ''' Set by MotorSelected to the selected motor; pAxis holds the same numeric value cast to an
    ''' axis.
    ''' </summary>
    Protected motor As CmcMotors
    Protected pAxis As CmcAxes
    ''' <summary>
    ''' Secondary axis of the selected motor, derived from pAxis in MotorSelected; NONE when the
    ''' motor has no such axis.
    ''' </summary>
    Protected vAxis As CmcAxes
    ''' twin_motor contains the other motor of a twin drive
    Protected twin_motor As CmcMotors
    ''' <summary>
    ''' Primary and secondary axes of the twin motor; both are NONE whenever twin_motor is NONE.
    ''' </summary>
    Protected twin_pAxis As CmcAxes
    Protected twin_vAxis As CmcAxes
    ''' <summary>
    ''' Coordinate system of the selected motor, used by KillAxes to build the abort command.
    ''' </summary>
    Protected cs As Integer
    ''' <summary>
    ''' Software version values cached by IsVisible; they stay zero until IsVisible has run or when
    ''' no controller service is found.
    ''' </summary>
    Protected swver As Double
    Protected swver_nios_major As Double
    Protected swver_nios_minor As Double
    Protected swver_nios_revision As Double
    ''' ... advanced user top parameter
    Protected advancedUser As Boolean
    ''' <summary>
    ''' Filled by talkDG_GatherDataCallBack with the last gathered data and its plot name.
    ''' </summary>
    Protected dataItems As DataItemSet
    Protected plot_name As String
    ''' <summary>
    ''' Cleared just before OnStart and set by talkDG_GatherAbort when a gather is aborted or a
    ''' motor error appears.
    ''' </summary>
    Protected cancel As Boolean
    ''' abort ... user has pressed an button to force end of action
    Protected abort As Boolean

    ''' <summary>
    ''' Shared by all instances, so the service lookups happen at most once per process unless a
    ''' lookup returns Nothing, in which case the next access tries again.
    ''' </summary>
    Private Shared _talkCmc As Cmc
    Private Shared _talkDG As DataGathering
    Private Shared _plot As Toolbox.Plot.ToolBoxPlot

    ''' <summary>
    ''' The constructor calls the overridable Is...Needed properties, so a derived page's overrides
    ''' run before that page's own constructor body and fields are set; they should return values
    ''' that do not depend on instance state.
    ''' </summary>
    Public Sub New()

        InitializeComponent()


        ' Each unneeded panel is removed, disposed and its field set to Nothing; the rest of the
        ' class tests these fields for Nothing instead of re-reading the Is...Needed properties.
        If (Not IsBrakeSelectionNeeded) Then
            GroupBoxTitle.Controls.Remove(wbs)
            wbs.Dispose()
            wbs = Nothing
        End If

        If (Not IsMoveCommonSettingsNeeded) Then
            GroupBoxTitle.Controls.Remove(wmcs)
            wmcs.Dispose()
            wmcs = Nothing
        End If

        If (Not IsMotorStatusNeeded) Then
            GroupBoxTitle.Controls.Remove(gbMotorStatus)
            gbMotorStatus.Dispose()
            gbMotorStatus = Nothing
        End If

        ' The click handlers are attached only when the controls are kept, because the Else branch
        ' disposes them.
        If (IsMotorControlsNeeded) Then
            AddHandler cbEnable.Click, AddressOf cbEnable_CheckedChanged
            AddHandler ButtonKill.Click, AddressOf ButtonKill_Click
            AddHandler ButtonStart.Click, AddressOf ButtonStart_Click
        Else
            GroupBoxTitle.Controls.Remove(cbEnable)
            cbEnable.Dispose()
            cbEnable = Nothing

            GroupBoxTitle.Controls.Remove(ButtonKill)
            ButtonKill.Dispose()
            ButtonKill = Nothing

            GroupBoxTitle.Controls.Remove(ButtonStart)
            ButtonStart.Dispose()
            ButtonStart = Nothing

            GroupBoxTitle.Controls.Remove(gbMotorControls)
            gbMotorControls.Dispose()
            gbMotorControls = Nothing
        End If

        ' The twin checkbox handler is attached only when the twin panel survives;
        ' TwinDriveEnable_Click depends on wtd being present.
        If (IsTwinDriveNeeded) Then
            AddHandler wtd.cbTwinDriveEnable.Click, AddressOf TwinDriveEnable_Click
        Else
            GroupBoxTitle.Controls.Remove(wtd)
            wtd.Dispose()
            wtd = Nothing
        End If

    End Sub

    Private Sub WizzContent_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        GroupBoxTitle.Text = Me.Title
        ' Starting value for the change detection in OnDispatch_Thread.
        advancedUser = TalkCmc.AdvancedUser

    End Sub

    Private Sub WizzContent_ParentChanged(sender As Object, e As System.EventArgs) Handles Me.ParentChanged

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' When the page is detached, the Enable box is cleared. This sets Checked directly, which
        ' does not raise Click, so cbEnable_CheckedChanged does not run here.
        If (Me.Parent Is Nothing) Then
            If ((Not (Me.cbEnable) Is Nothing) AndAlso Me.cbEnable.Checked) Then
                Me.cbEnable.Checked = False
            End If
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' The service is looked up on first access and cached in the shared field.
    ''' </summary>
    Protected ReadOnly Property TalkCmc() As Cmc
        Get
            If (_talkCmc Is Nothing) Then
                _talkCmc = Vallerix.Services.Service.Service_GetRunningService(GetType(Cmc))
            End If
            Return _talkCmc
        End Get
    End Property

    Protected ReadOnly Property TalkDG() As DataGathering
        Get
            If (_talkDG Is Nothing) Then
                _talkDG = Vallerix.Services.Service.Service_GetRunningService(GetType(DataGathering))
            End If
            Return _talkDG
        End Get
    End Property

    Protected ReadOnly Property Plot() As Toolbox.Plot.ToolBoxPlot
        Get
            If (_plot Is Nothing) Then
                _plot = Vallerix.Services.Service.Service_GetRunningService(GetType(Toolbox.Plot.ToolBoxPlot))
            End If
            Return _plot
        End Get
    End Property

    ''' <summary>
    ''' The key is used for sorting in the menu tree view.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property Key() As Integer Implements IWizzardContent.Key
        Get
            ' CompareTo orders pages by this value, so pages that keep the default 0 compare as
            ' equal.
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' The Title is used in the menu tree view and as the GroupBoxTitle.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property Title() As String Implements IWizzardContent.Title
        Get
            Return "Title"
        End Get
    End Property

    Public Overridable ReadOnly Property IsMotorSelectionNeeded() As Boolean Implements IWizzardContent.IsMotorSelectionNeeded
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsMotorStatusNeeded() As Boolean Implements IWizzardContent.IsMotorStatusNeeded
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsBrakeSelectionNeeded() As Boolean Implements IWizzardContent.IsBrakeSelectionNeeded
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsMoveCommonSettingsNeeded() As Boolean Implements IWizzardContent.IsMoveCommonSettingsNeeded
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsMotorControlsNeeded() As Boolean Implements IWizzardContent.IsMotorControlsNeeded
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Note that the twin drive motor's axis number can't be 11 (12) because this is filptered by the TwinDriveEnable function
    ''' So use 1 (2) instead of P30-15 instruction in curve_motor.EXE
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property IsTwinDriveNeeded() As Boolean Implements IWizzardContent.IsTwinDriveNeeded
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' NONE unless a derived page asks for mode controls.
    ''' </summary>
    Public Overridable ReadOnly Property IsModeControlsNeeded() As ModeControls Implements IWizzardContent.IsModeControlsNeeded
        Get
            Return ModeControls.NONE
        End Get
    End Property

    ''' <summary>
    ''' Derived pages return their own polling interval; the base returns 0.
    ''' </summary>
    Public Overridable ReadOnly Property Dispatch_Thread_Time() As Integer Implements IWizzardContent.Dispatch_Thread_Time
        Get
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property VisibleAxisType() As CmcAxisType Implements IWizzardContent.VisibleAxisType
        Get
            Return CmcAxisType.PositionLoop
        End Get
    End Property

    Public Overridable ReadOnly Property CombMainAxisNeeded() As Boolean Implements IWizzardContent.CombMainAxisNeeded
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Entry point called when the user selects a motor. It resets the Enable box, derives the axis
    ''' and twin fields, updates the brake and twin panels, enables or disables the page, and only
    ''' then calls the protected MotorSelected hook, so the hook can rely on every field being set.
    ''' </summary>
    Public Sub MotorSelected(ByVal m As CmcMotors) Implements IWizzardContent.MotorSelected

        ' Setting Checked here does not raise Click, so no brake or kill commands are sent for the
        ' previous motor.
        If (Not (Me.cbEnable) Is Nothing) AndAlso Me.cbEnable.Checked Then
            Me.cbEnable.Checked = False
            Me.cbEnable.Text = "Enable "
        End If

        Me.motor = m
        Me.pAxis = m
        ' Motors 1..4 map to a secondary axis 20 higher, for example motor 3 gives axis 23. M11
        ' and M12 map to their enum value plus 30. Any other motor has no secondary axis.
        If (Me.pAxis > 0 And Me.pAxis <= 4) Then
            Me.vAxis = CType((m + 20), Vallerix.Cmm.Driver.Devices.CmcAxes)
        ElseIf (Me.pAxis = CmcAxes.M11 Or Me.pAxis = CmcAxes.M12) Then
            Me.vAxis = CType((m + 30), Vallerix.Cmm.Driver.Devices.CmcAxes)
        Else
            Me.vAxis = CmcAxes.NONE
        End If
        ' Looked up from the controller's motor table; KillAxes later sends the coordinate-system
        ' abort for this number.
        Me.cs = TalkCmc.Motors(m).CoordinateSystem
        If (Not wbs Is Nothing) Then
            wbs.SetMotor(Me.motor)
        End If

        ' Twin fields are reset first, so a motor that has no twin, or has twin drive disabled,
        ' leaves them all at NONE.
        Me.twin_motor = CmcMotors.NONE
        Me.twin_pAxis = CmcAxes.NONE
        Me.twin_vAxis = CmcAxes.NONE
        ' TwinX is checked before TwinY, so when both options are on only the X/R pairing is used.
        ' Either motor of the pair sees the other as its twin.
        If (TalkCmc.Options.TwinDrive.TwinXEnabled) Then
            If (Me.motor = CmcMotors.X) Then
                Me.twin_motor = CmcMotors.R
                Me.twin_pAxis = CmcAxes.R
                Me.twin_vAxis = CmcAxes.VR
            ElseIf (Me.motor = CmcMotors.R) Then
                Me.twin_motor = CmcMotors.X
                Me.twin_pAxis = CmcAxes.X
                Me.twin_vAxis = CmcAxes.VX
            End If
        ElseIf (TalkCmc.Options.TwinDrive.TwinYEnabled) Then
            If (Me.motor = CmcMotors.Y) Then
                Me.twin_motor = CmcMotors.R
                Me.twin_pAxis = CmcAxes.R
                Me.twin_vAxis = CmcAxes.VR
            ElseIf (Me.motor = CmcMotors.R) Then
                Me.twin_motor = CmcMotors.Y
                Me.twin_pAxis = CmcAxes.Y
                Me.twin_vAxis = CmcAxes.VY
            End If
        End If
        If (Not wtd Is Nothing) Then
            wtd.TwinMotor = Me.twin_motor
        End If

        ' The page is enabled only when motor selection is not needed, the axis type filter is
        ' Unknown, or the motor has an enabled axis whose type flags include every bit of
        ' VisibleAxisType.
        Dim visible As Boolean
        If (Me.IsMotorSelectionNeeded) Then
            If (Me.VisibleAxisType = CmcAxisType.Unknown) Then
                visible = True
            Else
                For Each axis As Axis In TalkCmc.Motors(m).Axes
                    ' Bitwise test: for a type of PositionLoop, an axis qualifies only if its Type
                    ' has all of PositionLoop's bits set, and only if it is enabled.
                    If (axis.Type And Me.VisibleAxisType) = Me.VisibleAxisType AndAlso axis.Enabled Then
                        visible = True
                        Exit For
                    End If
                Next
            End If
        Else
            visible = True
        End If

        Me.Enabled = visible

        ' Calls the parameterless hook for the derived page after all fields are set.
        MotorSelected()

    End Sub

    ''' <summary>
    ''' This is the execute method of the wizzard
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub MotorSelected()
    End Sub


    ''' <summary>
    ''' After action in a tree node is A) selected or B) reselected this sub execute() is raised. 
    ''' A) Loading a default values
    ''' B) Adding them as dynamically data to a list
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub MotorSelecting() Implements IWizzardContent.MotorSelecting

    End Sub

    ''' <summary>
    ''' This sub is called when the user select the menu item BugTrap. All
    ''' forms etc should be constructed here.
    ''' This sub is called only once!
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Load() Implements IWizzardContent.Load

    End Sub

    Public Overridable Sub Unload(ByVal closing As Boolean) Implements IWizzardContent.Unload

    End Sub

    ''' <summary>
    ''' Periodic poll. It refreshes the motor status label and syncs the Enable box from amplifier
    ''' state, then reads all active IO items in one batch query, and last calls OnDispatch_Thread.
    ''' The Static flag is per instance and makes a call that overlaps a running one return at once.
    ''' The flag is cleared on both normal and exceptional exit, so one failure does not block later
    ''' polls.
    ''' </summary>
    Public Sub Dispatch_Thread() Implements IWizzardContent.Dispatch_Thread


        Static Dispatch_Thread_Running As Boolean

        If (Dispatch_Thread_Running) Then Return
        Dispatch_Thread_Running = True

        Try
            ' Status work is skipped entirely when the page has no status panel.
            If (Not Me.gbMotorStatus Is Nothing) Then
                Dim error_text As String = ""
                Dim ok_text As String = ""

                ''' read motor status register
                Dim m As Vallerix.BrileLin.Driver.Motor = TalkCmc.Controller.Motor(Me.pAxis)
                If (Not m Is Nothing) Then
                    Dim register As IMotorStatusRegister = m.MotorStatusRegister
                    ' Lets the Enable box follow the amplifier state reported by the controller.
                    Me.Motor_AmplifierStatus(register.AmplifierEnabled)
                    If (register.AmplifierEnabled) Then
                        ok_text += TalkCmc.Motors(Me.motor).Name & "(" & Me.pAxis & "): Amplifier Enabled" & vbCrLf
                    End If
                    If (register.FatalFollowingError) Then
                        error_text += TalkCmc.Motors(Me.motor).Name & "(" & Me.pAxis & "): Fatal Following Error" & vbCrLf
                    End If
                    If (register.AmplifierFaultError) Then
                        error_text += TalkCmc.Motors(Me.motor).Name & "(" & Me.pAxis & "): Amplifier Fault Error" & vbCrLf
                    ElseIf (TalkCmc.SoftwareVersion >= 30.0) Then
                        Dim m2 As Vallerix.BrileLin.Driver.Motor = TalkCmc.Controller.Motor(Me.vAxis)
                        ' The query name is built from the axis number: for pAxis 1 this gives
                        ' "P3115".
                        Dim str_q15 As String = "P" & (30 + CInt(Me.pAxis)) & "15"
                        Dim twin_drive_enabled As Integer = TalkCmc.Controller.SendQueryInt(str_q15)

                        ' When that variable reads 1, the secondary axis status and its Enable-box
                        ' sync are skipped.
                        If (Not m2 Is Nothing And Not twin_drive_enabled = 1) Then
                            Dim register2 As IMotorStatusRegister = m2.MotorStatusRegister
                            Me.Motor2_AmplifierStatus(register2.AmplifierEnabled)
                            If (register2.AmplifierEnabled) Then
                                ok_text += TalkCmc.Motors(Me.motor).Name & "(" & Me.vAxis & "): Amplifier Enabled" & vbCrLf
                            End If
                            If (register2.FatalFollowingError) Then
                                error_text += TalkCmc.Motors(Me.motor).Name & "(" & Me.vAxis & "): Fatal Following Error" & vbCrLf
                            End If
                            If (register2.AmplifierFaultError) Then
                                error_text += TalkCmc.Motors(Me.motor).Name & "(" & Me.vAxis & "): Amplifier Fault Error" & vbCrLf
                            End If
                        End If
                    End If
                    If (Not Me.gbMotorControls Is Nothing) Then
                        Me.gbMotorControls.Text = TalkCmc.Motors(Me.motor).Name
                    End If
                    ' Errors take priority and turn the label red. With no errors, the label shows
                    ' the enabled-amplifier lines, or "Name: OK" when there are none.
                    If (error_text = "") Then
                        If (ok_text = "") Then
                            Me.lMotorStatus.Text = TalkCmc.Motors(Me.motor).Name & ": OK" & vbCrLf
                        Else
                            Me.lMotorStatus.Text = ok_text
                        End If
                        Me.lMotorStatus.ForeColor = System.Drawing.SystemColors.ControlText
                    Else
                        Me.lMotorStatus.Text = error_text
                        Me.lMotorStatus.ForeColor = Color.Red
                    End If
                Else
                    Me.lMotorStatus.Text = "Motor not defined"
                    Me.lMotorStatus.ForeColor = Color.Red
                End If

                Dim error_text2 As String = ""
                Dim ok_text2 As String = ""
                ' The twin's status is appended to the label only when the twin panel exists, a
                ' twin motor is set, and twin drive is ticked.
                If (Not Me.wtd Is Nothing AndAlso ((Not twin_pAxis = CmcAxes.NONE) And wtd.TwinDriveEnabled)) Then
                    ''' read motor status register
                    Dim m2 As Vallerix.BrileLin.Driver.Motor = TalkCmc.Controller.Motor(Me.twin_pAxis)
                    If (Not m2 Is Nothing) Then
                        Dim register As IMotorStatusRegister = m2.MotorStatusRegister
                        If (register.AmplifierEnabled) Then
                            ok_text2 += TalkCmc.Motors(Me.twin_pAxis).Name & "(" & Me.twin_pAxis & "): Amplifier Enabled" & vbCrLf
                        End If
                        If (register.FatalFollowingError) Then
                            error_text2 += TalkCmc.Motors(Me.twin_pAxis).Name & "(" & Me.twin_pAxis & "): Fatal Following Error" & vbCrLf
                        End If
                        If (register.AmplifierFaultError) Then
                            error_text2 += TalkCmc.Motors(Me.twin_pAxis).Name & "(" & Me.twin_pAxis & "): Amplifier Fault Error" & vbCrLf
                        ElseIf (TalkCmc.SoftwareVersion >= 30.0) Then
                            Dim m3 As Vallerix.BrileLin.Driver.Motor = TalkCmc.Controller.Motor(Me.twin_vAxis)
                            If (Not m3 Is Nothing) Then
                                Dim register2 As IMotorStatusRegister = m3.MotorStatusRegister
                                If (register2.AmplifierEnabled) Then
                                    ok_text2 += TalkCmc.Motors(Me.twin_pAxis).Name & "(" & Me.twin_vAxis & "): Amplifier Enabled" & vbCrLf
                                End If
                                If (register2.FatalFollowingError) Then
                                    error_text2 += TalkCmc.Motors(Me.twin_pAxis).Name & "(" & Me.twin_vAxis & "): Fatal Following Error" & vbCrLf
                                End If
                                If (register2.AmplifierFaultError) Then
                                    error_text2 += TalkCmc.Motors(Me.twin_pAxis).Name & "(" & Me.twin_vAxis & "): Amplifier Fault Error" & vbCrLf
                                End If
                            End If
                        End If
                        ' The primary's error_text also counts here, so the label stays red if
                        ' either motor reported an error.
                        If (error_text = "" And error_text2 = "") Then
                            If (ok_text2 = "") Then
                                Me.lMotorStatus.Text += TalkCmc.Motors(Me.twin_pAxis).Name & ": OK" & vbCrLf
                            Else
                                Me.lMotorStatus.Text += ok_text2
                            End If
                            Me.lMotorStatus.ForeColor = System.Drawing.SystemColors.ControlText
                        Else
                            Me.lMotorStatus.Text += error_text2
                            Me.lMotorStatus.ForeColor = Color.Red
                        End If
                    Else
                        Me.lMotorStatus.Text += "Motor not defined"
                        Me.lMotorStatus.ForeColor = Color.Red
                    End If
                End If
            End If


            ' Variable names are collected per item in the fixed order software, hardware, invert.
            ' The single SendQuery reply is consumed in that same order.
            Dim sl As New List(Of String)
            Dim io_object As IIOItem()

            ' Only items with a hardware variable are returned, so every queried item contributes
            ' at least one name.
            io_object = Me.GetIOItems(True)
            For Each io As IIOItem In io_object
                If (Not io.ValueSwVariable Is Nothing) Then
                    sl.Add(io.ValueSwVariable)
                End If
                If (Not io.ValueHwVariable Is Nothing) Then
                    sl.Add(io.ValueHwVariable)
                End If
                If (Not io.InvertVariable Is Nothing) Then
                    sl.Add(io.InvertVariable)
                End If
            Next

            If (sl.Count > 0) Then
                ' Example: item A with software and hardware variables and item B with only a
                ' hardware variable give the names [A.sw, A.hw, B.hw], and the replies ai(0),
                ' ai(1) and ai(2) go back in that order.
                Dim ai() As Double = TalkCmc.Controller.SendQuery(sl.ToArray())
                Dim i As Integer = 0
                For Each io As IIOItem In io_object
                    If (Not io.ValueSwVariable Is Nothing) Then
                        ' The index advances even when no delegate is set, which keeps later
                        ' results aligned. CShort rounds the reply to the nearest integer and
                        ' throws OverflowException outside the Short range.
                        If (Not io.ValueSwDelegate Is Nothing) Then io.ValueSwDelegate.Invoke(CShort(ai(i)))
                        i += 1
                    End If
                    If (Not io.ValueHwVariable Is Nothing) Then
                        If (Not io.ValueHwDelegate Is Nothing) Then io.ValueHwDelegate.Invoke(CShort(ai(i)))
                        i += 1
                    End If
                    If (Not io.InvertVariable Is Nothing) Then
                        If (Not io.InvertDelegate Is Nothing) Then io.InvertDelegate.Invoke(CShort(ai(i)))
                        i += 1
                    End If
                Next
            End If

            ' Runs on every poll, whether or not a status panel exists.
            OnDispatch_Thread()

        Catch ex As System.Exception
            Dispatch_Thread_Running = False
            Throw ex
        End Try

        Dispatch_Thread_Running = False

    End Sub

    ''' <summary>
    ''' Collects IO items from the whole control tree of this page. With onlyActive set, it keeps
    ''' only items that have a hardware variable.
    ''' </summary>
    Private Function GetIOItems(ByVal onlyActive As Boolean) As IIOItem()

        Dim items As New List(Of IIOItem)
        For Each c As Control In Me.Controls
            Me.GetIOItems_Loop(items, c, onlyActive)
        Next
        Return items.ToArray()

    End Function

    ''' <summary>
    ''' Recursive sub
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    Private Sub GetIOItems_Loop(ByVal items As List(Of IIOItem), ByVal obj As Control, ByVal onlyActive As Boolean)

        ' Matches the exact runtime types only, so classes derived from ButtonOutputItem or
        ' LabelInputItem are not collected.
        If (obj.GetType() Is GetType(ButtonOutputItem) Or obj.GetType() Is GetType(LabelInputItem)) Then
            Dim io As IIOItem = obj
            If (onlyActive) Then
                If (Not io.ValueHwVariable Is Nothing) Then
                    items.Add(obj)
                End If
            Else
                items.Add(obj)
            End If

        End If
        ' Recurses into every control's children, including the children of a matched item.
        For Each c As Control In obj.Controls
            Me.GetIOItems_Loop(items, c, onlyActive)
        Next
    End Sub

    ''' <summary>
    ''' Reassigns each item's ItemKey to its own value by way of Nothing. The setter therefore
    ''' receives a different value before the original key is set again.
    ''' </summary>
    Public Sub RefreshIOItems() Implements IWizzardContent.RefreshIOItems

        Dim io_object As IIOItem()
        Dim item_key As String

        io_object = Me.GetIOItems(False)
        For Each io As IIOItem In io_object
            item_key = io.ItemKey
            io.ItemKey = Nothing
            io.ItemKey = item_key
        Next

    End Sub

    ''' <summary>
    ''' Detects a change in the controller's advanced-user flag by comparing it with the cached
    ''' value, and reports it as the visibility variable "P22" with "1" or "0". Overrides should
    ''' call this base method to keep that notification.
    ''' </summary>
    Public Overridable Sub OnDispatch_Thread()

        Dim na As Boolean = Me.TalkCmc.AdvancedUser

        If (na <> Me.advancedUser) Then
            If (na) Then
                Me.Dispatch_VisibleConditionVariableValueChanged(Me, "P22", "1")
            Else
                Me.Dispatch_VisibleConditionVariableValueChanged(Me, "P22", "0")
            End If
            Me.advancedUser = na
        End If

    End Sub

    Public Overridable Function GetVisibleConditionVariableNames() As String() Implements IWizzardContent.GetVisibleConditionVariableNames

        Return Nothing

    End Function

    ''' <summary>
    ''' Reloads the brake selection and caches the controller software versions before asking the
    ''' derived page. This is where swver gets the value that KillAxes and the amplifier sync
    ''' compare against.
    ''' </summary>
    Public Function IsVisible(ByVal variables As Generic.Dictionary(Of String, String)) As Boolean Implements IWizzardContent.IsVisible

        If (Not Me.wbs Is Nothing) Then wbs.ReLoad()

        If Not (Me.TalkCmc Is Nothing) Then
            Me.swver = Me.TalkCmc.SoftwareVersion
            Me.swver_nios_major = Me.TalkCmc.SoftwareVersionNios.Major
            Me.swver_nios_minor = Me.TalkCmc.SoftwareVersionNios.Minor
            Me.swver_nios_revision = Me.TalkCmc.SoftwareVersionNios.Revision
        Else
            ' Without a controller service all versions read 0, which sends KillAxes down the
            ' single-character kill path.
            Me.swver = 0.0
            Me.swver_nios_major = 0.0
            Me.swver_nios_minor = 0.0
            Me.swver_nios_revision = 0.0
        End If

        Return Me.OnIsVisible(variables)

    End Function

    Public Overridable Function OnIsVisible(ByVal variables As Generic.Dictionary(Of String, String)) As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Orders pages by Key for the menu tree; other must not be Nothing.
    ''' </summary>
    Public Overridable Function CompareTo(ByVal other As IWizzardContent) As Integer Implements IWizzardContent.CompareTo

        Return Me.Key.CompareTo(other.Key)

    End Function

    Public Event DataGenerated(ByVal sender As Object, ByVal category As String, ByVal subcategory As String, ByVal serieslist As List(Of Forms.LineChartSeries), ByVal plot_name As String) Implements IWizzardContent.DataGenerated
    ''' <summary>
    ''' Raises DataGenerated with the sender passed in rather than Me, so a caller may report on
    ''' behalf of another page.
    ''' </summary>
    Protected Sub Dispatch_DataGenerated(ByVal sender As IWizzardContent, ByVal category As String, ByVal subcategory As String, ByVal serieslist As List(Of Forms.LineChartSeries), ByVal plot_name As String)
        RaiseEvent DataGenerated(sender, category, subcategory, serieslist, plot_name)
    End Sub

    Public Event DownloadFile(ByVal sender As Object, ByRef e As DownloadFileEventArgs) Implements IWizzardContent.DownloadFile
    ''' <summary>
    ''' Arguments are passed ByRef so handlers can replace the DownloadFile arguments object seen by
    ''' the caller.
    ''' </summary>
    Protected Sub Dispatch_DownloadFile(ByVal sender As IWizzardContent, ByRef e As DownloadFileEventArgs)
        RaiseEvent DownloadFile(sender, e)
    End Sub

    Public Event VisibleConditionVariableValueChanged(ByVal sender As Object, ByVal variable As String, ByVal value As String) Implements IWizzardContent.VisibleConditionVariableValueChanged
    ''' <summary>
    ''' This event is used to inform the workspace that a visible state changed if e.g. advanced user parameter is changed
    ''' or cmc option changed. 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="variable"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub Dispatch_VisibleConditionVariableValueChanged(ByVal sender As IWizzardContent, ByVal variable As String, ByVal value As String)
        RaiseEvent VisibleConditionVariableValueChanged(sender, variable, value)
    End Sub

    Public Event ExclusiveBlockBegin(ByVal sender As Object, ByRef e As EventArgs) Implements IWizzardContent.ExclusiveBlockBegin
    ''' <summary>
    ''' Used to ensure exclusive use of an action that is a seqence of atomic commands executed one after another.
    ''' If motor action is needed the motor selection tree and actions of other wizards must be disabled.
    ''' This event is called before the first command is executed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Dispatch_ExclusiveBlockBegin(ByVal sender As IWizzardContent, ByRef e As EventArgs)
        RaiseEvent ExclusiveBlockBegin(sender, e)
    End Sub

    Public Event ExclusiveBlockEnd(ByVal sender As Object, ByRef e As EventArgs) Implements IWizzardContent.ExclusiveBlockEnd
    ''' <summary>
    ''' Same as ExclusiveBlockBegin but executed after the last command of the block is sent.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub Dispatch_ExclusiveBlockEnd(ByVal sender As IWizzardContent, ByRef e As EventArgs)
        RaiseEvent ExclusiveBlockEnd(sender, e)
    End Sub

    ''' <summary>
    ''' Used to detect a servo error
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MotorStatusError() As Boolean Implements IWizzardContent.MotorStatusError
        Get
            ' Returns True on the first error found. Errors are a missing primary motor, a fatal
            ' following error or an amplifier fault on pAxis, or, from software 30.0, an amplifier
            ' fault on vAxis. The twin axes are checked the same way. With no error, the getter
            ' ends without a Return and yields False.
            Dim m As Vallerix.BrileLin.Driver.Motor = TalkCmc.Controller.Motor(Me.pAxis)
            If (Not m Is Nothing) Then
                ''' read motor status register
                Dim register As IMotorStatusRegister = m.MotorStatusRegister
                If (register.FatalFollowingError) Then
                    Return True
                ElseIf (register.AmplifierFaultError) Then
                    Return True
                ElseIf (TalkCmc.SoftwareVersion >= 30.0) Then
                    ' Only an amplifier fault is checked on the secondary axis; its following
                    ' error is not tested here.
                    Dim m2 As Vallerix.BrileLin.Driver.Motor = TalkCmc.Controller.Motor(Me.vAxis)
                    If (Not m2 Is Nothing) Then
                        Dim register2 As IMotorStatusRegister = m2.MotorStatusRegister
                        If (register2.AmplifierFaultError) Then
                            Return True
                        End If
                    End If
                End If
            Else
                Return True
            End If

            ' The twin is checked only when MotorSelected found one.
            If Not ((Me.twin_pAxis) = CmcAxes.NONE) Then
                m = TalkCmc.Controller.Motor(Me.twin_pAxis)
                If (Not m Is Nothing) Then
                    ''' read motor status register
                    Dim register As IMotorStatusRegister = m.MotorStatusRegister
                    If (register.FatalFollowingError) Then
                        Return True
                    ElseIf (register.AmplifierFaultError) Then
                        Return True
                    ElseIf (TalkCmc.SoftwareVersion >= 30.0) Then
                        Dim m2 As Vallerix.BrileLin.Driver.Motor = TalkCmc.Controller.Motor(Me.twin_vAxis)
                        If (Not m2 Is Nothing) Then
                            Dim register2 As IMotorStatusRegister = m2.MotorStatusRegister
                            If (register2.AmplifierFaultError) Then
                                Return True
                            End If
                        End If
                    End If
                Else
                    Return True
                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Indicates that advanced parameters are visible or not visible
    ''' </summary>
    ''' <param name="flag"></param>
    ''' <remarks></remarks>
    Public Sub Service_AdvancedUser(ByVal flag As Boolean) Implements IWizzardContent.Service_AdvancedUser
        ' Forwards to the overridable hook; the base class keeps no state for this flag.
        Service_OnAdvancedUser(flag)
    End Sub

    ''' <summary>
    ''' The wizzard must implement this function if a visibility state changes for advanced parameters
    ''' </summary>
    ''' <param name="flag"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Service_OnAdvancedUser(ByVal flag As Boolean)
    End Sub

    ''' <summary>
    ''' Perform ON-Click: calls the click handler, so a job runs while the page is not shown
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Start_PerformClick()
        ' Calls the handler directly instead of Button.PerformClick, which raises Click only when
        ' the button can be selected.
        If (Not ButtonStart Is Nothing) Then ButtonStart_Click(ButtonStart, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' The Static busy flag is per instance and ignores clicks that arrive while OnStart is still
    ''' running, for example through Application.DoEvents in talkDG_GatherAbort. The Finally block
    ''' re-enables the button and clears the flag, even after the early Return for missing servo
    ''' power.
    ''' </summary>
    Private Sub ButtonStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Static ButtonStart__Busy As Boolean

        If (ButtonStart__Busy) Then Return
        ButtonStart__Busy = True

        Try
            ' M11 and M12 skip the servo power check.
            If (Not pAxis = CmcAxes.M11 And Not pAxis = CmcAxes.M12) Then
                If (TalkCmc.IsServoPowerOn = False) Then
                    MsgBox("Servo power is missing... press Servo power ON and try again!", MsgBoxStyle.Information, Wizzard.source & "-Wizard " & Title)

                    Return
                End If


            End If

            System.Windows.Forms.Cursor.Current = Cursors.AppStarting

            Me.ButtonStart.Enabled = False
            ' cancel is reset so that a new run does not see a previous abort.
            Me.cancel = False
            OnStart()
        Catch ex As System.Exception
            Throw ex
        Finally
            Me.ButtonStart.Enabled = True
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ButtonStart__Busy = False
        End Try


    End Sub

    Protected Overridable Sub OnStart()

    End Sub

    ''' <summary>
    ''' Send CTRL+K to device to kill all axis... if servo not power on the kill can't be done!!
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Kill_PerformClick()

        ' Goes through Button.PerformClick, which raises Click only when the button can be
        ' selected; otherwise nothing is sent.
        If (Not ButtonKill Is Nothing) Then
            ButtonKill.PerformClick()
        End If

    End Sub

    ''' <summary>
    ''' Stops the axes first, then gives the derived page its OnKill hook.
    ''' </summary>
    Private Sub ButtonKill_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        KillAxes()
        OnKill()
    End Sub

    ''' <summary>
    ''' With cached software above 30.0, sends a coordinate-system abort, for example "&amp;1A" for
    ''' cs 1. After a 500 ms pause it kills each axis numbered 32 or lower on the motor and on its
    ''' twin, for example "#21K". Otherwise it sends a single Ctrl+K character. Because swver is
    ''' filled by IsVisible, a page that has not been through IsVisible always takes the Ctrl+K
    ''' path.
    ''' </summary>
    Protected Sub KillAxes()
        If (Me.swver > 30.0) Then
            TalkCmc.Controller.Send("&" & Me.cs & "A")

            ' The pause separates the abort from the per-axis kill commands.
            System.Threading.Thread.Sleep(500)
            For Each axis As Axis In TalkCmc.Motors(motor).Axes
                If (CInt(axis.Number) <= 32) Then
                    TalkCmc.Controller.Send("#" & CInt(axis.Number) & "K")
                End If
            Next
            ' A motor without a twin drive has no twin to kill (Motors holds no entry for NONE).
            If (Not twin_motor = CmcMotors.NONE) Then
                For Each axis As Axis In TalkCmc.Motors(twin_motor).Axes
                    If (CInt(axis.Number) <= 32) Then
                        TalkCmc.Controller.Send("#" & CInt(axis.Number) & "K")
                    End If
                Next
            End If
        Else
            TalkCmc.Controller.Send(Chr(CtrlChars.K))
        End If

    End Sub

    Protected Overridable Sub OnKill()
    End Sub


    ''' <summary>
    ''' Attached to Click rather than CheckedChanged, so only user clicks run it; setting Checked in
    ''' code elsewhere sends nothing. Enabling sends the BrakeClose strings after the servo check.
    ''' Disabling sends the BrakeRelease strings and then kills the axes. Both strings are collected
    ''' only when BrakeRelease is not empty.
    ''' </summary>
    Private Sub cbEnable_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim str_release As String = ""
        Dim str_close As String = ""

        If (Not wbs Is Nothing) Then

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''1. this motor
            If (Not wbs.BrakeRelease = "") Then
                str_close = wbs.BrakeClose
                str_release = wbs.BrakeRelease
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''2. twin drive? if any, enable its brake as well!! close first !!
            If ((Not Me.twin_motor = CmcMotors.NONE) AndAlso Not wtd Is Nothing AndAlso wtd.TwinDriveEnabled) Then

                ' The brake panel is switched to the twin only long enough to read its strings,
                ' and is then pointed back at the selected motor.
                wbs.SetMotor(Me.twin_motor)

                If (Not wbs.BrakeRelease = "") Then
                    ' The twin's command is joined to the main motor's with a carriage return and
                    ' sent in the same Send call.
                    str_close &= vbCr & wbs.BrakeClose
                    str_release &= vbCr & wbs.BrakeRelease
                End If
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '''3. restore this motor for subsequent work
                wbs.SetMotor(Me.motor)
            End If

        End If


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''4. servo power must be ON
        If cbEnable.Checked Then
            ' Without servo power, the handler returns before sending any brake command or calling
            ' OnMotorEnabledChanged.
            If Not pAxis = CmcAxes.M11 And Not pAxis = CmcAxes.M12 Then
                If (TalkCmc.IsServoPowerOn = False) Then
                    MsgBox("Servo power is missing... press Servo power ON", MsgBoxStyle.Information, Wizzard.source & "-Wizard " & Title)
                    Return
                End If
            End If

            If (str_close <> "") Then TalkCmc.Controller.Send(str_close)

            Me.cbEnable.Text = "Disable "

        Else
            If (str_release <> "") Then TalkCmc.Controller.Send(str_release)
            ' The brake strings are sent before the axes are killed.
            Me.KillAxes()

            Me.cbEnable.Text = "Enable "

        End If


        ' The hook receives the box's state as it is after the commands were sent.
        Me.OnMotorEnabledChanged(Me.cbEnable.Checked)

    End Sub

    Protected Overridable Sub OnMotorEnabledChanged(ByVal enabled As Boolean)
    End Sub

    ''' <summary>
    ''' Toggling twin drive disables the motor with the twin setting it was enabled with, so the
    ''' next enable rebuilds the brake strings with the new twin setting.
    ''' </summary>
    Private Sub TwinDriveEnable_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' By the time this runs the click has already flipped the twin box. The handler flips it
        ' back, runs the disable path so the brake strings and kills use the old twin setting, and
        ' then restores the new setting. It does nothing when the motor is not enabled.
        If (Not Me.cbEnable Is Nothing) AndAlso Me.cbEnable.Checked Then
            Me.cbEnable.Checked = False
            wtd.cbTwinDriveEnable.Checked = Not wtd.cbTwinDriveEnable.Checked
            Me.cbEnable_CheckedChanged(Me.cbEnable, EventArgs.Empty)
            wtd.cbTwinDriveEnable.Checked = Not wtd.cbTwinDriveEnable.Checked
        End If

    End Sub

    ''' <summary>
    ''' Makes the Enable box follow the reported amplifier state on software above 30, unless the
    ''' derived page's hook returns False. Checked is set in code, so no Click is raised and no
    ''' commands are sent.
    ''' </summary>
    Private Sub Motor_AmplifierStatus(ByVal enabled As Boolean)

        If (Me.OnMotor_AmplifierStatus(enabled)) Then
            ' Here software exactly 30 does not sync, although Dispatch_Thread already reads
            ' secondary axes from 30.0.
            If (Not Me.cbEnable Is Nothing AndAlso (Me.swver > 30) AndAlso (Me.cbEnable.Checked <> enabled)) Then

                Me.cbEnable.Checked = enabled

                If Me.cbEnable.Checked Then
                    Me.cbEnable.Text = "Disable "
                Else
                    Me.cbEnable.Text = "Enable "
                End If
            End If
        End If
    End Sub
    Protected Overridable Function OnMotor_AmplifierStatus(ByVal enabled As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Same sync as Motor_AmplifierStatus, but driven by the secondary axis and gated by its own
    ''' hook.
    ''' </summary>
    Private Sub Motor2_AmplifierStatus(ByVal enabled As Boolean)

        If (Me.OnMotor2_AmplifierStatus(enabled)) Then
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Sub could be called with correct state before GUI adaptation is complete...
            If (Not Me.cbEnable Is Nothing AndAlso (Me.swver > 30) AndAlso (Me.cbEnable.Checked <> enabled)) Then
                Me.cbEnable.Checked = enabled

                If Me.cbEnable.Checked Then
                    Me.cbEnable.Text = "Disable "
                Else
                    Me.cbEnable.Text = "Enable "
                End If
            End If
        End If

    End Sub
    Protected Overridable Function OnMotor2_AmplifierStatus(ByVal enabled As Boolean) As Boolean
        Return True
    End Function


    ''' <summary>
    ''' Abort callback for data gathering. It is marshalled to the UI thread when needed, then
    ''' checks MotorStatusError and pumps messages so button clicks can set abort. A user abort or a
    ''' motor error returns True, sets cancel, and clears abort so the request is consumed once.
    ''' </summary>
    Protected Function talkDG_GatherAbort() As Boolean
        If (Me.InvokeRequired) Then
            ' Invoke returns Object, which is converted to Boolean on return.
            Return Me.Invoke(Me._talkDG_GatherAbortDelegate)
        End If

        Dim err As Boolean = Me.MotorStatusError

        ' Lets pending UI events, such as a click that sets abort, run before abort is tested.
        Application.DoEvents()

        If (Me.abort Or err) Then
            ''' Sending the stop command activitates talkDG_GatherAbort()
            Me.cancel = True
            Me.abort = False
            err = True
        End If

        Return err

    End Function
    Private Delegate Function talkDG_GatherAbortDelegate() As Boolean
    ''' <summary>
    ''' Created once per instance, so the same delegate is reused on every marshalled call.
    ''' </summary>
    Private _talkDG_GatherAbortDelegate As New talkDG_GatherAbortDelegate(AddressOf talkDG_GatherAbort)


    ''' <summary>
    ''' Stores only the latest gathered data and plot name; each callback overwrites the previous
    ''' values.
    ''' </summary>
    Protected Sub talkDG_GatherDataCallBack(ByVal sender As Object, ByVal e As Vallerix.BrileLin.Driver.GatheredDataEventArgs)
        Me.dataItems = e.Data
        Me.plot_name = e.Plot_Name
    End Sub

    ''' <summary>
    ''' Fills the NumericUpDown controls directly under parent from one section of the config INI
    ''' file next to the executable. A key matches a control named "txt" plus the key, ignoring
    ''' case; for example key "Speed" sets txtSpeed. A value that Decimal.TryParse cannot read
    ''' leaves the control unchanged, and nested containers are not searched.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Protected Sub SetValuesFromConfigData(ByVal section As String, ByVal parent As Control)

        Dim ini_data As INIDatas() = Nothing
        Dim ini_key As String = Nothing
        Dim i As Integer
        Dim nud As Forms.NumericUpDown
        Dim value As Decimal
        Dim ini_file As String = My.Application.Info.DirectoryPath & "\Vallerix.Cmm.Support.Config.ini"

        INIDatas.GetIniValues(ini_data, section, ini_file, ini_key)

        For Each c As Control In parent.Controls
            If (c.GetType() Is GetType(Forms.NumericUpDown)) Then
                nud = c
                For i = 0 To UBound(ini_data, 1)
                    If (UCase("txt" & ini_data(i).Name) = UCase(nud.Name)) Then
                        If (Not Decimal.TryParse(ini_data(i).Value, value)) Then
                            Exit For
                        End If
                        ' NumericUpDown throws ArgumentOutOfRangeException when the value lies
                        ' outside its Minimum and Maximum.
                        nud.Value = value
                        Exit For
                    End If
                Next
            End If
        Next

    End Sub

End Class
