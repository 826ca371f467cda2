' Runs a steady-state servo test on the selected CNC axis and turns the gathered traces into a
' report chart, CSV data and error figures. OnStart builds a data-item set for the axis, switches
' it to servo power, starts a gather and pumps the message loop until the gather callback supplies
' a plot name or OnKill sets the cancel flag. The traces become chart series. One chart feeds the
' CSV and a second renders an 800x600 image. Results for X, Y, Z and A go into one
' ReportSteadyStateData instance, which OnDataCollectionChanged registers in the shared data
' collection.
Imports System.Drawing

Imports Vallerix.BrileLin.Driver
Imports Vallerix.Cmm.Driver

Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Forms.Charts
Imports Vallerix.Cmm.Support.Toolbox
Imports Vallerix.Cmm.Support.Toolbox.Chart


''' <summary>
''' Report form for the steady-state test; OnStart does the work and MotorSelected only refreshes
''' the rotary flag used to pick units.
''' </summary>
Public Class ReportSteadyState

#Region "Declarations"
    Public Shared ClassKey As Integer = 5

    ''' <summary>
    ''' The single result holder for this form, refilled per axis on each run so results for
    ''' different axes accumulate in it.
    ''' </summary>
    Private pData As ReportSteadyStateData = New ReportSteadyStateData

#End Region


#Region "Construction"


    Public Sub New()
        ' Dieser Aufruf ist für den Designer.
        InitializeComponent()
    End Sub

#End Region


#Region "Functions"


    ''' <summary>
    ''' A counts as rotary only when the rotary option is enabled, while D and E are always rotary;
    ''' OnStart reads the resulting flag to choose the unit string.
    ''' </summary>
    Protected Overrides Sub MotorSelected()
        RemoveHandlers()
        ReadValues()
        If (pAxis = Devices.CmcAxes.A And TalkCmc.Options.Rotary.RotEnable) Or pAxis = Devices.CmcAxes.D Or pAxis = Devices.CmcAxes.E Then
            rotaryFlag = True
        Else
            rotaryFlag = False
        End If
        AddHandlers()
    End Sub

#End Region


