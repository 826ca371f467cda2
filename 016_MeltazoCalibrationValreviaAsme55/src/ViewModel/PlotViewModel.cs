namespace Meltazo.Calibration.Valrevia.Asme554.ViewModel
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Windows.Data;
    using System.Windows.Input;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;
    using OxyPlot;
    using OxyPlot.Annotations;
    using OxyPlot.Axes;
    using OxyPlot.Wpf;
    using Meltazo.Calibration.Valrevia.Asme554.Printing;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Model.Analysis;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.UnitService.Interface;

    /// <summary>
    /// A class used to display the different series that are associated with ASME 554-3 test.
    /// </summary>
    public class PlotViewModel : BindableBase, IDisposable, IPrintableView
    {
        /// <summary>
        /// Used to store the analysis names.
        /// </summary>
        private ListCollectionView m_analysisFeatures;

        /// <summary>
        /// Analysis which need to be plotted.
        /// </summary>
        private IAnalysisService m_asmePlot;

        /// <summary>
        /// Holds the analysed data.
        /// </summary>
        private ChannelInfo m_channel;

        /// <summary>
        /// Holds channel name.
        /// </summary>
        private string m_channelName;

        /// <summary>
        /// Holds the current culture.
        /// </summary>
        private CultureInfo m_curCulture;

        /// <summary>
        /// analysis feature which is selected currently.
        /// </summary>
        private int m_currentFeatureSelected;

        /// <summary>
        /// An instance of the Prism event aggregator.
        /// </summary>
        private IEventAggregator m_eventAggregator;

        /// <summary>
        /// Used to store the name value pairs.
        /// </summary>
        private ArrayList m_featureList;

        /// <summary>
        /// used to store the measurement resolution.
        /// </summary>
        private int m_measurementResolution;

        /// <summary>
        /// Used to hold the unit for analysis result.
        /// </summary>
        private IUnit m_measurementUnit;

        /// <summary>
        /// The precision of the slope 'removed'.
        /// </summary>
        private int m_slopePrecision;

        /// <summary>
        /// The units of slope 'removed'.
        /// </summary>
        private IUnit m_slopeUnit;

        /// <summary>
        /// Prism subscription token. Can be used to unsubscribe.
        /// </summary>
        private SubscriptionToken m_subToken;

        /// <summary>
        /// Used to store target resolution.
        /// </summary>
        private int m_targetResolution;

        /// <summary>
        /// Holds the target unit.
        /// </summary>
        private IUnit m_targetUnit;

        /// <summary>
        /// Test containing the arc datapoints.
        /// </summary>
        private ITestDocument m_test;

        /// <summary>
        /// A string service to get string from resource file.
        /// </summary>
        private IStringService m_stringService;

        /// <summary>
        /// Initializes a new instance of the PlotViewModel class.
        /// </summary>
        /// <param name="test">Test document object which holds the test result.</param>
        /// <param name="channelName">to provide the axis information.</param>
        /// <param name="asmePlot">Asme plot instance.</param>
        /// <param name="eventAggregator">Application event aggregator.</param>
        /// <param name="stringService">Application string service provider.</param>
        public PlotViewModel(ITestDocument test, string channelName, IAnalysisService asmePlot, IEventAggregator eventAggregator, IStringService stringService)
        {
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            if (eventAggregator == null)
            {
                throw new ArgumentNullException("eventAggregator");
            }

            if (stringService == null)
            {
                throw new ArgumentNullException("stringService");
            }

            m_test = test;
            m_channelName = channelName;
            // The channel must exist in the test; the indexer is used without any check.
            m_channel = test.Channels[channelName];
            // asmePlot is not checked for null, but PopulateAsmeResults dereferences it straight
            // away.
            m_asmePlot = asmePlot;
            m_stringService = stringService;

            m_eventAggregator = eventAggregator;
            // The token is kept so Dispose can unsubscribe. Without that, the aggregator would
            // keep delivering settings events to this instance.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(this.OnSettingsChanged);

            this.PrintCommand = new DelegateCommand(this.PrintHandler);
            this.ViewPdfCommand = new DelegateCommand(this.PrintPreviewHandler);

            m_curCulture = SettingsManager.Instance.GetCurrentCulture();

            // Starting at -1 means no feature row is selected on first render, so the reversal
            // annotation stays hidden until the user picks it.
            m_currentFeatureSelected = -1;
            // Units are resolved before the results are formatted and the graph is built, because
            // the plot and the list both read those unit fields.
            this.PopulateAsmeResults();
        }

        /// <summary>
        /// Gets the collection of features to be shown in the view.
        /// </summary>
        public ICollectionView AnalysisFeatures
        {
            get
            {
                return m_analysisFeatures;
            }
        }

        /// <summary>
        /// Gets the column name of the table.
        /// </summary>
        public string DataColumnHeaderName
        {
            get { return m_stringService.GetSettingsCultureString("LblName"); }
        }

        /// <summary>
        /// Gets the feature heading to show in the table header, to display the unit.
        /// </summary>
        public string FeatureHeading
        {
            get
            {
                if (this.Unit != null)
                {
                    // The unit symbol is added in brackets, for example "Value [µm]", and the
                    // plain label is used when no unit is known.
                    return m_stringService.GetSettingsCultureString("LblValue") + " [" + this.Unit.Symbol + "]";
                }
                else
                {
                    return m_stringService.GetSettingsCultureString("LblValue");
                }
            }
        }

        /// <summary>
        /// Gets graph control with all calculated information.
        /// </summary>
        public GraphControlViewModel GraphModel { get; private set; }

        /// <summary>
        /// Gets or sets a demand name for output file.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Gets a command print and export result to pdf.
        /// </summary>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets Test notes value to have an binding.
        /// </summary>
        public string TestNotesValue { get; private set; }

        /// <summary>
        /// Gets the unit of selected analysis.
        /// </summary>
        public IUnit Unit { get; private set; }

        /// <summary>
        /// Gets a command for show ASME 554-3 analysis print preview.
        /// </summary>
        public ICommand ViewPdfCommand { get; private set; }

        /// <summary>
        /// Gets the result parameters of the analysis.
        /// </summary>
        private IDictionary<string, IAnalysisFeature> Results { get; set; }

        /// <summary>
        /// Dispose the object from resources.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            // There is no finalizer, so suppressing finalization only follows the standard dispose
            // pattern.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Prints the data.
        /// </summary>
        /// <param name="path">The path where the file to be generated.</param>
        public void Print(string path)
        {
            // A test with no runs is rejected before any file is written.
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("TestWithNoDataMessage"));
            }

            // The graph switches to the print style only for the export and then switches back, so
            // the on-screen view keeps its normal style.
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);

            // Exporting the PNG file for printing
            PngExporter.Export(this.GraphModel.GraphData, path + "\\ASME_554_Plot.png", 1100, 520, OxyColors.White, 96);

            // Switching back to show
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            string inputFileName = path + "\\ASME_554_Print.xml";
            string stylesheet = "ASME_554_Plot.xsl";
            string outputFileName = path + "\\ASME_554_Print.html";
            PrintDocument<AsmePlotPrinting> doc = new PrintDocument<AsmePlotPrinting>(stylesheet, inputFileName, outputFileName);
            AsmePlotPrinting asmeplotPrint = this.GetAsmePlotPrintModelData();
            List<FormattedReading> analysisResults = new List<FormattedReading>();

            foreach (KeyValuePair<string, IAnalysisFeature> analysisFeature in m_asmePlot.AnalysisResult.Results)
            {
                // Each result is converted to the current measurement unit and formatted with the
                // current resolution and culture.
                analysisResults.Add(new FormattedReading { Name = m_stringService.GetSettingsCultureString(analysisFeature.Key), FormattedValue = analysisFeature.Value.Value.ToUnit(m_measurementUnit).ToString(m_measurementResolution, m_curCulture) });
            }

            asmeplotPrint.AnalysisFeatures = analysisResults;

            PrintDocumentHeader documentHeader = new PrintDocumentHeader();
            documentHeader.Title = m_asmePlot.Name + " - " + m_asmePlot.Year + ":" + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName);
            documentHeader.LogoImagePath = SettingsManager.Instance.LogoPath;
            documentHeader.Information = m_test.Name + "   " + m_test.Method.Title;
            documentHeader.Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator;
            documentHeader.ChannelName = m_test.Channels[m_channelName].DisplayName;
            doc.Header = documentHeader;

            doc.CreateHtml(asmeplotPrint, PrintLayout.Portrait);
            // An empty marker file is written next to the report. It is disposed at once so the
            // handle is not left open.
            File.Create(path + "\\Landscape.txt").Dispose();
        }

        /// <summary>
        /// Adds annotation on the graph.
        /// </summary>
        /// <param name="maxReversal">Max reversal feature to be annotated.</param>
        private void AddReversalAnnotation(AnalysisFeature maxReversal)
        {
            double value;

            // Go through the series and update the annotations
            LineAnnotation horizLineFst = new LineAnnotation
            {
                LineStyle = LineStyle.LongDash,
                Color = OxyColor.FromAColor(200, OxyColors.Red),
                Type = LineAnnotationType.Vertical
            };

            // The reversal error is marked at the nominal target of the first run. This assumes
            // every run shares the same target positions, and MaxTargetNumber must be a valid
            // index into them.
            Measurement tempQuantity = m_test.Result.Runs[0].NominalTargets[maxReversal.MaxTargetNumber];
            tempQuantity = tempQuantity.ToUnit(m_targetUnit);
            value = tempQuantity.Quantity;
            horizLineFst.X = value;
            horizLineFst.TextMargin = 10;
            horizLineFst.Text = m_stringService.GetSettingsCultureString("MaxReversalError");
            this.GraphModel.AddAnnotation(horizLineFst);

            GraphUnitSpecs graphUnits = new GraphUnitSpecs(m_measurementUnit.Symbol, m_measurementResolution, m_targetUnit.Symbol, m_targetResolution);
            LonsbroughAreaSeries line = GraphFactory.CreateAreaSeries(m_stringService.GetSettingsCultureString("MaxReversalError"), OxyColors.LightBlue, OxyColors.SteelBlue, "X", "Y", graphUnits, 40);

            tempQuantity = m_test.Result.Runs[0].NominalTargets.First();
            tempQuantity = tempQuantity.ToUnit(m_targetUnit);
            double target1Value = tempQuantity.Quantity;

            tempQuantity = m_test.Result.Runs[0].NominalTargets.Last();
            tempQuantity = tempQuantity.ToUnit(m_targetUnit);
            double target2Value = tempQuantity.Quantity;

            line.Title = m_stringService.GetSettingsCultureString("MaxReversalError");

            // The band spans from the first to the last nominal target. Its upper edge is the
            // first series' error and its lower edge is the second series' error at the reversal
            // target. For example, errors of 3 and 1 give a band between 3 and 1 across the whole
            // axis.
            line.Points.Add(new DataPoint(target1Value, m_asmePlot.Series.Values.ElementAt(0)[maxReversal.MaxTargetNumber].ToUnit(m_measurementUnit).Quantity));
            line.Points.Add(new DataPoint(target2Value, m_asmePlot.Series.Values.ElementAt(0)[maxReversal.MaxTargetNumber].ToUnit(m_measurementUnit).Quantity));
            line.Points2.Add(new DataPoint(target1Value, m_asmePlot.Series.Values.ElementAt(1)[maxReversal.MaxTargetNumber].ToUnit(m_measurementUnit).Quantity));
            line.Points2.Add(new DataPoint(target2Value, m_asmePlot.Series.Values.ElementAt(1)[maxReversal.MaxTargetNumber].ToUnit(m_measurementUnit).Quantity));

            this.GraphModel.AddSeries(line);

            LonsbroughLineSeries errorLine = new LonsbroughLineSeries(string.Empty)
            {
                StrokeThickness = 0,
                MarkerSize = 4,
                LineStyle = LineStyle.None,
                MarkerStroke = OxyColors.Gray,
                MarkerType = MarkerType.Circle,
                MarkerStrokeThickness = 1,
                MarkerFill = OxyColors.Red
            };

            // The markers sit at the reversal target's position, which is the same X as the dashed
            // vertical line.
            errorLine.Points.Add(new DataPoint(value, m_asmePlot.Series.Values.ElementAt(0)[maxReversal.MaxTargetNumber].ToUnit(m_measurementUnit).Quantity));
            double v1 = m_asmePlot.Series.Values.ElementAt(0)[maxReversal.MaxTargetNumber].ToUnit(m_measurementUnit).Quantity;
            double v2 = m_asmePlot.Series.Values.ElementAt(1)[maxReversal.MaxTargetNumber].ToUnit(m_measurementUnit).Quantity;
            // When both directions give the same error at that target, only one marker is added,
            // so two markers are never drawn on top of each other.
            if (v1 != v2)
            {
                errorLine.Points.Add(new DataPoint(value, m_asmePlot.Series.Values.ElementAt(1)[maxReversal.MaxTargetNumber].ToUnit(m_measurementUnit).Quantity));
            }

            this.GraphModel.AddSeries(errorLine);
        }

        /// <summary>
        /// Method called when the analysis feature change.
        /// </summary>
        /// <param name="sender"> The object which called the function. </param>
        /// <param name="e"> Event argument of the event. </param>
        private void AnalysisFeatures_CurrentChanged(object sender, EventArgs e)
        {
            // The position is stored so that UpdateFeatures can restore the same row after a unit
            // or locale change rebuilds the collection view.
            m_currentFeatureSelected = m_analysisFeatures.CurrentPosition;
            this.RenderPlot();
        }

        /// <summary>
        /// Releases the commands and the event subscription.
        /// </summary>
        /// <param name="disposing">True when called from Dispose.</param>
        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                PrintCommand = null;
                ViewPdfCommand = null;

                // remove listener for event
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(m_subToken);
            }
        }

        /// <summary>
        /// Gets the printing data model.
        /// </summary>
        /// <returns>Printing data containing the plot inputs.</returns>
        private AsmePlotPrinting GetAsmePlotPrintModelData()
        {
            IMachineInfo machine = m_test.AxesUnderTest.Machine;

            string slopeRemovedValue = string.Empty;
            // The slope line stays an empty string when the channel has no trend.
            if (m_test.Channels[m_channelName].Trend.HasValue)
            {
                Measurement tempQuantity = m_test.Channels[m_channelName].Trend.Value;
                tempQuantity = tempQuantity.ToUnit(m_slopeUnit);
                string unit = m_slopeUnit.Symbol;
                // The trend is rounded to the configured precision before the unit is added. For
                // example, 0.01234 at precision 3 becomes "0.012" followed by the unit symbol.
                slopeRemovedValue = Math.Round(tempQuantity.Quantity, m_slopePrecision) + " " + unit;
            }

            string testAxisName = m_test.AxesUnderTest.Name;

            string analysedCharacteristic = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName);

            // Test Notes
            this.TestNotesValue = ModuleTestNoteProvider.GetTestComments(m_test);

            AsmePlotPrinting asmeplotPrint = new AsmePlotPrinting
            {
                AnalysisName = m_asmePlot.Name + "-" + m_asmePlot.Year,
                MachineName = machine.Name,
                TestNotes = this.TestNotesValue,
                CommentExistence = this.TestNotesValue == null ? false : true,
                SerialNumber = machine.SerialNumber,
                TestDateValue = m_test.Date,
                AxisName = testAxisName,
                CharacteristicName = analysedCharacteristic,
                AnalysisUnit = m_measurementUnit.Symbol,
                SlopeRemoved = slopeRemovedValue,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                Title = m_test.Method.Title,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath
            };

            this.PopulatePrintTestEquipment(asmeplotPrint);

            // TargetInfo is checked here, although Print and PrintDoc have already dereferenced
            // it.
            if (m_test.Method.TargetInfo != null)
            {
                string unidirValue = "unidir";

                if (m_test.Method.TargetInfo.IsBidirectional)
                {
                    unidirValue = "bidir";
                }

                // The run text reads, for example, "5 <sequence kind> bidir": the run count, the
                // sequence kind name and the direction.
                asmeplotPrint.RunInfo = m_test.Method.TargetInfo.NumberOfRuns + " " + m_test.Method.TargetInfo.RunSequenceKind.ToString() + " " + unidirValue;
                asmeplotPrint.Targets = m_test.Method.TargetInfo.NumberOfTargets + " " + m_test.Method.TargetInfo.TargetSequenceKind.ToString();
            }

            string programBinPath = AssemblyInformationProvider.GetApplicationPath();
            asmeplotPrint.LogoPath = programBinPath + "\\logo.gif";

            return asmeplotPrint;
        }

        /// <summary>
        /// Method to be executed when the settings changed event is fired.
        /// </summary>
        /// <param name="evt">SettingsModelPayload event.</param>
        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            // A null test is impossible here, since the constructor throws on it, so this check
            // always passes.
            if (m_test != null)
            {
                // Only unit and locale keys trigger a rebuild. The culture is read first so that
                // the formatted values and the axis labels use the new culture.
                if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
                {
                    m_curCulture = SettingsManager.Instance.GetCurrentCulture();
                    this.PopulateAsmeResults();
                    // These notices are raised because the collection view and the headings are
                    // replaced or recomputed, and the view would otherwise keep the old ones.
                    this.OnPropertyChanged(() => this.AnalysisFeatures);
                    this.OnPropertyChanged(() => this.FeatureHeading);
                    this.OnPropertyChanged(() => this.DataColumnHeaderName);
                }
            }
        }

        /// <summary>
        /// populates analysis and creates the plots.
        /// </summary>
        private void PopulateAsmeResults()
        {
            // The units must be set first, because UpdateFeatures and RenderPlot convert every
            // value with them.
            this.SetCurrentUnits();
            this.Results = m_asmePlot.AnalysisResult.Results;
            this.UpdateFeatures();
            this.RenderPlot();
        }

        /// <summary>
        /// Method used to add the test equipment to the print model.
        /// </summary>
        /// <param name="printModel">print model of the document being printed.</param>
        private void PopulatePrintTestEquipment(AsmePlotPrinting printModel)
        {
            foreach (EquipmentItem eqItem in m_test.Result.Equipment)
            {
                TestEquipmentPrintItem testEquipmentItem = new TestEquipmentPrintItem();

                testEquipmentItem.SerialNumber = eqItem.DeviceInfo.SerialNumber;
                testEquipmentItem.Model = m_stringService.TryGetLocalisedString(eqItem.DeviceInfo.Model);

                // The calibration date is set only when details exist, otherwise it is left at its
                // default.
                if (eqItem.HasCalibrationDetails)
                {
                    testEquipmentItem.CalibrationDateValue = eqItem.CalibrationInfo.CalibrationDate;
                }

                printModel.TestEquipment.Add(testEquipmentItem);
            }
        }

        /// <summary>
        /// Prints the document.
        /// </summary>
        /// <param name="previewOnly">States if preview only option. False means full print.</param>
        private void PrintDoc(bool previewOnly = false)
        {
            // The same no-run check as Print, but it uses a different message key.
            if (m_test.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }

            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);

            PngExporter.Export(this.GraphModel.GraphData, Path.GetTempPath() + "ASME_554_Plot.png", 1100, 520, OxyColors.White, 96);

            // Switching back to show
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            string inputFileName = Path.GetTempPath() + "ASME_554_Print.xml";
            string stylesheet = "ASME_554_Plot.xsl";
            string outputFileName = Path.GetTempPath() + "ASME_554_Print.html";

            // A caller-supplied output name replaces the default HTML path in the temp folder. The
            // XML input and the PNG image always stay in the temp folder.
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                outputFileName = OutputFileName;
            }

            PrintDocument<AsmePlotPrinting> doc = new PrintDocument<AsmePlotPrinting>(stylesheet, inputFileName, outputFileName);

            AsmePlotPrinting asmeplotPrint = this.GetAsmePlotPrintModelData();
            List<FormattedReading> analysisResults = new List<FormattedReading>();

            foreach (KeyValuePair<string, IAnalysisFeature> analysisFeature in m_asmePlot.AnalysisResult.Results)
            {
                analysisResults.Add(new FormattedReading { Name = m_stringService.GetSettingsCultureString(analysisFeature.Key), FormattedValue = analysisFeature.Value.Value.ToUnit(m_measurementUnit).ToString(m_measurementResolution, m_curCulture) });
            }

            asmeplotPrint.AnalysisFeatures = analysisResults;

            PrintDocumentHeader documentHeader = new PrintDocumentHeader();
            documentHeader.Title = m_asmePlot.Name + " - " + m_asmePlot.Year + ":" + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName);
            documentHeader.LogoImagePath = SettingsManager.Instance.LogoPath;
            documentHeader.Information = m_test.Name + "   " + m_test.Method.Title;
            documentHeader.Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.Result.Operator;
            // Unlike Print, the header's channel name here is converted to the standard naming.
            documentHeader.ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_test.Channels[m_channelName].DisplayName);
            doc.Header = documentHeader;

            // Preview and print share all of the preparation above; only the final output call
            // differs.
            if (previewOnly)
            {
                doc.ViewPdf(asmeplotPrint, PrintLayout.Portrait);
            }
            else
            {
                doc.Print(asmeplotPrint, PrintLayout.Portrait);
            }
        }

        /// <summary>
        /// Prints the data.
        /// </summary>
        private void PrintHandler()
        {
            this.PrintDoc();
        }

        /// <summary>
        /// Prints a preview of the document.
        /// </summary>
        private void PrintPreviewHandler()
        {
            this.PrintDoc(true);
        }

        /// <summary>
        /// Renders bidirectional annotations onto the plot.
        /// </summary>
        private void RenderBidirAnnotations()
        {
            // Creating and updating the analysis feature
            this.GraphModel.Title = m_stringService.GetSettingsCultureString("LinearDisplacementAccuracy") ?? "";
            double value;
            // This lookup throws if the results have no "MaxReversalError" entry, even when the
            // reversal annotation is not drawn.
            AnalysisFeature maxReversal = m_asmePlot.AnalysisResult.Results["MaxReversalError"] as AnalysisFeature;
            // The reversal band is drawn only while the second list entry is selected.
            // UpdateFeatures adds entries in the order accuracy then reversal, so position 1 means
            // the reversal error; reordering that list changes which row shows the band.
            if (m_analysisFeatures.CurrentPosition == 1)
            {
                this.AddReversalAnnotation(maxReversal);
            }

            AnalysisFeature feature = Results["LinearDisplacementAccuracy"] as AnalysisFeature;

            // Go through the series and update the annotations
            LineAnnotation horizLineFst = new LineAnnotation
            {
                LineStyle = LineStyle.Solid,
                Color = OxyColor.FromAColor(200, OxyColors.Gray),
                Type = LineAnnotationType.Horizontal
            };

            // MaxRunNumber picks the series by its position in the dictionary's enumeration order.
            // This is correct only if that order matches the run numbering used by the analysis.
            Measurement tempQuantity = m_asmePlot.Series.Values.ElementAt(feature.MaxRunNumber)[feature.MaxTargetNumber];

            tempQuantity = tempQuantity.ToUnit(m_measurementUnit);
            value = tempQuantity.Quantity;
            horizLineFst.Y = value;
            horizLineFst.Text = m_stringService.GetSettingsCultureString("LblMax");
            this.GraphModel.AddAnnotation(horizLineFst);

            // Add a horizontal line at min value for last series
            LineAnnotation horizLineLast = new LineAnnotation
            {
                Color = OxyColor.FromAColor(200, OxyColors.Gray),
                LineStyle = LineStyle.Solid,
                Type = LineAnnotationType.Horizontal
            };

            tempQuantity = m_asmePlot.Series.Values.ElementAt(feature.MinRunNumber)[feature.MinTargetNumber];
            tempQuantity = tempQuantity.ToUnit(m_measurementUnit);
            value = tempQuantity.Quantity;
            horizLineLast.Y = value;
            horizLineLast.Text = m_stringService.GetSettingsCultureString("LblMin");
            this.GraphModel.AddAnnotation(horizLineLast);
        }

        /// <summary>
        /// Renders the plot.
        /// </summary>
        private void RenderPlot()
        {
            // A new graph model is built on every render instead of clearing the old one.
            // Annotations and series are added to the fresh instance, and the property change
            // notice makes the view rebind to it.
            this.GraphModel = new GraphControlViewModel(m_curCulture, m_eventAggregator);
            this.GraphModel.AddXAxis(m_stringService.GetSettingsCultureString("AxisPosition"), m_targetUnit.Symbol, "Axis X Position", AxisPosition.Bottom, true);
            this.GraphModel.AddYAxis(m_stringService.GetSettingsCultureString("Error"), m_measurementUnit.Symbol, "Axis Y Position", AxisPosition.Left, true);
            // The X and Y specs are passed in that order here, but AddReversalAnnotation passes
            // them in reverse.
            GraphUnitSpecs graphUnits = new GraphUnitSpecs(m_targetUnit.Symbol, m_targetResolution, m_measurementUnit.Symbol, m_measurementResolution);
            foreach (KeyValuePair<string, MeasurementCollection> runPlotData in m_asmePlot.Series)
            {
                LonsbroughLineSeries series = new LonsbroughLineSeries(m_stringService.GetSettingsCultureString(runPlotData.Key), graphUnits);
                series.LineStyle = LineStyle.LongDash;

                int size = m_test.Method.TargetInfo.NumberOfTargets;
                // The target count comes from the method, and each index is used for both the
                // target list and the run's error collection. A run with fewer readings than
                // NumberOfTargets would throw here.
                for (int i = 0; i < size; i++)
                {
                    var targetPoint = m_test.Method.TargetInfo.Targets[i];

                    // Note: Targets must have the same unit
                    Measurement target = targetPoint.ToUnit(m_targetUnit);
                    double targetValue = target.Quantity;

                    // Note: Targets and errors must have the same unit
                    Measurement error = runPlotData.Value[i];
                    error = error.ToUnit(m_measurementUnit);
                    double errorValue = error.Quantity;

                    series.Points.Add(new DataPoint(targetValue, errorValue));
                }

                series.StrokeThickness = 2;
                this.GraphModel.AddSeries(series);
            }

            // Create and show annotations in the view
            if (m_test.Method.TargetInfo.IsBidirectional)
            {
                this.RenderBidirAnnotations();
            }
            else
            {
                this.RenderUnidirAnnotations();
            }

            // The zero-point line is drawn only when the test recorded that parameter. The stored
            // value is cast to Measurement.
            if (m_test.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                LineAnnotation horizLineFstZ = new LineAnnotation
                {
                    StrokeThickness = 2d,
                    TextColor = OxyPlot.OxyColors.Red,
                    Text = m_stringService.GetSettingsCultureString("LblZeroLine")
                };

                Measurement zeroPointOffset = ((Measurement)m_test.Result.TestParameters["Zero_point_offset_position"]).ToUnit(m_targetUnit);
                double value = zeroPointOffset.Quantity;
                horizLineFstZ.X = value;
                horizLineFstZ.Color = OxyColors.LightGray;
                horizLineFstZ.Type = LineAnnotationType.Vertical;
                this.GraphModel.AddAnnotation(horizLineFstZ);
            }

            this.GraphModel.UpdateGraph(true);
            this.OnPropertyChanged(() => this.GraphModel);
        }

        /// <summary>
        /// Renders unidirectional annotations onto the plot.
        /// </summary>
        private void RenderUnidirAnnotations()
        {
            // Creating and updating the analysis feature
            this.GraphModel.Title = m_stringService.GetSettingsCultureString("PeriodicError") ?? "";
            double value;
            AnalysisFeature analysis = m_asmePlot.AnalysisResult.Results["PeriodicError"] as AnalysisFeature;

            // Go through the series and update the annotations
            LineAnnotation horizLineFst = new LineAnnotation
            {
                LineStyle = LineStyle.Solid,
                Color = OxyColor.FromAColor(200, OxyColors.Gray),
                Type = LineAnnotationType.Horizontal
            };

            // MaxRunNumber and MaxTargetNumber index the Series values in enumeration order, the
            // same way as in the bidirectional case.
            Measurement tempQuantity = m_asmePlot.Series.Values.ElementAt(analysis.MaxRunNumber)[analysis.MaxTargetNumber];
            tempQuantity = tempQuantity.ToUnit(m_measurementUnit);
            value = tempQuantity.Quantity;
            horizLineFst.Y = value;
            horizLineFst.Text = m_stringService.GetSettingsCultureString("LblMax");
            this.GraphModel.AddAnnotation(horizLineFst);

            // Add a horizontal line at min value for last series
            LineAnnotation horizLineLast = new LineAnnotation
            {
                Color = OxyColor.FromAColor(200, OxyColors.Gray),
                LineStyle = LineStyle.Solid,
                Type = LineAnnotationType.Horizontal
            };

            tempQuantity = m_asmePlot.Series.Values.ElementAt(analysis.MinRunNumber)[analysis.MinTargetNumber];
            tempQuantity = tempQuantity.ToUnit(m_measurementUnit);
            value = tempQuantity.Quantity;
            horizLineLast.Y = value;
            horizLineLast.Text = m_stringService.GetSettingsCultureString("LblMin");
            this.GraphModel.AddAnnotation(horizLineLast);
        }

        /// <summary>
        /// Sets the system current units.
        /// </summary>
        private void SetCurrentUnits()
        {
            // The resolutions come back through out parameters and are used as the decimal places
            // in formatting.
            m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_test, out m_targetResolution);

            m_measurementUnit = SettingsManager.Instance.GetMeasurementUnit(m_channel, out m_measurementResolution);
            // Unit is exposed so FeatureHeading can show the symbol in the column header.
            this.Unit = m_measurementUnit;

            m_slopeUnit = SettingsManager.Instance.GetCurrentSlopeUnit();
            m_slopePrecision = SettingsManager.Instance.SlopePrecision;
        }

        /// <summary>
        /// updates the analysis feature when the settings change.
        /// </summary>
        private void UpdateFeatures()
        {
            // updating the analysis features
            bool bidir = m_test.Method.TargetInfo.IsBidirectional;

            // The list is rebuilt on each settings change so the names and values use the current
            // culture and unit.
            m_featureList = new ArrayList();

            // Bidirectional tests list accuracy and then reversal error, and that order matters to
            // RenderBidirAnnotations. Unidirectional tests list only the periodic error.
            if (bidir)
            {
                NameValuePair maxAccuracy = new NameValuePair
                {
                    Name = m_stringService.GetSettingsCultureString("LinearDisplacementAccuracy")
                };
                var result = Results["LinearDisplacementAccuracy"].Value;
                result = result.ToUnit(m_measurementUnit);
                maxAccuracy.Value = result.ToString(m_measurementResolution, m_curCulture);
                m_featureList.Add(maxAccuracy);

                NameValuePair maxReversalError = new NameValuePair
                {
                    Name = m_stringService.GetSettingsCultureString("MaxReversalError")
                };
                result = Results["MaxReversalError"].Value;
                result = result.ToUnit(m_measurementUnit);
                maxReversalError.Value = result.ToString(m_measurementResolution, m_curCulture);
                m_featureList.Add(maxReversalError);
            }
            else
            {
                NameValuePair maxPeriodicError = new NameValuePair
                {
                    Name = m_stringService.GetSettingsCultureString("PeriodicError")
                };
                var result = Results["PeriodicError"].Value;
                result = result.ToUnit(m_measurementUnit);
                maxPeriodicError.Value = result.ToString(m_measurementResolution, m_curCulture);
                m_featureList.Add(maxPeriodicError);
            }

            m_analysisFeatures = new ListCollectionView(m_featureList);
            // The handler is attached to the new view before the position is restored, so
            // restoring the previous selection re-renders the plot for that selection.
            m_analysisFeatures.CurrentChanged += this.AnalysisFeatures_CurrentChanged;
            // Restoring the saved position fires CurrentChanged, which calls RenderPlot again, so
            // a settings change can rebuild the graph twice. On first load the saved position is
            // -1, which leaves nothing selected.
            m_analysisFeatures.MoveCurrentToPosition(m_currentFeatureSelected);
        }
    }
}
