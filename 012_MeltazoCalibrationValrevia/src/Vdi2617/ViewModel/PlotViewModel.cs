using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity.Utility;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Series;
using OxyPlot.Wpf;
using Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Printing;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Data;
using System.Windows.Input;

namespace Meltazo.Calibration.Valrevia.Vdi2617.ViewModel
{
    /// <summary>
    /// DataContext to plot the vdi results.
    /// </summary>
    public class PlotViewModel : BindableBase, IDisposable, IPrintableView
    {
        #region Private Fields
        private ListCollectionView m_analysisFeatures;
        private ChannelInfo m_channel;
        private string m_channelName;
        private CultureInfo m_curCulture;
        private int m_errRes;
        private IUnit m_errUnit;
        private IEventAggregator m_eventAggregator;
        private ArrayList m_featureList;
        private int m_slopePrecision;
        private IUnit m_slopeUnit;
        private IStringService m_stringService;
        private SubscriptionToken m_subToken;
        private int m_targRes;
        private IUnit m_targUnit;
        private ITestDocument m_test;
        private string m_testNotesValue;
        private IAnalysisService m_vdi2617Plot;
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="PlotViewModel" /> class.
        /// </summary>
        /// <param name="test">Test object containing raw data used to plot the VDI results.</param>
        /// <param name="channelName">Channel name used to plot the VDI results.</param>
        /// <param name="vdiPlot">An object containing the Vdi plot and results.</param>
        /// <param name="eventAggregator">Provides loosely coupled mechanism for publishing and subscription of events</param>
        /// <param name="stringService">Provides mechanism for retrieving culture specific strings</param>
        /// <exception cref="System.ArgumentNullException">Thrown if any of the arguments are null</exception>
        public PlotViewModel(ITestDocument test, string channelName, IAnalysisService vdiPlot, IEventAggregator eventAggregator, IStringService stringService)
        {
            Guard.ArgumentNotNull(test, "test");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(stringService, "stringService");

            m_test = test;
            m_channelName = channelName;
            // The channel is looked up once and cached. Later code still re-reads
            // m_test.Channels[m_channelName] for the trend and display name.
            m_channel = test.Channels[channelName];
            m_vdi2617Plot = vdiPlot;
            m_stringService = stringService;
            m_eventAggregator = eventAggregator;
            // The subscription token is kept so that Dispose can unsubscribe. Without that, the
            // aggregator keeps calling OnSettingsChanged after the view is gone.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(OnSettingsChanged);
            // The culture is read before PopulateVdi2617Results, because the feature strings and
            // the graph are formatted with it.
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();

            // This runs before the commands are created, and it needs m_vdi2617Plot. The vdiPlot
            // argument is not null-checked, so a null argument fails here with
            // NullReferenceException rather than ArgumentNullException.
            PopulateVdi2617Results();

            PrintCommand = new DelegateCommand(PrintHandler);
            ViewPdfCommand = new DelegateCommand(PrintPreviewHandler);
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Gets Analysis features
        /// </summary>
        public ICollectionView AnalysisFeatures
        {
            get
            {
                return m_analysisFeatures;
            }
        }

        /// <summary>
        /// Gets the string from the currently selected culture to display in the data grid name column.
        /// </summary>
        public string DataColumnHeaderName
        {
            get
            {
                return m_stringService.GetSettingsCultureString("LblName");
            }
        }

        /// <summary>
        /// Gets the string from the currently selected culture to display in the data grid feature column.
        /// </summary>
        public string FeatureHeading
        {
            get
            {
                if (Unit != null)
                {
                    return m_stringService.GetSettingsCultureString("LblValue") + " [" + Unit.Symbol + "]";
                }

                return m_stringService.GetSettingsCultureString("LblValue");
            }
        }

        /// <summary>
        /// Gets Graph control view model.
        /// </summary>
        public GraphControlViewModel GraphModel { get; private set; }

        /// <summary>
        /// Gets or sets the path for the output file.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Gets Print command.
        /// </summary>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets the test notes value.
        /// </summary>
        /// <value>The test notes value.</value>
        public string TestNotesValue
        {
            get
            {
                return m_testNotesValue;
            }
        }

        /// <summary>
        /// Gets VDI service unit
        /// </summary>
        public IUnit Unit { get; private set; }

        /// <summary>
        /// Gets the view pdf command.
        /// </summary>
        /// <value>The view PDF command.</value>
        public ICommand ViewPdfCommand { get; private set; }
        #endregion

        #region Private Properties
        /// <summary>
        /// Gets or sets the Vdi results dictionary
        /// </summary>
        private IDictionary<string, IAnalysisFeature> Results { get; set; }
        #endregion

        #region Public Methods
        /// <summary>
        /// Cleans up managed and unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Create a formatted html file
        /// </summary>
        /// <param name="path">Path of log files.</param>
        public void Print(string path)
        {
            // Throw exception if no target data
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("TestWithNoDataMessage"));
            }