#Region "Listener"

    ''' <summary>
    ''' Set in MotorSelected and read in OnStart, so a motor must be selected before starting for
    ''' the unit choice to match the current axis.
    ''' </summary>
    Private rotaryFlag As Boolean

    Public Overrides ReadOnly Property IsMotorSelectionNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsMotorStatusNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsBrakeSelectionNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsMotorControlsNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property IsTwinDriveNeeded As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Key As Integer
        Get
            Return ClassKey
        End Get
    End Property
    Public Overrides ReadOnly Property Title As String
        Get
            Return "CNC Steady State"
        End Get
    End Property


    Dim ip08 As Integer
    Dim ip09 As Integer
    Dim ip60 As Integer

    Public Overrides ReadOnly Property Dispatch_Thread_Time As Integer
        Get
            Return 500
        End Get
    End Property

    ''' <summary>
    ''' The Contains check keeps pData from being added twice when the collection changes again.
    ''' </summary>
    Protected Overrides Sub OnDataCollectionChanged()

        If Not pDataCollection.Contains(pData) Then
            pDataCollection.Add(pData)
        End If

    End Sub

    Public Overrides Sub OnDoJob()
        Me.Start_PerformClick()
    End Sub

    ''' <summary>
    ''' Sets both flags so that the waiting loop in OnStart ends even if the gather callback never
    ''' delivers a plot name.
    ''' </summary>
    Protected Overrides Sub OnKill()
        TalkCmc.Controller.Send("M85=0")
        abort = True
        cancel = True
    End Sub

    Protected Overrides Sub OnStart()


        lMotorStatus.Text = "..."

        ' The notice does not stop the run; the report continues once the box is closed.
        If Not TalkCmc.IsServoPowerOn Then MsgBox("Servo power is missing... press Servo power ON", MsgBoxStyle.Information, source + "-Report " + Title)


        ReadValues()


        Dim time As Single


        ' Scale factor handed to the data-item set along with the unit.
        Dim pmul As Double = TalkCmc.Motors(motor).ScaleRes

        Dim funit As String

        ' An A axis that is rotary plots in "rev" and D or E in "deg"; every non-rotary axis,
        ' including A with the rotary option off, plots in "mm".
        If rotaryFlag Then
            If pAxis = Devices.CmcAxes.A Then
                funit = "rev"
            Else
                funit = "deg"
            End If
        Else
            funit = "mm"
        End If


        Dim chartName As String = Title & " " + TalkCmc.Motors(pAxis).Name + " Axis"

        Dim _time_in_millisec As Double
        'Select the selected reporttab:
        Select Case TabControlTrajectory.SelectedTab.Name
            Case TabPageRamp.Name
                ' Settings hold seconds, so 2.5 becomes 2500 ms and the description reads "
                ' t=2500[ms]"; with any other tab selected both values stay 0.
                _time_in_millisec = ServiceSettings.Default.SteadyStateTime * 1000
                time = _time_in_millisec
        End Select
        Dim desU As String = " t=" + CStr(_time_in_millisec) + "[ms]"


        ' Query strings join "I", the axis enum's numeric value and a suffix, so an axis of value
        ' 1 queries "I108"; only ip08 is passed on below.
        ip08 = TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "08")
        ip09 = TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "09")
        ip60 = TalkCmc.Controller.SendQuery("I" & Val(pAxis) & "60")

        Dim Ax As String
        Dim _strKeyGroup As String

        ' Axis value 1 gives Ax "M01" and the key group "Report.Tuning.M01", which the chart
        ' series are created under.
        Ax = "M" + Val(pAxis).ToString("00")
        _strKeyGroup = "Report.Tuning." & Ax

        Me.CreateDataItemSetTunning(_strKeyGroup, Ax, funit, pmul, ip08)


        TalkDG.DataItemSetSelected.Samples = ServiceSettings.Default.PlotSamples
        TalkDG.DataItemSetSelected.Time = time

        TalkCmc.Mode = Devices.CmcModes.ServoPower


        ' Clearing both before the gather keeps a previous run's results from ending the wait loop
        ' at once.
        plot_name = Nothing
        dataItems = Nothing
        TalkDG.Gather(AddressOf talkDG_GatherDataCallBack, "GATHER")

        ' Polls every 10 ms and calls DoEvents so the form stays responsive while the gather
        ' callback runs.
        Do
            Threading.Thread.Sleep(10)
            Application.DoEvents()
        Loop Until plot_name IsNot Nothing Or cancel

        ' Runs on both completion and cancel, so the axis always leaves servo mode after the
        ' gather.
        ' 022's CmcModes has no HoldOLTorque/OpenLoop: Emergency is the mode the report leaves axes in.
        TalkCmc.Mode = Devices.CmcModes.Emergency


        ' A cancelled run leaves dataItems as Nothing, so no chart or result is produced.
        If dataItems IsNot Nothing Then

            Dim ser As List(Of LineChartSeries)

            ser = New List(Of LineChartSeries)

            For Each DataItem As IDataItem In dataItems.Values
                ' Series live in a shared dictionary keyed by item name and plot name; existing
                ' entries are reused rather than rebuilt.
                Dim itemKey As String = LineChartSeries.GetKey(DataItem.Name, plot_name)
                Dim lcs As LineChartSeries

                If LineChartSeries.Series.ContainsKey(itemKey) Then
                    lcs = LineChartSeries.Series(itemKey)
                Else
                    lcs = New LineChartSeries(_strKeyGroup, DataItem.Name, plot_name)
                End If

                ser.Add(lcs)

            Next

            ser.Sort()

            Dim dc As DataChart

            Dim data As CsvData

            Dim dci As DataChart


            'DataChart, because we generate two graphs for each axis with its image and csv data:
            dci = New DataChart
            ' This chart only supplies the CSV text; the image comes from the second chart below.
            dci.SetData(chartName, desU, Now, ser)
            'Create the csv data for the report
            data = New CsvData(dci.LineChart.GetStringCsv)

            Dim Idapos As LineChartSeries
            Dim Ipedapos As LineChartSeries

            Dim seriesKey As String

            ' The two series used for the error figures are looked up by the same key scheme as
            ' the plotted series.
            seriesKey = LineChartSeries.GetKey(dicp, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                'IPED Series
                Ipedapos = LineChartSeries.Series(seriesKey)
            Else
                Ipedapos = New LineChartSeries(_strKeyGroup, dicp, plot_name)
            End If
            seriesKey = LineChartSeries.GetKey(diap, plot_name)
            If LineChartSeries.Series.ContainsKey(seriesKey) Then
                'IDA Series
                Idapos = LineChartSeries.Series(seriesKey)
            Else
                Idapos = New LineChartSeries(_strKeyGroup, diap, plot_name)
            End If

            'DataChart, because we generate two graphs for each axis with its image and csv data:
            dc = New DataChart
            dc.SetData(chartName, desU, Now, ser)

            dc.LineChart.Legend.Position = LegendPosition.Bottom

            Dim img As Image = dc.LineChart.GetImage(New Size(800, 600))


            ' Only X, Y, Z and A store results, so a run on D or E builds charts but leaves pData
            ' unchanged.
            Select Case pAxis
                Case Devices.CmcAxes.X
                    pData.CsvX = data
                    pData.ImgX = img
                    ' The difference of the two series maxima and minima, e.g. maxima 0.012 and
                    ' 0.010 give ErrorMaxX 0.002.
                    pData.ErrorMaxX = Idapos.Data.Max.y - Ipedapos.Data.Max.y
                    pData.ErrorMinX = Idapos.Data.Min.y - Ipedapos.Data.Min.y

                Case Devices.CmcAxes.Y
                    pData.CsvY = data
                    pData.ImgY = img
                    pData.ErrorMaxY = Idapos.Data.Max.y - Ipedapos.Data.Max.y
                    pData.ErrorMinY = Idapos.Data.Min.y - Ipedapos.Data.Min.y

                Case Devices.CmcAxes.Z
                    pData.CsvZ = data
                    pData.ImgZ = img
                    pData.ErrorMaxZ = Idapos.Data.Max.y - Ipedapos.Data.Max.y
                    pData.ErrorMinZ = Idapos.Data.Min.y - Ipedapos.Data.Min.y

                Case Devices.CmcAxes.A
                    pData.CsvR = data
                    pData.ImgR = img
                    pData.ErrorMaxR = Idapos.Data.Max.y - Ipedapos.Data.Max.y
                    pData.ErrorMinR = Idapos.Data.Min.y - Ipedapos.Data.Min.y

            End Select


        End If

    End Sub


    Private Sub ReadValues()
    End Sub

    Private Sub AddHandlers()
    End Sub
    Private Sub RemoveHandlers()
    End Sub

    ''' <summary>
    ''' The tab caption takes the report title so the single trajectory tab reads "CNC Steady
    ''' State".
    ''' </summary>
    Private Sub Report_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        TabPageRamp.Text = Title
    End Sub


#End Region

End Class

''' <summary>
''' Holds per-axis images, CSV data and steady-state error limits; the error bands are computed from
''' the stored limits when read.
''' </summary>
Public Class ReportSteadyStateData


    Public Sub New()
    End Sub


    ''' <summary>
    ''' Builds a format pattern from the configured decimal places, e.g. 3 gives "#0.000"; a
    ''' negative setting is clamped to 0, giving "#0.".
    ''' </summary>
    Private ReadOnly Property FormatSteadyState() As String
        Get
            Return "#0." + New String("0"c, System.Math.Max(0, ServiceSettings.Default.DecimalPlacesTimeResponse))
        End Get
    End Property

    Public Property ImgX() As Image
        Get
            Return pImgX
        End Get
        Set(ByVal value As Image)
            pImgX = value
        End Set
    End Property

    Public Property ImgY() As Image
        Get
            Return pImgY
        End Get
        Set(ByVal value As Image)
            pImgY = value
        End Set
    End Property


    Public Property ImgZ() As Image
        Get
            Return pImgZ
        End Get
        Set(ByVal value As Image)
            pImgZ = value
        End Set
    End Property

    Public Property ImgR() As Image
        Get
            Return pImgR
        End Get
        Set(ByVal value As Image)
            pImgR = value
        End Set
    End Property

    Public Property CsvX() As CsvData
        Get
            Return pCsvX
        End Get
        Set(ByVal value As CsvData)
            pCsvX = value
        End Set
    End Property

    Public Property CsvY() As CsvData
        Get
            Return pCsvY
        End Get
        Set(ByVal value As CsvData)
            pCsvY = value
        End Set
    End Property

    Public Property CsvZ() As CsvData
        Get
            Return pCsvZ
        End Get
        Set(ByVal value As CsvData)
            pCsvZ = value
        End Set
    End Property

    Public Property CsvR() As CsvData
        Get
            Return pCsvR
        End Get
        Set(ByVal value As CsvData)
            pCsvR = value
        End Set
    End Property

#Region "variables"
    Private pErrorMaxX As Double
    Private pErrorMinX As Double
    Private pErrorMaxY As Double
    Private pErrorMinY As Double
    Private pErrorMaxZ As Double
    Private pErrorMinZ As Double
    Private pErrorMaxR As Double
    Private pErrorMinR As Double

    Private pImgX As Image
    Private pImgY As Image
    Private pImgZ As Image
    Private pImgR As Image

    Private pCsvX As CsvData
    Private pCsvY As CsvData
    Private pCsvZ As CsvData
    Private pCsvR As CsvData


#End Region

    Public Property ErrorMaxX() As Double
        Set(ByVal value As Double)
            pErrorMaxX = value
        End Set
        Get
            Return pErrorMaxX
        End Get
    End Property

    Public Property ErrorMaxY() As Double
        Set(ByVal value As Double)
            pErrorMaxY = value
        End Set
        Get
            Return pErrorMaxY
        End Get
    End Property

    Public Property ErrorMaxZ() As Double
        Set(ByVal value As Double)
            pErrorMaxZ = value
        End Set
        Get
            Return pErrorMaxZ
        End Get
    End Property

    Public Property ErrorMaxR() As Double
        Set(ByVal value As Double)
            pErrorMaxR = value
        End Set
        Get
            Return pErrorMaxR
        End Get
    End Property

    Public Property ErrorMinX() As Double
        Set(ByVal value As Double)
            pErrorMinX = value
        End Set
        Get
            Return pErrorMinX
        End Get
    End Property

    Public Property ErrorMinY() As Double
        Set(ByVal value As Double)
            pErrorMinY = value
        End Set
        Get
            Return pErrorMinY
        End Get
    End Property

    Public Property ErrorMinZ() As Double
        Set(ByVal value As Double)
            pErrorMinZ = value
        End Set
        Get
            Return pErrorMinZ
        End Get
    End Property

    Public Property ErrorMinR() As Double
        Set(ByVal value As Double)
            pErrorMinR = value
        End Set
        Get
            Return pErrorMinR
        End Get
    End Property

    ''' <summary>
    ''' Width of the error band, max minus min, rounded through the format pattern and converted
    ''' back from the formatted string to Double; e.g. 0.0021 - (-0.0014) with 3 places gives 0.004.
    ''' </summary>
    Public ReadOnly Property ErrorBandX() As Double
        Get
            Return Format(pErrorMaxX - pErrorMinX, Me.FormatSteadyState)
        End Get
    End Property


    ''' <summary>
    ''' Same band calculation as ErrorBandX, using the Y limits.
    ''' </summary>
    Public ReadOnly Property ErrorBandY() As Double
        Get
            Return Format(pErrorMaxY - pErrorMinY, Me.FormatSteadyState)
        End Get
    End Property


    ''' <summary>
    ''' Same band calculation as ErrorBandX, using the Z limits.
    ''' </summary>
    Public ReadOnly Property ErrorBandZ() As Double
        Get
            Return Format(pErrorMaxZ - pErrorMinZ, Me.FormatSteadyState)
        End Get
    End Property


    ''' <summary>
    ''' Same band calculation as ErrorBandX, using the limits stored for the A axis.
    ''' </summary>
    Public ReadOnly Property ErrorBandR() As Double
        Get
            Return Format(pErrorMaxR - pErrorMinR, Me.FormatSteadyState)
        End Get
    End Property


End Class
