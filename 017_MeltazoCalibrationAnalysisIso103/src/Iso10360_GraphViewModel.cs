/*
 * Runs an ISO 10360 graph analysis for one channel of a test document, plots each run's paired
 * reading differences against a tolerance band built from the Ap, Kp and Bp factors, and produces
 * printable reports. The constructor resolves units, converts the default factors, builds the
 * target list and origin choices, then starts the analysis on a BackgroundWorker behind a progress
 * dialog. The completion handler rebuilds the targets, draws the graph, fetches Results and fills
 * the result list. Changing a unit or locale setting converts the factors again and reruns the
 * analysis. Printing reads Results and m_templateAnalysis, so it needs at least one completed
 * analysis.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Windows.Data;
using System.Windows.Input;
using Meltazo.Calibration.Analysis.Iso10360.Printing;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Wpf;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;

namespace Meltazo.Calibration.Analysis.Iso10360
{
    /// <summary>
    /// View model for the ISO10360 graph analysis template.
    /// </summary>
    public class Iso10360_GraphViewModel : BindableBase, IDisposable, IViewModel, IPrintableView
    {
        #region Private Fields

        /// <summary>
        /// Channel record looked up once by name in the constructor; its display name feeds the
        /// print titles.
        /// </summary>
        private readonly ChannelInfo m_channel;
        private readonly string m_channelName;
        private readonly IUnityContainer m_container;
        private readonly IEventAggregator m_eventAggregator;
        private readonly IModalDialogService m_modalDialogService;

        private readonly string m_moduleName;

        /// <summary>
        /// Token from the settings subscription; Dispose passes it back so OnSettingsChanged stops
        /// being called.
        /// </summary>
        private readonly SubscriptionToken m_subToken;

        private readonly AnalysisTestDocument m_testDoc;

        /// <summary>
        /// Used as a set: it holds a key ("ApValue", "BpValue", "KpValue") for each factor whose
        /// last text failed to parse. While it holds any entry, CanAnalyse returns false.
        /// </summary>
        private readonly IDictionary<string, bool> m_validationErrors;

        private DelegateCommand m_analyseCommand;

        private Measurement m_ap;
        /// <summary>
        /// The factor defaults are read in the channel's original unit by
        /// InitialiseTemplateFactors. The double fields are what the analysis and the template band
        /// use, and each paired Measurement carries the same value with its unit.
        /// </summary>
        private double m_apValue = 2.5*Math.Pow(10, -6);
        private Measurement m_bp;
        private double m_bpValue = 5*Math.Pow(10, -6);
        private Meltazo.Calibration.Valrevia.Infrastructure.Interfaces.IView m_busyWindow;

        private bool m_canAnalyse = true;
        private ArrayList m_characteristicValues;
        private CultureInfo m_curCulture;
        private IUnit m_currentErrorUnit;
        private IAnalysisService m_iso10360Analysis;
        private Measurement m_kp;
        private double m_kpValue = 0.005 * Math.Pow(10, -6);
        private ProgressViewModel m_loadingProgressViewModel;
        /// <summary>
        /// Precision passed only when the initial Ap, Kp and Bp measurements are built.
        /// </summary>
        private int m_maxPrecision = 6;
        /// <summary>
        /// Largest absolute paired reading difference found by PlotGrpah, in the current error
        /// unit.
        /// </summary>
        private Measurement m_maxPermissibleError;

        /// <summary>
        /// Decimal places for error-unit values, filled by GetMeasurementUnit. It drives the
        /// F-format strings of the factor properties and the result values.
        /// </summary>
        private int m_measurementRes;
        /// <summary>
        /// The channel's own unit. The default factors are expressed in it before the first
        /// conversion.
        /// </summary>
        private IUnit m_originalErrorUnit;
        /// <summary>
        /// X positions of the template band, one per origin choice, built by PopulateTargetsList
        /// from run 0's rounded nominal targets.
        /// </summary>
        private List<double> m_targetDiff;

        private ListCollectionView m_targetPositions;
        /// <summary>
        /// Decimal places used to round target positions, filled by GetLocalTargetUnit.
        /// </summary>
        private int m_targetRes;
        private IUnit m_targetUnit;

        private Iso10360_GraphAnalysis m_templateAnalysis;
        private MeasurementCollection m_templateLowerLine;
        /// <summary>
        /// Zero-based index of the chosen origin target. Users see it one-based, and -1 means
        /// nothing is selected.
        /// </summary>
        private int m_templateOriginPos;
        private MeasurementCollection m_templateUpperLine;
        private string m_testNotesValue;
        private IStringService m_stringService;


        #endregion Private Fields

        #region Public Constructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="Iso10360_GraphViewModel" /> class.
        /// </summary>
        /// <param name="testDoc">The test document source.</param>
        /// <param name="channelName">Name of the channel.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        /// <param name="container">The container.</param>
        /// <param name="moduleName">Name of the plugin.</param>
        /// <param name="iso10360AnalysisService">The analysis service.</param>
        public Iso10360_GraphViewModel(AnalysisTestDocument testDoc, string channelName,
            IEventAggregator eventAggregator, IUnityContainer container, string moduleName, IAnalysisService iso10360AnalysisService)
        {
            m_testDoc = testDoc;
            m_channelName = channelName;
            m_container = container;
            m_eventAggregator = eventAggregator;
            m_stringService = container.Resolve<IStringService>();
            // Settings changes trigger unit conversion and reanalysis until Dispose unsubscribes
            // with this token.
            m_subToken = m_eventAggregator.GetEvent<SettingsChangedEvent>()
                .Subscribe(OnSettingsChanged);

            m_validationErrors = new Dictionary<string, bool>();

            // CanAnalyse gates the command on validation errors and a valid origin selection.
            m_analyseCommand = new DelegateCommand(Analyse, CanAnalyse);
            m_iso10360Analysis = iso10360AnalysisService;
            m_modalDialogService = m_container.Resolve<IModalDialogService>();

            m_moduleName = moduleName;
            PrintCommand = new DelegateCommand(PrintHandler);
            ViewPdfCommand = new DelegateCommand(PrintPreviewHandler);
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();

            // The origin starts at the first target.
            m_templateOriginPos = 0;

            m_channel = m_testDoc.TestDoc.Channels[channelName];
            m_originalErrorUnit = m_testDoc.TestDoc.Channels[m_channelName].Unit;

            // Must run before ApplyUnitSettings, which converts m_ap, m_kp and m_bp into the
            // current error unit.
            InitialiseTemplateFactors();

            ApplyUnitSettings();

            // Starts at zero in the current error unit; PlotGrpah only ever raises it.
            m_maxPermissibleError = new Measurement(0.0, m_currentErrorUnit);

            // m_targetDiff must exist before CreateOriginPositions, because its count sets how
            // many origin positions are offered.
            PopulateTargetsList();
            CreateOriginPositions();
            // Results, GraphModel and CharacteristicValues are set only when the worker completes,
            // not when this call returns.
            Analyse();
        }

        #endregion Public Constructors

        #region Public Properties

        /// <summary>
        ///     Gets or sets the analyse command.
        /// </summary>
        /// <value>
        ///     The analyse command.
        /// </value>
        public DelegateCommand AnalyseCommand
        {
            get { return m_analyseCommand; }
            set { m_analyseCommand = value; }
        }

        /// <summary>
        ///     Gets or sets a value indicating whether [analysis completed].
        /// </summary>
        /// <value>
        ///     <c>true</c> if [analysis completed]; otherwise, <c>false</c>.
        /// </value>
        public bool AnalysisCompleted { get; set; }

        /// <summary>
        ///     Gets or sets the ap value.
        /// </summary>
        /// <value>
        ///     The ap value.
        /// </value>
        public string ApValueStr
        {
            // Formats with m_measurementRes decimals in the current culture; for example, 0.0025
            // at 4 decimals reads "0.0025" but at 2 decimals reads "0.00".
            get { return string.Format(m_curCulture, "{0:F"+m_measurementRes+"}", m_apValue); }
            set
            {
                try
                {
                    // The full parsed value is kept; only the displayed text is rounded by the
                    // getter.
                    m_apValue = double.Parse(value, NumberStyles.Float, m_curCulture);
                    m_ap = new Measurement(m_apValue, m_currentErrorUnit);

                    // Success clears this factor's error key, and Validate re-evaluates the
                    // command.
                    OnPropertyChanged(() => ApValueStr);
                    RemoveError("ApValue");
                    Validate();
                }
                catch (Exception)
                {
                    AddError("ApValue");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the bp value.
        /// </summary>
        /// <value>
        ///     The bp value.
        /// </value>
        public string BpValueStr
        {
            get { return string.Format(m_curCulture, "{0:F" + m_measurementRes + "}", m_bpValue); }
            set
            {
                try
                {
                    // Same parse, flag and rethrow pattern as ApValueStr, under the key "BpValue".
                    m_bpValue = double.Parse(value, NumberStyles.Float, m_curCulture);
                    m_bp = new Measurement(m_bpValue, m_currentErrorUnit);

                    OnPropertyChanged(() => BpValueStr);
                    RemoveError("BpValue");
                    Validate();
                }
                catch (Exception)
                {
                    AddError("BpValue");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        ///     Gets or sets the characteristic values shown in the results list.
        /// </summary>
        public ArrayList CharacteristicValues
        {
            get { return m_characteristicValues; }
            set { m_characteristicValues = value; }
        }

        /// <summary>
        ///     Gets the header of the name column.
        /// </summary>
        public string DataColumnHeaderName
        {
            get { return m_stringService.GetSettingsCultureString("LblName"); }
        }

        /// <summary>
        ///     Gets the header of the value column, including the error unit when known.
        /// </summary>
        public string FeatureHeading
        {
            get
            {
                // Adds the error unit in brackets once it is known, for example "Value [unit]".
                if (m_currentErrorUnit != null)
                {
                    return m_stringService.GetSettingsCultureString("LblValue") + " [" + m_currentErrorUnit + "]";
                }
                return m_stringService.GetSettingsCultureString("LblValue");
            }
        }

        /// <summary>
        ///     Gets or sets the graph model.
        /// </summary>
        /// <value>
        ///     The graph model.
        /// </value>
        public GraphControlViewModel GraphModel { get; private set; }

        /// <summary>
        ///     Gets or sets the kp value.
        /// </summary>
        /// <value>
        ///     The kp value.
        /// </value>
        public string KpValueStr
        {
            get { return string.Format(m_curCulture, "{0:F" + m_measurementRes + "}", m_kpValue); }
            set
            {
                try
                {
                    // Same parse, flag and rethrow pattern as ApValueStr, under the key "KpValue".
                    m_kpValue = double.Parse(value, NumberStyles.Float, m_curCulture);
                    m_kp = new Measurement(m_kpValue, m_currentErrorUnit);

                    OnPropertyChanged(() => KpValueStr);
                    RemoveError("KpValue");
                    Validate();
                }
                catch (Exception)
                {
                    AddError("KpValue");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        /// PlotGrpah writes the backing field directly, so graph updates raise no change
        /// notification here.
        /// </summary>
        public Measurement MaxPermissibleError
        {
            get { return m_maxPermissibleError; }
            set
            {
                m_maxPermissibleError = value;
                OnPropertyChanged("MaxPermissibleError");
            }
        }

        /// <summary>
        /// When set, replaces the default HTML output path in both Print and PrintDoc.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        ///     Gets an ICommand that prints the report.
        /// </summary>
        /// <value>
        ///     The print command.
        /// </value>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// One-based target numbers whose current position drives m_templateOriginPos.
        /// </summary>
        public ListCollectionView TargetPositions
        {
            get { return m_targetPositions; }
            set { m_targetPositions = value; }
        }

        public Iso10360_GraphAnalysis TemplateAnalysis
        {
            get { return m_templateAnalysis; }
            set { m_templateAnalysis = value; }
        }

        /// <summary>
        /// Setting this directly raises no CanExecuteChanged, unlike a selection change in
        /// TargetPositions.
        /// </summary>
        public int TemplateOriginPos
        {
            get { return m_templateOriginPos; }
            set { m_templateOriginPos = value; }
        }

        /// <summary>
        ///     Gets or sets the test notes value.
        /// </summary>
        /// <value>
        ///     The test notes value.
        /// </value>
        public string TestNotesValue
        {
            get { return m_testNotesValue; }
            // The assigned value is ignored; any assignment reloads the notes from the test
            // document.
            set { m_testNotesValue = GetTestComments(m_testDoc); }
        }

        /// <summary>
        ///     Gets an ICommand that invokes the print preview document viewer.
        /// </summary>
        /// <value>
        ///     View PDF command.
        /// </value>
        public ICommand ViewPdfCommand { get; private set; }

        /// <summary>
        ///     Gets the name that will be displayed in the menu item that the user selects to show the view.
        /// </summary>
        /// <value>
        ///     The name of the view.
        /// </value>
        public string ViewName
        {
            // Fixed menu text, not localized through the string service.
            get { return "ISO10360-1-2000 Graph Analysis"; }
        }

        /// <summary>
        ///     Gets the rank of menu items for this view, which is used to determine menu placement. If multiple views have the
        ///     same rank, they are sorted by their individual menu titles.
        /// </summary>
        /// <value>
        ///     The view rank.
        /// </value>
        public int ViewRank
        {
            get { return 1; }
        }

        public bool WorstPositionFound { get; set; }

        /// <summary>
        /// Result features keyed by name. Null until the first analysis completes, and read by
        /// UpdateFeatures and AddAnalysisFeatures.
        /// </summary>
        private IDictionary<string,IAnalysisFeature> Results { get; set; }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Writes the printable output to the specified folder in landscape layout.
        /// </summary>
        public void Print(string path)
        {
            // A method with zero runs has nothing to plot, so printing stops here with a localized
            // error.
            if (m_testDoc.TestDoc.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("ErrorViewTest"));
            }

            // Hack required to ensure PNG image comes out nice with black axis lines :
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            // Writes a 1100 by 480 pixel PNG at 96 dpi on white into the target folder; the style
            // switch around it is restored to black afterwards.
            PngExporter.Export(GraphModel.GraphData, path + "\\ISO10360_1_2000Plot.png", 1100, 480,
                OxyColors.White, 96);
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);
            // Refreshed before GetGraphPrintModelData reads TestNotesValue.
            m_testNotesValue = GetTestComments(m_testDoc);

            string xmlFileName = path + "\\ISO10360_Graph_Print.xml";
            string xsltFile = "ISO10360_GraphPlot.xslt";
            string htmlOutputFile = path + "\\ISO10360_Graph_Print.html";
            // A non-empty OutputFileName overrides the folder-based HTML path.
            if (!String.IsNullOrEmpty(OutputFileName))
            {
                htmlOutputFile = OutputFileName;
            }

            var printDocument =
                new PrintDocument<GraphPrintModel>(xsltFile, xmlFileName, htmlOutputFile);

            var printModel = GetGraphPrintModelData();

            AddAnalysisFeatures(printModel);

            // The XSLT transform runs with the fully populated model before the header is attached
            // and CreateHtml renders.
            TransformXsl(xmlFileName, xsltFile, htmlOutputFile, printModel);

            printDocument.Header = new PrintDocumentHeader
            {
                Title = m_templateAnalysis.Name + " : " + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName),
                Author = m_stringService.GetSettingsCultureString("LblOperator")+": " +m_testDoc.TestDoc.Result.Operator,
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_testDoc.TestDoc.Name + "   " + m_testDoc.TestDoc.Method.Title,
                ChannelName = m_testDoc.TestDoc.Channels[m_channelName].DisplayName
            };

            printDocument.CreateHtml(printModel, PrintLayout.Landscape);

            // Writes an empty Landscape.txt marker. File.Create returns an open stream, so it is
            // disposed at once to release the file.
            File.Create(path + "\\Landscape.txt").Dispose();
        }

        #endregion Public Methods

        #region Protected Methods


        /// <summary>
        ///     Unsubscribe events
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            // Only the managed path does work: clearing the commands and unsubscribing from the
            // settings event.
            if (disposing)
            {
                PrintCommand = null;
                ViewPdfCommand = null;
                m_eventAggregator.GetEvent<SettingsChangedEvent>()
                    .Unsubscribe(m_subToken);
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion Protected Methods

        #region Private Methods


        private static void TransformXsl(string xmlFileName, string xsltFile, string htmlFileName, GraphPrintModel printModel)
        {
            // Delegates to the shared print service, passing the model type so the model can be
            // serialized to the XML file.
            PdfPrintService.TransformXsl(xmlFileName, xsltFile, htmlFileName, typeof(GraphPrintModel), printModel);

        }
        /// <summary>
        /// Provides the main data for the HTML/PDF output
        /// </summary>
        /// <param name="printModel"></param>
        private void AddAnalysisFeatures(GraphPrintModel printModel)
        {
            var analysisFeatures = new List<FormattedReading>();
            analysisFeatures.Add(new FormattedReading
            {
                Name = m_stringService.GetSettingsCultureString("MaxPermissibleError"),
                FormattedValue = Results["MaxPermissibleError"].Value.ToUnit(m_currentErrorUnit).ToString(m_measurementRes, m_curCulture)
            });
            analysisFeatures.Add(new FormattedReading
            {
                Name = m_stringService.GetSettingsCultureString("MaxRepeatabilityRange"),
                FormattedValue = Results["MaxRepeatabilityRange"].Value.ToUnit(m_currentErrorUnit).ToString(m_measurementRes, m_curCulture)
            });

            printModel.AnalysisFeaturesSet1 = analysisFeatures;

            // Fills set 2 after set 1, so the model carries both result values and the template
            // factors.
            AddTemplateFeatures(printModel);   
        }



        /// <summary>
        ///     Adds an error to the list.
        /// </summary>
        /// <param name="key">The key.</param>
        private void AddError(string key)
        {
            // Duplicate keys are ignored, so repeated failures on one factor count once.
            if (!m_validationErrors.ContainsKey(key))
            {
                m_validationErrors.Add(key, true);
            }
        }

        /// <summary>
        /// Provides the template data for the HTML/PDF output
        /// </summary>
        /// <param name="printModel"></param>
        private void AddTemplateFeatures(GraphPrintModel printModel)
        {
            var templateFeatures = new List<FormattedReading>();

            templateFeatures.Add(new FormattedReading
            {
                Name = m_stringService.GetSettingsCultureString("UI_Targets_Label"),
                FormattedValue = (m_templateOriginPos + 1).ToString(CultureInfo.InvariantCulture)
            });
            templateFeatures.Add(new FormattedReading
            {
                Name = m_stringService.GetSettingsCultureString("UI_Ap_Label"),
                FormattedValue = ApValueStr
            });
            templateFeatures.Add(new FormattedReading
            {
                Name = m_stringService.GetSettingsCultureString("UI_Kp_Label"),
                FormattedValue = KpValueStr
            });
            templateFeatures.Add(new FormattedReading
            {
                Name = m_stringService.GetSettingsCultureString("UI_Bp_Label"),
                FormattedValue = BpValueStr
            });

            printModel.AnalysisFeaturesSet2 = templateFeatures;
        }

        private void AddWorstPosToCharacteristics()
        {
            if (m_characteristicValues != null)
            {
                // Rebuilds the list without any earlier worst-position entry, copying each other
                // item into a new pair, so repeated calls leave exactly one such entry at the end.
                ArrayList tempCharValues = new ArrayList();
                foreach (NameValuePair listItem in m_characteristicValues)
                {
                    if (listItem.Name != m_stringService.GetSettingsCultureString("WorstMeanOutPosition"))
                    {
                        NameValuePair newItem = new NameValuePair();
                        newItem.Name = listItem.Name;
                        newItem.Value = listItem.Value;
                        tempCharValues.Add(newItem);
                    }

                }
                m_characteristicValues = null;
                var newNameValuePair = new NameValuePair
                {
                    Name = m_stringService.GetSettingsCultureString("WorstMeanOutPosition"),
                    Value = m_templateAnalysis.WorstPosition.ToString(m_curCulture)
                };

                tempCharValues.Add(newNameValuePair);
                m_characteristicValues = tempCharValues;
                // A new list reference is assigned before notifying, so bindings pick up the
                // replacement.
                OnPropertyChanged(() => CharacteristicValues);
            }

        }

        /// <summary>
        ///     Analyses this instance.
        /// </summary>
        private void Analyse()
        {
            // Cleared here and set true only by the completion handler.
            AnalysisCompleted = false;
            var worker = new BackgroundWorker();

            string statusMessage = string.Empty;

            // DoWork builds and runs the analysis off the UI thread; RunWorkerCompleted does the
            // graph and result updates.
            worker.DoWork += BgWorker_DoWork;
            worker.RunWorkerCompleted += BgWorker_RunWorkerCompleted;

            statusMessage = string.Format(m_stringService.GetSettingsCultureString("LoadingATest"), m_moduleName);

            m_loadingProgressViewModel = new ProgressViewModel
            {
                RequestViewClose = false,
                Status = statusMessage
            };

            // A fresh progress view is resolved by name for each run, and its view model closes it
            // through RequestViewClose.
            m_busyWindow = m_container.Resolve<IProgressView>("ProgressWindow");
            m_busyWindow.DataContext = m_loadingProgressViewModel;

            // The worker is started before the dialog is shown, so the completion handler can
            // request the close.
            worker.RunWorkerAsync();

            m_modalDialogService.ShowDialog(m_busyWindow, true, null);
        }

        private void ApplyUnitSettings()
        {
            // Both calls also return the decimal places used for rounding and formatting through
            // out parameters.
            m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_testDoc.TestDoc, out m_targetRes);
            m_currentErrorUnit = SettingsManager.Instance.GetMeasurementUnit(m_testDoc.TestDoc.Channels[m_channelName],
                out m_measurementRes);

            // Each factor is converted to the current error unit and then written through its
            // string property. This re-parses it, rebuilds the Measurement and the double field,
            // and clears its error key. For example, if the new unit is 1000 times smaller, 2.5e-6
            // becomes 0.0025.
            m_ap = m_ap.ToUnit(m_currentErrorUnit);
            ApValueStr = m_ap.Quantity.ToString(m_curCulture);
            m_kp = m_kp.ToUnit(m_currentErrorUnit);
            KpValueStr = m_kp.Quantity.ToString(m_curCulture);
            m_bp = m_bp.ToUnit(m_currentErrorUnit);
            BpValueStr = m_bp.Quantity.ToString(m_curCulture);
        }

        private void BgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // A new analysis object is built for each run from the current units, factors and
            // origin, replacing any earlier result.
            m_templateAnalysis = new Iso10360_GraphAnalysis
            {
                TargetUnit = m_targetUnit,
                MeasurementUnit = m_currentErrorUnit,
                Ap = m_apValue,
                Kp = m_kpValue,
                Bp = m_bpValue,
                OriginPosition = m_templateOriginPos
            };


            // Runs on the worker thread; any exception is caught by BackgroundWorker and reported
            // in e.Error.
            m_templateAnalysis.Analyse(m_testDoc, m_channelName);


        }

        private void BgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // The progress view is closed before any error is rethrown, so a failure does not
            // leave it open.
            m_loadingProgressViewModel.RequestViewClose = true;

            if (e.Error != null)
            {
                // Rethrows the worker's exception with its original stack trace instead of
                // wrapping it.
                ExceptionDispatchInfo.Capture(e.Error).Throw();
            }

            // Targets are rebuilt because the target unit or rounding may have changed since
            // construction.
            PopulateTargetsList();
            PlotGrpah();

            // Results come from the injected analysis service, not from m_templateAnalysis.
            Results = m_iso10360Analysis.AnalysisResult.Results;

            UpdateFeatures();

            // Column headers are refreshed because the unit or culture may have changed.
            OnPropertyChanged(() => FeatureHeading);
            OnPropertyChanged(() => DataColumnHeaderName);

            AnalysisCompleted = true;
        }

        private bool CanAnalyse()
        {
            // Analysis is blocked while the command is disabled, while any factor text is invalid,
            // or when no origin is selected (position -1).
            if (!m_canAnalyse ||
                m_validationErrors.Count > 0
                || m_templateOriginPos < 0
                )
            {
                return false;
            }

            return true;
        }

        private void ConvertGraphAxisLabelToBlack()
        {
            // Copies the shared palette so later edits to the plot colours do not touch the
            // palette list.
            GraphModel.GraphData.DefaultColors = new List<OxyColor>(BrushPalette.OxyColourPalette);
            // Undefined colours leave the backgrounds unpainted, and the legend is placed outside
            // the plot area.
            GraphModel.GraphData.PlotAreaBackground = OxyColors.Undefined;

            GraphModel.GraphData.Background = OxyColors.Undefined;
            GraphModel.GraphData.Legend().LegendBackground = OxyColors.Undefined;
            GraphModel.GraphData.Legend().LegendPlacement = OxyPlot.Legends.LegendPlacement.Outside;

            GraphModel.GraphData.TextColor = OxyColors.Black;
            GraphModel.GraphData.Legend().LegendTextColor = OxyColors.Black;
            GraphModel.GraphData.PlotAreaBorderColor = OxyColors.Black;

            // Set all axis' TicklineColors so the axis labels show properly when printed :
            for (int index = 0; index < GraphModel.GraphData.Axes.Count; index++)
            {
                
                // Every axis gets black tick lines.
                GraphModel.GraphData.Axes[index].TicklineColor = OxyColors.Black;
            }
                
        }

        private LonsbroughAreaSeries CreateAreaSeries()
        {
            // Target values use the target unit and resolution; error values use the error unit
            // and resolution.
            var unitSpecs = new GraphUnitSpecs(
                m_targetUnit.Symbol, m_targetRes,
                m_currentErrorUnit.Symbol, m_measurementRes);

            var tempLonsbroughAreaSeries = GraphFactory.CreateAreaSeries(
                m_stringService.GetSettingsCultureString("LblTemplate"),
                OxyColors.Red,
                OxyColors.Red,
                "X",
                m_stringService.GetSettingsCultureString("LblTemplate"),
                unitSpecs, 20, "AxisPosition");
            // The band fill is gray at alpha 20, so the run markers stay visible through it.
            tempLonsbroughAreaSeries.Color = OxyColor.FromAColor(20, OxyColors.Gray);


            // Points holds the upper edge and Points2 the lower edge. SetTemplateBoundaries must
            // have run first, since the boundary lists are indexed by the same i as m_targetDiff.
            for (int i = 0; i < m_targetDiff.Count; i++)
            {
                tempLonsbroughAreaSeries.Points.Add(new DataPoint(m_targetDiff[i], m_templateUpperLine[i].Quantity));
                tempLonsbroughAreaSeries.Points2.Add(new DataPoint(m_targetDiff[i], m_templateLowerLine[i].Quantity));
            }

            return tempLonsbroughAreaSeries;
        }

        private void CreateOriginPositions()
        {
            var tempOriginPosList = new List<int>();
            // Offers numbers 1 to n for n band positions; for example, 3 entries give [1, 2, 3],
            // and choosing 2 gives CurrentPosition 1.
            for (int i = 0; i < m_targetDiff.Count; i++)
            {
                tempOriginPosList.Add(i + 1);
            }
            m_targetPositions = new ListCollectionView(tempOriginPosList);
            // A selection change only updates the origin and command state; the user runs the
            // analysis again through AnalyseCommand.
            m_targetPositions.CurrentChanged += TargetPositions_CurrentChanged;
            OnPropertyChanged(() => TargetPositions);
        }

        private GraphPrintModel GetGraphPrintModelData()
        {
            IMachineInfo machine = m_testDoc.TestDoc.AxesUnderTest.Machine;
            ChannelInfo channel = m_channel;
            string axesName = m_testDoc.TestDoc.AxesUnderTest.Name;
            string channelIsoName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);

            GraphPrintModel printModel = new GraphPrintModel
            {
                AnalysisName = m_templateAnalysis.Name + " - " + m_templateAnalysis.Year,
                TestNotes = TestNotesValue,
                CommentExistence = TestNotesValue != null && TestNotesValue != "",
                MachineName = machine.Name,
                SerialNumber = machine.SerialNumber,
                TestDate = m_testDoc.TestDoc.Date.ToString("G"),
                AxisName = axesName,
                CharacteristicName = channelIsoName,
                ApplicaitonNameVersion = AssemblyInformationProvider.GetLonsbroughVersion(),
                PrintDate = DateTime.Now.ToShortDateString(),
                AnalysisUnit = m_currentErrorUnit.Symbol,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                Title = m_testDoc.TestDoc.Method.Title,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath
            };

            PopulateTestEquipment(printModel);

            // With 5 bidirectional runs this reads "5 <run sequence kind> bidir". Without
            // TargetInfo, both RunInfo and Targets are left unset.
            string bidirOrUnidir = "unidir";
            if (m_testDoc.TestDoc.Method.TargetInfo != null)
            {
                if (m_testDoc.TestDoc.Method.TargetInfo.IsBidirectional) bidirOrUnidir = "bidir";
                printModel.RunInfo = m_testDoc.TestDoc.Method.TargetInfo.NumberOfRuns + " " +
                                        m_testDoc.TestDoc.Method.TargetInfo.RunSequenceKind.ToString() +
                                        " " + bidirOrUnidir;
                printModel.Targets = m_testDoc.TestDoc.Method.TargetInfo.NumberOfTargets + " " +
                                        m_testDoc.TestDoc.Method.TargetInfo.TargetSequenceKind.ToString();
            }
            // LogoPath points at logo.gif in the application folder, separately from CompanyLogo,
            // which comes from settings.
            string folderPath = Path.GetDirectoryName(AssemblyInformationProvider.GetApplicationPath());
            printModel.LogoPath = folderPath + "\\logo.gif";
            return printModel;
        }

        private String GetTestComments(AnalysisTestDocument test)
        {
            IEnumerable comments = test.TestDoc.Comments;
            String finalSummary = "";
            // Each entry is cast to a string key-value pair, so any other element type throws
            // InvalidCastException.
            foreach (KeyValuePair<string, string> titem in comments)
            {
                // Both branches assign the entry's value, so the result is the value of the last
                // entry in enumeration order, or empty when there are no comments.
                if (("_" + titem.Key.ToLower()).Equals("_testnotes"))
                {
                    finalSummary = titem.Value;
                }
                else
                {
                    finalSummary = titem.Value.ToString();
                }
            }
            return finalSummary;
        }

        private void InitialiseTemplateFactors()
        {
            // Defaults are built in the channel's own unit, so ApplyUnitSettings can convert them
            // to the display unit.
            m_ap = new Measurement(m_apValue, m_originalErrorUnit, m_maxPrecision);
            m_kp = new Measurement(m_kpValue, m_originalErrorUnit, m_maxPrecision);
            m_bp = new Measurement(m_bpValue, m_originalErrorUnit, m_maxPrecision);
        }

        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            if (m_testDoc != null)
            {
                
                // Only setting keys containing "Units" or "Locale" (case-sensitive substring
                // match) cause reconversion and reanalysis.
                if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
                {
                    m_curCulture = SettingsManager.Instance.GetCurrentCulture();

                    ApplyUnitSettings();
                    Analyse();
                }
            }
        }


        private void PlotGrpah()
        {

            // A new graph model is built on each plot, and the property change at the end rebinds
            // the view.
            GraphModel = new GraphControlViewModel(m_curCulture,
                                                   m_eventAggregator);

            GraphModel.AddXAxis(m_stringService.GetSettingsCultureString("AxisPosition"),
                                m_targetUnit.Symbol, "X", AxisPosition.Bottom, true);
            GraphModel.AddYAxis(m_stringService.GetSettingsCultureString("Error"),
                                m_currentErrorUnit.Symbol, "Y", AxisPosition.Left, true);

            // The target count comes from run 0, and every run is assumed to have at least that
            // many targets and readings.
            int numberOfTargets = m_testDoc.TestDoc.Result.Runs[0].NominalTargets.Count;

            var unitSpecs = new GraphUnitSpecs(
                m_targetUnit.Symbol, m_targetRes,
                m_currentErrorUnit.Symbol, m_measurementRes);

            m_testNotesValue = GetTestComments(m_testDoc);

            // Boundaries must exist before CreateAreaSeries reads them.
            SetTemplateBoundaries();
            LonsbroughAreaSeries tempLonsbroughAreaSeries = CreateAreaSeries();
            GraphModel.AddSeries(tempLonsbroughAreaSeries);

            // Create scatter series for each run :
            foreach (ITestRun testRun in m_testDoc.TestDoc.Result.Runs)
            {
                // The second and third space-separated words of the run's string form follow the
                // localized label; fewer than three words throw IndexOutOfRangeException.
                string seriesTitle = Convert.ToString(testRun);
                string[] splitTitle = seriesTitle.Split(' ');
                seriesTitle = m_stringService.GetSettingsCultureString("LblRuns")+" " + splitTitle[1] + " " + splitTitle[2];

                // Forward runs use squares and reverse runs use circles.
                MarkerType markerType = MarkerType.Square;
                if (testRun.ApproachDirection == ApproachDirectionKind.Reverse)
                { markerType = MarkerType.Circle; }

                Collection<OxyPlot.Series.ScatterPoint> points = new Collection<OxyPlot.Series.ScatterPoint>();
                var channelReadings = testRun.ChannelMeasurements[this.m_channelName];

                // j walks the targets and jj stays one behind. Only odd j produce a point: the
                // difference between readings j and j-1, plotted at target j. With 6 targets the
                // pairs (0,1), (2,3) and (4,5) give 3 points.
                int j = 1;
                int jj = 0;
                while (j <= numberOfTargets)
                {
                    if (j % 2 != 0)
                    {
                        Measurement tempMeasurement =  testRun.NominalTargets[j];
                        tempMeasurement = tempMeasurement.ToUnit(m_targetUnit);
                        // The converted target quantity is turned into a double for the scatter X
                        // value.
                        double xTarg = (double)Convert.ChangeType(tempMeasurement.Quantity, typeof(double));

                        var readingDiff = channelReadings[j].Value.ValueOf - channelReadings[jj].Value.ValueOf;
                        var tempReading = readingDiff.ToUnit(m_currentErrorUnit);
                        // The largest absolute difference across all runs is kept. The field is
                        // written directly, so MaxPermissibleError raises no notification.
                        if (m_maxPermissibleError.Quantity < Math.Abs(tempReading.Quantity))
                        {
                            m_maxPermissibleError = new Measurement(Math.Abs(tempReading.Quantity), m_currentErrorUnit);
                        }
                        points.Add(new OxyPlot.Series.ScatterPoint(xTarg, tempReading.Quantity));
                    }
                    j++;
                    jj++;
                }

                // Marker colours are picked by run number, so the palette must have more entries
                // than the highest run number.
                LonsbroughScatterSeries tempLonsbroughScatterSeries = new LonsbroughScatterSeries(seriesTitle, unitSpecs)
                    {
                      MarkerSize = 3,
                      MarkerStroke = BrushPalette.OxyColourPalette[testRun.Number],
                      MarkerFill = BrushPalette.OxyColourPalette[testRun.Number],
                      MarkerType = markerType,
                    };

                tempLonsbroughScatterSeries.Points.AddRange(points);
                GraphModel.AddSeries(tempLonsbroughScatterSeries);
            }

            // Draws the series once all of them have been added.
            GraphModel.UpdateGraph(true);

            OnPropertyChanged("GraphModel");

        }

        private void PopulateTargetsList()
        {
            m_targetDiff = new List<double>();
            List<double> targs = new List<double>();
            for (int i = 0; i < m_testDoc.TestDoc.Result.Runs[0].NominalTargets.Count; i++)
            {
                var niTarg = m_testDoc.TestDoc.Result.Runs[0].NominalTargets[i];
                // Each run-0 target is converted to the target unit and rounded to m_targetRes
                // decimals.
                var tempTarg = Math.Round(niTarg.ToUnit(m_targetUnit).Quantity, m_targetRes);
                targs.Add(tempTarg);
            }
            // The first entry is the first target itself. ElementAt(0) throws when run 0 has no
            // targets.
            m_targetDiff.Add(targs.ElementAt(0));
            for (int i = 1; i < m_testDoc.TestDoc.Result.Runs[0].NominalTargets.Count; i++)
            {
                // Each later entry is the gap inside one target pair. For targets [0, 10, 20, 30]
                // this gives [0, 10, 10], and the loop stops once the last pair is used (Count ==
                // 2i), leaving n/2 + 1 entries for an even count n.
                m_targetDiff.Add(targs.ElementAt((2 * i) - 1) - targs.ElementAt((2 * i) - 2));
                if (targs.Count == 2 * i) break;
            }
        }

        private void PopulateTestEquipment(GraphPrintModel printModel)
        {
            foreach (EquipmentItem item in m_testDoc.TestDoc.Result.Equipment)
            {
                TestEquipmentPrintItem testEquipItem =
                    new TestEquipmentPrintItem();

                testEquipItem.SerialNumber = item.DeviceInfo.SerialNumber;
                // Device model names go through the localization lookup; serial numbers are copied
                // as they are.
                testEquipItem.Model = m_stringService.TryGetLocalisedString(item.DeviceInfo.Model);

                // The calibration date is filled, in short date form, only when the item has
                // calibration details.
                if (item.HasCalibrationDetails)
                {
                    testEquipItem.CalibrationDate =
                        item.CalibrationInfo.CalibrationDate.ToString("d");
                }
                printModel.TestEquipment.Add(testEquipItem);
            }
        }

        /// <summary>
        /// Same pipeline as Print, but files go to the temp folder and the result is shown as a
        /// preview or sent to the printer instead of written as HTML.
        /// </summary>
        private void PrintDoc(bool previewOnly = false)
        {
            // Zero runs stop the print with a localized error, as in Print, though the message key
            // differs.
            if (m_testDoc.TestDoc.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }

            // Hack required to ensure PNG image comes out nice with black axis lines :
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            // The PNG goes to the temp folder under a fixed name, overwriting any earlier export.
            PngExporter.Export(GraphModel.GraphData, Path.GetTempPath() + "ISO10360_1_2000Plot.png", 1100, 480, OxyColors.White, 96);
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);
            m_testNotesValue = GetTestComments(m_testDoc);


            string xmlFileName = Path.GetTempPath() + "\\ISO10360_Graph_Print.xml";
            string xsltFile = "ISO10360_GraphPlot.xslt";
            string htmlOutputFile = Path.GetTempPath() + "\\ISO10360_Graph_Print.html";

            if (!String.IsNullOrEmpty(OutputFileName))
            {
                htmlOutputFile = OutputFileName;
            }

            var printDocument =
                new PrintDocument<GraphPrintModel>(xsltFile, xmlFileName, htmlOutputFile);

            var printModel = GetGraphPrintModelData();

            AddAnalysisFeatures(printModel);

            TransformXsl(xmlFileName, xsltFile, htmlOutputFile, printModel);

            printDocument.Header = new PrintDocumentHeader
            {
                Title = m_templateAnalysis.Name + " : " + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName),
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_testDoc.TestDoc.Result.Operator,
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_testDoc.TestDoc.Name + "   " + m_testDoc.TestDoc.Method.Title,
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_testDoc.TestDoc.Channels[m_channelName].DisplayName)
            };

          
            // Preview opens the rendered document for viewing; otherwise it goes straight to the
            // printer, both in landscape.
            if (previewOnly)
            {
                
                printDocument.ViewPdf(printModel, PrintLayout.Landscape);
            }
            else
            {
                printDocument.Print(printModel, PrintLayout.Landscape);
            }
        }

        /// <summary>
        ///     Prints this instance.
        /// </summary>
        private void PrintHandler()
        {
            PrintDoc(false);
        }

        /// <summary>
        ///     Views the PDF.
        /// </summary>
        private void PrintPreviewHandler()
        {
            PrintDoc(true);
        }

        /// <summary>
        ///     Removes the error.
        /// </summary>
        /// <param name="key">The key.</param>
        private void RemoveError(string key)
        {
            // Removing a key that is absent does nothing, so this is safe to call after every
            // successful parse.
            if (m_validationErrors.ContainsKey(key))
            {
                m_validationErrors.Remove(key);
            }
        }

        private void SetTemplateBoundaries()
        {
            // The band is centred on the analysis's TemplateCenter, which is cast to double.
            double templateOrigin = (double) m_templateAnalysis.TemplateCenter;
            var templateUpper = new List<double>();
            var templateLower = new List<double>();

            // The origin target comes from the method's target list at the selected zero-based
            // index, converted to the target unit.
            var actualSelectedTarget = m_templateAnalysis.OriginPosition;
            Measurement originPosition = m_testDoc.TestDoc.Method.TargetInfo.Targets[actualSelectedTarget].ToUnit(m_targetUnit);

            // Cap on the half-width: Bp minus half of Ap.
            double temp = (m_bpValue - (m_apValue / 2));
            for (int i = 0; i < m_targetDiff.Count; i++)
            {
                Measurement tempTarget = m_testDoc.TestDoc.Method.TargetInfo.Targets[i].ToUnit(m_targetUnit);
                // The half-width grows with distance from the origin: |(target - origin) × Kp| +
                // Ap/2. With Ap 2, Kp 0.01 and Bp 5, a target 100 units away gives 2, while one
                // 500 units away gives 6, which the cap cuts to 4.
                var tempValue = Math.Abs(((tempTarget.Quantity - originPosition.Quantity) * m_kpValue)) + (m_apValue / 2);
                if (tempValue > temp)
                {
                    tempValue = temp;
                }
                var pointTemplateUpper = templateOrigin + tempValue ;
                var pointTemplateLower = templateOrigin - tempValue;
        
                templateUpper.Add(pointTemplateUpper);
                templateLower.Add(pointTemplateLower);
            }

            // Both edges are stored in the current error unit, one value per band position.
            m_templateUpperLine = new MeasurementCollection(templateUpper, m_currentErrorUnit);
            m_templateLowerLine = new MeasurementCollection(templateLower, m_currentErrorUnit);
        }



        private void TargetPositions_CurrentChanged(object sender, EventArgs e)
        {
            // A non-view sender leaves the origin unchanged but still refreshes the command state.
            var view = sender as ListCollectionView;
            if (view != null)
            {
                // CurrentPosition is zero-based and becomes -1 when nothing is current, which
                // disables AnalyseCommand.
                m_templateOriginPos = view.CurrentPosition;
            }
            m_analyseCommand.RaiseCanExecuteChanged();
        }

        private void UpdateFeatures()
        {
            // A new list is built on each call, so the change notification always carries a fresh
            // reference.
            m_characteristicValues = new ArrayList();

            var maxPermissibleErrorReading = new NameValuePair
            {
                Name = m_stringService.GetSettingsCultureString("MaxPermissibleError"),
                Value = Results["MaxPermissibleError"].Value.ToUnit(m_currentErrorUnit).ToString(m_measurementRes, m_curCulture)
            };
            m_characteristicValues.Add(maxPermissibleErrorReading);

            NameValuePair maxRepeatabilityRangeReading = new NameValuePair
            {
                Name = m_stringService.GetSettingsCultureString("MaxRepeatabilityRange"),
                Value = Results["MaxRepeatabilityRange"].Value.ToUnit(m_currentErrorUnit).ToString(m_measurementRes, m_curCulture)
            };
            m_characteristicValues.Add(maxRepeatabilityRangeReading);


            OnPropertyChanged(() => CharacteristicValues);
        }

        private void Validate()
        {
            // AnalyseCommand has a public setter, so the field can be null when validation runs.
            if (m_analyseCommand != null)
            {
                m_analyseCommand.RaiseCanExecuteChanged();
            }
        }

        #endregion Private Methods
    }
}
