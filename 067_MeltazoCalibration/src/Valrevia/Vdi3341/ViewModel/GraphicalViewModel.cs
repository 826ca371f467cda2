/*
 * Shows one channel of a test document's VDI 3441 analysis as an OxyPlot chart with a list of
 * analysis features, and writes the same results to print output. Construction and every
 * SettingsChangedEvent whose key contains "Units" or "Locale" run PopulateVdi3441Results, which
 * reloads units, culture and strings, rebuilds the feature list, redraws the plot and refreshes
 * the environment data. Selecting a row in AnalysisFeatures redraws the chart with that feature's
 * annotation. Print writes a PNG, XML and HTML into a given folder, while the print and preview
 * commands write to the temp folder before printing or previewing. Dispose releases the commands
 * and the settings subscription.
 */
namespace Meltazo.Calibration.Valrevia.Vdi3341.ViewModel
{
    using OxyPlot;
    using OxyPlot.Annotations;
    using OxyPlot.Axes;
    using OxyPlot.Series;
    using OxyPlot.Wpf;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Analysis;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.Valrevia.Vdi3341.Printing;
    using Meltazo.Calibration.UnitService.Interface;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity.Utility;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Windows.Data;
    using System.Windows.Input;

    /// <summary>
    /// This class handles the graphical <see cref="VdiPlot"/> representation of the analysis
    /// </summary>
    public class GraphicalViewModel : BindableBase, IDisposable, IPrintableView
    {
        /// <summary>
        /// Used as the label of the vertical line that AddScatterAnnotation draws. It is shown
        /// exactly as written, not looked up through the string service.
        /// </summary>
        private const string MaximumScatter = "Ps max";
        /// <summary>
        /// Bound view over m_featureList. Its CurrentPosition decides which feature annotation
        /// AddAnnotationPosition draws, so its row order must match the position checks there.
        /// UpdateFeatures replaces it on every repopulate.
        /// </summary>
        private ListCollectionView m_analysisFeatures;
        /// <summary>
        /// View over m_featureList1. UpdateFeatures adds no rows to that list.
        /// AnalysisFeaturesCurrentChanged keeps this view's selection apart from the first view's
        /// selection.
        /// </summary>
        private ListCollectionView m_analysisFeatures1;
        private ChannelInfo m_channel;
        private string m_channelName;
        private CultureInfo m_curCulture;
        /// <summary>
        /// Selected row of the first view, with -1 meaning none. UpdateFeatures moves the rebuilt
        /// view back to this position, so a units or locale change keeps the selection.
        /// </summary>
        private int m_currentFeatureIndex;
        private int m_currentFeatureIndex1;
        /// <summary>
        /// Resolution returned by GetMeasurementUnit. It sets the decimals of every formatted
        /// feature value and is passed to GraphUnitSpecs for the Y axis.
        /// </summary>
        private int m_errorRes;
        private IUnit m_errUnit;
        private IEventAggregator m_eventAggregator;
        private ArrayList m_featureList;
        private ArrayList m_featureList1;
        private int m_slopePrecision;
        private IUnit m_slopeUnit;
        private IStringService m_stringService;
        /// <summary>
        /// Token from the SettingsChangedEvent subscription, needed by Dispose to unsubscribe
        /// OnSettingsChanged.
        /// </summary>
        private SubscriptionToken m_subToken;
        /// <summary>
        /// Resolution returned with the local target unit and passed to GraphUnitSpecs for the X
        /// axis.
        /// </summary>
        private int m_targRes;
        private IUnit m_targUnit;
        private ITestDocument m_test;
        private string m_testNotesValue;
        private IAnalysisService m_vdiPlot;

        /// <summary>
        /// Initialises a new instance of the <see cref="GraphicalViewModel"/> class
        /// </summary>
        /// <param name="test">The <see cref="ITestDocument"/> created for the test</param>
        /// <param name="channelName">The name of the measurement channel used</param>
        /// <param name="vdiPlot">The <see cref="VdiPlot"/> analysis object</param>
        /// <param name="eventAggregator">The <see cref="IEventAggregator"/>
        /// enables loosely coupled messaging</param>
        /// <param name="stringService">The <see cref="IStringService"/> used for requesting
        /// Culture specific Strings</param>
        public GraphicalViewModel(
            ITestDocument test,
            string channelName,
            IAnalysisService vdiPlot,
            IEventAggregator eventAggregator,
            IStringService stringService)
        {
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(vdiPlot, "vdiPlot");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(stringService, "stringService");

            m_test = test;
            m_channelName = channelName;
            // Channel found once by name. The print methods read the trend and display name again
            // through m_test.Channels[m_channelName].
            m_channel = test.Channels[channelName];
            m_vdiPlot = vdiPlot;
            m_stringService = stringService;
            m_eventAggregator = eventAggregator;
            // The subscription is in place before the first populate. Every later settings change
            // calls OnSettingsChanged, which can rebuild everything.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(
                    OnSettingsChanged);

            // Starts both views with no selection. On the first render AddAnnotationPosition
            // therefore matches none of its positions and draws no feature annotation.
            m_currentFeatureIndex = -1;
            m_currentFeatureIndex1 = -1;

            // Must be set before PopulateVdi3441Results, because UpdateFeatures formats the values
            // and GraphControlViewModel is created with this culture.
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();

            // Builds units, strings, features, plot and environment data. GraphModel, Unit and the
            // label properties are null until this has run.
            PopulateVdi3441Results();

            PrintCommand = new DelegateCommand(PrintHandler);

