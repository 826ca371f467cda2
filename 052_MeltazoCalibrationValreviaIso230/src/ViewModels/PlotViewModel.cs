/*
 * Builds and prints the ISO 230-2 positioning result plot for one channel of a test, drawing with
 * OxyPlot through a GraphControlViewModel. The static factories construct the view model, which
 * subscribes to settings changes in its constructor, then call Initialize. Initialize loads
 * localized labels and renders either a single combined plot or a three-panel triplet plot; if
 * Initialize throws, the factory disposes the instance and rethrows. Rendering reads the analysis
 * service's per-target mean deviation and repeatability series plus each run's measured errors,
 * converting them to the channel and target units. A unit or locale change rebuilds results,
 * labels and the whole graph, and printing exports a PNG, fills a PlotPrintModel and hands it to a
 * PrintDocument that turns an XML model into HTML through an XSL transform.
 */
namespace Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels
{
    #region Using directives

    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Windows.Input;
    using Infrastructure.Entities;
    using Infrastructure.Interfaces;
    using Infrastructure.Library.Events;
    using Infrastructure.Library.Graph;
    using Infrastructure.Library.Print;
    using Infrastructure.Library.Services;
    using Infrastructure.Library.ViewModels;
    using Infrastructure.Services;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Model;
    using Model.Analysis;
    using Model.Constants;
    using Model.Interface;
    using Model.Library;
    using OxyPlot;
    using OxyPlot.Axes;
    using OxyPlot.Annotations;
    using Printing;
    using UnitService.Interface;

    #endregion Using directives

