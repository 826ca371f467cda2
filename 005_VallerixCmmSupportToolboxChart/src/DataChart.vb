' Hosts one line chart control that fills this user control, built either alone or with control
' and axis tool strips handed to the chart. Callers load titles and series with SetData, or change
' only the titles and repaint with RefreshData. A shared tool strip's button clicks can be
' attached to the chart and detached again, and the handlers flag makes a repeated call of either
' do nothing. The chart's delete event is raised again from this control.
Imports Vallerix.Cmm.Support
Public Class DataChart

    Public WithEvents LineChart As Forms.LineChartControl

    ''' <summary>
    ''' True while the tool strip clicks are attached; AddHandlers and RemoveHandlers test and flip
    ''' it, so a second call in a row returns early.
    ''' </summary>
    Dim handlers As Boolean
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LineChart = New Forms.LineChartControl()

        ' With Fill docking, the chart follows this control's size once layout runs, so the fixed
        ' size below only holds until then.
        Me.LineChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LineChart.Location = New System.Drawing.Point(0, 0)
        Me.LineChart.Name = "LineChart"
        Me.LineChart.Size = New System.Drawing.Size(592, 366)
        Me.LineChart.TabIndex = 0
        Me.LineChart.TabStop = False
        Me.Controls.Add(Me.LineChart)

    End Sub
    Public Sub New(ByVal tsControl As Forms.ChartControlToolStrip, ByVal tsX As Forms.ChartAxisToolStrip, ByVal tsY1 As Forms.ChartAxisToolStrip, ByVal tsY2 As Forms.ChartAxisToolStrip)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LineChart = New Forms.LineChartControl(tsControl, tsX, tsY1, tsY2)

        Me.LineChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LineChart.Location = New System.Drawing.Point(0, 0)
        Me.LineChart.Name = "LineChart"
        Me.LineChart.Size = New System.Drawing.Size(592, 366)
        Me.LineChart.TabIndex = 0
        Me.LineChart.TabStop = False
        Me.Controls.Add(Me.LineChart)


    End Sub

    ''' <summary>
    ''' Joins the shared toolbar's save, copy and delete buttons to this chart; handlers keeps it once.
    ''' </summary>
    Public Sub AddHandlers(ByVal tsControl As Forms.ChartControlToolStrip)
        If handlers Then Return
        AddHandler tsControl.tsbSaveAs.Click, AddressOf LineChart.tsbSaveAs_Click
        ' Both save buttons share the chart's single save handler.
        AddHandler tsControl.tsbSaveWithCommentAs.Click, AddressOf LineChart.tsbSaveAs_Click
        AddHandler tsControl.tsbCopy.Click, AddressOf LineChart.tsbCopy_Click
        AddHandler tsControl.tsbDelete.Click, AddressOf LineChart.tsbDelete_Click
        handlers = True
    End Sub

    ''' <summary>
    ''' Pass the same tool strip given to AddHandlers, because only the flag is stored, not the
    ''' strip.
    ''' </summary>
    Public Sub RemoveHandlers(ByVal tsControl As Forms.ChartControlToolStrip)
        If Not handlers Then Return
        RemoveHandler tsControl.tsbSaveAs.Click, AddressOf LineChart.tsbSaveAs_Click
        RemoveHandler tsControl.tsbSaveWithCommentAs.Click, AddressOf LineChart.tsbSaveAs_Click
        RemoveHandler tsControl.tsbCopy.Click, AddressOf LineChart.tsbCopy_Click
        RemoveHandler tsControl.tsbDelete.Click, AddressOf LineChart.tsbDelete_Click
        handlers = False
    End Sub

    Public Sub SetData(ByVal title As String, ByVal subtitle As String, ByVal footnote As String, ByVal serieslist As List(Of Forms.LineChartSeries))

        LineChart.Title = title
        LineChart.SubTitle = subtitle
        LineChart.Footnote = footnote

        LineChart.AddSeriesList(serieslist)

    End Sub

    Public Sub RefreshData(ByVal title As String, ByVal subtitle As String, ByVal footnote As String)

        LineChart.Title = title
        LineChart.SubTitle = subtitle
        LineChart.Footnote = footnote

        ' Only the titles change here; the series the chart already holds are kept.
        LineChart.Refresh()

    End Sub

    Public Event DeleteEvent(ByVal sender As Object, ByVal e As System.EventArgs)
    Private Sub LineChart_DeleteEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineChart.DeleteEvent
        ' Listeners get this control as sender and new empty arguments, not the chart's own.
        RaiseEvent DeleteEvent(Me, New System.EventArgs)

    End Sub
    ''' <summary>
    ''' True suspends and False resumes, so the calls should come in pairs to let the chart lay out
    ''' again.
    ''' </summary>
    Public Sub SuspendChartLayout(ByVal enabled As Boolean)
        If enabled Then
            LineChart.SuspendLayout()
        Else
            LineChart.ResumeLayout()
        End If

    End Sub

    Public Property Draws() As Integer
        Get
            Return LineChart.Draws
        End Get
        Set(ByVal value As Integer)
            LineChart.Draws = value
        End Set
    End Property

End Class
