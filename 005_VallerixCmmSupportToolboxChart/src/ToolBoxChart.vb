' Hosts one or more DataChart controls on the tabs of TabControlCharts, all wired to the same
' control strip (tsControl) and the same three axis strips. Only the chart on the selected tab
' should receive tsControl events, so the tab selection handlers detach the strip from the
' outgoing chart and attach it to the incoming one. The FFT and PSD buttons build a derived data
' item set through the shared DataGathering service. They compute it from the selected chart's
' series and show the result in a second ToolBoxChart window, which is created once per title and
' reused afterwards.
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.BrileLin.Driver
Imports Vallerix.Services


Public Class ToolBoxChart


    ''' <summary>
    ''' Real time base (for data gathering)
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _talkDG As DataGathering

    ''' <summary>
    ''' fft_available controls whether the FFT and PSD buttons are shown; the windows that show FFT
    ''' or PSD results are created with False.
    ''' </summary>
    Public Sub New(fft_available As Boolean)
        InitializeComponent()
        ' Must run before any SetData call, because SetData passes the axis strips created here to
        ' each new DataChart.
        Initialization()

        tsbFft.Visible = fft_available
        tsbPSD.Visible = fft_available
        psdMode = False
    End Sub

    Private Sub Initialization()
        ' One instance of each strip per window; every DataChart created by SetData receives these
        ' same objects.
        tsX = New ChartAxisToolStrip()
        tsY1 = New ChartAxisToolStrip()
        tsY2 = New ChartAxisToolStrip()

        '
        'tsx
        '
        Me.tsX.Dock = System.Windows.Forms.DockStyle.None
        Me.tsX.Location = New System.Drawing.Point(3, 0)
        Me.tsX.Name = "tsX"
        Me.tsX.Size = New System.Drawing.Size(275, 25)
        Me.tsX.TabIndex = 0
        '
        'tsy1
        '
        Me.tsY1.Dock = System.Windows.Forms.DockStyle.None
        Me.tsY1.Location = New System.Drawing.Point(0, 3)
        Me.tsY1.Name = "tsY1"
        Me.tsY1.Size = New System.Drawing.Size(61, 95)
        Me.tsY1.TabIndex = 0
        ' 
        'tsY2
        '
        Me.tsY2.Dock = System.Windows.Forms.DockStyle.None
        Me.tsY2.Location = New System.Drawing.Point(0, 3)
        Me.tsY2.Name = "tsY2"
        Me.tsY2.Size = New System.Drawing.Size(61, 95)
        Me.tsY2.TabIndex = 0

    End Sub

    ''' <summary>
    ''' Each call adds a new tab named plot_name and selects it. The window caption is taken from
    ''' the category only while it is still empty, so later calls with other categories leave it
    ''' unchanged.
    ''' </summary>
    Public Sub SetData(ByVal category As String, ByVal subCategory As String, ByVal serieslist As List(Of LineChartSeries), ByVal plot_name As String)
        If Me.Text = "" Then
            Me.Text = category
        End If

        Dim dc As New DataChart(tsControl, tsX, tsY1, tsY2)
        dc.SetData(category, subCategory, plot_name, serieslist)
        dc.Dock = DockStyle.Fill

        ' Paired with the RemoveHandler in DataChart_DeleteEvent, which also removes the tab.
        AddHandler dc.DeleteEvent, AddressOf DataChart_DeleteEvent
        Dim newTab As New TabPage(plot_name)

        newTab.Controls.Add(dc)

        TabControlCharts.TabPages.Add(newTab)
        TabControlCharts.SelectedTab = newTab

        ' Attaches the shared control strip to the chart that has just become visible.
        dc.AddHandlers(tsControl)
    End Sub
    ''' <summary>
    ''' Hides FFT and PSD and replaces the data of the chart on the first tab instead of adding a
    ''' tab. With no tabs it falls back to SetData, which creates the first one.
    ''' </summary>
    Public Sub ChangeData(ByVal category As String, ByVal subCategory As String, ByVal serieslist As List(Of LineChartSeries), ByVal plot_name As String)
        tsbFft.Visible = False
        tsbPSD.Visible = False
        If TabControlCharts.TabPages.Count > 0 Then
            ' Relies on SetData having placed the DataChart as the tab page's only control.
            Dim dc As DataChart = TabControlCharts.TabPages(0).Controls(0)
            dc.SetData(category, subCategory, plot_name, serieslist)
        Else
            SetData(category, subCategory, serieslist, plot_name)
        End If
    End Sub
    ''' <summary>
    ''' Does nothing when no tab exists yet.
    ''' </summary>
    Public Sub RefreshData(ByVal category As String, ByVal subCategory As String, ByVal plot_name As String)
        If TabControlCharts.TabPages.Count > 0 Then
            Dim dc As DataChart = TabControlCharts.TabPages(0).Controls(0)
            dc.RefreshData(category, subCategory, plot_name)
        End If
    End Sub

    ''' <summary>
    ''' Runs when a chart asks to be deleted. It unhooks the chart from this form and the control
    ''' strip, then removes and disposes its tab page. Only an exact DataChart type is accepted.
    ''' </summary>
    Private Sub DataChart_DeleteEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If sender.GetType() Is GetType(DataChart) Then
            Dim dc As DataChart = sender
            RemoveHandler dc.DeleteEvent, AddressOf DataChart_DeleteEvent
            dc.RemoveHandlers(tsControl)

            If Not (dc.Parent Is Nothing) Then
                TabControlCharts.TabPages.Remove(dc.Parent)
                dc.Parent.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Detaches the control strip from the chart that is being left, so toolbar actions do not
    ''' reach hidden charts.
    ''' </summary>
    Private Sub TabControlCharts_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControlCharts.Deselecting
        If e.TabPage IsNot Nothing Then
            Dim dc As DataChart = e.TabPage.Controls(0)
            If dc IsNot Nothing Then
                dc.RemoveHandlers(tsControl)
            End If
        End If
    End Sub

    Private Sub TabControlCharts_Selecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControlCharts.Selecting

        If e.TabPage IsNot Nothing Then
            Dim dc As DataChart = e.TabPage.Controls(0)
            ' Notifies the incoming chart before the control strip is attached to it.
            dc.LineChart.TabChanged()
            If dc IsNot Nothing Then
                dc.AddHandlers(tsControl)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Acts on the selected tab only; SelectedTab is dereferenced directly, so at least one tab
    ''' must exist.
    ''' </summary>
    Public Sub SuspendChartLayout(ByVal enabled As Boolean)
        If TabControlCharts.SelectedTab.Controls(0) IsNot Nothing Then
            Dim dc As DataChart = TabControlCharts.SelectedTab.Controls(0)
            If dc IsNot Nothing Then
                dc.SuspendChartLayout(enabled)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads and writes the value on the selected tab's chart; the getter returns 0 when that tab
    ''' holds no chart.
    ''' </summary>
    Public Property Draws() As Integer
        Get
            If TabControlCharts.SelectedTab.Controls(0) IsNot Nothing Then
                Dim dc As DataChart = TabControlCharts.SelectedTab.Controls(0)
                If dc IsNot Nothing Then
                    Return dc.Draws
                End If
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            If TabControlCharts.SelectedTab.Controls(0) IsNot Nothing Then
                Dim dc As DataChart = TabControlCharts.SelectedTab.Controls(0)
                If dc IsNot Nothing Then
                    dc.Draws = value
                End If
            End If
        End Set

    End Property

    Friend WithEvents tsX As ChartAxisToolStrip
    Friend WithEvents tsY1 As ChartAxisToolStrip
    Friend WithEvents tsY2 As ChartAxisToolStrip

    ''' <summary>
    ''' Set by each FFT or PSD click before any use; True selects the PSD path.
    ''' </summary>
    Private psdMode As Boolean


    ''' <summary>
    ''' One handler serves both buttons. It builds a data item set named after the chart title plus
    ''' ".FFT" or ".PSD". For each usable series it adds a math source and snapshots the source
    ''' points under a timestamp key. It then calculates every item and shows the resulting series
    ''' in a derived window.
    ''' </summary>
    Private Sub tsbFft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFft.Click, tsbPSD.Click
        Dim dc As DataChart
        Dim chartToolBox As ToolBoxChart
        Dim newTitle As String

        ' Buttons are told apart by name, so the two buttons must keep distinct names.
        If CType(sender, ToolStripButton).Name = tsbPSD.Name Then
            psdMode = True
        Else
            psdMode = False
        End If


        If TabControlCharts.SelectedTab IsNot Nothing AndAlso TabControlCharts.SelectedTab.Controls(0) IsNot Nothing Then
            dc = CType(TabControlCharts.SelectedTab.Controls(0), DataChart)
            If dc IsNot Nothing Then
                Dim slist As New List(Of LineChartSeries)

                ' The time string keys the copied points and the new series, and it also becomes
                ' the tab name in the derived window.
                Dim t As String = Now.ToLongTimeString()            'First, add the new item to the datagatherer
                Dim subCategory As String = TabControlCharts.SelectedTab.Text
                Dim fftName As String

                ' For example, the title "Speed" gives the set name "Speed.PSD" or "Speed.FFT".
                If psdMode Then
                    fftName = dc.LineChart.Title & ".PSD"
                Else
                    fftName = dc.LineChart.Title & ".FFT"
                End If

                Dim newDIS As Boolean
                ' Reuses an existing set of that name or creates it, and makes it the selected set
                ' of the gathering service either way.
                If DataItemSet.Exists(fftName) = True Then
                    TalkDG.DataItemSetSelectedName = fftName
                    newDIS = False
                Else
                    DataItemSet.Create(fftName)
                    TalkDG.DataItemSetSelectedName = fftName
                    newDIS = True
                End If
                Dim dgList As DataItemSet = TalkDG.DataItemSetSelected
                ' Clearing the set lets repeated clicks rebuild it from the current series
                ' selection rather than adding more items.
                dgList.Clear()

                If dgList IsNot Nothing AndAlso dgList.Name = fftName Then
                    Dim slDC As Dictionary(Of String, LineChartSeries) = dc.LineChart.GetSeriesDictionary
                    Dim mylbi As ToolStripMenuItem
                    ' Only enabled menu entries whose text matches a series in the selected chart
                    ' are processed.
                    For Each mylbi In tsControl.tssbSeries.DropDownItems
                        If slDC.ContainsKey(mylbi.Text) And mylbi.Enabled Then
                            Dim fftSeriesHeader As String = ""
                            If psdMode Then
                                fftSeriesHeader = "PSD." & mylbi.Text
                                Dim psdUnits As String = slDC(mylbi.Text).Format.YUnits
                                ' For units "m" this gives "m^2/[Hz]"; an empty unit string stays
                                ' empty.
                                If psdUnits.Length > 0 Then
                                    psdUnits = psdUnits & "^2/[Hz]"
                                End If
                                dgList.AddDataMathSource(fftSeriesHeader, DataMathOperations.PSD, mylbi.Text, Nothing, 0, 1, psdUnits, "Freq [Hz]", False)
                            Else
                                fftSeriesHeader = "FFT." & mylbi.Text
                                dgList.AddDataMathSource(fftSeriesHeader, DataMathOperations.FFT, mylbi.Text, Nothing, 0, 1, slDC(mylbi.Text).Format.YUnits, "Freq [Hz]", False)
                            End If
                            ' Each source series and its derived series are added with the
                            ' source's sort index and color. The derived item also carries the
                            ' menu entry's Checked state.
                            DataItemSet.AddItem(fftName, mylbi.Text, slDC(mylbi.Text).Format.SortIndex, False, True, slDC(mylbi.Text).Format.Color)
                            DataItemSet.AddItem(fftName, fftSeriesHeader, slDC(mylbi.Text).Format.SortIndex, mylbi.Checked, False, slDC(mylbi.Text).Format.Color)
                            'Make copy of the serie
                            Vallerix.BrileLin.Driver.DataBaseItem.DataItems(Vallerix.BrileLin.Driver.DataBaseItem.GetKey(fftName, mylbi.Text))(t) = New Vallerix.Collections.ObservableCollection(Of PointF)(slDC(mylbi.Text).Format(subCategory))

                        End If
                    Next


                    ' Calculates each item at timestamp t over the chart's current X zoom range.
                    ' An existing series with the same name and timestamp key is reused instead of
                    ' creating a new one.
                    For Each ditm As IDataItem In dgList.Values
                        ditm.Calculate(t, dc.LineChart.ZoomLimits("X"))
                        Dim key As String = LineChartSeries.GetKey(ditm.Name, t)
                        Dim serie As LineChartSeries
                        If LineChartSeries.Series.ContainsKey(key) Then
                            serie = LineChartSeries.Series(key)
                        Else
                            serie = New LineChartSeries(fftName, ditm.Name, t)
                        End If
                        slist.Add(serie)
                    Next
                End If
                slist.Sort()
                If psdMode Then
                    ' For example, the title "Speed" gives "PSD Speed" or "FFT Speed", which is
                    ' also the key in mToolBoxCharts.
                    newTitle = "PSD " & dc.LineChart.Title
                Else
                    newTitle = "FFT " & dc.LineChart.Title
                End If

                Dim newSubTitle As String = dc.LineChart.SubTitle
                ' An open derived window for this title gets another tab named t; otherwise a new
                ' window is made.
                If mToolBoxCharts.ContainsKey(newTitle) Then
                    chartToolBox = mToolBoxCharts(newTitle)
                    chartToolBox.SetData(newTitle, newSubTitle, slist, t)
                Else
                    ' False hides FFT and PSD on the derived window.
                    chartToolBox = New ToolBoxChart(False)
                    chartToolBox.MdiParent = MdiParent

                    chartToolBox.SetData(newTitle, newSubTitle, slist, t)
                    mToolBoxCharts.Add(newTitle, chartToolBox)
                    ' Lets the dictionary drop the window when it closes, so the next click
                    ' creates a fresh one.
                    AddHandler chartToolBox.FormClosed, AddressOf DataChart_FormClosed
                End If
                chartToolBox.Show()
                ' Show alone does not restore a minimized window that is being reused.
                If chartToolBox.WindowState = FormWindowState.Minimized Then
                    chartToolBox.WindowState = FormWindowState.Normal
                End If
                chartToolBox.BringToFront()

            End If
        End If
    End Sub


    ''' <summary>
    ''' Derived windows opened from this window, keyed by title.
    ''' </summary>
    Private mToolBoxCharts As New Dictionary(Of String, ToolBoxChart)
    Private Sub DataChart_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If sender.GetType() Is GetType(ToolBoxChart) Then
            Dim chartToolBox As ToolBoxChart = sender
            ' Looks the window up by its caption, which SetData set from newTitle when the caption
            ' was empty.
            If mToolBoxCharts.ContainsKey(chartToolBox.Text) Then
                mToolBoxCharts.Remove(chartToolBox.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks the running service up only while the cached value is Nothing. After that, every
    ''' instance shares the cached reference.
    ''' </summary>
    Protected ReadOnly Property TalkDG() As DataGathering
        Get
            If _talkDG Is Nothing Then
                _talkDG = Service.Service_GetRunningService(GetType(DataGathering))
            End If
            Return _talkDG
        End Get
    End Property

End Class