    /// <summary>
    /// View model for the ISO 230 Part 2 result plot.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage(
        "StyleCop.CSharp.MaintainabilityRules",
        "SA1401:FieldsMustBePrivate",
        Justification = "Reviewed.")]
    public class PlotViewModel : ViewModelBase, IDisposable, IViewModel, IPrintableView
    {
        /// <summary>
        /// Reverse panel name in the triplet plot. The same string is passed to AddYAxis as an axis
        /// name and set as the YAxisKey of the reverse series and of one zero line, so all these
        /// places share one value.
        /// </summary>
        private const string ForwardRepeatabilityLbl = "R(+)";
        /// <summary>
        /// Forward panel name in the triplet plot, used the same way as the reverse label for the
        /// forward axis, its series and its zero line.
        /// </summary>
        private const string ReverseRepeatabilityLbl = "R(-)";
        /// <summary>
        /// Layout recorded by Initialize; OnSettingsChanged reads it to redraw the same layout
        /// after a unit or locale change.
        /// </summary>
        private bool m_containsTripletPlot;
        /// <summary>
        /// Localized legend title for the forward scatter series of measured errors, set by
        /// LoadStrings before any series is created.
        /// </summary>
        private string m_forwardErrorsLbl;
        /// <summary>
        /// Unit symbols and resolutions for both axes, rebuilt at the start of each render and
        /// handed to every series that GraphFactory or the scatter constructors create.
        /// </summary>
        private GraphUnitSpecs m_graphSpecs;
        private GraphControlViewModel m_plotModel;
        private string m_plotTitle;
        private string m_reverseErrorsLbl;
        /// <summary>
        /// Unit in which the channel trend is shown on printouts, read from settings once in
        /// Initialise.
        /// </summary>
        private IUnit m_slopeUnit;
        /// <summary>
        /// Multiplier applied to the repeatability value at each target to get the half-width of
        /// that direction's band; both factories pass 2.
        /// </summary>
        private int m_standardDeviationFactor;
        /// <summary>
        /// Token returned by the SettingsChangedEvent subscription, kept so Dispose(bool) can
        /// remove exactly that subscription.
        /// </summary>
        private SubscriptionToken m_subToken;
        /// <summary>
        /// Test comments; both print paths refresh this from ModuleTestNoteProvider before building
        /// a print model that reads it.
        /// </summary>
        private string m_testNotesValue;

        /// <summary>
        /// Initializes a new instance of the <see cref="PlotViewModel"/> class.
        /// </summary>
        /// <param name="test">The test for which to show the analysis results.</param>
        /// <param name="channelName">The name of the channel for which to show the results.</param>
        /// <param name="isoPlot">The ISO plot.</param>
        /// <param name="eventAggregator">The global event aggregator of Prism.</param>
        protected PlotViewModel(
            ITestDocument test,
            string channelName,
            IAnalysisService isoPlot,
            IEventAggregator eventAggregator,
            IStringService stringService)
            : base(test, channelName, isoPlot, stringService)
        {
            // Relies on Initialise's defaults: the non-triplet title and a standard deviation
            // factor of 2.
            this.Initialise(eventAggregator);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PlotViewModel"/> class.
        /// </summary>
        /// <param name="test">The test for which to show the analysis results.</param>
        /// <param name="channelName">The name of the channel for which to show the results.</param>
        /// <param name="isoPlot">The ISO plot.</param>
        /// <param name="eventAggregator">The global event aggregator of Prism.</param>
        /// <param name="triplet">
        /// Indicates whether to draw a plot with separate plot for forwards and backwards
        /// values for each datapoint.
        /// </param>
        protected PlotViewModel(
            ITestDocument test,
            string channelName,
            IAnalysisService isoPlot,
            IEventAggregator eventAggregator,
            bool triplet,
            int stdDevFactor,
            IStringService stringService)
            : base(test, channelName, isoPlot, stringService)
        {
            // The settings subscription is created here, before any rendering, so a failure later
            // in Initialize has to be followed by Dispose to remove it, as both factories do.
            this.Initialise(eventAggregator, triplet, stdDevFactor);
        }

        /// <summary>
        /// Gets the view model that contains graph data.
        /// </summary>
        public GraphControlViewModel GraphModel
        {
            get
            {
                return this.m_plotModel;
            }

            // Protected setter; every render assigns a freshly built GraphControlViewModel here.
            protected set
            {
                this.m_plotModel = value;
                // Renders replace the whole graph model rather than editing it, so the change
                // notification is what makes the view bind to the new instance.
                this.OnPropertyChanged("GraphModel");
            }
        }

        /// <summary>
        /// Gets or sets the optional file name of the output print files that shall be created
        /// when triggering the print command.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Gets the print command.
        /// </summary>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Test notes for the analysis result.
        /// </summary>
        public string TestNotesValue
        {
            get
            {
                return this.m_testNotesValue;
            }
            set
            {
                // Setting this raises no property change notification, unlike GraphModel.
                this.m_testNotesValue = value;
            }
        }

        /// <inheritdoc />
        public string ViewName
        {
            get
            {
                // Title chosen in Initialise from the string service, with different keys for the
                // single and triplet layouts.
                return this.m_plotTitle;
            }
        }

        /// <summary>
        /// Gets the command that shows the print preview.
        /// </summary>
        public ICommand ViewPdfCommand { get; private set; }

        /// <inheritdoc />
        public int ViewRank
        {
            get
            {
                // Fixed rank of this view, the same for both layouts.
                return 1;
            }
        }

        /// <summary>
        /// Gets or sets the instance of EvenAggregator
        /// </summary>
        protected IEventAggregator EventAggregator { get; set; }

        /// <summary>
        /// Running maximum of plotted Y values in the triplet layout; RenderTripletPlot resets it
        /// to double.MinValue before collecting, so the first collected value always replaces it.
        /// </summary>
        protected double AxisMax { get; set; }

        /// <summary>
        /// Running minimum of plotted Y values in the triplet layout, reset to double.MaxValue
        /// before collecting so the first collected value always replaces it.
        /// </summary>
        protected double AxisMin { get; set; }

        /// <summary>
        /// This and the label properties below are filled by LoadStrings and must be loaded before
        /// any render reads them.
        /// </summary>
        protected string AxisPositionLabel { get; set; }

        /// <summary>
        /// Used in the single plot as the Y axis key of both direction bands.
        /// </summary>
        protected string CombinedPlotName { get; set; }

        protected string ErrorLabel { get; set; }

        protected string ForwardMeanLabel { get; set; }

        protected string ForwardStdDevPlotName { get; set; }

        protected string ReverseMeanLabel { get; set; }

        protected string ReverseStdDevPlotName { get; set; }

        protected string ZeroLineLabel { get; set; }

        /// <summary>
        /// Creates a new instance of the <see cref="PlotViewModel"/> class.
        /// </summary>
        /// <param name="test">The test for which to show the analysis results.</param>
        /// <param name="channelName">The name of the channel for which to show the results.</param>
        /// <param name="isoPlot">The ISO plot.</param>
        /// <param name="eventAggregator">The global event aggregator of Prism.</param>
        /// <returns>View model or <see langword="null"/> if the channel with the given name can
        /// not be found or if it has no measurements recorded.</returns>
        public static PlotViewModel CreateDefault(
            ITestDocument test,
            string channelName,
            IAnalysisService isoPlot,
            IEventAggregator eventAggregator,
            IStringService stringService)
        {
            // A factor of 2 makes each direction's band span mean ± 2 × repeatability at every
            // target.
            const int DefaultStandardDeviationFactor = 2;
            const bool DefaultTripletValue = false;
            // The constructor already subscribes to settings changes, so this instance has to be
            // disposed if Initialize fails.
            PlotViewModel vm =
                new PlotViewModel(test, channelName, isoPlot, eventAggregator, DefaultTripletValue, DefaultStandardDeviationFactor, stringService);

            try
            {
                // Initialize without an argument records false and renders the single combined
                // plot.
                vm.Initialize();
            }
            catch (Exception)
            {
                if (vm != null)
                {
                    // Removes the settings subscription and clears both commands; the bare throw
                    // that follows rethrows the original exception with its stack trace.
                    vm.Dispose(true);
                }

                throw;
            }

            return vm;
        }

        /// <summary>
        /// Creates a new instance of the <see cref="PlotViewModel"/> class.
        /// </summary>
        /// <param name="test">The test for which to show the analysis results.</param>
        /// <param name="channelName">The name of the channel for which to show the results.</param>
        /// <param name="isoPlot">The ISO plot.</param>
        /// <param name="eventAggregator">The global event aggregator of Prism.</param>
        /// <returns>View model or <see langword="null"/> if the channel with the given name can
        /// not be found or if it has no measurements recorded.</returns>
        public static PlotViewModel CreateWithTripletPlot(
            ITestDocument test,
            string channelName,
            IAnalysisService isoPlot,
            IEventAggregator eventAggregator,
            IStringService stringService)
        {
            // True is passed to both the constructor and Initialize: the constructor uses it to
            // pick the triplet title, Initialize to pick the triplet layout, so the two must
            // agree.
            const bool DefaultTripletValue = true;
            const int DefaultStandardDeviationFactor = 2;

            PlotViewModel vm =
                new PlotViewModel(test, channelName, isoPlot, eventAggregator, DefaultTripletValue, DefaultStandardDeviationFactor, stringService);

            try
            {
                vm.Initialize(true);
            }
            catch (Exception)
            {
                if (vm != null)
                {
                    vm.Dispose(true);
                }

                throw;
            }

            return vm;
        }

        /// <summary>
        /// Perform cleanup on the view model.
        /// </summary>
        public void Dispose()
        {
            // Runs the managed cleanup, then tells the garbage collector that no finalizer call is
            // needed for this object.
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The method to implement the feature of Exporting the print out
        /// of the ISOPlot data
        /// </summary>
        /// <param name="path">Output path to save the exported images</param>
        public void Print(string path)
        {
            // Export needs at least one run; with zero runs it throws before the graph style or
            // any file is touched.
            if (this.Test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.StringService.GetString("TestWithNoDataMessage"));
            }
            
            // White print style is used only for the PNG and switched back to black right after,
            // so the on-screen plot keeps its dark style.
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);

            // Writes the plot as a 1100 × 520 pixel PNG at 96 dpi on a white background into the
            // given folder, next to the XML and HTML files below.
            OxyPlot.Wpf.PngExporter.Export(
                this.GraphModel.GraphData,
                path + @"\ISO230_2_Plot.png",
                1100,
                520,
                OxyColors.White,
                96);

            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            //local variables to hold input and output URIs for HTML file

            string inputFileName = path + @"\ISO230_2_Print.xml";
            string transformFile = "ISO230_2_Plot.xsl";
            // HTML output goes into the export folder unless OutputFileName is set, in which case
            // that name replaces it; the XML input path is never redirected.
            string outputFileName = path + @"\ISO230_2_Print.html";
            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                outputFileName = this.OutputFileName;
            }

            PrintDocument<PlotPrintModel> doc =
                new PrintDocument<PlotPrintModel>(transformFile, inputFileName, outputFileName);

            //fields for Test Instrument Details
            IMachineInfo axes = this.Test.AxesUnderTest.Machine;
            string slopeValue = string.Empty;
            // Slope text stays empty when the channel has no trend; otherwise the trend is
            // converted to the slope unit, so a quantity of 0.012 with symbol µm/m prints as
            // "0.012 µm/m".
            if (this.Test.Channels[this.ChannelName].Trend.HasValue)
            {
                Measurement measurement = this.Test.Channels[this.ChannelName].Trend.Value;
                measurement = measurement.ToUnit(this.m_slopeUnit);
                slopeValue = measurement.Quantity + " " + this.m_slopeUnit.Symbol;
            }

            string axisName = this.Test.AxesUnderTest.Name;

            // Notes are refreshed before the model is built because GetIsoPlotPrintModelData
            // copies TestNotesValue into it.
            this.m_testNotesValue = ModuleTestNoteProvider.GetTestComments(this.Test);

            // Builds the complete print model, including equipment, features, run information and
            // the ModifyPrintModel hook.
            PlotPrintModel model = this.GetIsoPlotPrintModelData(axes, slopeValue, axisName, this.Channel.DisplayName);

            //Setting Print Document Headers
            doc.Header.Author =
                (this.StringService.GetSettingsCultureString("LblOperator") + ": " + this.Test.Result.Operator);

            // Title reads as analysis name, a space, year, a colon and the channel display name
            // decoded to its ISO form.
            doc.Header.Title = this.AnalysisService.Name + " " + this.AnalysisService.Year + ":" +
                               SettingsManager.Instance.DecodeChannelNamesToIsoStandard(
                                    this.Channel.DisplayName);

            doc.Header.Information = this.Test.Name + "   " + this.Test.Method.Title;

            doc.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            doc.Header.ChannelName = this.Test.Channels[this.ChannelName].DisplayName;

            // The HTML is produced from the model using the header fields set above, so they must
            // be assigned before this call.
            doc.CreateHtml(model);

            // Creates an empty file named Landscape.txt in the export folder; disposing the
            // returned stream releases its handle at once.
            File.Create(path + "\\Landscape.txt").Dispose();
        }

        /// <summary>
        /// Perform cleanup on the view model.
        /// </summary>
        /// <param name="disposing">If set to <c>true</c> [disposing].</param>
        protected virtual void Dispose(bool disposing)
        {
            // Only managed cleanup is done, so a call with false does nothing.
            if (disposing)
            {
                this.PrintCommand = null;
                this.ViewPdfCommand = null;
                // Unsubscribes OnSettingsChanged with the token saved in Initialise, so the
                // disposed view model no longer redraws on settings changes.
                this.EventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(this.m_subToken);
            }
        }

        /// <summary>
        /// Initialize class properties.
        /// </summary>
        /// <param name="triplet">
        /// Indicates whether to draw a plot with separate plot for forwards, backwards
        /// and 2X standard deviation values for each datapoints.
        /// </param>
        protected void Initialize(bool triplet = false)
        {
            // Stored first so that a later settings change redraws the same layout.
            this.m_containsTripletPlot = triplet;

            // Strings come before rendering because the render methods read the label properties
            // set here for axis titles, series titles and keys.
            this.LoadStrings();
            // Every per-target loop in the render methods runs from 0 to NumberOfTargets − 1, so
            // this value has to be set before rendering.
            NumberOfTargets = this.Test.Method.TargetInfo.NumberOfTargets;

            if (this.m_containsTripletPlot)
            {
                this.RenderTripletPlot();
            }
            else
            {
                this.RenderPlot();
            }
        }

        /// <summary>
        /// Printing the resulted plots of the test.
        /// </summary>
        /// <param name="previewOnly"></param>
        protected void Print(bool previewOnly = false)
        {
            // Same zero-run guard as the export path, but with a different message key.
            if (this.Test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.StringService.GetString("TestNotFoundException"));
            }

            //Switching the graph Style for printing
            this.SwitchingTheStyleInGraph();

            // Initialize output print file setup.
            PrintDocument<PlotPrintModel> document = this.InitializingThePrintDocument();

            // Print steps run in order: PNG export to the temp folder, document paths, base model,
            // equipment, features and run information, the ModifyPrintModel hook, then headers.
            PlotPrintModel printModel = this.InitializingThePrintModel();

            //Creating print model based on current Test Instruments included.
            this.CreatingTestEquipmentDetails(printModel);

            // Initialize Analysis Features List
            this.CreatingAnalysisFeaturesDetails(printModel);

            // The hook runs after the equipment and feature lists are filled, so it sees those
            // entries.
            this.ModifyPrintModel(printModel);

            // Initialize headers
            this.CreatingHeaders(document);

            //Printing the created HTML using the print model.
            if (previewOnly)
            {
                // previewOnly true comes from ViewPdfCommand and shows the document; false comes
                // from PrintCommand and prints it.
                document.ViewPdf(printModel);
            }
            else
            {
                document.Print(printModel);
            }
        }

        /// <summary>
        /// Render single plot showing forwards, backwards and combined
        /// repeatability including min and max errors and zero line
        /// </summary>
        protected virtual void RenderPlot()
        {
            // Single layout: one error axis in the channel unit carrying both direction statistics
            // and, for bidirectional tests, the combined mean line.
            IUnit unit = this.ChannelUnit;

            string forwardPlotName = this.ForwardStdDevPlotName;

            // X uses the target unit and resolution, Y the channel unit and measurement
            // resolution; every series created during this render receives this spec.
            this.m_graphSpecs = new GraphUnitSpecs(
                this.TargetUnit.Symbol, 
                this.TargetResolution,
                unit.Symbol,
                this.MeasurementResolution);

            // Creates a new graph model, replacing any earlier one, before any series or
            // annotation is added.
            this.CreatingGraphModel(unit);

            // Adds band, mean line, scatter points and an R+ or R- marker for each direction that
            // has at least one run.
            this.AddingRunStatisticsToPlotModel(forwardPlotName);

            // Adds the combined mean line and the R and B markers, but only for bidirectional
            // methods.
            this.AddLineSeriesforBiDirMode(unit, forwardPlotName);

            //Adding additional annotation for Zero line in the Model
            this.AddAnnotationsForZeroLine();

            // Called last so the graph refreshes after every series and annotation exists.
            this.GraphModel.UpdateGraph();
        }

        /// <summary>
        /// Render graph for the results, showing forwards, backwards and combined
        /// repeatability including Forwards, Backwards and Combined plot 
        /// </summary>
        protected virtual void RenderTripletPlot()
        {
            // Extremes start inverted so that the first collected value replaces both, and every
            // later comparison can only widen the range.
            this.AxisMax = double.MinValue;
            this.AxisMin = double.MaxValue;
            
            // Key and title of the middle panel, which holds the forward, reverse and averaged
            // mean curves.
            string bidirPlotName = "M";
            IUnit unit = this.ChannelUnit;

            this.m_graphSpecs = new GraphUnitSpecs(
                this.TargetUnit.Symbol, 
                this.TargetResolution,
                unit.Symbol,
                this.MeasurementResolution);

            // Create new model and axes.
            this.GraphModel = new GraphControlViewModel(this.CurCulture, EventAggregator);
            this.GraphModel.Reset();
            // The plot title is the channel display name decoded to its ISO form, or empty when
            // the decoder returns null.
            this.GraphModel.GraphData = new PlotModel {
                Title = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Channel.DisplayName) ?? "" };

            // X axis named "X"; the area series created by GraphFactory are given "X" as their X
            // axis name.
            this.GraphModel.AddXAxis(
                this.AxisPositionLabel, 
                this.TargetUnit.Symbol, 
                "X", 
                AxisPosition.Bottom, 
                true);

            // Three left axes receive the fraction pairs 0.68–1, 0.35–0.66 and 0–0.33, which do
            // not overlap: the reverse panel gets the top pair, the M panel the middle, the
            // forward panel the bottom.
            this.GraphModel.AddYAxis(ReverseRepeatabilityLbl, unit.Symbol, ReverseRepeatabilityLbl,
                AxisPosition.Left, true, 0.68, 1, 20);
            this.GraphModel.AddYAxis(bidirPlotName, unit.Symbol, bidirPlotName, AxisPosition.Left,
                true, 0.35, 0.66, 20);
            this.GraphModel.AddYAxis(ForwardRepeatabilityLbl, unit.Symbol, ForwardRepeatabilityLbl,
                AxisPosition.Left, true, 0, 0.33, 20);

            LonsbroughAreaSeries forwardBandSeries = null;
            LonsbroughLineSeries meanFwErrors = null;
            LonsbroughScatterSeries fwErrors = null;
            // Both name arguments are the forward label here, so band, mean line and scatter
            // points of the forward direction all use the same axis.
            this.CreateForwardStatisticsSeries(
                ForwardRepeatabilityLbl,
                ForwardRepeatabilityLbl,
                out forwardBandSeries,
                out meanFwErrors,
                out fwErrors);
            
            // Fills the forward series and widens AxisMax and AxisMin by both band edges and by
            // each measured forward error.
            this.AddStatisticstoTriplePlot(ApproachDirectionKind.Forward, forwardBandSeries, meanFwErrors, fwErrors);

            LonsbroughAreaSeries reverseBandSeries = null;
            LonsbroughLineSeries meanBwErrors = null;
            LonsbroughScatterSeries bwErrors = null;

            // The reverse direction repeats the forward steps on its own axis, with gray band and
            // hollow green squares.
            this.CreateReverseStatisticsSeries(
                ReverseRepeatabilityLbl,
                ReverseRepeatabilityLbl,
                out reverseBandSeries,
                out meanBwErrors,
                out bwErrors);

            this.AddStatisticstoTriplePlot(ApproachDirectionKind.Reverse, reverseBandSeries, meanBwErrors, bwErrors);

            //Add Series for bidirectional deviation plot
            this.AddBiDirectionalStatsToTripletPlot(bidirPlotName);

            // The 1% margin is taken from the size of the value, so it always widens the range.
            // Example: AxisMax 4.0 gives 4.04, and AxisMax -2.0 gives -1.98.
            this.GraphModel.YAxes[0].Maximum = AxisMax + ( 0.01 * Math.Abs(AxisMax) );
            // All three panels receive identical limits, so their curves are read on one common
            // scale; an AxisMax of exactly 0 gets no margin.
            this.GraphModel.YAxes[1].Maximum = AxisMax + ( 0.01 * Math.Abs(AxisMax) );
            this.GraphModel.YAxes[2].Maximum = AxisMax + ( 0.01 * Math.Abs(AxisMax) );

            // Same margin on the lower edge. AxisMin -3.0 gives -3.03, and AxisMin 1.0 gives 0.99.
            this.GraphModel.YAxes[0].Minimum = AxisMin - ( 0.01 * Math.Abs(AxisMin) );
            this.GraphModel.YAxes[1].Minimum = AxisMin - ( 0.01 * Math.Abs(AxisMin) );
            this.GraphModel.YAxes[2].Minimum = AxisMin - ( 0.01 * Math.Abs(AxisMin) );

            // The zero-point line is drawn only when the result carries this parameter, and its
            // value is cast to Measurement.
            if (this.Test.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                Measurement zeroLineValue = (Measurement)this.Test.Result.TestParameters["Zero_point_offset_position"];
                // Converted to the target unit because the line marks a position on the X axis.
                double position = zeroLineValue.ToUnit(this.TargetUnit).Quantity;
                // One line per panel; only the reverse panel's line carries the zero-line label,
                // and the other two get empty text so the label appears once.
                LineAnnotation lineAnnotation1 = GraphFactory.GetZeroErrorLine(position,
                    ReverseRepeatabilityLbl, this.ZeroLineLabel);
                this.GraphModel.AddAnnotation(lineAnnotation1);

                LineAnnotation lineAnnotation2 = GraphFactory.GetZeroErrorLine(position,
                    ForwardRepeatabilityLbl, "");
                this.GraphModel.AddAnnotation(lineAnnotation2);

                LineAnnotation lineAnnotation3 = GraphFactory.GetZeroErrorLine(position,
                    bidirPlotName, "");
                this.GraphModel.AddAnnotation(lineAnnotation3);
            }

            // add the series.
            this.GraphModel.UpdateGraph();
        }

        /// <summary>
        /// Add a vertical annotation line on the ISO Plot at the zero point offset position,
        /// if the test defines one.
        /// </summary>
        private void AddAnnotationsForZeroLine()
        {
            // Same parameter check as the triplet path, but here a single vertical annotation is
            // built directly for the one error axis.
            if (this.Test.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                LineAnnotation zeroLineAnnotation = new LineAnnotation();
                zeroLineAnnotation.StrokeThickness = 2;
                zeroLineAnnotation.TextColor = OxyColors.Red;
                zeroLineAnnotation.Text = this.ZeroLineLabel;

                Measurement zeroLineValue = (Measurement)this.Test.Result.TestParameters["Zero_point_offset_position"];
                double position = zeroLineValue.ToUnit(this.TargetUnit).Quantity;

                zeroLineAnnotation.X = position;
                // The line is light gray while its label text, set above, is red.
                zeroLineAnnotation.Color = OxyColors.LightGray;
                zeroLineAnnotation.Type = LineAnnotationType.Vertical;

                //adding annotation to the model
                this.GraphModel.AddAnnotation(zeroLineAnnotation);
            }
        }

        /// <summary>
        /// Add Repeatability and Bidirectional Reversal position annotation if there is any
        /// of them in the Result table.
        /// </summary>
        private void AddBidirAnnotations()
        {
            // Results entries are cast with as, so an entry that is not an AnalysisFeature gives
            // null and its marker is skipped.
            AnalysisFeature repFeature = this.Results["RepeatabilityR"] as AnalysisFeature;

            if (repFeature != null)
            {
                LineAnnotation repLineAnnotation = new LineAnnotation();
                repLineAnnotation.Color = OxyColor.FromAColor(200, OxyColors.Green);
                repLineAnnotation.Type = LineAnnotationType.Vertical;

                // The feature's MaxTargetNumber indexes the first run's nominal targets; that
                // position, converted to the target unit, places the vertical line.
                Measurement point = this.Test.Result.Runs[0].NominalTargets[repFeature.MaxTargetNumber];

                point = point.ToUnit(this.TargetUnit);
                double temp = point.Quantity;
                repLineAnnotation.TextVerticalAlignment = VerticalAlignment.Top;
                repLineAnnotation.X = temp;

                // Labelled R with a text margin of 30, while the reversal line uses B with 45, so
                // the two labels sit at different offsets when both lines share a target.
                repLineAnnotation.Text = "R";
                repLineAnnotation.TextLinePosition = 1;
                repLineAnnotation.TextMargin = 30;

                // Add the lineAnnotation to the plot
                this.GraphModel.AddAnnotation(repLineAnnotation);
            }

            // The reversal marker is built the same way, looked up under LblReversal and drawn in
            // CadetBlue at alpha 200.
            AnalysisFeature reversalFeature = Results["LblReversal"] as AnalysisFeature;

            if (reversalFeature != null)
            {
                LineAnnotation bidirLinAnnotation = new LineAnnotation();
                bidirLinAnnotation.TextVerticalAlignment = VerticalAlignment.Top;
                bidirLinAnnotation.Color = OxyColor.FromAColor(200, OxyColors.CadetBlue);
                bidirLinAnnotation.Type = LineAnnotationType.Vertical;
                
                Measurement point = this.Test.Result.Runs[0].NominalTargets[reversalFeature.MaxTargetNumber];

                point = point.ToUnit(this.TargetUnit);
                double temp = point.Quantity;
                bidirLinAnnotation.X = temp;
                bidirLinAnnotation.Text = "B";
                bidirLinAnnotation.TextMargin = 45;

                // Add the line to the plot
                this.GraphModel.AddAnnotation(bidirLinAnnotation);
            }
        }

        /// <summary>
        /// Adding Bidirectional Mean and Backwards and Forwards mean deviation series to
        /// the Repeatability Triplet plot, so that it gives a whole idea of the second plot
        /// for all the targets.
        /// </summary>
        /// <param name="bidirPlotName"></param>
        private void AddBiDirectionalStatsToTripletPlot(
            string bidirPlotName)
        {
            IUnit unit = this.ChannelUnit;
            // bidirMean is the factory title for the averaged line and the band's last argument;
            // the averaged line's Title is then overwritten with the MeanDeviations string.
            string bidirMean = this.StringService.GetSettingsCultureString("BidirMean");

            // Forward mean curve on the M panel, labelled with the forward mean label.
            LonsbroughLineSeries bidirMeanSerie = 
                GraphFactory.CreateSimpleLineSeries(
                    OxyColors.DodgerBlue, 
                    this.ForwardMeanLabel, 
                    this.m_graphSpecs);

            bidirMeanSerie.YAxisKey = bidirPlotName;
            
            // Red dashed average of the forward and reverse means, 2 units thick, on the M panel.
            LonsbroughLineSeries bidirMeanSeries =
                GraphFactory.CreateSimpleLineSeries(OxyColors.Red, bidirMean, this.m_graphSpecs);
            bidirMeanSeries.Title = StringService.GetSettingsCultureString("MeanDeviations");
            bidirMeanSeries.LineStyle = LineStyle.Dash;
            bidirMeanSeries.StrokeThickness = 2;
            bidirMeanSeries.YAxisKey = bidirPlotName;

            // Reverse mean curve in green on the M panel.
            LonsbroughLineSeries revBidirMeanSerie =
                GraphFactory.CreateSimpleLineSeries(
                    OxyColors.Green, 
                    this.ReverseMeanLabel,
                    this.m_graphSpecs);

            revBidirMeanSerie.YAxisKey = bidirPlotName;

            // Area between the forward and reverse mean curves, coloured LightBlue with alpha 10
            // of 255.
            LonsbroughAreaSeries bandSerie = GraphFactory.CreateAreaSeries(
                string.Empty,
                OxyColors.LightBlue,
                OxyColors.SteelBlue,
                "X",
                bidirPlotName,
                this.m_graphSpecs,
                10,
                bidirMean);

            bandSerie.Color = OxyColor.FromAColor(10, OxyColors.LightBlue);

            // Both collections are read at every index from 0 to NumberOfTargets − 1, so they need
            // at least that many entries.
            MeasurementCollection fwDeviation = AnalysisService.Series["Fw Mean Deviations"];
            MeasurementCollection bwDeviation = AnalysisService.Series["Bw Mean Deviations"];

            // Example: fw 1.2 and bw -0.4 give an averaged point of 0.4 and a band from 1.2 down
            // to -0.4; only fw and bw widen the extremes, since the average always lies between
            // them.
            for (int pointNum = 0; pointNum < NumberOfTargets; pointNum++)
            {
                // X positions come from the first run's nominal targets, so at least one run with
                // NumberOfTargets targets is needed.
                Measurement temp = this.Test.Result.Runs[0].NominalTargets[pointNum];
                temp = temp.ToUnit(this.TargetUnit);
                double targetPos = temp.Quantity;
                temp = fwDeviation[pointNum];
                temp = temp.ToUnit(unit);
                double fw = temp.Quantity;
                temp = bwDeviation[pointNum];
                temp = temp.ToUnit(unit);
                double bw = temp.Quantity;

                bidirMeanSerie.Points.Add(new DataPoint(targetPos, fw));
                revBidirMeanSerie.Points.Add(new DataPoint(targetPos, bw));
                bidirMeanSeries.Points.Add(new DataPoint(targetPos, (fw + bw) / 2));
                // Points holds the forward edge and Points2 the reverse edge of the area.
                bandSerie.Points.Add(new DataPoint(targetPos, fw));
                bandSerie.Points2.Add(new DataPoint(targetPos, bw));

                if (this.AxisMax <= fw)
                {
                    this.AxisMax = fw;
                }

                if (this.AxisMin >= fw)
                {
                    this.AxisMin = fw;
                }

                if (this.AxisMax <= bw)
                {
                    this.AxisMax = bw;
                }

                if (this.AxisMin >= bw)
                {
                    this.AxisMin = bw;
                }
            }

            // The band is added before the three mean lines.
            this.GraphModel.AddSeries(bandSerie);
            this.GraphModel.AddSeries(bidirMeanSerie);
            this.GraphModel.AddSeries(revBidirMeanSerie);
            this.GraphModel.AddSeries(bidirMeanSeries);
        }

        /// <summary>
        /// Adding a annotation for the arrow that points the vertical line of the max
        /// repeatability target.
        /// </summary>
        /// <param name="dirSymbol"></param>
        /// <param name="repFeature"></param>
        /// <param name="annotationColor"></param>
        private void AddingAnnotation(
            string dirSymbol,
            AnalysisFeature repFeature,
            OxyColor annotationColor)
        {
            // Vertical marker at the target named by the feature's MaxTargetNumber, labelled R+ or
            // R- from dirSymbol, in the colour chosen by the caller.
            LineAnnotation repLineAnnotation = new LineAnnotation();

            repLineAnnotation.Color = annotationColor;

            repLineAnnotation.Type = LineAnnotationType.Vertical;

            Measurement point = this.Test.Result.Runs[0].NominalTargets[repFeature.MaxTargetNumber];
            point = point.ToUnit(this.TargetUnit);
            double temp = point.Quantity;
            repLineAnnotation.X = temp;
            repLineAnnotation.TextMargin = 10; //To add Arrow
            repLineAnnotation.Text = "R" + dirSymbol;

            this.GraphModel.AddAnnotation(repLineAnnotation);
        }

        /// <summary>
        /// Adding the Run wise statistics to the Plot Model
        /// </summary>
        private void AddingRunStatisticsToPlotModel(string forwardPlotName)
        {
            // Single-layout direction series; a direction with no runs gets neither series nor R
            // marker.
            string reversePlotName = this.ReverseStdDevPlotName;
            string fwDir = "+";
            string revDir = "-";
            
            // Run counts per direction decide what is drawn, so a unidirectional test shows only
            // the direction whose runs exist.
            int forwardRuns = this.Test.Result.GetRuns(ApproachDirectionKind.Forward).Count;

            int reverseRuns = this.Test.Result.GetRuns(ApproachDirectionKind.Reverse).Count;

            if (forwardRuns > 0)
            {
                LonsbroughAreaSeries forwardBandSeries = null;
                LonsbroughLineSeries meanFwErrors = null;
                LonsbroughScatterSeries fwErrors = null;

                // The band uses CombinedPlotName as its Y axis key, while the mean line and
                // scatter points use forwardPlotName.
                this.CreateForwardStatisticsSeries(
                    forwardPlotName,
                    this.CombinedPlotName,
                    out forwardBandSeries,
                    out meanFwErrors,
                    out fwErrors);
               
                // The "+" symbol produces the marker label R+; the reverse call passes "-" for R-.
                this.AddSeriesToGraphModel(ApproachDirectionKind.Forward, forwardBandSeries, fwErrors, meanFwErrors, fwDir);
            }

            if (reverseRuns > 0)
            {
                LonsbroughAreaSeries reverseBandSeries = null;
                LonsbroughLineSeries meanRevErrors = null;
                LonsbroughScatterSeries revErrors = null;

                this.CreateReverseStatisticsSeries(
                    reversePlotName,
                    this.CombinedPlotName,
                    out reverseBandSeries,
                    out meanRevErrors,
                    out revErrors);

                this.AddSeriesToGraphModel(ApproachDirectionKind.Reverse, reverseBandSeries, revErrors, meanRevErrors, revDir);
            }
        }

        /// <summary>
        /// Add the mean deviations of both the forwards and backwards to a single
        /// line plot in the iso plot graph, if all the runs are of the type BiDirectional.
        /// </summary>
        /// <param name="unit"></param>
        /// <param name="forwardPlotName"></param>
        private void AddLineSeriesforBiDirMode(IUnit unit, string forwardPlotName)
        {
            // Unlike the per-direction series, this depends on the method's bidirectional flag
            // rather than on run counts.
            bool isBiDirRunOnly = Test.Method.TargetInfo.IsBidirectional;
            LonsbroughLineSeries meanErrors = GraphFactory.CreateSimpleLineSeries(OxyColors.Red,
                this.StringService.GetSettingsCultureString("MeanDeviations"), this.m_graphSpecs);
           
            meanErrors.LineStyle = LineStyle.Dash;
            meanErrors.StrokeThickness = 2;
            meanErrors.YAxisKey = forwardPlotName;
            if (isBiDirRunOnly)
            {
                MeasurementCollection bwDeviation = AnalysisService.Series["Bw Mean Deviations"];
                MeasurementCollection fwDeviation = AnalysisService.Series["Fw Mean Deviations"];

                // Each point is the average of both mean deviations; fw 2.0 and bw -1.0 in the
                // channel unit give a point at 0.5.
                for (int pointNum = 0; pointNum < NumberOfTargets; pointNum++)
                {
                    Measurement temp = this.Test.Result.Runs[0].NominalTargets[pointNum];
                    temp = temp.ToUnit(this.TargetUnit);
                    double targetPos = temp.Quantity;
                    temp = fwDeviation[pointNum];
                    temp = temp.ToUnit(unit);
                    double fw = temp.Quantity;
                    temp = bwDeviation[pointNum];
                    temp = temp.ToUnit(unit);
                    double bw = temp.Quantity;

                    meanErrors.Points.Add(new DataPoint(targetPos, (fw + bw) / 2));
                }

                // Series and markers are added only in the bidirectional case; otherwise the
                // series created above is never added to the graph.
                this.GraphModel.AddSeries(meanErrors);

                // this is when the bidir defelection occurs
                this.AddBidirAnnotations();
            }
        }

        /// <summary>
        /// This is to add the created series of the current graph model. And
        /// also gets how many max value and min values we have in the current
        /// plot and adds them to each series.
        /// </summary>
        /// <param name="runDirection"></param>
        /// <param name="bandSeries"></param>
        /// <param name="errorSeries"></param>
        /// <param name="meanPlotSeries"></param>
        /// <param name="dirSymbol"></param>
        private void AddSeriesToGraphModel(
            ApproachDirectionKind runDirection,
            LonsbroughAreaSeries bandSeries,
            LonsbroughScatterSeries errorSeries,
            LonsbroughLineSeries meanPlotSeries,
            string dirSymbol)
        {
            IUnit unit = this.ChannelUnit;
            IList<ITestRun> totalRuns = new List<ITestRun>();
            MeasurementCollection repeatability = null;
            MeasurementCollection dirMeanDeviation = null;
            MeasurementCollection meanDeviation = null;
            AnalysisFeature analysisFeature= null;
            OxyColor annotationColor = OxyColors.Undefined;
            
            // loading the test run based on the run direction
            totalRuns = Test.Result.GetRuns(runDirection);

            // Forward uses the Fw series, the RepeatabilityR + feature and blue; reverse uses the
            // Bw series, RepeatabilityR - and Tomato, both colours at alpha 200.
            if (runDirection == ApproachDirectionKind.Forward)
            {
                repeatability = AnalysisService.Series["Forward Repeatability"];
                dirMeanDeviation = AnalysisService.Series["Fw Mean Deviations"];
                meanDeviation = AnalysisService.Series["Fw Mean Deviations"];
                analysisFeature = Results["RepeatabilityR +"] as AnalysisFeature;
                annotationColor = OxyColor.FromAColor(200, OxyColors.Blue);
            }
            else if (runDirection == ApproachDirectionKind.Reverse)
            {
                repeatability = AnalysisService.Series["Reverse Repeatability"];
                dirMeanDeviation = AnalysisService.Series["Bw Mean Deviations"];
                meanDeviation = AnalysisService.Series["Bw Mean Deviations"];
                analysisFeature = Results["RepeatabilityR -"] as AnalysisFeature;
                annotationColor = OxyColor.FromAColor(200, OxyColors.Tomato);
            }
            
            // Band edges with factor 2: mean 1.5 and repeatability 0.4 give an upper edge of 2.3
            // and a lower edge of 0.7 at that target.
            for (int pointNum = 0; pointNum < NumberOfTargets; pointNum++)
            {
                Measurement temp = this.Test.Result.Runs[0].NominalTargets[pointNum];
                temp = temp.ToUnit(this.TargetUnit);
                double targetPos = temp.Quantity;
                temp = meanDeviation[pointNum];
                temp = temp.ToUnit(unit);
                double mean = temp.Quantity;

                //Band data, from MeanFw + Staindard deviation to Mean Fw - Standard deviation for unirectional.
                bandSeries.Points.Add(
                    new DataPoint(
                        targetPos, dirMeanDeviation[pointNum].ToUnit(unit).Quantity +
                        m_standardDeviationFactor * repeatability[pointNum].ToUnit(unit).Quantity));
                
                bandSeries.Points2.Add(
                    new DataPoint(
                        targetPos, 
                        dirMeanDeviation[pointNum].ToUnit(unit).Quantity -
                        m_standardDeviationFactor * repeatability[pointNum].ToUnit(unit).Quantity));

                meanPlotSeries.Points.Add(new DataPoint(targetPos, mean));

                for (int i = 0; i < this.Test.Result.Runs.Count; i++)
                {
                    foreach (ITestRun run in totalRuns)
                    {
                        double measuredError = 
                            run.ChannelMeasurements[this.ChannelName] [pointNum].Value.ValueOf.ToUnit(unit).Quantity;
                        errorSeries.Points.Add(new OxyPlot.Series.ScatterPoint(targetPos, measuredError));
                    }
                }
            }

            // Adds band, scatter points and mean line in that order, then the R marker for this
            // direction.
            this.GraphModel.AddSeries(bandSeries);
            this.GraphModel.AddSeries(errorSeries);
            this.GraphModel.AddSeries(meanPlotSeries);
            this.AddingAnnotation(dirSymbol, analysisFeature, annotationColor);
        }

        /// <summary>
        /// Adding Statistics series of each direction (Either Forwards or Backwards) to the
        /// same graph model, so that user can see all the target wise values for each direction
        /// resulted.
        /// </summary>
        /// <param name="runDirection"></param>
        /// <param name="bandSeries"></param>
        /// <param name="meanErrorSeries"></param>
        /// <param name="errorSeries"></param>
        private void AddStatisticstoTriplePlot(ApproachDirectionKind runDirection, LonsbroughAreaSeries bandSeries, 
            LonsbroughLineSeries meanErrorSeries, LonsbroughScatterSeries errorSeries)
        {
            // Triplet counterpart of AddSeriesToGraphModel: it also tracks axis extremes, adds
            // each run's error once per target, and adds no R marker.
            MeasurementCollection repeatability = null;
            MeasurementCollection meanDeviation = null;

            // Only runs of the requested direction supply scatter points.
            IList<ITestRun> totalRuns = this.Test.Result.GetRuns(runDirection);
            IUnit unit = this.ChannelUnit;

            if (runDirection == ApproachDirectionKind.Forward)
            {
                repeatability = AnalysisService.Series["Forward Repeatability"];
                meanDeviation = AnalysisService.Series["Fw Mean Deviations"];
            }
            else if (runDirection == ApproachDirectionKind.Reverse)
            {
                repeatability = AnalysisService.Series["Reverse Repeatability"];
                meanDeviation = AnalysisService.Series["Bw Mean Deviations"];
            }
            
            for (int pointNum = 0; pointNum < NumberOfTargets; pointNum++)
            {
                Measurement temp = this.Test.Result.Runs[0].NominalTargets[pointNum];
                temp = temp.ToUnit(this.TargetUnit);
                double targetPos = temp.Quantity;

                temp = meanDeviation[pointNum];
                temp = temp.ToUnit(unit);
                double dirMean = temp.Quantity;
                // Band edges are mean ± factor × repeatability in the channel unit; factor 2, mean
                // -0.5 and repeatability 0.25 give 0 and -1.0.
                double meanPlusStdDev = dirMean + 
                                        (this.m_standardDeviationFactor * repeatability[pointNum].ToUnit(unit).Quantity);
                double meanMinusStdDev = dirMean -
                                         (this.m_standardDeviationFactor * repeatability[pointNum].ToUnit(unit).Quantity);
                //Band data, from MeanFw + Staindard deviation to Mean Fw - Standard deviation for unirectional.
                bandSeries.Points.Add(new DataPoint(targetPos, meanPlusStdDev));
                    
                bandSeries.Points2.Add(new DataPoint(targetPos, meanMinusStdDev));

                    
                meanErrorSeries.Points.Add(new DataPoint(targetPos, meanDeviation[pointNum].ToUnit(unit).Quantity));

                // Both edges feed the running extremes, so the panel limits enclose every band.
                this.FindMaxAndMinAxisValue(meanPlusStdDev, meanMinusStdDev);

                foreach (ITestRun testRun in totalRuns)
                {
                    // Measured errors also widen the extremes, since they can lie outside the
                    // band.
                    this.CreateErrorDataPoints(errorSeries, unit, pointNum, targetPos, testRun);
                }
            }

            // Adds band, mean line and scatter points in that order.
            this.GraphModel.AddSeries(bandSeries);
            this.GraphModel.AddSeries(meanErrorSeries);
            this.GraphModel.AddSeries(errorSeries);
        }

        /// <summary>
        /// Create error data points for the error data series of the plot.
        /// </summary>
        private void CreateErrorDataPoints(LonsbroughScatterSeries errorSeries, IUnit unit, int i, double target,
            ITestRun currentRun)
        {
            // Reads the run's value for this channel at target index i, converts it to the channel
            // unit, and plots it at the target position.
            double error = currentRun.ChannelMeasurements[this.ChannelName][i].Value.ValueOf.ToUnit(unit).Quantity;
            errorSeries.Points.Add(new OxyPlot.Series.ScatterPoint(target, error));
            // Equal values also reassign, which leaves the extreme unchanged.
            if (this.AxisMax <= error)
            {
                this.AxisMax = error;
            }

            if (this.AxisMin >= error)
            {
                this.AxisMin = error;
            }
        }

        /// <summary>
        /// Create the forward statistics series.
        /// </summary>
        private void CreateForwardStatisticsSeries(string forwardPlotName, string yAxisKey,
            out LonsbroughAreaSeries forwardBandSeries, out LonsbroughLineSeries forwardMeanErr, out LonsbroughScatterSeries forwardErrors)
        {
            // YAxisKey is set again from yAxisKey after creation, so the caller's key decides
            // which Y axis the band uses.
            forwardBandSeries = GraphFactory.CreateAreaSeries(
                forwardPlotName,
                OxyColors.LightBlue,
                OxyColors.SteelBlue,
                "X",
                forwardPlotName,
                this.m_graphSpecs,
                30,
                "AxisPosition");
            // LightBlue fill with alpha 30 of 255; the reverse band uses gray at 40.
            forwardBandSeries.Color = OxyColor.FromAColor(30, OxyColors.LightBlue);

            forwardBandSeries.YAxisKey = yAxisKey;
            // Forward band lines are drawn 2 units thick; the reverse band sets no
            // BrokenLineThickness.
            forwardBandSeries.BrokenLineThickness = 2;

            forwardMeanErr = GraphFactory.CreateSimpleLineSeries(
                OxyColors.DodgerBlue,
                this.ForwardMeanLabel,
                this.m_graphSpecs);

            forwardMeanErr.YAxisKey = forwardPlotName;
            forwardMeanErr.LineStyle = LineStyle.Dash;

            // Forward errors are small filled SteelBlue circles, reverse errors hollow green
            // squares, so both directions stay distinguishable where points overlap.
            forwardErrors = new LonsbroughScatterSeries(this.m_forwardErrorsLbl, this.m_graphSpecs);
            forwardErrors.MarkerSize = 2;
            forwardErrors.MarkerStroke = OxyColors.SteelBlue;
            forwardErrors.MarkerFill = OxyColors.SteelBlue;
            forwardErrors.MarkerType = MarkerType.Circle;
            forwardErrors.YAxisKey = forwardPlotName;
        }

        /// <summary>
        /// Create the reverse statistics series.
        /// </summary>
        private void CreateReverseStatisticsSeries(string reversePlotName, string yAxisKey,
            out LonsbroughAreaSeries reverseBandSeries, out LonsbroughLineSeries reverseMeanErr, out LonsbroughScatterSeries reverseErrors)
        {
            // Gray band for the reverse direction, titled and keyed by reversePlotName before the
            // caller's yAxisKey replaces its Y axis key.
            reverseBandSeries = GraphFactory.CreateAreaSeries(
                reversePlotName,
                OxyColors.Gray,
                OxyColors.Gray,
                "X",
                reversePlotName,
                this.m_graphSpecs,
                40,
                "AxisPosition");
            reverseBandSeries.Color = OxyColor.FromAColor(40, OxyColors.Gray);
            reverseBandSeries.YAxisKey = yAxisKey;
            reverseMeanErr = GraphFactory.CreateSimpleLineSeries(
                OxyColors.Green,
                this.ReverseMeanLabel,
                this.m_graphSpecs);
            
            reverseMeanErr.YAxisKey = reversePlotName;
            reverseMeanErr.LineStyle = LineStyle.Dash;

            // Scatter series for reverse errors use the localized reverse error label as their
            // title.
            reverseErrors = new LonsbroughScatterSeries(this.m_reverseErrorsLbl, this.m_graphSpecs);
            reverseErrors.MarkerSize = 2;
            reverseErrors.MarkerStroke = OxyColors.Green;
            reverseErrors.MarkerFill = OxyColors.Transparent;
            reverseErrors.MarkerType = MarkerType.Square;
            reverseErrors.YAxisKey = reversePlotName;
        }

        /// <summary>
        /// Creating the analysis features for the current plot result.
        /// </summary>
        /// <param name="printModel"></param>
        private void CreatingAnalysisFeaturesDetails(PlotPrintModel printModel)
        {
            // Run text defaults to unidir and becomes bidir for bidirectional methods; 5 runs
            // print as "5 ", the run sequence kind, then " bidir".
            string bidirValue = "unidir";
            string logoLocation;

            if (this.Test.Method.TargetInfo != null)
            {
                if (Test.Method.TargetInfo.IsBidirectional)
                {
                    bidirValue = "bidir";
                }

                printModel.RunInfo = this.Test.Method.TargetInfo.NumberOfRuns + " " +
                                     this.Test.Method.TargetInfo.RunSequenceKind + " " + bidirValue;
                printModel.Targets = this.NumberOfTargets + " " +
                                     this.Test.Method.TargetInfo.TargetSequenceKind;
            }

            //  logo path
            string applicationPath = AssemblyInformationProvider.GetApplicationPath();
            // The printed logo is taken from logo.gif in the application folder.
            logoLocation = applicationPath + @"\logo.gif";
            printModel.LogoPath = logoLocation;

            printModel.AnalysisFeatures = new List<FeatureViewModel>();

            // The first three features are copied into AnalysisFeatures; an entry that is not a
            // FeatureViewModel becomes null through the as cast.
            for (int iFeature = 0; iFeature < 3; iFeature++)
            {
                object analysisFeature = this.FeatureList[iFeature];
                printModel.AnalysisFeatures.Add(analysisFeature as FeatureViewModel);
            }

            // For bidirectional methods each feature from index 3 on is also listed with only its
            // name and bidirectional value.
            if (this.Test.Method.TargetInfo.IsBidirectional)
            {
                printModel.AnalysisFeaturesSingular = new List<Infrastructure.Entities.FormattedReading>();

                for (int iFeature = 3; iFeature < this.FeatureList.Count; iFeature++)
                {
                    FeatureViewModel currentFeatureTest = this.FeatureList[iFeature] as FeatureViewModel;
                    printModel.AnalysisFeaturesSingular.Add(
                        new Infrastructure.Entities.FormattedReading
                            {
                                Name = currentFeatureTest.Name,
                                FormattedValue = currentFeatureTest.BidirectionalValue
                            });
                }
            }
        }

        /// <summary>
        /// Create and configure the model containing the plot.
        /// </summary>
        /// <param name="unit"></param>
        private void CreatingGraphModel(IUnit unit)
        {
            // Same setup as the triplet path, but with a single error axis whose name and title
            // are ErrorLabel.
            this.GraphModel = new GraphControlViewModel(this.CurCulture, EventAggregator);
            this.GraphModel.Reset();
            this.GraphModel.GraphData = new PlotModel {
                Title = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(Channel.DisplayName) ?? "" };

            this.GraphModel.AddXAxis(
                this.AxisPositionLabel, 
                this.TargetUnit.Symbol, 
                "X", 
                AxisPosition.Bottom, 
                true);

            this.GraphModel.AddYAxis(
                this.ErrorLabel, 
                unit.Symbol, 
                this.ErrorLabel, 
                AxisPosition.Left, 
                true);
        }

        /// <summary>
        /// Creating the headers for the current print model
        /// </summary>
        /// <param name="document"></param>
        private void CreatingHeaders(PrintDocument<PlotPrintModel> document)
        {
            // Setting Print Document Headers.
            document.Header.Author =
                (this.StringService.GetSettingsCultureString("LblOperator") + ": " +
                 this.Test.Result.Operator);
            // Title format: analysis name, a space, year, a colon, then the decoded channel
            // display name.
            document.Header.Title =
                this.AnalysisService.Name + " " + this.AnalysisService.Year + ":" +
                SettingsManager.Instance.DecodeChannelNamesToIsoStandard(
                    this.Channel.DisplayName);
            document.Header.Information = this.Test.Name + "   " + this.Test.Method.Title;
            document.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            // The channel name is decoded to its ISO form here, like the title.
            document.Header.ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(
                this.Test.Channels[this.ChannelName].DisplayName);
        }

        /// <summary>
        /// Creating the Test Equipment details for the current print model
        /// </summary>
        /// <param name="printModel"></param>
        private void CreatingTestEquipmentDetails(PlotPrintModel printModel)
        {
            // One print item per equipment entry; the calibration date is filled only when the
            // entry has calibration details.
            foreach (EquipmentItem equipmentItem in this.Test.Result.Equipment)
            {
                TestEquipmentPrintItem item = new TestEquipmentPrintItem();
                DeviceInfo deviceInfo = equipmentItem.DeviceInfo;
                item.SerialNumber = equipmentItem.DeviceInfo.SerialNumber;
                // The device model name is passed through TryGetLocalisedString before printing.
                item.Model = this.StringService.TryGetLocalisedString(equipmentItem.DeviceInfo.Model);

                if (equipmentItem.HasCalibrationDetails)
                {
                    item.CalibrationDateValue = equipmentItem.CalibrationInfo.CalibrationDate;
                }
                printModel.TestEquipment.Add(item);
            }
        }

        /// <summary>
        /// Finding out the maximum and minimum value of the Axis of the graph plot
        /// </summary>
        /// <param name="meanPlusStdDev"></param>
        /// <param name="meanMinusStdDev"></param>
        private void FindMaxAndMinAxisValue(double meanPlusStdDev, double meanMinusStdDev)
        {
            // Each value is compared with both extremes, so right after the reset a single value
            // sets both.
            if (this.AxisMax <= meanPlusStdDev)
            {
                this.AxisMax = meanPlusStdDev;
            }

            if (this.AxisMin >= meanPlusStdDev)
            {
                this.AxisMin = meanPlusStdDev;
            }

            if (this.AxisMax <= meanMinusStdDev)
            {
                this.AxisMax = meanMinusStdDev;
            }

            if (this.AxisMin >= meanMinusStdDev)
            {
                this.AxisMin = meanMinusStdDev;
            }
        }

        /// <summary>
        /// Initializing the Iso plot view model
        /// </summary>
        /// <param name="eventAggregator"></param>
        /// <param name="triplet"></param>
        private void Initialise(IEventAggregator eventAggregator, bool triplet = false, int stdDevFactor = 2)
        {
            // RenderTripletPlot resets both values before collecting, so on that path these
            // starting values are always overwritten.
            this.AxisMax = double.MaxValue;
            this.AxisMin = double.MinValue;
            // Read once here; both print paths convert the channel trend to this unit.
            this.m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            this.m_standardDeviationFactor = stdDevFactor;
            // The commands reach Print(false) and Print(true) through PrintHandler and
            // PrintPreview.
            this.PrintCommand = new DelegateCommand(this.PrintHandler);
            this.ViewPdfCommand = new DelegateCommand(this.PrintPreview);

            if (!triplet)
            {
                // triplet selects only the view title; the layout itself is chosen later by
                // Initialize.
                this.m_plotTitle = this.StringService.GetString("GraphPlotTitle");
            }
            else
            {
                this.m_plotTitle = this.StringService.GetString("TripletPlotTitle");
            }

            this.EventAggregator = eventAggregator;
            // The subscription stays active until Dispose(bool) removes it with this token.
            m_subToken = this.EventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(this.OnSettingsChanged);
        }

        /// <summary>
        /// Initializing print document object with paths and files required.
        /// </summary>
        /// <returns></returns>
        private PrintDocument<PlotPrintModel> InitializingThePrintDocument()
        {
            // Preview and print use the temp folder for the XML input and the default HTML output;
            // only the output can be redirected by OutputFileName.
            string inputFileName = Path.GetTempPath() + @"\ISO230_2_Print.xml";
            string transformFile = "ISO230_2_Plot.xsl";
            string outputFileName = Path.GetTempPath() + @"\ISO230_2_Print.html";

            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                outputFileName = this.OutputFileName;
            }

            PrintDocument<PlotPrintModel> document =
                new PrintDocument<PlotPrintModel>(transformFile, inputFileName, outputFileName);
            return document;
        }

        /// <summary>
        /// Initializing basic print model for the graph.
        /// </summary>
        /// <returns></returns>
        private PlotPrintModel InitializingThePrintModel()
        {
            //Fields for Test Instrument Details
            IMachineInfo axes = this.Test.AxesUnderTest.Machine;
            string slopeValue = string.Empty;
            // Same slope handling as the export: empty without a trend, otherwise quantity and
            // symbol in the settings slope unit.
            if (this.Test.Channels[this.ChannelName].Trend.HasValue)
            {
                Measurement temp = this.Test.Channels[this.ChannelName].Trend.Value;
                temp = temp.ToUnit(this.m_slopeUnit);
                slopeValue = (temp.Quantity + " " + this.m_slopeUnit.Symbol);
            }

            string axisName = this.Test.AxesUnderTest.Name;

            // Notes are refreshed first because the initializer below reads TestNotesValue.
            this.m_testNotesValue = ModuleTestNoteProvider.GetTestComments(this.Test);

            // AnalysisName reads as name, hyphen, version, space, year; CommentExistence is true
            // for any non-null notes, an empty string included.
            PlotPrintModel printModel = new PlotPrintModel
                                            {
                                                AnalysisName =
                                                    this.AnalysisService.Name + "-" + this.AnalysisService.Version +
                                                " " + this.AnalysisService.Year,
                                                MachineName = axes.Name,
                                                TestNotes = this.TestNotesValue,
                                                CommentExistence = TestNotesValue != null,
                                                SerialNumber = axes.SerialNumber,
                                                TestDateValue = this.Test.Date,
                                                AxisName = axisName,
                                                CharacteristicName =
                                                    SettingsManager.Instance.DecodeChannelNamesToIsoStandard(
                                                        this.Channel.DisplayName),
                                                AnalysisUnit = this.ChannelUnit.Symbol,
                                                SlopeRemoved = slopeValue,
                                                CompanyLogo = SettingsManager.Instance.LogoPath,
                                                Title = this.Test.Method.Title,
                                                StyleSheetPath = SettingsManager.Instance.PrintStylePath
                                            };
            return printModel;
        }

        /// <summary>
        /// Load culture related strings required for the current instance of the application.
        /// </summary>
        private void LoadStrings()
        {
            // Every label used for axes, series titles and keys comes from the settings-culture
            // strings, so calling this again after a locale change updates them.
            this.ForwardStdDevPlotName = this.StringService.GetSettingsCultureString("FwRep");
            this.ReverseStdDevPlotName = this.StringService.GetSettingsCultureString("BwRep");
            this.CombinedPlotName = this.StringService.GetSettingsCultureString("LblRepeatability");
            this.ForwardMeanLabel = this.StringService.GetSettingsCultureString("FwMean");
            this.ReverseMeanLabel = this.StringService.GetSettingsCultureString("BwMean");
            this.m_forwardErrorsLbl = this.StringService.GetSettingsCultureString("FwErrors");
            this.m_reverseErrorsLbl = this.StringService.GetSettingsCultureString("BwErrors");
            this.ZeroLineLabel = this.StringService.GetSettingsCultureString("LblZeroLine");
            this.AxisPositionLabel = this.StringService.GetSettingsCultureString("AxisPosition");
            this.ErrorLabel = this.StringService.GetSettingsCultureString("Error");
        }

        /// <summary>
        /// Reloads the results, strings and plot when the unit or locale settings change.
        /// </summary>
        /// <param name="payload"></param>
        private void OnSettingsChanged(SettingsModelPayload payload)
        {
            // A settings change that arrives while no test is set does nothing.
            if (this.Test == null)
            {
                return;
            }

            // Only keys containing Units or Locale, matched as case-sensitive substrings, trigger
            // a redraw; other settings are ignored.
            if (payload.SettingsKey.Contains("Units") ||
                payload.SettingsKey.Contains("Locale"))
            {
                // Order matters: culture first, then recalculated results, then labels, and
                // finally a full render that replaces GraphModel.
                this.CurCulture = SettingsManager.Instance.GetCurrentCulture();
                this.PopulateIsoResults();
                this.LoadStrings();
                if (this.m_containsTripletPlot)
                {
                    this.RenderTripletPlot();
                }
                else
                {
                    this.RenderPlot();
                }
            }
        }

        private void PrintHandler()
        {
            // Target of PrintCommand; prints without preview.
            this.Print();
        }

        private void PrintPreview()
        {
            // Target of ViewPdfCommand; passes true so the document is shown instead of printed.
            this.Print(true);
        }

        /// <summary>
        /// Switching the style of the graph to Print Style before preparing to The print.
        /// </summary>
        private void SwitchingTheStyleInGraph()
        {
            // Preview and print pick up this PNG from the temp folder; it is written in white
            // style before the graph switches back to black.
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            OxyPlot.Wpf.PngExporter.Export(
                this.GraphModel.GraphData,
                Path.GetTempPath() + "ISO230_2_Plot.png",
                1100,
                520,
                OxyColors.White,
                96);

            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);
        }
        
        /// <summary>
        /// The method to provide plot model data for printing.
        /// </summary>
        /// <param name="machine">Machine Info object.</param>
        /// <param name="slope">Slope value</param>
        /// <param name="axisName">Name of the axis for the results are deduced.</param>
        /// <param name="characName">Characteristic of the axis that are measured</param>
        /// <returns>The constructed <see cref="PlotPrintModel"/> instance.</returns>
        private PlotPrintModel GetIsoPlotPrintModelData(
            IMachineInfo machine,
            string slope,
            string axisName, 
            string characName)
        {
            // Matches InitializingThePrintModel, but machine, slope, axis and characteristic come
            // from the caller; the export passes the channel display name without ISO decoding.
            PlotPrintModel isoPlotPrintModel = new PlotPrintModel
                                                   {
                                                       AnalysisName =
                                                           this.AnalysisService.Name + "-" +
                                                           this.AnalysisService.Version + " " +
                                                           this.AnalysisService.Year,
                                                       MachineName = machine.Name,
                                                       TestNotes = this.TestNotesValue,
                                                       CommentExistence = TestNotesValue != null,
                                                       SerialNumber = machine.SerialNumber,
                                                       TestDateValue = this.Test.Date,
                                                       AxisName = axisName,
                                                       CharacteristicName = characName,
                                                       AnalysisUnit = this.ChannelUnit.Symbol,
                                                       SlopeRemoved = slope,
                                                       CompanyLogo =
                                                           SettingsManager.Instance.LogoPath,
                                                       Title = this.Test.Method.Title,
                                                       StyleSheetPath =
                                                           SettingsManager.Instance.PrintStylePath
                                                   };

            // Create test equipment item list.
            foreach (EquipmentItem equipmentItem in this.Test.Result.Equipment)
            {
                // Equipment items are built as in CreatingTestEquipmentDetails: serial number,
                // localized model, and calibration date only when details exist.
                TestEquipmentPrintItem item = new TestEquipmentPrintItem();
                DeviceInfo deviceInfo = equipmentItem.DeviceInfo;
                item.SerialNumber = equipmentItem.DeviceInfo.SerialNumber;
                item.Model = this.StringService.TryGetLocalisedString(equipmentItem.DeviceInfo.Model);

                if (equipmentItem.HasCalibrationDetails)
                {
                    item.CalibrationDateValue = equipmentItem.CalibrationInfo.CalibrationDate;
                }

                isoPlotPrintModel.TestEquipment.Add(item);
            }

            // Get info about bi-directional or uni-directional approach.
            string bidirValue = "unidir";

            if (this.Test.Method.TargetInfo != null)
            {
                if (Test.Method.TargetInfo.IsBidirectional)
                {
                    bidirValue = "bidir";
                }

                isoPlotPrintModel.RunInfo = this.Test.Method.TargetInfo.NumberOfRuns + " " +
                                            this.Test.Method.TargetInfo.RunSequenceKind + " " +
                                            bidirValue;
                // Targets text is the target count followed by the target sequence kind.
                isoPlotPrintModel.Targets = this.NumberOfTargets + " " +
                                            this.Test.Method.TargetInfo.TargetSequenceKind;
            }

            //  logo path
            string applicationPath = AssemblyInformationProvider.GetApplicationPath();
            string logoLocation = applicationPath + @"\logo.gif";
            isoPlotPrintModel.LogoPath = logoLocation;

            isoPlotPrintModel.AnalysisFeatures = new List<FeatureViewModel>();

            // The first three features always go to AnalysisFeatures, cast with as.
            for (int iFeature = 0; iFeature < 3; iFeature++)
            {
                object analysisFeature = this.FeatureList[iFeature];
                isoPlotPrintModel.AnalysisFeatures.Add(analysisFeature as FeatureViewModel);
            }

            // Print only features not blank if bidirectional.
            if (this.Test.Method.TargetInfo.IsBidirectional)
            {
                isoPlotPrintModel.AnalysisFeaturesSingular = new List<Infrastructure.Entities.FormattedReading>();

                for (int iFeature = 3; iFeature < this.FeatureList.Count; iFeature++)
                {
                    FeatureViewModel currentFeatureTest =
                        this.FeatureList[iFeature] as FeatureViewModel;
                    isoPlotPrintModel.AnalysisFeaturesSingular.Add(
                        new Infrastructure.Entities.FormattedReading()
                            {
                                Name = currentFeatureTest.Name,
                                FormattedValue =
                                    currentFeatureTest.BidirectionalValue
                            });
                }
            }

            // The hook runs last, after equipment and features are filled, before the model is
            // returned to the export.
            this.ModifyPrintModel(isoPlotPrintModel);
            return isoPlotPrintModel;
        }
    }
}
