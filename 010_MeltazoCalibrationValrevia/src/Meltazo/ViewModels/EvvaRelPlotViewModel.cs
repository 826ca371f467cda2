namespace Meltazo.Calibration.Valrevia.Meltazo.ViewModels
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Windows.Data;
    using System.Windows.Input;
    using System.Windows.Media;

    using Model.Analysis;
    using Model.Constants;
    using Model.Interface;
    using Model.Library;

    using Infrastructure.Constants;
    using Infrastructure.Entities;
    using Infrastructure.Library.Events;
    using Infrastructure.Library.Graph;
    using Infrastructure.Interfaces;
    using Infrastructure.Library.ViewModels;
    using Infrastructure.Services;

    using OxyPlot;
    using OxyPlot.Axes;
    using OxyPlot.Series;
    using OxyPlot.Annotations;

    using UnitService.Interface;

    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.PubSubEvents;

    using global::Meltazo.Calibration.Valrevia.Meltazo.Services;

    using LonsbroughAreaSeries = Infrastructure.Library.Graph.LonsbroughAreaSeries;
    using GraphControlViewModel = Infrastructure.Library.ViewModels.GraphControlViewModel;
    using PngExporter = OxyPlot.Wpf.PngExporter;

    /// <summary>
    /// ViewModel for the <see cref="EvvaRelView"/>.
    /// </summary>
    public class EvvaRelPlotViewModel : EvvaRelViewModelBase, IViewModel, IDisposable, IPrintableView
    {
        #region Constructor and Dispose

        private readonly IEventAggregator m_eventAggregator;
        private readonly SubscriptionToken m_subToken;
        private ListCollectionView m_analysisFeatures;
        private CultureInfo m_curCulture;
        private AnalysisFeature m_currentFeature;
        private int m_currentFeatureIndex = -1;
        private GraphControlViewModel m_plotModel;
        private DelegateCommand m_printCommand;
        private bool m_tripletPlot;
        private IStringService m_stringService;

        /// <summary>
        /// Initializes a new instance of the <see cref="EvvaRelPlotViewModel" /> class.
        /// </summary>
        /// <param name="test">The test document for the analysis plot.</param>
        /// <param name="channelName">The name of the channel.</param>
        /// <param name="analyser">The <see cref="IAnalysisService"/> that contains the analysis of the currently selected channel.</param>
        /// <param name="eventAggregator">the UI event aggregator.</param>
        /// <param name="stringService">The string resource service.</param>
        public EvvaRelPlotViewModel(ITestDocument test, string channelName, IAnalysisService analyser, IEventAggregator eventAggregator, IStringService stringService)
            : base(channelName, test, stringService)
        {
            this.Analyser = analyser;
            this.m_stringService = stringService;
            this.m_eventAggregator = eventAggregator;
            // The token is kept so Unload can unsubscribe. Without that, the aggregator would keep
            // delivering settings events to a discarded view model.
            this.m_subToken = this.m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(this.OnSettingsChanged);
            this.m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            this.GraphModel = new GraphControlViewModel(this.m_curCulture, this.m_eventAggregator);
            this.PopulateAnalysisVM();
            this.m_printCommand = new DelegateCommand(this.PrintTheDocument);
            this.ViewPdfCommand = new DelegateCommand(this.PrintPreviewHandler);
        }

        /// <summary>
        /// UnSubscribes for events.
        /// </summary>
        public void Unload()
        {
            // After Unload, PrintCommand and ViewPdfCommand return null, so bound buttons lose
            // their commands.
            this.m_printCommand = null;
            this.ViewPdfCommand = null;
            this.m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(this.m_subToken);
        }

        /// <summary>The dispose.</summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose
        /// </summary>
        /// <param name="disposing">True when managed resources should be disposed; false when only unmanaged release.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Unsubscribing happens only on the disposing path. The class has no finalizer
                // work of its own.
                this.Unload();
            }
        }

        #endregion

        #region Commands and Properties

        /// <summary>
        /// Gets the Analyser object containing series calculated
        /// </summary>
        public IAnalysisService Analyser { get; private set; }

        /// <summary>
        /// Gets the collection of string descriptions for the ISO results.
        /// </summary>
        public ICollectionView AnalysisFeatures
        {
            get { return this.m_analysisFeatures; }
        }

        /// <summary>
        /// Gets the current analysis feature when selected from list of features.
        /// </summary>
        private AnalysisFeature CurrentFeature
        {
            get
            {
                return this.m_currentFeature;
            }

            set
            {
                // Assigning the feature redraws immediately, before listeners are told of the
                // change.
                this.m_currentFeature = value;
                this.RenderGraphPlot();
                this.OnPropertyChanged(() => this.CurrentFeature);
            }
        }

        /// <summary>
        /// Gets a value indicating whether the analysed document contains environmental condition information.
        /// </summary>
        public bool ContainsEnvironmentInfo { get; private set; }

        /// <summary>
        /// Gets or sets a value indicating whether the triplet plot should be displayed instead of the current feature.
        /// </summary>
        public bool DisplayTripletPlot
        {
            get { return this.m_tripletPlot; }
            // Setting this does not redraw. The new mode shows on the next RenderGraphPlot, for
            // example when the selected feature changes or settings change.
            set { this.m_tripletPlot = value; }
        }

        /// <summary>
        /// Gets a list of environment conditions under which the test was conducted.
        /// </summary>
        public IList<TestEnvironmentDataModel> EnvironmentCondition
        {
            get { return this.TestConditions != null ? this.TestConditions.TestEnvironment : null; }
        }

        /// <summary>
        /// Gets the GraphModel object that represents either a triplet graph or selected mode.
        /// </summary>
        public GraphControlViewModel GraphModel
        {
            get
            {
                return this.m_plotModel;
            }

            private set
            {
                this.m_plotModel = value;
                this.OnPropertyChanged(() => this.GraphModel);
            }
        }

        /// <summary>
        /// Gets or sets the colour mapping for the plot series
        /// </summary>
        public OxyColor GraphPalette { get; set; }
        
        /// <summary>
        /// Gets the print command for the viewmodel.
        /// </summary>
        public ICommand PrintCommand
        {
            get { return this.m_printCommand; }
        }

        /// <summary>
        /// Gets the Run info string when plotting individual analysis graphs.
        /// </summary>
        public string RunInfo { get; private set; }

        /// <summary>
        /// Gets the Targets string when plotting individual analysis graphs.
        /// </summary>
        public string Targets { get; private set; }

        /// <summary>
        /// Gets or sets the test conditions of the test file being analysed.
        /// </summary>
        public TestConditionsViewModel TestConditions { get; set; }

        /// <summary>
        /// Gets the friendly name to be shown in the UI.
        /// </summary>
        public string ViewName
        {
            get { return "Meltazo anlaysis"; }
        }

        /// <summary>
        /// Gets the ViewRank
        /// </summary>
        public int ViewRank
        {
            get { return 5; }
        }

        /// <summary>
        /// Gets the command to create a pdf document.
        /// </summary>
        public ICommand ViewPdfCommand { get; private set; }

        #endregion

        #region Behaviour

        /// <summary>
        /// Forces all view model bindings to update (if implemented).
        /// </summary>
        public void UpdateBindings()
        {
        }

        /// <summary>
        /// Gets called if the view is terminated.
        /// </summary>
        public void Terminating()
        {
        }

        private void AnalysisFeaturesCurrentChanged(object sender, EventArgs e)
        {
            // The position is stored so a rebuilt feature list can restore the same selection.
            this.m_currentFeatureIndex = this.m_analysisFeatures.CurrentPosition;
            this.CurrentFeature = this.m_analysisFeatures.CurrentItem as AnalysisFeature;
        }

        /// <summary>
        /// The recalculate target list.
        /// </summary>
        /// <param name="evt">The settings model event.</param>
        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            // Settings events are ignored until a test is loaded.
            if (this.Test != null)
            {
                // The key is matched by substring, so any key containing "Units" or "Locale"
                // rebuilds the graph model with the new culture and repopulates everything.
                if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
                {
                    this.m_curCulture = SettingsManager.Instance.GetCurrentCulture();
                    // A fresh graph model is created rather than reset, so axes and styles built
                    // for the old culture do not carry over.
                    this.GraphModel = new GraphControlViewModel(this.m_curCulture, this.m_eventAggregator);
                    this.PopulateAnalysisVM();
                }
            }
        }

        private void PopulateAnalysisVM()
        {
            // Units and strings must load before rendering, because every axis and point converts
            // through TargetUnit and ErrorUnit. Features are rebuilt last, and restoring the
            // selection then triggers a second render with the feature.
            this.LoadCurrentUnits();
            this.LoadStaticStrings();
            this.RenderGraphPlot();
            this.SetEnvrionmentalReadings();
            this.UpdateFeatures();
        }

        /// <summary>
        /// Print Preview the pdf formatted file
        /// Access the print service which will generate a formatted file through calls to the iso ordering convention tables.
        /// </summary>
        private void PrintPreviewHandler()
        {
            // A test with no runs is refused before any export or print work starts.
            if (this.Test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.m_stringService.GetString("NullTestDocumentMessage"));
            }

            // The plot is switched to the white style only for the PNG export and switched back
            // afterwards. A throw from the exporter would leave the white style in place.
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            // Every export writes the same file name in the temp folder, so each print or preview
            // overwrites the previous image.
            PngExporter.Export(this.GraphModel.GraphData, Path.GetTempPath() + "Analysis.png", 800, 600, OxyColors.White, 96);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            var printService = new HtmlPrintService(this.Test, this.Channel.Name, this, this.m_stringService);
            printService.Print(this.Test, this.Channel.Name, this, true);
        }

        /// <summary>
        /// Print the pdf formatted file
        /// Access the print service which will generate a formatted file through calls to the iso ordering convention tables.
        /// </summary>
        private void PrintTheDocument()
        {
            if (this.Test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.m_stringService.GetString("NullTestDocumentMessage"));
            }

            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            PngExporter.Export(this.GraphModel.GraphData, Path.GetTempPath() + "Analysis.png", 800, 600, OxyColors.White, 96);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            var printService = new HtmlPrintService(this.Test, this.Channel.Name, this, this.m_stringService);
            printService.Print(this.Test, this.Channel.Name, this, false);
        }

        /// <summary>
        /// Prints the document or single or triple analysis.
        /// </summary>
        /// <param name="path">The location for temp file to be written.</param>
        public void Print(string path)
        {
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            // Here the image goes into the caller's folder instead of the temp folder, with a
            // backslash separator appended to path.
            PngExporter.Export(this.GraphModel.GraphData, path + "\\Analysis.png", 800, 600, OxyColors.White, 96);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            var printService = new HtmlPrintService(this.Test, this.Channel.Name, this, this.m_stringService);
            printService.Print(path);
        }

        #endregion

        #region Private Members

        /// <summary>
        /// Widens the axis range so that it includes both mean deviations.
        /// </summary>
        /// <param name="axisMax">Specifies the maximum axis value</param>
        /// <param name="axisMin">Specifies the minimum axis value</param>
        /// <param name="forwardMeanDeviation">The forward mean deviation.</param>
        /// <param name="reverseMeanDeviation">The reverse mean deviation.</param>
        private static void GetMaxMinInBandBidirectional(ref double axisMax, ref double axisMin, double forwardMeanDeviation, double reverseMeanDeviation)
        {
            // The comparisons use <= and >=, so equal values simply reassign. Example: with a
            // range of -1..2 and deviations 3 and -4, the range becomes -4..3.
            if (axisMax <= forwardMeanDeviation)
            {
                axisMax = forwardMeanDeviation;
            }

            if (axisMin >= forwardMeanDeviation)
            {
                axisMin = forwardMeanDeviation;
            }

            if (axisMax <= reverseMeanDeviation)
            {
                axisMax = reverseMeanDeviation;
            }

            if (axisMin >= reverseMeanDeviation)
            {
                axisMin = reverseMeanDeviation;
            }
        }

        /// <summary>
        /// Updates the plot model with all of the series and axis info.
        /// </summary>
        private void RenderGraphPlot()
        {
            // Triplet mode ignores CurrentFeature entirely and replaces the run plot.
            if (this.m_tripletPlot)
            {
                this.RenderTripletPlot();
                return;
            }

            // Get graph colour
            var areaCol = BrushPalette.Convert(GraphStyle.GetInstance().StyleItems.AreaGraphColour);
            var graphSpecs = new GraphUnitSpecs(this.TargetUnit.Symbol, this.TargetRes, this.ErrorUnit.Symbol, this.ErrorRes);
            this.GraphModel.Reset();
            this.SetGraphTitle(this.GraphModel);

            // Add an X (bottom) axis for main target deviation.
            this.GraphModel.AddXAxis(this.m_stringService.GetSettingsCultureString("AxisPosition"), this.TargetUnit.Symbol, "X", AxisPosition.Bottom, true);

            // Break channel name down to English language ISO8282 in order to form a legible axis.
            var axisTitleKey = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.Test.Channels[this.Channel.Name].DisplayName).Split(' ');
            // Only the first token of the decoded name is localised. The remaining tokens are
            // appended without a separator, so "A B C" becomes the localised A followed by "BC".
            var axisTitle = this.m_stringService.GetSettingsCultureString(axisTitleKey[0]);
            for (int i = 1; i < axisTitleKey.Length; i++)
            {
                axisTitle += axisTitleKey[i];
            }

            // Add a Y (left) axis for main target deviation.
            this.GraphModel.AddYAxis(axisTitle, this.ErrorUnit.Symbol, "Y", AxisPosition.Left, true);

            // Add graph series.
            LonsbroughScatterSeries markerSeries = this.AddSeriesToGraphModel(areaCol, ref graphSpecs);
            if (markerSeries != null)
            {
                this.GraphModel.AddSeries(markerSeries);
            }

            // If a zero point error is specified then add an annotation to plot.
            if (this.Test.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                // The zero line is vertical at the configured offset position, converted to the
                // target unit, so it marks a position rather than an error level.
                var zeroLine = new LineAnnotation { StrokeThickness = 2, TextColor = OxyColors.Red, Text = this.m_stringService.GetSettingsCultureString("LblZeroLine") };

                // The cast assumes the stored parameter is a Measurement. Any other type throws
                // InvalidCastException.
                var zeroOffsetMeasure = (Measurement)this.Test.Result.TestParameters["Zero_point_offset_position"];
                var zeroOffset = zeroOffsetMeasure.ToUnit(this.TargetUnit).Quantity;
                zeroLine.X = zeroOffset;

                zeroLine.Color = OxyColors.LightGray;
                zeroLine.Type = LineAnnotationType.Vertical;
                this.GraphModel.AddAnnotation(zeroLine);
            }

            // The marker manipulator is added on every render, after the series exist.
            this.SetGraphPropertyManipulator();

            this.GraphModel.UpdateGraph(true);
        }

        /// <summary>
        /// Adds the run series to the graph model and, for a selected feature, its band and its min and max markers.
        /// </summary>
        /// <param name="areaCol">The graph colour.</param>
        /// <param name="graphSpecs">The graph specification which maintains the precision, units and resolutions.</param>
        /// <returns>The marker series of the selected feature, or null when no feature is selected.</returns>
        private LonsbroughScatterSeries AddSeriesToGraphModel(OxyColor areaCol, ref GraphUnitSpecs graphSpecs)
        {
            var maxXIdx = this.Test.Method.TargetInfo.NumberOfTargets;
            var runs = this.Test.Result.Runs;
            var chanName = this.Channel.Name;
            var showOnlyForwards = false;
            var showOnlyReverse = false;
            LonsbroughScatterSeries featureSeries = null;

            if (this.CurrentFeature != null)
            {
                var markerSubSeries = new LonsbroughScatterSeries(string.Empty, graphSpecs)
                {
                    MarkerSize = 4,
                    LineStyle = LineStyle.None,
                    MarkerStroke = OxyColors.Black,
                    MarkerType = MarkerType.Circle,
                    MarkerStrokeThickness = 1,
                    MarkerFill = OxyColors.Red
                };
                featureSeries = markerSubSeries;

                // Also show the whereabouts of the min and max positions on the curve.
                var canvasSeries = new LonsbroughAreaSeries(string.Empty, graphSpecs)
                {
                    Fill = OxyColor.FromAColor((byte)30, areaCol),
                    XAxisKey = "X",
                    YAxisKey = "Y",
                    DataFieldX = "NominalPosition",
                    DataFieldY = this.CurrentFeature.Name,
                    Color = OxyColor.FromAColor(30, OxyColors.CadetBlue)
                };
                // The Min run and target numbers give the measurement used for the band's lower
                // edge (yMinVal), and the Max numbers give the upper edge. These numbers are used
                // directly as zero-based indices into the run list and into the target and
                // measurement lists.
                var runMaxFeatureValIdx = this.CurrentFeature.MinRunNumber;
                var targetMaxFeatureValIdx = this.CurrentFeature.MinTargetNumber;
                var runMinFeatureValIdx = this.CurrentFeature.MaxRunNumber;
                var targetMinFeatureValIdx = this.CurrentFeature.MaxTargetNumber;

                // canvas representing interval between the start and end of the plot.
                var xMaxVal = runs[0].NominalTargets[0].ToUnit(this.TargetUnit).Quantity;
                var xMinVal = runs[0].NominalTargets[maxXIdx - 1].ToUnit(this.TargetUnit).Quantity;
                var yMinVal = runs[runMaxFeatureValIdx].ChannelMeasurements[chanName][targetMaxFeatureValIdx].Value.ValueOf.ToUnit(this.ErrorUnit).Quantity;
                var yMaxVal = runs[runMinFeatureValIdx].ChannelMeasurements[chanName][targetMinFeatureValIdx].Value.ValueOf.ToUnit(this.ErrorUnit).Quantity;
                canvasSeries.Points.Add(new DataPoint(xMaxVal, yMinVal));
                canvasSeries.Points.Add(new DataPoint(xMinVal, yMinVal));
                canvasSeries.Points2.Add(new DataPoint(xMaxVal, yMaxVal));
                canvasSeries.Points2.Add(new DataPoint(xMinVal, yMaxVal));
                this.GraphModel.AddSeries(canvasSeries);

                // point of minimum xy
                var xFeatureMaxVal = runs[runMaxFeatureValIdx].NominalTargets[targetMaxFeatureValIdx].ToUnit(this.TargetUnit).Quantity;
                var xFeatureMinVal = runs[runMinFeatureValIdx].NominalTargets[targetMinFeatureValIdx].ToUnit(this.TargetUnit).Quantity;
                // Each marker sits at the nominal position of the run and target that produced the
                // edge value, so it lands on the curve where the extreme was measured.
                markerSubSeries.Points.Add(new ScatterPoint(xFeatureMaxVal, yMinVal));
                markerSubSeries.Points.Add(new ScatterPoint(xFeatureMinVal, yMaxVal));

                // Show only forwards or reverse points
                if (this.CurrentFeature.Name == "FwRep")
                {
                    showOnlyForwards = true;
                }

                if (this.CurrentFeature.Name == "BwRep")
                {
                    showOnlyReverse = true;
                }
            }

            graphSpecs = this.SetGraphPointAndDirectionForRun(graphSpecs, maxXIdx, runs, chanName, showOnlyForwards, showOnlyReverse);
            return featureSeries;
        }

        /// <summary>
        /// Sets the graph point and direction for run.
        /// </summary>
        /// <param name="graphSpecs">The graph specs.</param>
        /// <param name="lastXIndex">Last index of the x.</param>
        /// <param name="runs">The runs.</param>
        /// <param name="chanName">Name of the chan.</param>
        /// <param name="showOnlyForward">if set to <c>true</c> [show only forward].</param>
        /// <param name="showOnlyReverse">if set to <c>true</c> [show only reverse].</param>
        /// <returns>The updated graph specs.</returns>
        private GraphUnitSpecs SetGraphPointAndDirectionForRun(GraphUnitSpecs graphSpecs, int lastXIndex, IList<ITestRun> runs, string chanName, bool showOnlyForward, bool showOnlyReverse)
        {
            foreach (var testRun in runs)
            {
                // Every run must hold measurements for the current channel. The first run without
                // them stops rendering with an exception.
                if (!testRun.ChannelMeasurements.ContainsKey(this.Channel.Name))
                {
                    throw new ArgumentException(string.Format(this.m_stringService.GetString("NullTestDocumentMessage"), this.Channel.Name));
                }

                // Separate forward and reverse into separate series
                var titleString = testRun.ToString();
                var titleChars = titleString.Split(' ');
                // This needs testRun.ToString() to hold at least three space-separated tokens.
                // Tokens 1 and 2 are appended to the localised "LblRuns" prefix; with fewer tokens
                // the indexing throws.
                titleString = this.m_stringService.GetSettingsCultureString("LblRuns") + " " + titleChars[1] + " " + titleChars[2];

                if (testRun.ApproachDirection == ApproachDirectionKind.Forward)
                {
                    if (showOnlyForward || !showOnlyReverse)
                    {
                        var series1 = new Collection<DataPoint>();
                        // Forward runs take NumberOfTargets points, but reverse runs below take as
                        // many points as the run has measurements. Either count must not exceed
                        // the run's NominalTargets or the measurement list.
                        this.AddDataPointsToSeries(chanName, testRun, series1, lastXIndex);

                        var lineSeries = GraphSeries.GetLineSeries(titleString, graphSpecs, testRun.Number, ApproachDirectionKind.Forward, string.Empty, string.Empty);
                        lineSeries.Points.AddRange(series1);
                        lineSeries.Direction = GraphDirectionSense.Forward;
                        this.GraphModel.AddSeries(lineSeries);
                    }
                }

                // Because | binds tighter than &&, this reads as Reverse && (!showOnlyForward |
                // showOnlyReverse). Reverse runs are drawn unless only the forward feature is
                // selected.
                if ((testRun.ApproachDirection == ApproachDirectionKind.Reverse) && !showOnlyForward | showOnlyReverse)
                {
                    var series2 = new Collection<DataPoint>();
                    // The count comes from the measurements, so a reverse run with fewer readings
                    // than targets still plots without indexing past its data.
                    this.AddDataPointsToSeries(chanName, testRun, series2, testRun.ChannelMeasurements[chanName].Count());
                    var revLineSeries = GraphSeries.GetLineSeries(titleString, graphSpecs, testRun.Number, ApproachDirectionKind.Reverse, string.Empty, string.Empty);
                    revLineSeries.Points.AddRange(series2);
                    revLineSeries.Direction = GraphDirectionSense.Reverse;
                    this.GraphModel.AddSeries(revLineSeries);
                }
            }

            return graphSpecs;
        }

        private void AddDataPointsToSeries(string chanName, ITestRun testRun, Collection<DataPoint> dataPoints, int count)
        {
            for (int i = 0; i < count; i++)
            {
                var targetPos = testRun.NominalTargets[i].ToUnit(this.TargetUnit).Quantity;
                var error = testRun.ChannelMeasurements[chanName][i].Value.ValueOf.ToUnit(this.ErrorUnit).Quantity;
                dataPoints.Add(new DataPoint(targetPos, error));
            }
        }

        /// <summary>
        /// Render the triplet plot based on whether unidirectional or birdirectional.
        /// </summary>
        private void RenderTripletPlot()
        {
            // The sentinels are widened by every plotted value in the forward, reverse and
            // bidirectional passes, and all three axes then share the same range.
            double axisMax = double.MinValue;
            double axisMin = double.MaxValue;

            if (!this.Test.Method.TargetInfo.IsBidirectional)
            {
                this.RenderUnidirTriplet();
                return;
            }

            var unit = this.ErrorUnit;
            var numTargets = this.Test.Method.TargetInfo.NumberOfTargets;
            var graphSpecs = new GraphUnitSpecs(
                this.TargetUnit.Symbol,
                this.TargetRes,
                unit.Symbol,
                this.ErrorRes);
            this.GraphModel.Reset();
            // This replaces the plot data, so the title comes from the decoded display name, or an
            // empty string when the decoder returns null.
            this.GraphModel.GraphData = new PlotModel { Title = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.Channel.DisplayName) ?? string.Empty };
            this.SetGraphTitle(this.GraphModel);

            // Add an X (bottom) axis for main target deviation.
            this.GraphModel.AddXAxis(this.m_stringService.GetSettingsCultureString("AxisPosition"), this.TargetUnit.Symbol, "X", AxisPosition.Bottom, true);

            // Add the Y (left) axes for the forward, reverse and bidirectional plots.
            this.GraphModel.AddYAxis("(+)", unit.Symbol, "FwPlot", AxisPosition.Left, true, 0.68, 1.0, 20);
            this.GraphModel.AddYAxis("(-)", unit.Symbol, "BwPlot", AxisPosition.Left, true, 0.35, 0.66, 20);
            this.GraphModel.AddYAxis("Error", unit.Symbol, "BidirPlot", AxisPosition.Left, true, 0, 0.33, 20);

            // Add the series to the graph model.
            var meanDevFw = this.PlotForwardSeries(ref axisMax, ref axisMin, unit, numTargets, ref graphSpecs);
            var meanDevBw = this.PlotReverseSeries(ref axisMax, ref axisMin, unit, numTargets, ref graphSpecs);
            this.PlotBidirectionalSeries(ref axisMax, ref axisMin, unit, numTargets, ref graphSpecs, meanDevFw, meanDevBw);

            // The legend is hidden because the three stacked panels are told apart by their axis
            // titles.
            this.GraphModel.GraphData.IsLegendVisible = false;

            // Assume that there will never be no samples in a plot (because of extent of software)
            this.GraphModel.YAxes[0].Maximum = axisMax + (0.01 * Math.Abs(axisMax));
            this.GraphModel.YAxes[1].Maximum = axisMax + (0.01 * Math.Abs(axisMax));
            this.GraphModel.YAxes[2].Maximum = axisMax + (0.01 * Math.Abs(axisMax));

            this.GraphModel.YAxes[0].Minimum = axisMin - (0.01 * Math.Abs(axisMin));
            this.GraphModel.YAxes[1].Minimum = axisMin - (0.01 * Math.Abs(axisMin));
            this.GraphModel.YAxes[2].Minimum = axisMin - (0.01 * Math.Abs(axisMin));

            // If a valid offset has been added then plot an annotation.
            if (this.Test.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                var offset = (Measurement)this.Test.Result.TestParameters["Zero_point_offset_position"];
                var zeroOffset = offset.ToUnit(this.TargetUnit).Quantity;

                // One zero line is drawn per panel, keyed by each Y axis. Only the forward panel
                // carries the label, so the text appears once.
                var zeroLine = GraphFactory.GetZeroErrorLine(zeroOffset, "FwPlot", this.m_stringService.GetSettingsCultureString("LblZeroLine"));
                this.GraphModel.AddAnnotation(zeroLine);
                zeroLine = GraphFactory.GetZeroErrorLine(zeroOffset, "BwPlot", string.Empty);
                this.GraphModel.AddAnnotation(zeroLine);
                zeroLine = GraphFactory.GetZeroErrorLine(zeroOffset, "BidirPlot", string.Empty);
                this.GraphModel.AddAnnotation(zeroLine);
            }

            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);
            this.GraphModel.UpdateGraph(true);
        }

        /// <summary>
        /// Plot the bidirectional series
        /// </summary>
        /// <param name="axisMax">Specifies the maximum axis value</param>
        /// <param name="axisMin">Specifies the minimum axis value</param>
        /// <param name="unit">THe measurement unit to use</param>
        /// <param name="numTargets">Defines the number of target series with measurement collections present</param>
        /// <param name="graphSpecs">the unit specification for graphing</param>
        /// <param name="meanDevFw">The forward series.</param>
        /// <param name="meanDevBw">The reverse series.</param>
        private void PlotBidirectionalSeries(ref double axisMax, ref double axisMin, IUnit unit, int numTargets, ref GraphUnitSpecs graphSpecs, MeasurementCollection meanDevFw, MeasurementCollection meanDevBw)
        {
            var mean = GraphFactory.CreateAreaSeries(
                this.m_stringService.GetSettingsCultureString("BidirPlotName") + " " + this.m_stringService.GetSettingsCultureString("LblMean"),
                OxyColors.Tomato,
                OxyColors.Red,
                "X",
                "BidirPlot",
                graphSpecs,
                120);
            mean.Color = OxyColor.FromAColor(120, OxyColors.Tomato);

            var cen = GraphFactory.CreateAreaSeries(
                this.m_stringService.GetSettingsCultureString("BidirPlotName"),
                OxyColors.LightBlue,
                OxyColors.CadetBlue,
                "X",
                "BidirPlot",
                graphSpecs,
                80);
            cen.Color = OxyColor.FromAColor(80, OxyColors.LightBlue);

            // Set the analysis parameter for max and min accuracy to higher and lower limits.
            var max = this.Analyser.Series["Max Accuracy"];
            var min = this.Analyser.Series["Min Accuracy"];
            for (int i = 0; i < numTargets; i++)
            {
                var xPos = this.Test.Result.Runs[0].NominalTargets[i].ToUnit(this.TargetUnit).Quantity;

                var dev = meanDevFw[i].ToUnit(unit).Quantity;
                var revDev = meanDevBw[i].ToUnit(unit).Quantity;
                var accRev = max[i].ToUnit(unit).Quantity;
                var accAhe = min[i].ToUnit(unit).Quantity;

                mean.Points.Add(new DataPoint(xPos, dev));
                mean.Points2.Add(new DataPoint(xPos, revDev));
                // The band between the forward and reverse mean deviations is shaded, and the
                // range is widened to cover both.
                GetMaxMinInBandBidirectional(ref axisMax, ref axisMin, dev, revDev);

                cen.Points.Add(new DataPoint(xPos, accRev));
                cen.Points2.Add(new DataPoint(xPos, accAhe));

                // The accuracy limits widen the shared range the same way as the mean deviations.
                if (axisMax <= accRev)
                {
                    axisMax = accRev;
                }

                if (axisMin >= accRev)
                {
                    axisMin = accRev;
                }

                if (axisMax <= accAhe)
                {
                    axisMax = accAhe;
                }

                if (axisMin >= accAhe)
                {
                    axisMin = accAhe;
                }
            }

            // The accuracy band is added before the mean band so the mean band draws over it.
            this.GraphModel.AddSeries(cen);
            this.GraphModel.AddSeries(mean);
        }

        /// <summary>
        /// Plot the reverse series
        /// </summary>
        /// <param name="axisMax">Specifies the maximum axis value</param>
        /// <param name="axisMin">Specifies the minimum axis value</param>
        /// <param name="unit">THe measurement unit to use</param>
        /// <param name="numTargets">Defines the number of target series with measurement collections present</param>
        /// <param name="graphSpecs">the unit specification for graphing</param>
        /// <returns>The reverse series</returns>
        private MeasurementCollection PlotReverseSeries(ref double axisMax, ref double axisMin, IUnit unit, int numTargets, ref GraphUnitSpecs graphSpecs)
        {
            var sresups = GraphFactory.CreateAreaSeries(
                this.m_stringService.GetSettingsCultureString("BwPlotName"),
                OxyColors.LightBlue,
                OxyColors.CadetBlue,
                "X",
                this.m_stringService.GetSettingsCultureString("BwPlotName"),
                graphSpecs,
                120);
            sresups.Color = OxyColor.FromAColor(120, OxyColors.LightBlue);
            // The Y axis key is set again after creation, which ties the series to the reverse
            // panel whatever key the factory applied.
            sresups.YAxisKey = "BwPlot";
            var stdResUpsDown = GraphFactory.CreateSimpleLineSeries(
                1,
                this.m_stringService.GetSettingsCultureString("BwMean"),
                graphSpecs);
            stdResUpsDown.YAxisKey = "BwPlot";
            var stdRefRev = this.Analyser.Series["Std Reverse"];
            var meanRef = this.Analyser.Series["Mean Reverse"];
            for (int i = 0; i < numTargets; i++)
            {
                var xPos = this.Test.Result.Runs[0].NominalTargets[i].ToUnit(this.TargetUnit).Quantity;
                // The band edges are mean ± standard deviation, for example a mean of 1.5 and a
                // std of 0.4 give 1.9 and 1.1. Both edges widen the shared axis range.
                var stdUps = meanRef[i].ToUnit(unit).Quantity + stdRefRev[i].ToUnit(unit).Quantity;
                var stdDwn = meanRef[i].ToUnit(unit).Quantity - stdRefRev[i].ToUnit(unit).Quantity;
                sresups.Points.Add(new DataPoint(xPos, stdUps));
                sresups.Points2.Add(new DataPoint(xPos, stdDwn));

                if (axisMax <= stdUps)
                {
                    axisMax = stdUps;
                }

                if (axisMin >= stdUps)
                {
                    axisMin = stdUps;
                }

                if (axisMax <= stdDwn)
                {
                    axisMax = stdDwn;
                }

                if (axisMin >= stdDwn)
                {
                    axisMin = stdDwn;
                }

                stdResUpsDown.Points.Add(new DataPoint(xPos, meanRef[i].ToUnit(unit).Quantity));
            }

            this.GraphModel.AddSeries(sresups);
            this.GraphModel.AddSeries(stdResUpsDown);

            // The mean series is returned so the bidirectional pass can shade between the forward
            // and reverse means.
            return meanRef;
        }

        /// <summary>
        /// Plot the forward series
        /// </summary>
        /// <param name="axisMax">Specifies the maximum axis value</param>
        /// <param name="axisMin">Specifies the minimum axis value</param>
        /// <param name="unit">THe measurement unit to use</param>
        /// <param name="numTargets">Defines the number of target series with measurement collections present</param>
        /// <param name="graphSpecs">the unit specification for graphing</param>
        /// <returns>The forward series.</returns>
        private MeasurementCollection PlotForwardSeries(ref double axisMax, ref double axisMin, IUnit unit, int numTargets, ref GraphUnitSpecs graphSpecs)
        {
            var sresups = GraphFactory.CreateAreaSeries(
                this.m_stringService.GetSettingsCultureString("FwPlotName"),
                OxyColors.LightBlue,
                OxyColors.CadetBlue,
                "X",
                this.m_stringService.GetSettingsCultureString("FwPlotName"),
                graphSpecs,
                120);
            sresups.Color = OxyColor.FromAColor(120, OxyColors.LightBlue);
            sresups.YAxisKey = "FwPlot";

            var stdResUpsDown = GraphFactory.CreateSimpleLineSeries(
                5,
                this.m_stringService.GetSettingsCultureString("FwMean"),
                graphSpecs);
            var stdRefFwd = this.Analyser.Series["Std Forward"];
            var meanRef = this.Analyser.Series["Mean Forward"];
            for (int i = 0; i < numTargets; i++)
            {
                var xPos = this.Test.Result.Runs[0].NominalTargets[i].ToUnit(this.TargetUnit).Quantity;
                var stdUps = meanRef[i].ToUnit(unit).Quantity + stdRefFwd[i].ToUnit(unit).Quantity;
                var stdDwn = meanRef[i].ToUnit(unit).Quantity - stdRefFwd[i].ToUnit(unit).Quantity;
                sresups.Points.Add(new DataPoint(xPos, stdUps));
                sresups.Points2.Add(new DataPoint(xPos, stdDwn));

                if (axisMax <= stdUps)
                {
                    axisMax = stdUps;
                }

                if (axisMin >= stdUps)
                {
                    axisMin = stdUps;
                }

                if (axisMax <= stdDwn)
                {
                    axisMax = stdDwn;
                }

                if (axisMin >= stdDwn)
                {
                    axisMin = stdDwn;
                }

                stdResUpsDown.Points.Add(new DataPoint(xPos, meanRef[i].ToUnit(unit).Quantity));
            }

            this.GraphModel.AddSeries(sresups);
            this.GraphModel.AddSeries(stdResUpsDown);

            return meanRef;
        }

        /// <summary>
        /// Render the unidirectional plot.
        /// </summary>
        private void RenderUnidirTriplet()
        {
            var unit = this.ErrorUnit;
            this.GraphModel.Reset();
            this.SetGraphTitle(this.GraphModel);
            this.GraphModel.AddXAxis(this.m_stringService.GetSettingsCultureString("AxisPosition"), this.TargetUnit.Symbol, "X", AxisPosition.Bottom, true);

            // Add a Y (left) axis for main target deviation.
            this.GraphModel.AddYAxis(this.m_stringService.GetSettingsCultureString("UnidirectionalPlot"), unit.Symbol, "Y", AxisPosition.Left, true);

            // Define the series
            var graphSpecs = new GraphUnitSpecs(
                this.TargetUnit.Symbol,
                this.TargetRes,
                unit.Symbol,
                this.ErrorRes);
            // The unidirectional plot draws only the forward mean, inside the band of the max and
            // min accuracy series.
            var stdRef = this.Analyser.Series["Mean Forward"];
            var graphSeries = GraphFactory.CreateSimpleLineSeries(
                0,
                this.m_stringService.GetSettingsCultureString("UnidirectionalPlot"),
                graphSpecs);
            graphSeries.Color = OxyColors.Tomato;
            graphSeries.YAxisKey = "Y";
            var areaSeries = GraphFactory.CreateAreaSeries(
                this.m_stringService.GetSettingsCultureString("UnidirectionalPlot"),
                 OxyColors.LightBlue,
                OxyColors.CadetBlue,
                "X",
                "Y",
                graphSpecs,
                80);
            areaSeries.Color = OxyColor.FromAColor(120, OxyColors.LightBlue);

            // Set the analysis parameter for max and min accuracy to higher and lower limits.
            var max = this.Analyser.Series["Max Accuracy"];
            var min = this.Analyser.Series["Min Accuracy"];

            // X positions come from run 0 for every target, so all runs are assumed to share the
            // same nominal targets.
            for (int i = 0; i < this.Test.Method.TargetInfo.NumberOfTargets; i++)
            {
                var xPos = this.Test.Result.Runs[0].NominalTargets[i].ToUnit(this.TargetUnit).Quantity;
                // Main series.
                var yVal = stdRef[i].ToUnit(unit).Quantity;
                graphSeries.Points.Add(new DataPoint(xPos, yVal));

                // Lies between limits
                areaSeries.Points.Add(new DataPoint(xPos, max[i].ToUnit(unit).Quantity));
                areaSeries.Points2.Add(new DataPoint(xPos, min[i].ToUnit(unit).Quantity));
            }

            this.GraphModel.AddSeries(areaSeries);
            this.GraphModel.AddSeries(graphSeries);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);
            this.GraphModel.UpdateGraph(true);
        }

        /// <summary>
        /// Renders the enviromental observations stored in the test file.
        /// </summary>
        private void SetEnvrionmentalReadings()
        {
            // The flag is cleared first, so a test without environmental log entries reports no
            // environment info. TestConditions is created only when entries exist.
            this.ContainsEnvironmentInfo = false;
            if (this.Test.Result.EnvironmentalLog.Count > 0)
            {
                this.TestConditions = TestConditionsViewModel.CreateDefault(this.Test, this.m_eventAggregator);

                // EnvironmentCondition is derived from TestConditions, so both are raised after
                // the new conditions are set.
                this.OnPropertyChanged(() => this.TestConditions);
                this.OnPropertyChanged(() => this.EnvironmentCondition);
                this.ContainsEnvironmentInfo = true;
            }
        }

        /// <summary>
        /// Adds the marker property manipulator to the graph model.
        /// </summary>
        private void SetGraphPropertyManipulator()
        {
            IGraphPropertyManipulators markerSize = new MarkerPropertyManipulator();
            this.GraphModel.AddGraphPropertyManipulators(markerSize);
        }

        /// <summary>
        /// Sets the graph title.
        /// </summary>
        /// <param name="graphModel">The graph model.</param>
        private void SetGraphTitle(GraphControlViewModel graphModel)
        {
            // Sets the title based on the slope unit if the measure is a slope measure.
            if (ChannelLibrary.IsStraightnessChannel(this.Channel.Name))
            {
                var unit = SettingsManager.Instance.GetCurrentSlopeUnit();
                var precision = SettingsManager.Instance.SlopePrecision;
                var measure = this.Test.Channels[this.Channel.Name].Trend.Value.ToUnit(unit);

                graphModel.Title = this.m_stringService.GetSettingsCultureString("LblDataSlope") + " " + measure.ToString(precision, this.m_curCulture) + " " + measure.Unit.Symbol;
            }
        }

        private void UpdateFeatures()
        {
            var coll = new ArrayList();
            foreach (var res in this.Analyser.AnalysisResult.Results)
            {
                // Results that are not AnalysisFeature are skipped, so the list holds only
                // selectable features.
                var feature = res.Value as AnalysisFeature;
                if (feature != null)
                {
                    // Each feature is copied into the current error unit and resolution. This is
                    // why a Units or Locale change must rebuild the list rather than reuse it.
                    var value = feature.Value.ToUnit(this.ErrorUnit);
                    var coarseTarg = new AnalysisFeature(feature.Name, this.m_stringService.GetSettingsCultureString(feature.Name), this.ErrorUnit, value.Quantity, this.ErrorRes, this.m_curCulture)
                                         {
                                             MaxRunNumber = feature.MaxRunNumber,
                                             MinRunNumber = feature.MinRunNumber,
                                             MaxTargetNumber = feature.MaxTargetNumber,
                                             MinTargetNumber = feature.MinTargetNumber
                                         };
                    coll.Add(coarseTarg);
                }
            }

            // The view is rebuilt on every population, so the listener on the old view is no
            // longer reachable from this class.
            this.m_analysisFeatures = new ListCollectionView(coll);
            this.m_analysisFeatures.CurrentChanged += this.AnalysisFeaturesCurrentChanged;

            // The listener is attached before the move, so CurrentChanged fires and re-renders
            // with the matching feature. On first load the index is -1, so nothing is selected and
            // the plain run plot stays. After a settings rebuild, the previously selected position
            // is restored on the new list.
            this.m_analysisFeatures.MoveCurrentToPosition(this.m_currentFeatureIndex);

            // Pass value to test analysis view
            this.OnPropertyChanged(() => this.AnalysisFeatures);
        }
        #endregion
    }
}