            ViewPdfCommand = new DelegateCommand(PrintPreviewHandler);
            // Notes are read once here and are not refreshed when settings change. The print
            // methods use this cached text.
            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_test);
        }

        /// <summary>
        /// Gets the list of Analysis features used by the VDI 3441 analysis
        /// </summary>
        public ICollectionView AnalysisFeatures
        {
            get
            {
                // Returns the view that UpdateFeatures built most recently. UpdateFeatures raises
                // PropertyChanged after each rebuild so bindings move to the new instance.
                return m_analysisFeatures;
            }
        }

        /// <summary>
        /// Gets the list of Analysis features used by the VDI 3441 analysis
        /// </summary>
        public ICollectionView AnalysisFeatures1
        {
            get
            {
                return m_analysisFeatures1;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the test document contains environmental information
        /// </summary>
        public bool ContainsEnvironmentInfo { get; private set; }

        /// <summary>
        /// Gets the dynamic name to be displayed above the Name Column of Analysis Features
        /// </summary>
        public virtual string DataColumnHeaderName
        {
            get
            {
                // Re-read on each get, so raising PropertyChanged in LoadStaticStrings is enough
                // to pick up a new locale.
                return m_stringService.GetSettingsCultureString("LblName");
            }
        }

        /// <summary>
        /// Gets the environmental values captured during the test measurement
        /// </summary>
        public IList<TestEnvironmentDataModel> EnvironmentCondition
        {
            get
            {
                // TestConditions stays null unless SetEnvrionmentalReadings finds environmental
                // log entries. Callers must handle a null list.
                if (this.TestConditions != null)
                {
                    return this.TestConditions.TestEnvironment;
                }

                return null;
            }
        }

        /// <summary>
        /// Gets the dynamic heading to be displayed above the Error results of Analysis Features
        /// </summary>
        public virtual string FeatureHeading
        {
            get
            {
                // Appends the unit from LoadCurrentUnits. With a unit symbol "mm" the heading is
                // the localised LblValue text followed by " [mm]". Without a unit only the label
                // is shown.
                if (Unit != null)
                {
                    return m_stringService.GetSettingsCultureString("LblValue") + " [" + Unit.Symbol + "]";
                }
                return m_stringService.GetSettingsCultureString("LblValue");
            }
        }

        /// <summary>
        /// Gets the <see cref="GraphControlViewModel"/> generated for the plot
        /// </summary>
        public GraphControlViewModel GraphModel { get; private set; }

        /// <summary>
        /// Gets or sets the results of the analysis
        /// </summary>
        private IDictionary<string, IAnalysisFeature> Results { get; set; }

        /// <summary>
        /// Gets the LblEnd.
        /// </summary>
        public string LblEnd { get; private set; }

        /// <summary>
        /// Gets the LblMax.
        /// </summary>
        public string LblMax { get; private set; }

        /// <summary>
        /// Gets the LblMin.
        /// </summary>
        public string LblMin { get; private set; }

        /// <summary>
        /// Gets the LblSensor.
        /// </summary>
        public string LblSensor { get; private set; }

        /// <summary>
        /// Gets the LblStart.
        /// </summary>
        public string LblStart { get; private set; }

        /// <summary>
        /// Gets or sets the name and path of the file to print to.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Gets the PrintCommand.
        /// </summary>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets the TestConditions.
        /// </summary>
        public TestConditionsViewModel TestConditions { get; private set; }

        /// <summary>
        /// Gets the displayed <see cref="IUnit"/>
        /// </summary>
        public IUnit Unit { get; private set; }

        /// <summary>
        /// Gets the View Pdf Command.
        /// </summary>
        public ICommand ViewPdfCommand { get; private set; }

        /// <summary>
        /// Disposes the View model
        /// </summary>
        public void Dispose()
        {
            // Standard dispose pattern. SuppressFinalize is called after the managed cleanup has
            // run.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Writes the print output into the given folder.
        /// </summary>
        /// <param name="path">The folder the print output is written to</param>
        public void Print(string path)
        {
            // Later steps index Runs[0], so a method with no runs is rejected up front with a
            // localised ArgumentException.
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("ErrorViewTest"));
            }

            // The plot is switched to the white style only for the PNG export and then set back to
            // black. The export must stay between the two calls, or the image or the on-screen
            // plot gets the wrong style.
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            // Exports a 1100 by 500 pixel image with a white background. The path is built by
            // string concatenation with a backslash, so path is expected without a trailing
            // separator.
            PngExporter.Export(this.GraphModel.GraphData, path + "\\VDI3441_Plot.png", 1100, 500, OxyColors.White);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);
            // The XML layout and HTML output go into the same folder. The XSLT name is relative,
            // and OutputFileName, when set, replaces only the HTML path.
            string tempLayoutPath = path + "\\VDI3441_Plot_Print.xml";
            string xsltPath = "VDI3441_PlotPrint.xslt";
            string tempHtmlPath = path + "\\VDI3441_Plot_Print.html";
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                tempHtmlPath = OutputFileName;
            }

            var doc = new PrintDocument<PlotPrintModel>(xsltPath, tempLayoutPath, tempHtmlPath);

            var mi = m_test.AxesUnderTest.Machine;
            var machineName = mi.Name;
            var machineSerial = mi.SerialNumber;
            // Stays empty when the channel has no trend. Otherwise it holds the trend converted to
            // the slope unit and rounded. For example, 0.012345 with a slope precision of 3
            // becomes "0.012" followed by a space and the unit symbol.
            string slopeRemoved = string.Empty;
            if (m_test.Channels[m_channelName].Trend.HasValue)
            {
                var trend = m_test.Channels[m_channelName].Trend.Value.ToUnit(m_slopeUnit);
                slopeRemoved = Math.Round(trend.Quantity, m_slopePrecision) + " " + m_slopeUnit.Symbol;
            }

            // Uses the name of the axes-under-test group. PrintDoc instead uses the first axis's
            // name.
            var ai = m_test.AxesUnderTest.Name;

            var channel = m_channel;
            // Passes the channel display name through DecodeChannelNamesToIsoStandard for the
            // characteristic name in the report.
            var charStandard = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);

            var model =
                new PlotPrintModel
                {
                    AnalysisName = m_vdiPlot.Name + " - " + m_vdiPlot.Year,
                    TestNotes = m_testNotesValue,
                    MachineName = machineName,
                    SerialNumber = machineSerial,
                    TestDateValue = m_test.Date,
                    AxisName = ai,
                    CharacteristicName = charStandard,
                    AnalysisUnit = m_errUnit.Symbol,
                    SlopeRemoved = slopeRemoved,
                    CompanyLogo = SettingsManager.Instance.LogoPath,
                    Title = m_test.Method.Title,
                    StyleSheetPath = SettingsManager.Instance.PrintStylePath
                };

            // True only when the notes contain a non-whitespace character, so blank notes do not
            // produce a comment section.
            model.CommentExistence = !string.IsNullOrWhiteSpace(m_testNotesValue);

            // Adds one print item per equipment entry to model.TestEquipment.
            PopulateTestEquipment(model);

            // Run information is taken from the test document by the print model itself.
            model.UpdateRunInformation(m_test);

            // The first list gets one reading per analysis result. The second is assigned to
            // AnalysisFeaturesSet2 with no entries.
            var printReaddings = new List<FormattedReading>();
            var printReaddings2 = new List<FormattedReading>();
            // Iterates every entry of the analysis result dictionary, not just the six features
            // listed on screen. Each entry is named by its localised key and formatted with the
            // current error unit, resolution and culture.
            foreach (var f in m_vdiPlot.AnalysisResult.Results)
            {
                printReaddings.Add(new FormattedReading
                {
                    Name = m_stringService.GetSettingsCultureString(f.Key),
                    FormattedValue = f.Value.Value.ToUnit(m_errUnit).ToString(m_errorRes, m_curCulture)
                });
            }

            model.AnalysisFeaturesSet1 = printReaddings;
            model.AnalysisFeaturesSet2 = printReaddings2;

            // Environment data is added only when SetEnvrionmentalReadings created TestConditions.
            // ToList copies the entries into the model.
            if (this.EnvironmentCondition != null)
            {
                model.EnvironmentCondition = this.EnvironmentCondition.ToList();
            }

            // The header title reads as analysis name, " - ", year, ":" and the decoded channel
            // name. The author line is the localised operator label followed by the result's
            // operator.
            doc.Header = new PrintDocumentHeader
            {
                Title = m_vdiPlot.Name + " - " + m_vdiPlot.Year + ":" +
                SettingsManager.Instance.DecodeChannelNamesToIsoStandard(
                    m_channel.DisplayName),
                Author =
                    m_stringService.GetSettingsCultureString("LblOperator") + ": " +
                    m_test.Result.Operator,
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_test.Name + "   " + m_test.Method.Title,
                ChannelName =
                    SettingsManager.Instance.DecodeChannelNamesToIsoStandard(
                        this.m_test.Channels[this.m_channelName].DisplayName)
            };

            // The HTML is written first. Then an empty Landscape.txt is created in the same
            // folder, and the returned stream is disposed at once so no file handle stays open.
            doc.CreateHtml(model);
            File.Create(path + "\\Landscape.txt").Dispose();
        }

        /// <summary>
        /// Disposes the View model
        /// </summary>
        /// <param name="disposing">A value indicating whether the VM is already disposing</param>
        protected virtual void Dispose(bool disposing)
        {
            // Managed cleanup only: clears both commands and unsubscribes from settings changes
            // using the stored token.
            if (disposing)
            {
                PrintCommand = null;
                ViewPdfCommand = null;
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
            }
        }

        /// <summary>
        /// Adds the annotation.
        /// </summary>
        /// <param name="graphSpecs">The graph specs.</param>
        /// <param name="feature">The feature.</param>
        /// <param name="featureName">Name of the feature.</param>
        /// <param name="forwardSeries">The forward series.</param>
        /// <param name="reverseSeries">The reverse series.</param>
        private void AddAnnotation(GraphUnitSpecs graphSpecs, AnalysisFeature feature, string featureName, string forwardSeries, string reverseSeries)
        {
            // Draws the annotation for the maximum-reversal feature. It adds a dashed vertical
            // line at the nominal target given by MaxTargetNumber in the first run. It also adds a
            // band across the whole X range between the forward and reverse series values at that
            // target, and red markers at the line.
            double max;
            var annotation = new LineAnnotation
            {
                LineStyle = LineStyle.LongDash,
                Color = OxyColor.FromAColor(200, OxyColors.Red),
                Type = LineAnnotationType.Vertical
            };

            // X position in the target unit, taken from the first run's nominal targets.
            max = m_test.Result.Runs[0].NominalTargets[feature.MaxTargetNumber].ToUnit(m_targUnit).Quantity;
            annotation.X = max;
            annotation.TextMargin = 10;
            annotation.Text = m_stringService.GetSettingsCultureString(featureName);
            this.GraphModel.AddAnnotation(annotation);

            LonsbroughAreaSeries series = GraphFactory.CreateAreaSeries(
                featureName, OxyColors.LightBlue, OxyColors.SteelBlue, "X", featureName, graphSpecs, 120, "AxisPosition");
            // Alpha 20 of 255 keeps the band fill faint so the curves underneath stay visible.
            series.Color = OxyColor.FromAColor(20, OxyColors.LightBlue);

            // The band runs from the first to the last nominal target of the first run, so it
            // spans the plotted positions horizontally.
            double minValue = m_test.Result.Runs[0].NominalTargets.First().ToUnit(m_targUnit).Quantity;
            double maxValue = m_test.Result.Runs[0].NominalTargets.Last().ToUnit(m_targUnit).Quantity;

            series.Title = m_stringService.GetSettingsCultureString(featureName);
            // Points holds the forward value and Points2 the reverse value. The band fills between
            // them. For example, forward 2.0 and reverse -1.5 at that target shade the strip from
            // -1.5 to 2.0.
            series.Points.Add(new DataPoint(minValue, m_vdiPlot.Series[forwardSeries][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));
            series.Points.Add(new DataPoint(maxValue, m_vdiPlot.Series[forwardSeries][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));
            series.Points2.Add(new DataPoint(minValue, m_vdiPlot.Series[reverseSeries][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));
            series.Points2.Add(new DataPoint(maxValue, m_vdiPlot.Series[reverseSeries][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));

            this.GraphModel.AddSeries(series);

            // A line series with no stroke and circle markers, so it shows only dots.
            var markerSeries = new LonsbroughLineSeries(string.Empty)
            {
                StrokeThickness = 0,
                MarkerSize = 4,
                LineStyle = LineStyle.None,
                MarkerStroke = OxyColors.Black,
                MarkerType = MarkerType.Circle,
                MarkerStrokeThickness = 1.0,
                MarkerFill = OxyColors.Red
            };

            markerSeries.Points.Add(new DataPoint(max, m_vdiPlot.Series[forwardSeries][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));

            // A second marker is added only when the reverse value differs from the forward value.
            // Equal values give a single dot.
            if (m_vdiPlot.Series[forwardSeries][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity != m_vdiPlot.Series[reverseSeries][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity)
            {
                markerSeries.Points.Add(new DataPoint(max, m_vdiPlot.Series[reverseSeries][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));
            }

            this.GraphModel.AddSeries(markerSeries);
        }

        /// <summary>
        /// Adds the annotation band.
        /// </summary>
        /// <param name="graphSpecs">The graph specs.</param>
        /// <param name="feature">The feature.</param>
        /// <param name="featureName">Name of the feature.</param>
        /// <param name="seriesName">Name of the series.</param>
        private void AddAnnotationBand(GraphUnitSpecs graphSpecs, AnalysisFeature feature, string featureName, string seriesName)
        {
            // Draws the annotation for a feature spanning two targets. It adds a band between one
            // series' values at MaxTargetNumber and MinTargetNumber across the whole X range, and
            // markers at both targets. Unlike AddAnnotation, it draws no vertical line.
            double max;
            double min;
            max = m_test.Result.Runs[0].NominalTargets[feature.MaxTargetNumber].ToUnit(m_targUnit).Quantity;
            min = m_test.Result.Runs[0].NominalTargets[feature.MinTargetNumber].ToUnit(m_targUnit).Quantity;

            LonsbroughAreaSeries series = GraphFactory.CreateAreaSeries(featureName, OxyColors.LightBlue, OxyColors.SteelBlue, "X", featureName, graphSpecs, 120, "AxisPosition");
            series.Color = OxyColor.FromAColor(20, OxyColors.LightBlue);

            double minValue = m_test.Result.Runs[0].NominalTargets.First().ToUnit(m_targUnit).Quantity;
            double maxValue = m_test.Result.Runs[0].NominalTargets.Last().ToUnit(m_targUnit).Quantity;

            series.Title = m_stringService.GetSettingsCultureString(featureName);
            // Upper edge from the value at MaxTargetNumber, lower edge from the value at
            // MinTargetNumber, both converted to the error unit.
            series.Points.Add(new DataPoint(minValue, m_vdiPlot.Series[seriesName][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));
            series.Points.Add(new DataPoint(maxValue, m_vdiPlot.Series[seriesName][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));
            series.Points2.Add(new DataPoint(minValue, m_vdiPlot.Series[seriesName][feature.MinTargetNumber].ToUnit(m_errUnit).Quantity));
            series.Points2.Add(new DataPoint(maxValue, m_vdiPlot.Series[seriesName][feature.MinTargetNumber].ToUnit(m_errUnit).Quantity));

            this.GraphModel.AddSeries(series);

            var markerSeries = new LonsbroughLineSeries(string.Empty)
            {
                StrokeThickness = 0,
                MarkerSize = 4,
                LineStyle = LineStyle.None,
                MarkerStroke = OxyColors.Black,
                MarkerType = MarkerType.Circle,
                MarkerStrokeThickness = 1.0,
                MarkerFill = OxyColors.Red
            };

            // Each marker sits at its own target's X position. With targets 100 and 400 and values
            // 3.2 and -0.8, the dots are at (100, 3.2) and (400, -0.8) in the shown units.
            markerSeries.Points.Add(new DataPoint(max, m_vdiPlot.Series[seriesName][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));
            markerSeries.Points.Add(new DataPoint(min, m_vdiPlot.Series[seriesName][feature.MinTargetNumber].ToUnit(m_errUnit).Quantity));

            this.GraphModel.AddSeries(markerSeries);
        }

        /// <summary>
        /// Draws the maximum-scatter annotation at the target given by MaxTargetNumber. It adds a
        /// vertical line labelled with MaximumScatter and two bands. The upper band runs from the
        /// larger mean deviation to the forward scatter value, and the lower band from the smaller
        /// mean deviation to the reverse scatter value.
        /// </summary>
        private void AddScatterAnnotation(GraphUnitSpecs graphSpecs, AnalysisFeature feature, string featureName)
        {

            double max = m_test.Result.Runs[0].NominalTargets[feature.MaxTargetNumber].ToUnit(m_targUnit).Quantity;

            var annotation = new LineAnnotation
            {
                LineStyle = LineStyle.LongDash,
                Color = OxyColor.FromAColor(200, OxyColors.Red),
                Type = LineAnnotationType.Vertical,
                X = max,
                TextMargin = 10,
                Text = MaximumScatter
            };

            this.GraphModel.AddAnnotation(annotation);

            var forData = m_vdiPlot.Series["Fw Mean deviations"][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity;
            var revData = m_vdiPlot.Series["Bw Mean deviations"][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity;

            // Orders the two mean deviations regardless of direction. Forward 1.0 and backward 0.4
            // give posLine 1.0 and negLine 0.4.
            var posLine = Math.Max(forData, revData);
            var negLine = Math.Min(forData, revData);

            LonsbroughAreaSeries posSeries = GraphFactory.CreateAreaSeries(
                featureName, OxyColors.LightBlue, OxyColors.SteelBlue, "X", featureName, graphSpecs, 40, "AxisPosition");
            posSeries.Color = OxyColor.FromAColor(20, OxyColors.LightBlue);

            double minValue = m_test.Result.Runs[0].NominalTargets.First().ToUnit(m_targUnit).Quantity;
            double maxValue = m_test.Result.Runs[0].NominalTargets.Last().ToUnit(m_targUnit).Quantity;

            // Upper band. With the numbers above and a forward scatter of 2.5, it shades 1.0 to
            // 2.5 across the X range.
            posSeries.Title = "Ps (+)";
            posSeries.Points.Add(new DataPoint(minValue, posLine));
            posSeries.Points.Add(new DataPoint(maxValue, posLine));
            posSeries.Points2.Add(new DataPoint(minValue, m_vdiPlot.Series["Forward Positional Scatter"][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));
            posSeries.Points2.Add(new DataPoint(maxValue, m_vdiPlot.Series["Forward Positional Scatter"][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));

            this.GraphModel.AddSeries(posSeries);

            // Collects four dots at the line's X: each band's mean-deviation edge and its scatter
            // edge.
            var markerSeries = new LonsbroughScatterSeries(string.Empty)
            {
                StrokeThickness = 0,
                MarkerSize = 4,
                LineStyle = LineStyle.None,
                MarkerStroke = OxyColors.Black,
                MarkerType = MarkerType.Circle,
                MarkerStrokeThickness = 1.0,
                MarkerFill = OxyColors.Red
            };

            markerSeries.Points.Add(new ScatterPoint(max, posLine));
            markerSeries.Points.Add(new ScatterPoint(max, m_vdiPlot.Series["Forward Positional Scatter"][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));

            // Lower band. With negLine 0.4 and a reverse scatter of -1.2, it shades -1.2 to 0.4.
            LonsbroughAreaSeries negSeries = GraphFactory.CreateAreaSeries(
               featureName, OxyColors.Tomato, OxyColors.Red, "X", featureName, graphSpecs, 40, "AxisPosition");
            negSeries.Title = "Ps (-)";
            negSeries.Points.Add(new DataPoint(minValue, negLine));
            negSeries.Points.Add(new DataPoint(maxValue, negLine));
            negSeries.Points2.Add(new DataPoint(minValue, m_vdiPlot.Series["Reverse Positional Scatter"][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));
            negSeries.Points2.Add(new DataPoint(maxValue, m_vdiPlot.Series["Reverse Positional Scatter"][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));

            this.GraphModel.AddSeries(negSeries);

            markerSeries.Points.Add(new ScatterPoint(max, negLine));
            markerSeries.Points.Add(new ScatterPoint(max, m_vdiPlot.Series["Reverse Positional Scatter"][feature.MaxTargetNumber].ToUnit(m_errUnit).Quantity));

            // The marker series is added after both bands, so OxyPlot, which renders series in
            // order, draws the dots on top.
            this.GraphModel.AddSeries(markerSeries);
        }

        /// <summary>
        /// Records the selected row of whichever view raised the event and clears the other view's
        /// selection, so at most one view holds a selection. The whole plot is then rebuilt, which
        /// reads the new position in AddAnnotationPosition.
        /// </summary>
        private void AnalysisFeaturesCurrentChanged(object sender, EventArgs e)
        {
            if (sender == m_analysisFeatures)
            {
                m_currentFeatureIndex = m_analysisFeatures.CurrentPosition;
                m_currentFeatureIndex1 = -1;
                m_analysisFeatures1.MoveCurrentToPosition(-1);
            }
            else if (sender == m_analysisFeatures1)
            {
                m_currentFeatureIndex = -1;
                m_currentFeatureIndex1 = m_analysisFeatures1.CurrentPosition;
                m_analysisFeatures.MoveCurrentToPosition(-1);
            }

            this.RenderPlot();
        }

        private void LoadCurrentUnits()
        {
            // GetMeasurementUnit also returns the display resolution through the out parameter
            // into m_errorRes.
            m_errUnit = SettingsManager.Instance.GetMeasurementUnit(
                        m_channel, out m_errorRes);
            // Exposed as Unit so FeatureHeading can show its symbol.
            this.Unit = m_errUnit;
            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            m_slopePrecision = SettingsManager.Instance.SlopePrecision;
            // Target unit for the X axis and all nominal positions. Its resolution is written to
            // m_targRes.
            m_targUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out m_targRes);
        }

        /// <summary>
        /// Re-reads the localised labels and raises PropertyChanged for them. FeatureHeading and
        /// DataColumnHeaderName are included because both are computed from the string service and
        /// Unit.
        /// </summary>
        private void LoadStaticStrings()
        {
            this.LblSensor = m_stringService.GetSettingsCultureString("LblSensor");
            this.LblStart = m_stringService.GetSettingsCultureString("LblStart");
            this.LblEnd = m_stringService.GetSettingsCultureString("LblEnd");
            this.LblMin = m_stringService.GetSettingsCultureString("LblMin");
            this.LblMax = m_stringService.GetSettingsCultureString("LblMax");

            OnPropertyChanged(() => LblSensor);
            OnPropertyChanged(() => LblStart);
            OnPropertyChanged(() => LblEnd);
            OnPropertyChanged(() => LblMin);
            OnPropertyChanged(() => LblMax);
            OnPropertyChanged(() => FeatureHeading);
            OnPropertyChanged(() => DataColumnHeaderName);
        }

        /// <summary>
        /// Reacts only to keys containing "Units" or "Locale". Any other setting leaves the view
        /// unchanged.
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            if (m_test != null)
            {
                if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
                {
                    // Refreshed before repopulating, because formatting and the new
                    // GraphControlViewModel use this culture.
                    m_curCulture = SettingsManager.Instance.GetCurrentCulture();

                    this.PopulateVdi3441Results();
                }
            }
        }

        /// <summary>
        /// Copies serial number and model into the print items, using TryGetLocalisedString for the
        /// model. A calibration date is set only when the equipment has calibration details.
        /// </summary>
        private void PopulateTestEquipment(PlotPrintModel printModel)
        {
            foreach (var equipmentItem in m_test.Result.Equipment)
            {
                var printItem = new TestEquipmentPrintItem();
                printItem.SerialNumber = equipmentItem.DeviceInfo.SerialNumber;
                printItem.Model = m_stringService.TryGetLocalisedString(equipmentItem.DeviceInfo.Model);
                if (equipmentItem.HasCalibrationDetails)
                {
                    printItem.CalibrationDateValue = equipmentItem.CalibrationInfo.CalibrationDate;
                }

                printModel.TestEquipment.Add(printItem);
            }
        }

        /// <summary>
        /// Loads units, strings and results and builds the feature list and the plot
        /// </summary>
        private void PopulateVdi3441Results()
        {
            // The order matters. Units come before strings because FeatureHeading reads Unit.
            // Results must be set before UpdateFeatures reads it. UpdateFeatures must run before
            // RenderPlot, whose annotations read the new view's CurrentPosition.
            LoadCurrentUnits();
            LoadStaticStrings();
            Results = m_vdiPlot.AnalysisResult.Results;
            UpdateFeatures();
            RenderPlot();
            SetEnvrionmentalReadings();
            // The handlers are attached after UpdateFeatures has restored the selection, so that
            // restore does not trigger an extra render. Each call attaches them to the freshly
            // created views.
            m_analysisFeatures.CurrentChanged += AnalysisFeaturesCurrentChanged;
            m_analysisFeatures1.CurrentChanged += AnalysisFeaturesCurrentChanged;
        }

        /// <summary>
        /// This method handles the printing to pdf
        /// </summary>
        /// <param name="previewOnly">if set to <c>true</c>[Preview Only].</param>
        /// <exception cref="System.ArgumentException">
        /// There is no testdocument loaded
        /// </exception>
        private void PrintDoc(bool previewOnly = false)
        {
            // Same guard as Print, since Runs[0] is read later. The message comes from a different
            // string key.
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(
                    m_stringService.GetString("NullTestDocumentMessage"));
            }

            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            // GetTempPath returns a path ending in a separator, so the PNG name is appended
            // without adding a backslash.
            PngExporter.Export(this.GraphModel.GraphData, System.IO.Path.GetTempPath() + "VDI3441_Plot.png", 1100, 500, OxyColors.White);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);
            string tempLayoutPath = System.IO.Path.GetTempPath() + "\\VDI3441_Plot_Print.xml";
            string xsltPath = "VDI3441_PlotPrint.xslt";
            string tempHtmlPath = System.IO.Path.GetTempPath() + "\\VDI3441_Plot_Print.html";
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                tempHtmlPath = OutputFileName;
            }

            var doc = new PrintDocument<PlotPrintModel>(xsltPath, tempLayoutPath, tempHtmlPath);

            var mi = m_test.AxesUnderTest.Machine;
            var machineName = mi.Name;
            var machineSerial = mi.SerialNumber;
            var axes = m_test.AxesUnderTest.Axes;
            string slopeRemoved = string.Empty;
            if (m_test.Channels[m_channelName].Trend.HasValue)
            {
                var trend = m_test.Channels[m_channelName].Trend.Value.ToUnit(m_slopeUnit);
                slopeRemoved = Math.Round(trend.Quantity, m_slopePrecision) + " " + m_slopeUnit.Symbol;
            }

            var channel = m_channel;
            string ai = string.Empty;

            // Uses the first axis's name when axes exist. Otherwise the axis name stays empty.
            if (axes != null && axes.Count > 0)
            {
                ai = axes[0].Name;
            }

            var charStandard = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);

            var model =
                new PlotPrintModel
                {
                    AnalysisName = m_vdiPlot.Name + " - " + m_vdiPlot.Year,
                    TestNotes = m_testNotesValue,
                    MachineName = machineName,
                    SerialNumber = machineSerial,
                    TestDateValue = m_test.Date,
                    AxisName = ai,
                    CharacteristicName = charStandard,
                    AnalysisUnit = m_errUnit.Symbol,
                    SlopeRemoved = slopeRemoved,
                    CompanyLogo = SettingsManager.Instance.LogoPath,
                    Title = m_test.Method.Title,
                    StyleSheetPath = SettingsManager.Instance.PrintStylePath
                };

            model.CommentExistence = !string.IsNullOrWhiteSpace(m_testNotesValue);

            PopulateTestEquipment(model);

            model.UpdateRunInformation(m_test);

            // Only AnalysisFeaturesSet1 is filled here. The model's second set is left as the
            // print model initialises it.
            var printReaddings = new List<FormattedReading>();
            foreach (var f in m_vdiPlot.AnalysisResult.Results)
            {
                printReaddings.Add(new FormattedReading
                {
                    Name = m_stringService.GetSettingsCultureString(f.Key),
                    FormattedValue = f.Value.Value.ToUnit(m_errUnit).ToString(m_errorRes, m_curCulture)
                });
            }

            model.AnalysisFeaturesSet1 = printReaddings;

            if (this.EnvironmentCondition != null)
            {
                model.EnvironmentCondition = this.EnvironmentCondition.ToList();
            }

            doc.Header = new PrintDocumentHeader
            {
                Title = m_vdiPlot.Name + " - " + m_vdiPlot.Year + ":" +
                SettingsManager.Instance.DecodeChannelNamesToIsoStandard(
                    m_channel.DisplayName),
                Author =
                    m_stringService.GetSettingsCultureString("LblOperator") + ": " +
                    m_test.Result.Operator,
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_test.Name + "   " + m_test.Method.Title,
                ChannelName =
                    SettingsManager.Instance.DecodeChannelNamesToIsoStandard(
                        this.m_test.Channels[this.m_channelName].DisplayName)
            };

            // The finished model is either shown as a PDF preview or sent to printing by the print
            // document.
            if (previewOnly)
            {
                doc.ViewPdf(model);
            }
            else
            {
                doc.Print(model);
            }
        }

        /// <summary>
        /// Handles the Print Command
        /// </summary>
        private void PrintHandler()
        {
            this.PrintDoc();
        }

        /// <summary>
        /// Handles the Print Preview Command
        /// </summary>
        private void PrintPreviewHandler()
        {
            this.PrintDoc(true);
        }

        /// <summary>
        /// Rebuilds the chart from scratch on every call and replaces GraphModel. Layers are added
        /// in order: the grey scatter band, the forward and backward mean lines, the thicker mean
        /// positional-deviation line, then the feature and zero-point annotations.
        /// </summary>
        private void RenderPlot()
        {
            this.GraphModel = new GraphControlViewModel(m_curCulture, m_eventAggregator);
            this.GraphModel.AddXAxis(m_stringService.GetSettingsCultureString("AxisPosition"), m_targUnit.Symbol, "X", AxisPosition.Bottom, true);
            this.GraphModel.AddYAxis(m_stringService.GetSettingsCultureString("Error"), m_errUnit.Symbol, "Y", AxisPosition.Left, true);

            // Takes the target count from the method. Positions come from the first run's nominal
            // targets, and every series below is indexed 0 to numTargets-1, so each series needs
            // at least that many entries.
            int numTargets = m_test.Method.TargetInfo.NumberOfTargets;
            var targets = new List<double>();

            for (int t = 0; t < numTargets; t++)
            {
                var targ = m_test.Result.Runs[0].NominalTargets[t].ToUnit(m_targUnit).Quantity;
                targets.Add(targ);
            }

            var graphSpecs = new GraphUnitSpecs(
                m_targUnit.Symbol, m_targRes, m_errUnit.Symbol, m_errorRes);
            // Added before the lines, so the band lies beneath them.
            graphSpecs = AddScatterPlotSeries(numTargets, targets, graphSpecs);

            ////Add a series for Positional Deviation data.
            var forDev = m_vdiPlot.Series["Fw Mean deviations"];
            var revDev = m_vdiPlot.Series["Bw Mean deviations"];

            LonsbroughLineSeries forwardSeries = GraphFactory.CreateSimpleLineSeries(
                OxyColors.SteelBlue,
                m_stringService.GetSettingsCultureString("FwMean"),
                graphSpecs);
            forwardSeries.LineStyle = LineStyle.Dash;
            forwardSeries.StrokeThickness = 1;

            LonsbroughLineSeries reverseSeries = GraphFactory.CreateSimpleLineSeries(
                OxyColors.Green,
                m_stringService.GetSettingsCultureString("BwMean"),
                graphSpecs);
            reverseSeries.LineStyle = LineStyle.Dash;
            reverseSeries.StrokeThickness = 1;

            // Pairs each target position with the forward and backward mean deviation at the same
            // index, converted to the error unit.
            for (int t = 0; t < numTargets; t++)
            {
                forwardSeries.Points.Add(new DataPoint(targets[t], forDev[t].ToUnit(m_errUnit).Quantity));
                reverseSeries.Points.Add(new DataPoint(targets[t], revDev[t].ToUnit(m_errUnit).Quantity));
            }

            this.GraphModel.AddSeries(forwardSeries);
            this.GraphModel.AddSeries(reverseSeries);

            var meanDev = m_vdiPlot.Series["Positional Deviations"];

            LonsbroughLineSeries posDeviationSeries = GraphFactory.CreateSimpleLineSeries(
                OxyColors.Red,
                m_stringService.GetSettingsCultureString("LblMean"),
                graphSpecs);
            posDeviationSeries.LineStyle = LineStyle.Dash;
            // Stroke 2, against 1 for the forward and backward lines, makes the mean positional
            // deviation stand out.
            posDeviationSeries.StrokeThickness = 2;

            for (int t = 0; t < numTargets; t++)
            {
                double value = meanDev[t].ToUnit(m_errUnit).Quantity;
                posDeviationSeries.Points.Add(new DataPoint(targets[t], value));
            }

            this.GraphModel.AddSeries(posDeviationSeries);

            // Adds the annotation for the selected feature, if any, and the zero-point line.
            graphSpecs = AddAnnotationPosition(graphSpecs);

            // PropertyChanged is raised after UpdateGraph so the view binds to the new, fully
            // built GraphModel.
            this.GraphModel.UpdateGraph(true);
            OnPropertyChanged(() => this.GraphModel);
        }

        /// <summary>
        /// Shades the area between the forward and reverse positional scatter at each target in
        /// grey. It returns the same specs it received.
        /// </summary>
        private GraphUnitSpecs AddScatterPlotSeries(int numTargets, List<double> targets, GraphUnitSpecs graphSpecs)
        {
            var forScatter = m_vdiPlot.Series["Forward Positional Scatter"];
            var revScatter = m_vdiPlot.Series["Reverse Positional Scatter"];

            LonsbroughAreaSeries areaSeries = GraphFactory.CreateAreaSeries(
                m_stringService.GetSettingsCultureString("LblScatter"),
                OxyColors.Gray,
                OxyColors.Gray,
                "X",
                m_stringService.GetSettingsCultureString("LblScatter"),
                graphSpecs,
                20,
                "AxisPosition");
            // Alpha 20 of 255 keeps the scatter band faint behind the lines.
            areaSeries.Color = OxyColor.FromAColor(20, OxyColors.Gray);

            for (int t = 0; t < numTargets; t++)
            {
                areaSeries.Points.Add(new DataPoint(targets[t], forScatter[t].ToUnit(m_errUnit).Quantity));
                areaSeries.Points2.Add(new DataPoint(targets[t], revScatter[t].ToUnit(m_errUnit).Quantity));
            }

            this.GraphModel.AddSeries(areaSeries);
            return graphSpecs;
        }

        private GraphUnitSpecs AddAnnotationPosition(GraphUnitSpecs graphSpecs)
        {
            // Reversal and scatter are looked up on every render, whatever the selection, so both
            // keys must be in the results.
            AnalysisFeature reversal = m_vdiPlot.AnalysisResult.Results["MaximumReversal"] as AnalysisFeature;
            // Positions follow the row order built in UpdateFeatures: 0 is maximum reversal, 1
            // maximum scatter, 2 positional uncertainty and 3 positional deviation. Rows 4 and 5,
            // and no selection (-1), add no feature annotation.
            if (m_analysisFeatures.CurrentPosition == 0)
            {
                AddAnnotation(graphSpecs, reversal, "MaximumReversal".ToString(), "Fw Mean deviations", "Bw Mean deviations");
            }

            AnalysisFeature scatter = m_vdiPlot.AnalysisResult.Results["MaximumScatter"] as AnalysisFeature;
            // The scatter annotation is skipped when the maximum scatter is zero or negative, even
            // if its row is selected.
            if (m_analysisFeatures.CurrentPosition == 1 && scatter.Value.Quantity > 0)
            {
                AddScatterAnnotation(graphSpecs, scatter, "MaximumScatter".ToString());
            }

            if (m_analysisFeatures.CurrentPosition == 2)
            {
                AnalysisFeature positionalUncertainty = Results["PositionalUncertainty"] as AnalysisFeature;
                LineAnnotation ua = new LineAnnotation
                {
                    LineStyle = LineStyle.Solid,
                    Color = OxyColor.FromAColor(200, OxyColors.Tomato),
                    Type = LineAnnotationType.Horizontal
                };

                // The upper horizontal line uses the forward scatter at MaxTargetNumber. The lower
                // line below uses the reverse scatter at MinTargetNumber, so the two lines mark
                // the uncertainty range.
                double tValue = m_vdiPlot.Series["Forward Positional Scatter"][positionalUncertainty.MaxTargetNumber].ToUnit(m_errUnit).Quantity;
                ua.Y = tValue;
                ua.Text = m_stringService.GetSettingsCultureString("LblMax");
                this.GraphModel.AddAnnotation(ua);

                LineAnnotation la = new LineAnnotation
                {
                    Color = OxyColor.FromAColor(200, OxyColors.Tomato),
                    LineStyle = LineStyle.Solid,
                    Type = LineAnnotationType.Horizontal
                };

                double bValue = m_vdiPlot.Series["Reverse Positional Scatter"][positionalUncertainty.MinTargetNumber].ToUnit(m_errUnit).Quantity;
                la.Y = bValue;
                la.Text = m_stringService.GetSettingsCultureString("LblMin");
                this.GraphModel.AddAnnotation(la);
            }

            if (m_analysisFeatures.CurrentPosition == 3)
            {
                AnalysisFeature deviation = m_vdiPlot.AnalysisResult.Results["PositionalDeviation"] as AnalysisFeature;
                AddAnnotationBand(graphSpecs, deviation, "PositionalDeviation".ToString(), "Positional Deviations");
            }

            // The zero-point line is added for every selection.
            this.AddAnnotationZPOffset();
            return graphSpecs;
        }

        private void AddAnnotationZPOffset()
        {
            // Draws the line only when the test parameters contain the zero-point offset. The
            // stored value is cast to Measurement and converted to the target unit for its X
            // position.
            if (m_test.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                var zpsAnnotation = new LineAnnotation
                {
                    StrokeThickness = 2,
                    TextColor = OxyColors.Red,
                    Text = m_stringService.GetSettingsCultureString("LblZeroLine")
                };

                var zp = (Measurement)m_test.Result.TestParameters["Zero_point_offset_position"];
                double zpVal = zp.ToUnit(m_targUnit).Quantity;
                zpsAnnotation.X = zpVal;
                zpsAnnotation.Color = OxyColors.LightGray;
                zpsAnnotation.Type = LineAnnotationType.Vertical;
                this.GraphModel.AddAnnotation(zpsAnnotation);
            }
        }

        private void SetEnvrionmentalReadings()
        {
            // Reset first, then set only when the environmental log has entries. TestConditions is
            // created and both dependent properties are announced in that case.
            this.ContainsEnvironmentInfo = false;
            if (m_test.Result.EnvironmentalLog.Count > 0)
            {
                TestConditions = TestConditionsViewModel.CreateDefault(m_test, m_eventAggregator);
                OnPropertyChanged(() => TestConditions);
                OnPropertyChanged(() => EnvironmentCondition);
                ContainsEnvironmentInfo = true;
            }
        }

        /// <summary>
        /// Builds six name and value rows in a fixed order that AddAnnotationPosition relies on.
        /// Each value is converted to the error unit and formatted with m_errorRes decimals in
        /// m_curCulture. MeanReversal's name gets " (U Mean)" appended. Both views are recreated
        /// and their previous selections restored.
        /// </summary>
        private void UpdateFeatures()
        {
            this.m_featureList = new ArrayList();
            this.m_featureList1 = new ArrayList();
            var maxReversal = new NameValuePair()
            {
                Name = m_stringService.GetSettingsCultureString("MaximumReversal"),
                Value = Results["MaximumReversal"].Value.ToUnit(m_errUnit).ToString(m_errorRes, m_curCulture)
            };

            m_featureList.Add(maxReversal);
            var maxScatter = new NameValuePair()
            {
                Name = m_stringService.GetSettingsCultureString("MaximumScatter"),
                Value = Results["MaximumScatter"].Value.ToUnit(m_errUnit).ToString(m_errorRes, m_curCulture)
            };

            m_featureList.Add(maxScatter);
            var posUncertainty = new NameValuePair()
            {
                Name = m_stringService.GetSettingsCultureString("PositionalUncertainty"),
                Value = Results["PositionalUncertainty"].Value.ToUnit(m_errUnit).ToString(m_errorRes, m_curCulture)
            };

            m_featureList.Add(posUncertainty);
            var posDev = new NameValuePair()
            {
                Name = m_stringService.GetSettingsCultureString("PositionalDeviation"),
                Value = Results["PositionalDeviation"].Value.ToUnit(m_errUnit).ToString(m_errorRes, m_curCulture)
            };

            m_featureList.Add(posDev);
            var meanRev = new NameValuePair()
            {
                Name = m_stringService.GetSettingsCultureString("MeanReversal") + " (U Mean)",
                Value = Results["MeanReversal"].Value.ToUnit(m_errUnit).ToString(m_errorRes, m_curCulture)
            };

            m_featureList.Add(meanRev);
            var meanScr = new NameValuePair()
            {
                Name = m_stringService.GetSettingsCultureString("MeanScatter"),
                Value = Results["MeanScatter"].Value.ToUnit(m_errUnit).ToString(m_errorRes, m_curCulture)
            };

            m_featureList.Add(meanScr);
            // New views replace the old ones. The CurrentChanged handlers are attached afterwards
            // by PopulateVdi3441Results.
            m_analysisFeatures = new ListCollectionView(m_featureList);
            m_analysisFeatures1 = new ListCollectionView(m_featureList1);
            // Restores the stored selection. The initial value of -1 leaves the view with no
            // current item.
            m_analysisFeatures.MoveCurrentToPosition(m_currentFeatureIndex);
            m_analysisFeatures1.MoveCurrentToPosition(m_currentFeatureIndex1);
            OnPropertyChanged(() => this.AnalysisFeatures);
            OnPropertyChanged(() => this.AnalysisFeatures1);
        }
    }
}
