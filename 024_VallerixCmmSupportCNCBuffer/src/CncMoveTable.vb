' Provides a window for editing a table of CNC moves and sending it to the machine controller
' through TalkCmc. Pressing Start turns each finished grid row into a move point and puts it in
' the shared queue ms. The service dispatch thread then hands that queue to TalkCmc.SendMoves and,
' in continuous mode, refills it whenever it is empty. The UI handlers and the dispatch thread
' share startFlag, CNCMoveTimer and ms, and every access to ms is guarded by ms_lock. Rows can be
' typed in, taught from the current machine position, or filled from the last two probe points.
Imports Vallerix.Cmm.Driver.Devices

Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Services
Imports Vallerix.Diagnostics

Public Class CncMoveTable

    ''' <summary>
    ''' Used as the trace version and as part of the message box caption when sending fails.
    ''' </summary>
    Public Shared source As String = Reflection.Assembly.GetExecutingAssembly().GetName().Name
    Public Shared version As String = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
    ''' <summary>
    ''' Offset for trace event ids: Start and AddMoves errors log 3001, and errors during sending on
    ''' the dispatch thread log 3002.
    ''' </summary>
    Public Shared baseId As Integer = 3000
    ''' <summary>
    ''' True while a send run is active; each Start click flips it, and so does each programmatic
    ''' PerformClick.
    ''' </summary>
    Private startFlag As Boolean
    ''' <summary>
    ''' Gate the dispatch thread checks before sending; Start sets it and Stop clears it.
    ''' </summary>
    Private CNCMoveTimer As Boolean
    Private Const DELAY_COUNTS As Integer = 0
    Private timerDelayCounter As Integer

    ''' <summary>
    ''' Last bounds seen in the Normal window state, saved to the settings when the form closes.
    ''' </summary>
    Private pMoveTableLocation As Point
    Private pMoveTableSize As Drawing.Size

    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        'Necessary to display content on the ToolStrip
        tsb.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ' The toolbar button and menu item both open this service; they stay hidden until
        ' Service_OnAdvancedUser enables them.
        tsb.Image = My.Resources.CncMoves
        tsb.ImageTransparentColor = System.Drawing.Color.Silver
        tsb.Name = "tsbCncMoves"
        tsb.Size = New System.Drawing.Size(23, 22)
        tsb.ToolTipText = Service_Name

        tsmi.Image = My.Resources.CncMoves
        tsmi.ImageTransparentColor = System.Drawing.Color.Silver
        tsmi.Name = "tsmiCNCMoves"
        tsmi.ShortcutKeys = System.Windows.Forms.Keys.F8
        tsmi.Size = New System.Drawing.Size(157, 22)
        tsmi.Text = Service_Name
        tsmi.Visible = False
        tsb.Visible = False
        tsmiSettings.Visible = False

    End Sub
    Private Sub CncMoveTable_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Location = Vallerix.Cmm.Support.Services.ServiceSettings.Default.Location
        Me.Size = Vallerix.Cmm.Support.Services.ServiceSettings.Default.Size
        Me.WindowState = Vallerix.Cmm.Support.Services.ServiceSettings.Default.WindowState
        ' Column sorting is turned off so the displayed row order stays the table order, because
        ' AddMoves reads cells by display row index.
        DataGridView1.DataSource = CNCMovesData.GetTable
        'Set Sorting of columns to NOT SORTABLE
        Dim dataGridViewColumn As DataGridViewColumn
        For Each dataGridViewColumn In DataGridView1.Columns
            dataGridViewColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub
    Private Sub ButtonStart_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonStart.Click
        Try
            ' The same button both starts and stops, so each click toggles the flag and the branch
            ' follows its new value.
            startFlag = (Not startFlag)
            If startFlag Then
                ButtonStart.Text = "Sending..."
                CNCMoveTimer = True
                ' Locks the grid and disables Teach so rows cannot change while they are being
                ' queued or re-read in continuous mode.
                DataGridViewReadOnly = True
                SyncLock ms_lock
                    ' In continuous mode nothing is queued here; the dispatch thread fills the
                    ' queue itself.
                    If Not CheckBoxSendCont.Checked Then
                        If NumericUpDownNRepeats.Value > 0 Then
                            Dim repeats As Boolean
                            ' The loop runs from 0 to the value inclusive, so a repeat count of 2
                            ' queues the whole table three times.
                            For i As Integer = 0 To NumericUpDownNRepeats.Value
                                repeats = AddMoves(ms) <> 0
                            Next
                        Else
                            Dim even As Boolean = AddMoves(ms) <> 0
                        End If
                    End If
                End SyncLock
            Else
                CNCMoveTimer = False
                ButtonStart.Text = "START moves"
                DataGridViewReadOnly = False
            End If
        Catch ex As Vallerix.Cmm.Driver.Devices.Exception
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 1, ex)
            CNCMoveTimer = False
            ButtonStart.Text = "START moves"
            DataGridViewReadOnly = False
            startFlag = False
            Throw ex

        End Try
    End Sub
    ''' <summary>
    ''' Appends one move point per finished grid row to moves and returns how many it added; the
    ''' caller must hold ms_lock.
    ''' </summary>
    Private Function AddMoves(ByRef moves As Queue(Of IMovePoint)) As Integer
        Dim n As Integer = 0
        Dim i As Integer = 0
        Dim movePoint As IMovePoint
        Try
            Dim actualDGV As DataGridView = GetActualDataGridView()
            If actualDGV.Rows.Count > 1 Then
                ' The last grid row is skipped, since it is the empty new-row line when the grid
                ' allows adding rows; with 4 rows, i goes 0 to 2 and n ends at 3.
                For i = 0 To actualDGV.Rows.Count - 2
                    ' Column order is feed, flags, x, y, z, a, then Ox, Oy, Oz, maskO, then Ex,
                    ' Ey, Ez, maskE.
                    Dim feed As Object = actualDGV.Item(0, i).Value
                    Dim flags As Object = actualDGV.Item(1, i).Value
                    Dim x As Object = actualDGV.Item(2, i).Value
                    Dim y As Object = actualDGV.Item(3, i).Value
                    Dim z As Object = actualDGV.Item(4, i).Value
                    Dim a As Object = actualDGV.Item(5, i).Value
                    Dim Ox As Object = actualDGV.Item(6, i).Value
                    Dim Oy As Object = actualDGV.Item(7, i).Value
                    Dim Oz As Object = actualDGV.Item(8, i).Value
                    Dim maskO As Object = actualDGV.Item(9, i).Value
                    Dim Ex As Object = actualDGV.Item(10, i).Value
                    Dim Ey As Object = actualDGV.Item(11, i).Value
                    Dim Ez As Object = actualDGV.Item(12, i).Value
                    Dim maskE As Object = actualDGV.Item(13, i).Value
                    ' Empty cells come back as DBNull and are sent as 0, so a row with only x, y
                    ' and z filled in gives zero feed and flags.
                    feed = IIf(IsDBNull(feed), 0, feed)
                    flags = IIf(IsDBNull(flags), 0, flags)
                    x = IIf(IsDBNull(x), 0, x)
                    y = IIf(IsDBNull(y), 0, y)
                    z = IIf(IsDBNull(z), 0, z)
                    a = IIf(IsDBNull(a), 0, a)
                    Ox = IIf(IsDBNull(Ox), 0, Ox)
                    Oy = IIf(IsDBNull(Oy), 0, Oy)
                    Oz = IIf(IsDBNull(Oz), 0, Oz)
                    maskO = IIf(IsDBNull(maskO), 0, maskO)
                    Ex = IIf(IsDBNull(Ex), 0, Ex)
                    Ey = IIf(IsDBNull(Ey), 0, Ey)
                    Ez = IIf(IsDBNull(Ez), 0, Ez)
                    maskE = IIf(IsDBNull(maskE), 0, maskE)

                    ' The MovePoint constructor takes the coordinates first and flags and feed
                    ' last, the reverse of the grid's column order.
                    movePoint = New Vallerix.Cmm.Driver.Devices.MovePoint(CDbl(x), CDbl(y), CDbl(z), CDbl(a), CDbl(Ox), CDbl(Oy), CDbl(Oz), CDbl(maskO), CDbl(Ex), CDbl(Ey), CDbl(Ez), CDbl(maskE), CInt(flags), CInt(feed))
                    n += 1
                    moves.Enqueue(movePoint)
                Next i
            End If
        Catch ex As Vallerix.Cmm.Driver.Devices.Exception
            Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 1, ex)
            Throw ex
        End Try
        Return n
    End Function
    Private Sub ButtonTeach_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonTeach.Click
        Dim x, y, z, rzAngle, aAngle, bAngle, tableX, tableY As Double
        tableX = 0
        tableY = 0
        ' Only x, y, z and the rotary angle are used; the other outputs are discarded.
        Vallerix.Cmm.Support.Services.ServiceUI.TalkCmc.GetPosition(x, y, z, rzAngle, aAngle, bAngle, tableX, tableY)
        AddDaten(x, y, z, rzAngle)

    End Sub
    Private Sub CncMoveTable_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        ' Maximized or minimized bounds are ignored, so the restore bounds are what gets saved.
        If Me.WindowState = FormWindowState.Normal Then
            pMoveTableLocation = Me.Location
        End If
    End Sub
    Private Sub CncMoveTable_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If Me.WindowState = FormWindowState.Normal Then
            pMoveTableSize = Me.Size
        End If
    End Sub
    Private Sub CncMoveTable_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' A user close only hides the window, so the service and its queue stay alive; the form is
        ' disposed only when closing for another reason.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If

        ' The settings are updated on every closing attempt, including the ones that only hide the
        ' form.
        Vallerix.Cmm.Support.Services.ServiceSettings.Default.WindowState = Me.WindowState
        Vallerix.Cmm.Support.Services.ServiceSettings.Default.Size = pMoveTableSize
        Vallerix.Cmm.Support.Services.ServiceSettings.Default.Location = pMoveTableLocation
    End Sub
    Private Sub CncMoveTable_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try

        Catch ex As Vallerix.Cmm.Driver.Devices.Exception

        End Try
    End Sub

    Private WriteOnly Property DataGridViewReadOnly() As Boolean
        Set(ByVal value As Boolean)
            DataGridView1.ReadOnly = value
            ButtonTeach.Enabled = Not value
        End Set
    End Property
    Private Function GetActualDataGridView() As DataGridView
        Return DataGridView1
    End Function

    ''' <summary>
    ''' Adds one row with x, y and z in columns 2 to 4; r is not stored, so the a column stays
    ''' empty.
    ''' </summary>
    Public Sub AddDaten(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal r As Double)
        ' Six slots cover columns 0 to 5; slots left Nothing get the table's default value, and
        ' AddMoves sends any DBNull cell as 0.
        Dim dataArray(5) As Object
        dataArray(0) = Nothing
        dataArray(1) = Nothing
        dataArray(2) = x
        dataArray(3) = y
        dataArray(4) = z
        Dim actualDGV As DataGridView = GetActualDataGridView()
        ' Nothing is added when the grid has no bound table yet.
        If Not actualDGV Is Nothing AndAlso Not actualDGV.DataSource Is Nothing Then
            DirectCast(actualDGV.DataSource, DataTable).Rows.Add(dataArray)
        End If
    End Sub

    ''' <summary>
    ''' Puts the first point into the x, y, z columns and the second into the Ox, Oy, Oz columns of
    ''' one new row.
    ''' </summary>
    Public Sub AddProbePoints(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double)
        Dim dataArray(9) As Object
        dataArray(0) = Nothing
        dataArray(1) = Nothing
        dataArray(2) = x1
        dataArray(3) = y1
        dataArray(4) = z1
        ' Slot 5 is the a column and stays empty, so the second point lands in columns 6 to 8.
        dataArray(5) = Nothing
        dataArray(6) = x2
        dataArray(7) = y2
        dataArray(8) = z2
        Dim actualDGV As DataGridView = GetActualDataGridView()
        If Not actualDGV Is Nothing AndAlso Not actualDGV.DataSource Is Nothing Then
            DirectCast(actualDGV.DataSource, DataTable).Rows.Add(dataArray)
        End If
    End Sub


#Region " IService Members "

    Public Overrides ReadOnly Property Service_Name() As String
        Get
            Return "Move Table"
        End Get
    End Property

    Public Overrides ReadOnly Property Service_DispatchThreadTime() As Long
        Get
            Return ServiceSettings.Default.DispatchThreadTime
        End Get
    End Property

    Public Overrides ReadOnly Property Service_Priority() As Integer
        Get
            Return 4
        End Get
    End Property
    Private isInTimer As Boolean
    Public Overrides Sub Service_OnDispatchThread()
        ' Skips this dispatch tick if the previous one is still running.
        If isInTimer Then Exit Sub
        isInTimer = True
        Try
            If CNCMoveTimer Then
                Try

                    SyncLock ms_lock
                        ' Continuous mode refills the queue from the grid only after it has fully
                        ' drained, so the table repeats until stopped.
                        If CheckBoxSendCont.Checked AndAlso ms.Count = 0 Then
                            Dim even As Boolean = AddMoves(ms) <> 0
                        End If
                        TalkCmc.SendMoves(ms)
                        If Not CheckBoxSendCont.Checked Then
                            ' In counted mode, an empty queue means all repeats have been sent, so
                            ' a programmatic Start click toggles the run off.
                            If ms.Count = 0 AndAlso startFlag Then
                                ButtonStart.PerformClick()
                            End If
                        End If
                    End SyncLock
                Catch ex As Vallerix.Cmm.Driver.Devices.Exception
                    ' Stops the run before showing the blocking message box, so later ticks do not
                    ' keep sending.
                    If startFlag Then ButtonStart.PerformClick()
                    Trace.TraceData(Me.GetType().FullName, version, TraceEventType.Error, baseId + 2, ex)
                    MsgBox(ex.Message, MsgBoxStyle.Critical, source + "-CNC-Moving")
                End Try
            End If


            'Also get the status to show the current mode
            Dim isHome As Boolean
            Dim isSpindleAdvanced As Boolean = False
            Dim isSpindleOn As Boolean
            Dim isDoorClosed As Boolean = False
            Dim isCoordSystemLeft, isAxisInPosition As Boolean
            Dim isTableAPT As Boolean = False
            Dim isMasterSlider As Boolean = False
            Dim mode As CmcModes
            Dim phase As CmcPhases
            Dim xMotor As Double = 0
            Dim yMotor As Double = 0
            Dim zMotor As Double = 0
            Dim aMotor As Double = 0
            Dim xScale As Double = 0
            Dim yScale As Double = 0
            Dim zScale As Double = 0
            Dim aScale As Double = 0
            Dim rzAngle As Double = 0

            ' The status is queried on every tick, even when nothing is being sent, so the mode
            ' label stays current.
            TalkCmc.GetStatus(isHome, isSpindleAdvanced, isSpindleOn, isDoorClosed, isCoordSystemLeft, isAxisInPosition, isTableAPT, isMasterSlider, mode, phase, xMotor, yMotor, zMotor, aMotor, xScale, yScale, zScale, aScale, rzAngle)

            lMode.Text = TalkCmc.GetModeName(mode)


        Catch ex As Vallerix.Cmm.Driver.Devices.Exception
            ' Clears the reentry flag before rethrowing so that later ticks are not skipped.
            isInTimer = False
            Throw ex
        End Try
        isInTimer = False
    End Sub
    Public Overrides ReadOnly Property Service_Settings() As System.Configuration.ApplicationSettingsBase
        Get
            Return ServiceSettings.Default
        End Get
    End Property
    Protected Overrides Sub Service_OnAdvancedUser(ByVal flag As Boolean)
        MyBase.Service_OnAdvancedUser(flag)
        ' The menu item and toolbar button appear only for advanced users, and an open window is
        ' hidden when that right is removed.
        tsmi.Visible = flag
        tsb.Visible = flag
        If Me.Visible And Not flag Then Me.Hide()
    End Sub
    Protected Overrides Sub Service_OnUnload()
        MyBase.Service_OnUnload()
        ' Saves the edited move table when the service unloads.
        CNCMovesData.Save()
    End Sub
    Private Sub CheckBoxSendCont_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxSendCont.CheckedChanged
        ' The repeat count only applies to counted runs, so it is disabled in continuous mode.
        NumericUpDownNRepeats.Enabled = Not CheckBoxSendCont.Checked
    End Sub

    Private Sub bStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bStop.Click
        ' Homing the controller comes first; then the run is toggled off and any queued moves are
        ' dropped.
        TalkCmc.Mode = CmcModes.Home

        If startFlag Then
            ButtonStart.PerformClick()
        End If
        SyncLock ms_lock
            ms.Clear()
        End SyncLock
        ' Short pause after clearing the queue before probe measuring is switched back on.
        Sleep(10)
        TalkCmc.Options.Probe.MeasuringEnabled = True
    End Sub

    Private Sub bAddProbePoints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAddProbePoints.Click
        Dim probePoints As New List(Of IProbePoint)
        TalkCmc.GetProbePoints(probePoints)
        ' At least two probe points are needed; only the first two are used, and fewer than two
        ' adds nothing.
        If probePoints.Count > 1 Then
            AddProbePoints(probePoints(0).X, probePoints(0).Y, probePoints(0).Z, probePoints(1).X, probePoints(1).Y, probePoints(1).Z)
        End If
    End Sub

    ''' <summary>
    ''' Queue shared between the UI thread, which fills and clears it, and the dispatch thread,
    ''' which sends it; ms_lock guards both sides.
    ''' </summary>
    Private ms As New Queue(Of IMovePoint)
    Private ms_lock As New Object

    Private Sub DataGridView1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating
        ' Only numeric text or an empty cell is accepted; anything else cancels the edit and keeps
        ' focus in the cell.
        If IsNumeric(e.FormattedValue) OrElse e.FormattedValue = "" Then
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCNCmode.Click
        ' Switches the controller into CNC mode.
        TalkCmc.Mode = CmcModes.CNC
    End Sub

#End Region

End Class