            //Switch to printable style
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);

            // Create the png for plot.
            PngExporter.Export(GraphModel.GraphData, path + "\\VDI2617_Plot.png", 1100, 520, OxyColors.White, 96);

            //Switch back to default style
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            //Create files used in print
            string sourcePath = path + "\\VDI2617_Print.xml";
            string xslPath = "VDI2617_Plot.xsl";
            string destinationPath = path + "\\VDI2617_Print.html";
            // A non-empty OutputFileName replaces the default HTML destination. The XML source and
            // the PNG still go to the given path.
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                destinationPath = OutputFileName;
            }

            PrintDocument<PlotPrintModel> document = new PrintDocument<PlotPrintModel>(xslPath, sourcePath, destinationPath);

            //Prepare the @model and render the document template
            IMachineInfo machine = m_test.AxesUnderTest.Machine;
            string slopeRemovedValue = string.Empty;
            // The slope line is filled only when the channel has a trend. Otherwise SlopeRemoved
            // stays an empty string. The value is rounded to SlopePrecision digits, so with
            // precision 3, a slope of 0.012345 prints as "0.012" followed by the unit symbol.
            if (m_test.Channels[m_channelName].Trend.HasValue)
            {
                Measurement slope = m_test.Channels[m_channelName].Trend.Value.ToUnit(m_slopeUnit);
                slopeRemovedValue = Math.Round(slope.Quantity, m_slopePrecision) + " " + m_slopeUnit.Symbol;
            }

            // The notes are read when the report is built and stored in the field. The TestNotes
            // and CommentExistence values just below read them back through TestNotesValue.
            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_test);

            ChannelInfo channel = m_channel;
            string axisName = m_test.AxesUnderTest.Name;
            string characteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);

            PlotPrintModel printModel = new PlotPrintModel() { AnalysisName = m_vdi2617Plot.Name + " - " + m_vdi2617Plot.Year, TestNotes = TestNotesValue, CommentExistence = !string.IsNullOrWhiteSpace(TestNotesValue), MachineName = machine.Name, SerialNumber = machine.SerialNumber, TestDateValue = m_test.Date, AxisName = axisName, CharacteristicName = characteristicName, AnalysisUnit = m_errUnit.Symbol, SlopeRemoved = slopeRemovedValue, CompanyLogo = SettingsManager.Instance.LogoPath, Title = m_test.Method.Title };
            printModel.StyleSheetPath = SettingsManager.Instance.PrintStylePath;

            // Adding test equipment is isolated in a private method for unit test purposes
            AddTestEquipmentToPrintModel(printModel);

            // Now is time also to define some run-related health data.
            printModel.UpdateRunInformation(m_test);

            // ImagePath for the embedding the logo image in the report.
            string applicationFolder = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
            printModel.LogoPath = applicationFolder + "\\logo.gif";

            // The specific details
            List<FormattedReading> analysisFeatures = new List<FormattedReading>();
            foreach (KeyValuePair<string, IAnalysisFeature> item in m_vdi2617Plot.AnalysisResult.Results)
            {
                // Each feature is converted to the current error unit and formatted with the error
                // resolution and the current culture. This keeps the report's numbers matching the
                // on-screen grid.
                analysisFeatures.Add(new FormattedReading() { Name = m_stringService.GetSettingsCultureString(item.Key), FormattedValue = item.Value.Value.ToUnit(m_errUnit).ToString(m_errRes, m_curCulture) });
            }

            printModel.AnalysisFeatures = analysisFeatures;

            document.Header = new PrintDocumentHeader
            {
                Title = m_vdi2617Plot.Name + " - " + m_vdi2617Plot.Year + ":" + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_test.Name + "   " + m_test.Method.Title, // Consists of name of file and title of method
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator,
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_test.Channels[m_channelName].DisplayName),
            };

            document.CreateHtml(printModel, PrintLayout.Portrait);
            // The stream that File.Create returns is closed at once, so the file is not left open.
            File.Create(path + "\\Landscape.txt").Dispose();
        }
        #endregion

        #region Protected Virtual Methods
        /// <summary>
        /// Cleans up managed and unmanaged resources.
        /// </summary>
        /// <param name="disposing">If true dispose of managed resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                PrintCommand = null;
                ViewPdfCommand = null;

                // Unsubscribing uses the token from the constructor, so later settings changes no
                // longer reach this view model.
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
            }
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Loads the current units.
        /// </summary>
        private void LoadCurrentUnits()
        {
            //Units
            m_targUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out m_targRes);

            m_errUnit = SettingsManager.Instance.GetMeasurementUnit(m_channel, out m_errRes);
            // Unit is the public copy of the error unit. FeatureHeading reads it to append the
            // unit symbol.
            Unit = m_errUnit;

            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            m_slopePrecision = SettingsManager.Instance.SlopePrecision;
        }

        /// <summary>
        /// OnSettingsChanged to detect and respond to changes in culture and unit settings
        /// </summary>
        /// <param name="evt">The Settings Model Payload that triggered the event</param>
        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            // m_test is never null after construction, because the constructor guards it.
            if (m_test != null)
            {
                // Check for changes to unit settings or culture
                if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
                {
                    m_curCulture = SettingsManager.Instance.GetCurrentCulture();

                    // This rebuilds the grid and creates a new GraphModel. Views bound to the old
                    // graph are updated through the GraphModel change notification raised at the
                    // end of RenderPlot.
                    PopulateVdi2617Results();

                    // The header properties read their strings and units when they are called, so
                    // raising change notifications is enough to refresh them in the new language.
                    OnPropertyChanged(() => FeatureHeading);
                    OnPropertyChanged(() => DataColumnHeaderName);
                }
            }
        }

        /// <summary>
        /// Populates the Vdi2617 results items.
        /// </summary>
        private void PopulateVdi2617Results()
        {
            // The units must load first, because UpdateFeatures and RenderPlot convert every value
            // with them.
            LoadCurrentUnits();
            Results = m_vdi2617Plot.AnalysisResult.Results;
            UpdateFeatures();
            RenderPlot();
        }

        /// <summary>
        /// Executes the report creation and document print or preview action
        /// </summary>
        /// <param name="previewOnly">A bool indicating whether we should print or preview the document</param>
        private void PrintDoc(bool previewOnly = false)
        {
            // Throw exception if no target data
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }

            //Switch to printable style
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);

            // Create the png for plot.
            PngExporter.Export(GraphModel.GraphData, Path.GetTempPath() + "VDI2617_Plot.png", 1100, 520, OxyColors.White, 96);

            //Switch back to default style
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            //Create files used in print
            string sourcePath = Path.GetTempPath() + "\\VDI2617_Print.xml";
            string xslPath = "VDI2617_Plot.xsl";
            string destinationPath = Path.GetTempPath() + "\\VDI2617_Print.html";
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                destinationPath = OutputFileName;
            }

            PrintDocument<PlotPrintModel> document = new PrintDocument<PlotPrintModel>(xslPath, sourcePath, destinationPath);

            //Prepare the @model and render the document template
            IMachineInfo machine = m_test.AxesUnderTest.Machine;
            string slopeRemovedValue = string.Empty;
            if (m_test.Channels[m_channelName].Trend.HasValue)
            {
                Measurement slope = m_test.Channels[m_channelName].Trend.Value.ToUnit(m_slopeUnit);
                slopeRemovedValue = Math.Round(slope.Quantity, m_slopePrecision) + " " + m_slopeUnit.Symbol;
            }

            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_test);

            ChannelInfo channel = m_channel;
            string axisName = m_test.AxesUnderTest.Name;
            string characteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);

            // This model matches the one Print builds. PrintPdfOrDocument adds the same equipment,
            // run, logo and feature details.
            PlotPrintModel printModel = new PlotPrintModel() { AnalysisName = m_vdi2617Plot.Name + " - " + m_vdi2617Plot.Year, TestNotes = TestNotesValue, CommentExistence = !string.IsNullOrWhiteSpace(TestNotesValue), MachineName = machine.Name, SerialNumber = machine.SerialNumber, TestDateValue = m_test.Date, AxisName = axisName, CharacteristicName = characteristicName, AnalysisUnit = m_errUnit.Symbol, SlopeRemoved = slopeRemovedValue, CompanyLogo = SettingsManager.Instance.LogoPath, Title = m_test.Method.Title };
            PrintPdfOrDocument(previewOnly, document, printModel);
        }

        /// <summary>
        /// Prepares the print model and prints the document
        /// </summary>
        /// <param name="previewOnly">A bool indicating whether we should print or preview the document</param>
        /// <param name="document">The document to be printed</param>
        /// <param name="printModel">The document print model</param>
        private void PrintPdfOrDocument(bool previewOnly, PrintDocument<PlotPrintModel> document, PlotPrintModel printModel)
        {
            // The specific details
            printModel.StyleSheetPath = SettingsManager.Instance.PrintStylePath;

            // Store the test equipment used...
            foreach (EquipmentItem item in m_test.Result.Equipment)
            {
                TestEquipmentPrintItem eqDetails = new TestEquipmentPrintItem();

                DeviceInfo deviceInfo = item.DeviceInfo;
                eqDetails.Model = m_stringService.TryGetLocalisedString(item.DeviceInfo.Model);
                eqDetails.SerialNumber = item.DeviceInfo.SerialNumber;
                if (item.HasCalibrationDetails)
                {
                    // Then, add specific either calibration information or details to the print model.
                    eqDetails.CalibrationDateValue = item.CalibrationInfo.CalibrationDate;
                }

                printModel.TestEquipment.Add(eqDetails);
            }

            // Now is time also to define some run-related health data.
            printModel.UpdateRunInformation(m_test);

            // ImagePath for the embedding the logo image in the report.
            if (Assembly.GetEntryAssembly() != null)
            {
                string applicationFolder = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
                printModel.LogoPath = applicationFolder + "\\logo.gif";
            }

            // The specific details
            List<FormattedReading> analysisFeatures = new List<FormattedReading>();
            foreach (KeyValuePair<string, IAnalysisFeature> item in m_vdi2617Plot.AnalysisResult.Results)
            {
                analysisFeatures.Add(new FormattedReading() { Name = m_stringService.GetSettingsCultureString(item.Key), FormattedValue = item.Value.Value.ToUnit(m_errUnit).ToString(m_errRes, m_curCulture) });
            }

            printModel.AnalysisFeatures = analysisFeatures;

            document.Header = new PrintDocumentHeader
            {
                Title = m_vdi2617Plot.Name + " - " + m_vdi2617Plot.Year + ":" + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_test.Name + "   " + m_test.Method.Title, // Consists of name of file and title of method
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator,
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_test.Channels[m_channelName].DisplayName),
            };

            // Now deal with the two different output possibilities
            if (previewOnly)
            {
                document.ViewPdf(printModel, PrintLayout.Portrait);
            }
            else
            {
                document.Print(printModel, PrintLayout.Portrait);
            }
        }

        /// <summary>
        /// Prints the VDI results
        /// </summary>
        private void PrintHandler()
        {
            PrintDoc();
        }

        /// <summary>
        /// Prints a system generated html file that is rendered on screen, through a system PDF application
        /// </summary>
        private void PrintPreviewHandler()
        {
            PrintDoc(true);
        }

        /// <summary>
        /// Renders the Vdi2617 plot.
        /// </summary>
        private void RenderPlot()
        {
            // Plot the graph from the model.
            GraphModel = new GraphControlViewModel(m_curCulture, m_eventAggregator);

            // Add X Axis
            GraphModel.AddXAxis(m_stringService.GetSettingsCultureString("AxisPosition"), m_targUnit.Symbol, "Axis X Position", AxisPosition.Bottom, true);

            // Add Y Axis
            GraphModel.AddYAxis(m_stringService.GetSettingsCultureString("Error"), m_errUnit.Symbol, "Axis Y Position", AxisPosition.Left, true);

            // The unit symbols and resolutions are shared by every series, so run lines and bands
            // use the same formatting.
            GraphUnitSpecs graphSpecs = new GraphUnitSpecs(m_targUnit.Symbol, m_targRes, m_errUnit.Symbol, m_errRes);

            int m = 0;
            int numTargets = m_test.Method.TargetInfo.NumberOfTargets;
            for (int i = 0; i < m_test.Result.Runs.Count; i++)
            {
                ITestRun run = m_test.Result.Runs[i];
                string seriesTitle = String.Empty;

                // The legend marks forward runs with (+) and all other directions with (-).
                if (run.ApproachDirection == ApproachDirectionKind.Forward)
                {
                    seriesTitle = $"{m_stringService.GetSettingsCultureString("LblRuns")} {run.Number} (+)";
                }
                else
                {
                    seriesTitle = $"{m_stringService.GetSettingsCultureString("LblRuns")} {run.Number} (-)";
                }

                // Create a line series for this run.
                LonsbroughLineSeries series = new LonsbroughLineSeries(seriesTitle, graphSpecs);

                // Create a datapoint for each data point in the column.
                for (int j = 0; j < m_test.Method.TargetInfo.NumberOfTargets; j++)
                {
                    // The loop bound comes from the method's NumberOfTargets, not from each run. A
                    // run with fewer nominal targets than that throws instead of plotting a short
                    // line.
                    double nomTarget = m_test.Result.Runs[i].NominalTargets[j].ToUnit(m_targUnit).Quantity;
                    // This indexes ChannelMeasurements by target position j for this channel. Each
                    // run must hold at least NumberOfTargets readings, or this throws.
                    double error = m_test.Result.Runs[i].ChannelMeasurements[m_channelName][j].Value.ValueOf.ToUnit(m_errUnit).Quantity;
                    series.Points.Add(new DataPoint(nomTarget, error));
                }

                GraphDirectionSense direction = GraphDirectionSense.Forward;

                // Format reverse runs
                if (m % 2 == 1)
                {
                    direction = GraphDirectionSense.Reverse;
                }

                series.Direction = direction;
                series.StrokeThickness = 1;
                GraphModel.AddSeries(series);
                m++;
            }

            // Add vdi series
            OxyColor[] bandLines = { OxyColors.DodgerBlue, OxyColors.Green };

            // Add all the series to the graph model.
            graphSpecs = AddSeriesToGraphModel(graphSpecs, numTargets, bandLines);

            // The view style is set before UpdateGraph so the first draw uses on-screen styling.
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            // Update the graphmodel and also apply target and measurement sizing.
            GraphModel.UpdateGraph(true);
            // Callers bind to the replaced GraphModel instance, so the change has to be announced.
            OnPropertyChanged(() => GraphModel);
        }

        /// <summary>
        /// Adds the series to graph model.
        /// </summary>
        /// <param name="graphSpecs">The graph specs.</param>
        /// <param name="numTargets">The number targets.</param>
        /// <param name="bandLines">The band lines.</param>
        /// <returns>Instance of graph unit specs</returns>
        private GraphUnitSpecs AddSeriesToGraphModel(GraphUnitSpecs graphSpecs, int numTargets, OxyColor[] bandLines)
        {
            int j = 0;

            foreach (KeyValuePair<string, MeasurementCollection> seriesRow in m_vdi2617Plot.Series)
            {
                // Each entry in the analysis Series must hold at least two measurements. Index 0
                // is the value at the first target and index 1 the value at the last. Both are
                // converted to the current error unit so the bands share the Y axis with the run
                // lines.
                double yStart = seriesRow.Value[0].ToUnit(m_errUnit).Quantity;
                double yEnd = seriesRow.Value[1].ToUnit(m_errUnit).Quantity;

                // UMaxBand is drawn as a vertical marker at the middle target. Every other entry
                // is drawn as a dashed line across the full target range.
                if (seriesRow.Key != "UMaxBand")
                {
                    LonsbroughLineSeries series = new LonsbroughLineSeries(m_stringService.GetSettingsCultureString(seriesRow.Key), graphSpecs);

                    double xStart = m_test.Method.TargetInfo.Targets[0].ToUnit(m_targUnit).Quantity;
                    series.Points.Add(new DataPoint(xStart, yStart));
                    series.LineStyle = LineStyle.Dash;
                    series.Color = bandLines[j];

                    double xEnd = m_test.Method.TargetInfo.Targets[numTargets - 1].ToUnit(m_targUnit).Quantity;
                    series.Points.Add(new DataPoint(xEnd, yEnd));
                    GraphModel.AddSeries(series);
                    // The colour index stops at the last colour instead of wrapping. With two
                    // colours, the third and later bands all stay Green, and no index runs past
                    // the array.
                    if (j < bandLines.Length - 1)
                    {
                        j++;
                    }
                }
                else
                {
                    LonsbroughLineSeries ad = new LonsbroughLineSeries(m_stringService.GetSettingsCultureString(seriesRow.Key), graphSpecs) { Color = OxyColors.Red };
                    // Integer division picks the middle target. With 5 targets, position is 2, the
                    // third target. With 4 it is also 2, the upper of the two middle targets. Zero
                    // targets would throw here and at Targets[numTargets - 1].
                    int position = numTargets / 2;
                    double xval = m_test.Method.TargetInfo.Targets[position].ToUnit(m_targUnit).Quantity;

                    ad.Points.Add(new DataPoint(xval, yStart));
                    // When both ends are equal the marker is a single point, and no zero-length
                    // segment is drawn.
                    if (yStart != yEnd)
                    {
                        ad.Points.Add(new DataPoint(xval, yEnd));
                    }

                    GraphModel.AddSeries(ad);
                }
            }

            return graphSpecs;
        }

        /// <summary>
        /// Update the features for data grid display.
        /// </summary>
        private void UpdateFeatures()
        {
                m_featureList = new ArrayList();

                // The grid shows only UMax, even though Results may hold more features. The
                // Results dictionary must contain the key "UMax", or this lookup throws
                // KeyNotFoundException.
                NameValuePair nvp = new NameValuePair { Name = m_stringService.GetSettingsCultureString("UMax"), Value = Results["UMax"].Value.ToUnit(m_errUnit).ToString(this.m_errRes, m_curCulture) };
                m_featureList.Add(nvp);

            this.m_analysisFeatures = new ListCollectionView(m_featureList);
            // Position -1 leaves the grid with no selected row when it first binds.
            this.m_analysisFeatures.MoveCurrentToPosition(-1);
            this.OnPropertyChanged(() => this.AnalysisFeatures);
        }

        /// <summary>
        /// Added for unit test isolation purposes
        /// </summary>
        /// <param name="printModel">The print model to which the definitions must be added</param>
        private void AddTestEquipmentToPrintModel(PlotPrintModel printModel)
        {
            foreach (EquipmentItem item in m_test.Result.Equipment)
            {
                TestEquipmentPrintItem eqDetails = new TestEquipmentPrintItem();

                DeviceInfo deviceInfo = item.DeviceInfo;
                eqDetails.Model = m_stringService.TryGetLocalisedString(item.DeviceInfo.Model);
                eqDetails.SerialNumber = item.DeviceInfo.SerialNumber;
                if (item.HasCalibrationDetails)
                {
                    // Then, add specific either calibration information or details to the print model.
                    eqDetails.CalibrationDateValue = item.CalibrationInfo.CalibrationDate;
                }

                printModel.TestEquipment.Add(eqDetails);
            }
        }
        #endregion
    }
}
