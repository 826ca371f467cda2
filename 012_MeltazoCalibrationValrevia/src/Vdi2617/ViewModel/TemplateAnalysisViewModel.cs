namespace Meltazo.Calibration.Valrevia.Vdi2617.ViewModel
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Runtime.ExceptionServices;
    using System.Threading;
    using System.Windows;
    using System.Windows.Data;
    using System.Windows.Input;
    using Infrastructure.Entities;
    using Infrastructure.EventHandlers;
    using Infrastructure.Interfaces;
    using Infrastructure.Library;
    using Infrastructure.Library.Entities;
    using Infrastructure.Library.Events;
    using Infrastructure.Library.Graph;
    using Infrastructure.Library.Print;
    using Infrastructure.Library.Services;
    using Infrastructure.Library.ViewModels;
    using Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Analysis;
    using Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Printing;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.Utility;
    using Model.Constants;
    using Model.Interface;
    using Model.Library;
    using Model.Test;
    using OxyPlot;
    using OxyPlot.Axes;
    using OxyPlot.Series;
    using OxyPlot.Wpf;
    using UnitService.Interface;

    /// <summary>
    /// ViewModel for template analysis module
    /// </summary>
    public class TemplateAnalysisViewModel : BindableBase, IViewModel, IDisposable, IPrintableView
    {
        #region CONSTANTS, FIELDS, EVENTS, DELEGATES

        private readonly ChannelInfo m_channel;
        private readonly string m_channelName;
        private readonly IUnityContainer m_container;
        private readonly IEventAggregator m_eventAggregator;
        private readonly IModalDialogService m_modalDialogService;
        private readonly string m_moduleName;
        private readonly int m_numberOfTargets;
        private readonly SubscriptionToken m_subToken;
        private readonly AnalysisTestDocument m_testDoc;
        private readonly IDictionary<string, bool> m_validationErrors;
        private DelegateCommand m_analyseCommand;
        private Measurement m_ap;
        /// <summary>
        /// The defaults are in the channel's original error unit and are turned into measurements
        /// of that unit by InitialiseTemplateFactors.
        /// </summary>
        private double m_apValue = 2.5 * Math.Pow(10, -6);
        private Measurement m_bp;
        private double m_bpValue = 5 * Math.Pow(10, -6);
        private Infrastructure.Interfaces.IView m_busyWindow;
        private bool m_canAnalyse = true;
        private bool m_canFindWorstPos = true;
        private ArrayList m_characteristicValues;

        private int m_devSigFactor = -1;

        /// <summary>
        /// Holds a reference to the current thread culture.
        /// </summary>
        private CultureInfo m_curCulture;
        private Measurement m_kp;
        private double m_kpValue = 0.005 * Math.Pow(10, -6);

        [SuppressMessage("Microsoft.Performance", "CA1823:AvoidUnusedPrivateFields", Justification = "It is used in the Xaml.")]
        private int m_maxPrecision = 6;

        /// <summary>
        /// Holds VM specific to progress window.
        /// </summary>
        private ProgressViewModel m_loadingProgressViewModel;

        /// <summary>
        /// Holds a reference a unit that will be used as the header unit.
        /// </summary>
        private IUnit m_originalErrorUnit;

        /// <summary>
        /// Holds the resolution of the units.
        /// </summary>
        private int m_errorRes = 0;

        /// <summary>
        /// Holds a reference to the current unit used in the graph and columns.
        /// </summary>
        private IUnit m_currentErrorUnit;

        /// <summary>
        /// Holds a reference to the target position numbers list.
        /// </summary>
        private IList<int> m_targetNumbers;

        /// <summary>
        /// Holds a reference to the list of list collection view for target positions.
        /// </summary>
        private ListCollectionView m_targetPositions;

        /// <summary>
        /// Holds the resolution of the units.
        /// </summary>
        private int m_targetRes = 0;

        /// <summary>
        /// Holds a reference to the unit to be used for the target units.
        /// </summary>
        private IUnit m_targetUnit;

        private TemplateAnalysisService m_templateAnalysis;
        private MeasurementCollection m_templateLowerLine;
        private int m_templateOriginPosition;
        private MeasurementCollection m_templateUpperLine;
        private string m_testNotesValue;
        private DelegateCommand m_worstCaseCommand;
        private IStringService m_stringService;

        #endregion CONSTANTS, FIELDS, EVENTS, DELEGATES


        /// <summary>
        /// Initializes a new instance of the <see cref="TemplateAnalysisViewModel" /> class.
        /// Also initializes the command with its events as well as the listcollectionview with its events.
        /// Close and dispose of resource.
        /// </summary>
        /// <param name="testDoc">Test Document that holds all the test results.</param>
        /// <param name="channelName">The name of the channel to be analysed.</param>
        /// <param name="eventAggregator">Holds refrence to the eventaggregator</param>
        /// <param name="container">Holds refrence to the unitycontainer</param>
        public TemplateAnalysisViewModel(AnalysisTestDocument testDoc,
                                               string channelName,
                                               IEventAggregator eventAggregator,
                                               IUnityContainer container,
                                               string moduleName)
        {
            // Validate against null references.
            Guard.ArgumentNotNull(testDoc, "testDoc");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");

            m_testDoc = testDoc;
            m_channelName = channelName;
            m_eventAggregator = eventAggregator;

            // Listen for changes in settings
            m_subToken =
                m_eventAggregator.GetEvent<Infrastructure.Library.Events.SettingsChangedEvent>().Subscribe(OnSettingsChanged);

            // Initialize an empty validation error collection
            m_validationErrors = new Dictionary<string, bool>();

            // Instantiate commands.
            m_analyseCommand = new DelegateCommand(Analyse, CanAnalyse);

            // Instantiate commands.
            m_worstCaseCommand = new DelegateCommand(FindWorstCasePos, CanFindWorstCase);

            m_container = container;

            m_stringService = container.Resolve<IStringService>();
            m_moduleName = moduleName;

            PrintCommand = new DelegateCommand(PrintHandler);
            ViewPdfCommand = new DelegateCommand(PrintPreviewHandler);

            // The culture must be read before ApplyUnitSettings, because the value setters parse
            // with m_curCulture.
            m_curCulture = SettingsManager.Instance.GetCurrentCulture();

            m_templateOriginPosition = 0;
            m_numberOfTargets = m_testDoc.TestDoc.Method.TargetInfo.Targets.Count;
            m_channel = m_testDoc.TestDoc.Channels[channelName];

            m_modalDialogService = container.Resolve<IModalDialogService>();

            // Order matters from here on. InitialiseTemplateFactors needs the original unit.
            // ApplyUnitSettings converts those measurements and writes them through the string
            // setters. Analyse calls RaiseCanExecuteChanged on m_worstCaseCommand, so both
            // commands must already exist.
            m_originalErrorUnit = m_testDoc.TestDoc.Channels[m_channelName].Unit;
            InitialiseTemplateFactors();
            ApplyUnitSettings();

            PopulateTargetsList();
            Analyse();
        }

        #region PUBLIC PROPERTIES

        /// <summary>
        /// Gets or sets the analyse command.
        /// </summary>
        /// <value>The analyse command.</value>
        public DelegateCommand AnalyseCommand
        {
            get { return m_analyseCommand; }

            set { m_analyseCommand = value; }
        }

        /// <summary>
        /// Indicates if the analysis has been completed
        /// </summary>
        public bool AnalysisCompleted { get; set; }

        /// <summary>
        /// Gets or sets the Ap value as a string.
        /// </summary>
        /// <value>The ap value.</value>
        public string ApValueString
        {
            get
            {
                // Return the current culture format string...
                return string.Format(m_curCulture, "{0:F" + m_maxPrecision + "}", m_apValue);
            }

            set
            {
                try
                {
                    // The text is parsed with the current culture. On failure the previous numeric
                    // value stays in place.
                    m_apValue = double.Parse(value, NumberStyles.Float, m_curCulture);
                    m_ap = new Measurement(m_apValue, m_currentErrorUnit);

                    OnPropertyChanged(() => ApValueString);

                    // Remove ApValueString error from dictionary, this assumption is only fine as there is only one property involved in the view.
                    RemoveError("ApValue");
                    Validate();
                }
                catch (Exception)
                {
                    // The error key is recorded before rethrowing so that CanAnalyse and
                    // CanFindWorstCase turn false. The exception still reaches the binding so the
                    // field can show the error.
                    AddError("ApValue");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        /// Gets or sets the bp value as a string.
        /// </summary>
        /// <value>The bp value.</value>
        public string BpValueString
        {
            get
            {
                // Return the current culture format string...
                return string.Format(m_curCulture, "{0:F" + m_maxPrecision + "}", m_bpValue);
            }

            set
            {
                try
                {
                    // The text is parsed with the current culture. On failure the previous numeric
                    // value stays in place.
                    m_bpValue = double.Parse(value, NumberStyles.Float, m_curCulture);
                    m_bp = new Measurement(m_bpValue, m_currentErrorUnit);

                    OnPropertyChanged(() => BpValueString);

                    // Remove BpValueString error from dictionary, this assumption is only fine as there is only one property involved in the view.
                    RemoveError("BpValue");
                    Validate();
                }
                catch (Exception)
                {
                    // The error key is recorded before rethrowing so that both commands become
                    // disabled until a valid value is entered.
                    AddError("BpValue");
                    Validate();
                    throw;
                }
            }
        }

        /// <summary>
        /// Gets or sets the Characteristic names and values dataCollection
        /// </summary>
        /// <value>The characteristic names and values.</value>
        public ArrayList CharacteristicValues
        {
            get { return m_characteristicValues; }
        }

        /// <summary>
        /// The string name for the data column header.
        /// </summary>
        public string DataColumnHeaderName
        {
            get { return m_stringService.GetSettingsCultureString("LblName"); }
        }

        /// <summary>
        /// Gets or sets the feature heading.
        /// </summary>
        /// <value>The name of the data column header.</value>
        public string FeatureHeading
        {
            get { return m_stringService.GetSettingsCultureString("LblValue"); }
        }

        /// <summary>
        /// Gets the graph model for the main graph control.
        /// </summary>
        public GraphControlViewModel GraphModel { get; private set; }

        /// <summary>
        /// Gets or sets the Kp value as a string.
        /// </summary>
        /// <value>The kp value.</value>
        public string KpValueString
        {
            get
            {
                // Return the current culture format string...
                return string.Format(m_curCulture, "{0:F" + m_maxPrecision + "}", m_kpValue);
            }

            set
            {
                try
                {
                    // The text is parsed with the current culture. On failure the previous numeric
                    // value stays in place.
                    m_kpValue = double.Parse(value, NumberStyles.Float, m_curCulture);
                    m_kp = new Measurement(m_kpValue, m_currentErrorUnit);

                    OnPropertyChanged(() => KpValueString);

                    // Remove KpValueString error from dictionary, this assumption is only fine as there is only one property involved in the view.
                    RemoveError("KpValue");
                    Validate();
                }
                catch (Exception)
                {
                    // The error key is recorded before rethrowing so that both commands become
                    // disabled until a valid value is entered.
                    AddError("KpValue");
                    Validate();
                    throw;
                }
            }
        }

        public string OutputFileName { get; set; }

        /// <summary>
        /// Gets the print command
        /// </summary>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets or sets the target positions to be used to select origin position.
        /// </summary>
        /// <value>The view list.</value>
        public ListCollectionView TargetPositions
        {
            get { return m_targetPositions; }

            set { m_targetPositions = value; }
        }

        /// <summary>
        /// Gets or sets the template analysis.
        /// </summary>
        /// <value>The template analysis.</value>
        public TemplateAnalysisService TemplateAnalysis
        {
            get { return m_templateAnalysis; }

            set { m_templateAnalysis = value; }
        }

        /// <summary>
        /// Gets or sets the template origin position.
        /// </summary>
        /// <value>The template origin position.</value>
        public int TemplateOriginPosition
        {
            get { return m_templateOriginPosition; }

            set { m_templateOriginPosition = value; }
        }

        /// <summary>
        /// Gets the analysis Notes
        /// </summary>
        public string TestNotesValue
        {
            get { return m_testNotesValue; }
        }

        /// <summary>
        /// The name of the view.
        /// </summary>
        public string ViewName
        {
            get { return m_stringService.GetString("TemplateAnalysis"); }
        }

        /// <summary>
        /// Gets the print preview command
        /// </summary>
        public ICommand ViewPdfCommand { get; private set; }

        /// <summary>
        /// The rank in order on the tab bar (where the lowest number is the leftmost tab).
        /// </summary>
        public int ViewRank
        {
            // A rank of 1 places this tab near the left of the tab bar.
            get { return 1; }
        }

        /// <summary>
        /// Gets or sets the worst case command.
        /// </summary>
        /// <value>
        /// The worst case command.
        /// </value>
        public DelegateCommand WorstCaseCommand
        {
            get { return m_worstCaseCommand; }

            set { m_worstCaseCommand = value; }
        }

        public bool WorstPositionFound { get; set; }

        #endregion PUBLIC PROPERTIES


        /// <summary>
        /// Prepare the print model and print or show print preview.
        /// </summary>
        /// <param name="path">Where to store the output.</param>
        public void Print(string path)
        {
            //Printing freezes if no Test Document content
            if (m_testDoc.TestDoc.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("ErrorViewTest"));
            }

            //Prepare graph for printing
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);

            // The graph is switched to print style only for the PNG export and switched back right
            // after, so the on-screen graph keeps its normal look.
            PngExporter.Export(GraphModel.GraphData, path + @"\VDI2617_Template.png", 1100, 480, OxyColors.White, 96);
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_testDoc.TestDoc);

            string intermediateXmlFile = path + "\\VDI2617_Template_Print.xml";
            string xslt = "VDI6217_TemplatePlot.xslt";
            string finalOutput = path + "\\VDI2617_Template_Print.html";

            // A non-empty OutputFileName replaces the default HTML path, but the intermediate XML
            // and PNG still go to the given folder.
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                finalOutput = OutputFileName;
            }

            var printDocument = new PrintDocument<TemplatePrintModel>(xslt, intermediateXmlFile, finalOutput);
            var machine = m_testDoc.TestDoc.AxesUnderTest.Machine;
            ChannelInfo channel = m_channel;
            string axisName = m_testDoc.TestDoc.AxesUnderTest.Name;
            string characteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);

            var templatePrintModel = new TemplatePrintModel
                                         {
                                             AnalysisName =  m_templateAnalysis.Name + " - " + m_templateAnalysis.Year,
                                             TestNotes = TestNotesValue,
                                             CommentExistence = !string.IsNullOrWhiteSpace(TestNotesValue),
                                             MachineName =  machine.Name,
                                             SerialNumber = machine.SerialNumber,
                                             TestDateValue = m_testDoc.TestDoc.Date,
                                             AxisName = axisName,
                                             CharacteristicName = characteristicName,
                                             AnalysisUnit = m_currentErrorUnit.Symbol,
                                             CompanyLogo = SettingsManager.Instance.LogoPath,
                                             Title = m_testDoc.TestDoc.Method.Title,
                                             StyleSheetPath = SettingsManager.Instance.PrintStylePath
                                         };

            // Create print model ready to do the print
            PopulateTestEquipment(templatePrintModel);

            string orientation = "unidir";
            if (m_testDoc.TestDoc.Method.TargetInfo != null)
            {
                if (m_testDoc.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    orientation = "bidir";
                }

                templatePrintModel.RunInfo = m_testDoc.TestDoc.Method.TargetInfo.NumberOfRuns + " "
                                    + m_testDoc.TestDoc.Method.TargetInfo.RunSequenceKind
                                    + " " + orientation;
                templatePrintModel.Targets = m_testDoc.TestDoc.Method.TargetInfo.NumberOfTargets + " "
                                    + m_testDoc.TestDoc.Method.TargetInfo.TargetSequenceKind;
            }

            // Put the logo into the print model
            string applicationPath = AssemblyInformationProvider.GetApplicationPath();
            templatePrintModel.LogoPath = applicationPath + "\\logo.gif";

            AddAnalysisFeatures(templatePrintModel);

            printDocument.Header = new PrintDocumentHeader
            {
                Title = m_templateAnalysis.Name + " - " + m_templateAnalysis.Year + ":" + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_testDoc.TestDoc.Name + "   " + m_testDoc.TestDoc.Method.Title,
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " +
                         m_testDoc.TestDoc.Result.Operator,
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_testDoc.TestDoc.Channels[m_channelName].DisplayName)
            };

            // Create the document and print it.
            printDocument.CreateHtml(templatePrintModel, PrintLayout.Portrait);
            // An empty marker file is written next to the output after the HTML is created.
            File.Create(path + "\\Landscape.txt").Dispose();
        }

        /// <summary>
        /// Call dispose function.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose of resources.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                PrintCommand = null;
                ViewPdfCommand = null;

                // Un-listen for changes in settings
                m_eventAggregator.GetEvent<Infrastructure.Library.Events.SettingsChangedEvent>().Unsubscribe(m_subToken);
            }
        }

        /// <summary>
        /// Add additional characteristics to the PrintModel feature sets
        /// </summary>
        /// <param name="printModel">The TemplatePrintModel</param>
        private void AddAnalysisFeatures(TemplatePrintModel printModel)
        {
            List<FormattedReading> analysisFeaturesSet1 = new List<FormattedReading>();
            List<FormattedReading> analysisFeaturesSet2 = new List<FormattedReading>();

            // This assumes an analysis has filled the table. A null list would throw here.
            foreach (NameValuePair nameValuePair in m_characteristicValues)
            {
                analysisFeaturesSet2.Add(new FormattedReading()
                {
                    Name = nameValuePair.Name,
                    FormattedValue = nameValuePair.Value,
                });
            }

            // Set 1 holds the user-entered parameters, with the origin shown 1-based. Set 2 copies
            // the analysis table as currently shown, including any worst-position row.
            analysisFeaturesSet1.Add(new FormattedReading()
            {
                Name = m_stringService.GetSettingsCultureString("UI_Targets_Label"),
                FormattedValue = (m_templateOriginPosition + 1).ToString(CultureInfo.InvariantCulture),
            });

            analysisFeaturesSet1.Add(new FormattedReading()
            {
                Name = m_stringService.GetSettingsCultureString("UI_Ap_Label"),
                FormattedValue = ApValueString,
            });

            analysisFeaturesSet1.Add(new FormattedReading()
            {
                Name = m_stringService.GetSettingsCultureString("UI_Kp_Label"),
                FormattedValue = KpValueString,
            });
            analysisFeaturesSet1.Add(new FormattedReading()
            {
                Name = m_stringService.GetSettingsCultureString("UI_Bp_Label"),
                FormattedValue = BpValueString,
            });

            printModel.AnalysisFeaturesSet1 = analysisFeaturesSet1;
            printModel.AnalysisFeaturesSet2 = analysisFeaturesSet2;
        }

        /// <summary>
        /// Adds the key to the validation error collection dictionary.
        /// </summary>
        /// <param name="key">The key.</param>
        private void AddError(string key)
        {
            // Adding the same key again does nothing, so a repeated parse failure leaves a single
            // entry.
            if (!m_validationErrors.ContainsKey(key))
            {
                m_validationErrors.Add(key, true);
            }
        }

        /// <summary>
        /// Removes then adds the worst mean out position to characteristics.
        /// </summary>
        private void AddWorstPosToCharacteristics()
        {
            // Nothing happens until an analysis has filled the table.
            if (m_characteristicValues != null)
            {
                ArrayList tempList = new ArrayList();

                foreach (NameValuePair item in m_characteristicValues)
                {
                    // Any earlier worst-position entry is dropped so repeated searches do not add
                    // duplicate rows.
                    if (item.Name != m_stringService.GetSettingsCultureString("WorstMeanOutPosition"))
                    {
                        var nameValuePair = new NameValuePair();

                        nameValuePair.Name = item.Name;
                        nameValuePair.Value = item.Value;

                        tempList.Add(nameValuePair);
                    }
                }

                m_characteristicValues = null;

                var worstOutMean = new NameValuePair { Name = m_stringService.GetSettingsCultureString("WorstMeanOutPosition"), Value = m_templateAnalysis.WorstPosition.ToString(m_curCulture) };
                tempList.Add(worstOutMean);
                // A new list instance is assigned so the binding sees a changed reference and
                // refreshes.
                m_characteristicValues = tempList;
                OnPropertyChanged(() => CharacteristicValues);
            }
        }

        /// <summary>
        /// User clicked on analyse command. Run analysis on background thread.
        /// </summary>
        private void Analyse()
        {
            // The worst-position search is disabled while this runs because it works on the
            // analysis object that DoWork replaces.
            AnalysisCompleted = false;

            // Create background worker to do time consuming code in background, in this case, that is the loading of the test doc
            var bgWorker = new BackgroundWorker();

            string statusString = string.Empty;

            bgWorker.DoWork += BgWorker_DoWork;
            bgWorker.RunWorkerCompleted += BackgroundWorker_RunWorkerCompleted;

            statusString = string.Format(CultureInfo.InvariantCulture, m_stringService.GetSettingsCultureString("LoadingATest"), m_moduleName);

            m_loadingProgressViewModel = new ProgressViewModel { RequestViewClose = false, Status = statusString };

            m_busyWindow = m_container.Resolve<IProgressView>("ProgressWindow");
            m_busyWindow.DataContext = m_loadingProgressViewModel;

            m_canFindWorstPos = false;
            m_worstCaseCommand.RaiseCanExecuteChanged();
            // The worker is started before the modal dialog because ShowDialog blocks here. The
            // completion handler closes the dialog through RequestViewClose.
            bgWorker.RunWorkerAsync();

            m_modalDialogService.ShowDialog(m_busyWindow, true, null);
        }

        /// <summary>
        /// Updates ProgressBar and StatusString after that background tasks has been completed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="RunWorkerCompletedEventArgs" /> instance containing the event data.</param>
        private void BackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // This handler runs after DoWork, so m_templateAnalysis holds the fresh results used
            // by the table and graph below.
            m_loadingProgressViewModel.RequestViewClose = true;
            if (e.Error != null)
            {
                ExceptionDispatchInfo.Capture(e.Error).Throw();
            }

            // PopulateCharacteristicValues builds a new list without the worst-position entry, so
            // that entry only reappears after another search.
            PopulateCharacteristicValues();
            PlotGraph();

            m_canFindWorstPos = true;
            m_worstCaseCommand.RaiseCanExecuteChanged();

            AnalysisCompleted = true;
        }

        /// <summary>
        /// Does the work to perform user analyse
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="DoWorkEventArgs" /> instance containing the event data.</param>
        private void BgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // A new service is built on each run from the current factor values and units. Any
            // earlier worst-position result is therefore discarded with the old instance.
            m_templateAnalysis = new TemplateAnalysisService
            {
                TargetUnit = m_targetUnit,
                MeasurementUnit = m_currentErrorUnit,
                Ap = m_apValue,
                Kp = m_kpValue,
                Bp = m_bpValue,
                OriginPosition = m_templateOriginPosition,
            };

            m_templateAnalysis.Analyse(m_testDoc, m_channelName);
        }

        /// <summary>
        /// Returns a value indicating whether an analysis can be done.
        /// </summary>
        /// <returns>true if analysis can be performed, false otherwise.</returns>
        private bool CanAnalyse()
        {
            // Analysis is blocked while a worst-position search runs, while any factor text failed
            // to parse, or while no origin target is selected.
            if (!m_canAnalyse || m_validationErrors.Count > 0 || m_templateOriginPosition < 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns a value indicating whether you can find a worst case.
        /// </summary>
        /// <returns>true if find worst case is possible, false otherwise.</returns>
        private bool CanFindWorstCase()
        {
            // The same rules as CanAnalyse apply, with its own flag that is cleared during both
            // kinds of background work.
            if (!m_canFindWorstPos || m_validationErrors.Count > 0 || m_templateOriginPosition < 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Find worst case position either for unidirectional and bidirectional charts.
        /// </summary>
        private void FindWorstCasePos()
        {
            // This search works on the existing m_templateAnalysis. If no analysis exists, DoWork
            // does nothing and the completion handler still reports success.
            WorstPositionFound = false;

            // Create background worker to do time consuming code in background, in this case, that is the loading of the test doc
            var bgWorker = new BackgroundWorker();

            string statusString = string.Empty;

            bgWorker.DoWork += WorstCaseBgWorker_DoWork;
            bgWorker.RunWorkerCompleted += WorstCaseBgWorker_RunWorkerCompleted;

            statusString = string.Format(CultureInfo.InvariantCulture, m_stringService.GetSettingsCultureString("LoadingATest"), m_moduleName);

            m_loadingProgressViewModel = new ProgressViewModel { RequestViewClose = false, Status = statusString };

            m_busyWindow = m_container.Resolve<IProgressView>("ProgressWindow");
            m_busyWindow.DataContext = m_loadingProgressViewModel;
            bgWorker.RunWorkerAsync();

            // Both commands stay disabled until the worst-case completion handler restores them.
            m_canAnalyse = false;
            m_canFindWorstPos = false;
            m_analyseCommand.RaiseCanExecuteChanged();
            m_worstCaseCommand.RaiseCanExecuteChanged();

            m_modalDialogService.ShowDialog(m_busyWindow, true, null);
        }

        /// <summary>
        /// Called when settings are changed, need to update the tables and graphs with new units.
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload evt)
        {
            if (m_testDoc != null)
            {
                // The settings key is matched by substring, so any key containing "Units" or
                // "Locale" triggers this.
                if (evt.SettingsKey.Contains("Units") || evt.SettingsKey.Contains("Locale"))
                {
                    // The culture is refreshed before ApplyUnitSettings because that method
                    // formats and re-parses values with it. A full re-analysis follows, since
                    // units change every plotted value.
                    m_curCulture = SettingsManager.Instance.GetCurrentCulture();
                    ApplyUnitSettings();
                    Analyse();
                }
            }
        }

        /// <summary>
        /// Plots the template graph.
        /// </summary>
        private void PlotGraph()
        {
            // Instantiate the graph view model.
            GraphModel = new GraphControlViewModel(m_curCulture, m_eventAggregator);

            // Add the axis objects
            GraphModel.AddXAxis(m_stringService.GetSettingsCultureString("AxisPosition"), m_targetUnit.Symbol, "X", AxisPosition.Bottom, true);
            // The graph's axes are built in the target and error units selected by
            // ApplyUnitSettings, so unit changes require a full replot.
            GraphModel.AddYAxis(m_stringService.GetSettingsCultureString("Error"), m_currentErrorUnit.Symbol, "Y", AxisPosition.Left, true);

            int numTargets = m_testDoc.TestDoc.Method.TargetInfo.NumberOfTargets;
            List<double> targetPositions = new List<double>();

            // Collect the target positions for the template line series.
            for (int pos = 0; pos < numTargets; pos++)
            {
                // The X positions for the band come from the first run's nominal targets, so at
                // least one run must exist. Each run's own points use that run's nominal targets
                // instead.
                Measurement targetPos = m_testDoc.TestDoc.Result.Runs[0].NominalTargets[pos];

                targetPos = targetPos.ToUnit(m_targetUnit);

                var pointValue = targetPos.Quantity;
                targetPositions.Add(pointValue);
            }

            // Create a graph units object.
            GraphUnitSpecs unitSpecs = new GraphUnitSpecs(m_targetUnit.Symbol, m_targetRes, m_currentErrorUnit.Symbol, m_errorRes);

            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_testDoc.TestDoc);

            // The band has to be computed before the area series below reads the upper and lower
            // lines.
            SetTemplateBoundaries();

            var templateSeries = GraphFactory.CreateAreaSeries(m_stringService.GetSettingsCultureString("LblTemplate"), OxyColors.Red, OxyColors.Red, "X", m_stringService.GetSettingsCultureString("LblTemplate"), unitSpecs, (byte)20, "AxisPosition");
            templateSeries.Color = OxyColor.FromAColor(20, OxyColors.Gray);

            for (int pos = 0; pos < numTargets; pos++)
            {
                templateSeries.Points.Add(new DataPoint(targetPositions[pos], m_templateUpperLine[pos].Quantity));
                templateSeries.Points2.Add(new DataPoint(targetPositions[pos], m_templateLowerLine[pos].Quantity));
            }

            GraphModel.AddSeries(templateSeries);

            unitSpecs = this.AddSeriesToGraphModelForRuns(numTargets, unitSpecs);

            GraphModel.UpdateGraph(true);

            OnPropertyChanged("GraphModel");
        }

        /// <summary>
        /// Add series for all the runs
        /// </summary>
        /// <param name="numTargets">number of targets kept</param>
        /// <param name="unitSpecs">the units specification applied to the graph.</param>
        /// <returns>returns an altered unit spec based on the adding of the series</returns>
        private GraphUnitSpecs AddSeriesToGraphModelForRuns(int numTargets, GraphUnitSpecs unitSpecs)
        {
            //VDI2617, although specifying that every target needs 5 measurements, VDI2617 5.3 Measurements, states that if Kp*MPE is exceeded measurements can stop at 3 (Unidirectional).

            //Plot the data lines.
            int colour = 0;

            foreach (ITestRun run in m_testDoc.TestDoc.Result.Runs)
            {
                String seriesTitleString = run.ToString();

                // run.ToString() must split on spaces into at least three parts. Parts 1 and 2 are
                // reused after the localised "runs" label, and fewer parts throws
                // IndexOutOfRangeException.
                string[] splitLabel = seriesTitleString.Split(' ');
                seriesTitleString = m_stringService.GetSettingsCultureString("LblRuns") + " " + splitLabel[1] + " " + splitLabel[2];

                MarkerType shapetoUse = MarkerType.Square;
                if (run.ApproachDirection == ApproachDirectionKind.Forward)
                {
                    shapetoUse = MarkerType.Circle;
                }

                Collection<ScatterPoint> dataPointsInPosition = new Collection<ScatterPoint>();
                Collection<ScatterPoint> dataPointsOutPosition = new Collection<ScatterPoint>();

                for (int pos = 0; pos < numTargets; pos++)
                {
                    // X Axis
                    Measurement targetPos = run.NominalTargets[pos];
                    targetPos = targetPos.ToUnit(m_targetUnit);
                    var pointValueX = targetPos.Quantity;

                    // Y Axis - The actual measurements
                    Measurement reading = run.ChannelMeasurements[m_channelName][pos].Value.ValueOf;
                    reading = reading.ToUnit(m_currentErrorUnit);

                    // The dots are value at the error multiplied by a devsigfactor, don't ask, VDI has some weird rules that can sometimes lead to a massively inverted graph.
                    var pointValueY = reading.Quantity * m_devSigFactor;

                    // Put out positions in the appropriate series
                    if (m_templateAnalysis.OutPositionStatuses != null && m_templateAnalysis.OutPositionStatuses.Count > 0)
                    {
                        // Statuses are keyed by run.ToString() and indexed by target. Every run's
                        // key must therefore be present, with at least numTargets flags.
                        if (m_templateAnalysis.OutPositionStatuses[run.ToString()][pos])
                        {
                            dataPointsOutPosition.Add(new ScatterPoint(pointValueX, pointValueY));
                        }
                        else
                        {
                            dataPointsInPosition.Add(new ScatterPoint(pointValueX, pointValueY));
                        }
                    }
                }

                // Both series for a run share its palette colour and marker shape. Out-of-band
                // points are drawn hollow (transparent fill) so they stand apart from in-band
                // points.
                LonsbroughScatterSeries inPosSeries = new LonsbroughScatterSeries(seriesTitleString, unitSpecs)
                {
                    MarkerSize = 3,
                    MarkerStroke = BrushPalette.OxyColourPalette[run.Number],
                    MarkerFill = BrushPalette.OxyColourPalette[run.Number],
                    MarkerType = shapetoUse,
                };

                LonsbroughScatterSeries outPosSeries = new LonsbroughScatterSeries(seriesTitleString + " > " + m_stringService.GetString("LblTemplate"), unitSpecs)
                {
                    MarkerSize = 3,
                    MarkerStroke = BrushPalette.OxyColourPalette[run.Number],
                    MarkerFill = OxyColors.Transparent,
                    MarkerType = shapetoUse,
                };
                inPosSeries.Points.AddRange(dataPointsInPosition);
                outPosSeries.Points.AddRange(dataPointsOutPosition);

                // Add series to the graph
                if (dataPointsOutPosition.Count > 0)
                {
                    GraphModel.AddSeries(outPosSeries);
                }

                if (dataPointsInPosition.Count > 0)
                {
                    GraphModel.AddSeries(inPosSeries);
                }

                colour++;
            }

            return unitSpecs;
        }

        /// <summary>
        /// Populate characteristic values to be displayed in the data table.
        /// </summary>
        private void PopulateCharacteristicValues()
        {
            OnPropertyChanged(() => DataColumnHeaderName);
            OnPropertyChanged(() => FeatureHeading);

            m_characteristicValues = new ArrayList();
            // The origin is stored zero-based and shown 1-based, so index 0 appears as "1".
            var origPos = new NameValuePair { Name = m_stringService.GetSettingsCultureString("UI_Targets_Label"), Value = (m_templateAnalysis.OriginPosition + 1).ToString(CultureInfo.InvariantCulture) };
            m_characteristicValues.Add(origPos);

            var outRef = new NameValuePair() { Name = m_stringService.GetSettingsCultureString("OutAtRefPosition"), Value = m_templateAnalysis.PercentageOutAtRefPosition.ToString("0.00", m_curCulture) };
            m_characteristicValues.Add(outRef);

            var worstOut = new NameValuePair() { Name = m_stringService.GetSettingsCultureString("WorstOut"), Value = m_templateAnalysis.PercentageOutAtWorstPosition.ToString("0.00", m_curCulture) };
            m_characteristicValues.Add(worstOut);

            var bestOut = new NameValuePair() { Name = m_stringService.GetSettingsCultureString("BestOut"), Value = m_templateAnalysis.PercentageBestOut.ToString("0.00", m_curCulture) };
            m_characteristicValues.Add(bestOut);

            var meanOut = new NameValuePair() { Name = m_stringService.GetSettingsCultureString("MeanOut"), Value = m_templateAnalysis.PercentageMeanOut.ToString("0.00", m_curCulture) };
            m_characteristicValues.Add(meanOut);

            OnPropertyChanged(() => CharacteristicValues);
        }

        /// <summary>
        /// Populates the targets the analysis can be performed with.
        /// </summary>
        private void PopulateTargetsList()
        {
            m_targetNumbers = new List<int>();
            for (int i = 0; i < m_numberOfTargets; i++)
            {
                m_targetNumbers.Add(i + 1);
            }

            m_targetPositions = new ListCollectionView(m_targetNumbers.ToList());

            // The list shows 1-based target numbers, but the origin is taken from the view's
            // zero-based current position, not from the number itself.
            m_targetPositions.CurrentChanged += TargetPositions_CurrentChanged;

            OnPropertyChanged(() => TargetPositions);
        }

        /// <summary>
        /// Populate the test equipment for the printModel
        /// </summary>
        /// <param name="printModel">the TemplatePrintModel for printing</param>
        private void PopulateTestEquipment(TemplatePrintModel printModel)
        {
            foreach (EquipmentItem eqp in m_testDoc.TestDoc.Result.Equipment)
            {
                // Add name/value pairs to the print result.
                var testEquipment = new TestEquipmentPrintItem();

                testEquipment.SerialNumber = eqp.DeviceInfo.SerialNumber;
                testEquipment.Model = m_stringService.TryGetLocalisedString(eqp.DeviceInfo.Model);

                // The calibration date is only set when calibration details exist. Otherwise it is
                // left at its default.
                if (eqp.HasCalibrationDetails)
                {
                    testEquipment.CalibrationDateValue = eqp.CalibrationInfo.CalibrationDate;
                }

                printModel.TestEquipment.Add(testEquipment);
            }
        }

        /// <summary>
        /// Print or print preview depending on the boolean previewOnly.
        /// </summary>
        /// <param name="previewOnly">If true only show a print preview, if false directly print.</param>
        private void PrintDoc(bool previewOnly = false)
        {
            //Printing freezes if no Test Document content
            if (m_testDoc.TestDoc.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(m_stringService.GetString("NullTestDocumentMessage"));
            }

            //Prepare graph for printing
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);

            // The PNG goes to the temp folder for the print stylesheet. The graph style is
            // restored right after.
            PngExporter.Export(GraphModel.GraphData, Path.GetTempPath() + "VDI2617_Template.png", 1100, 480, OxyColors.White, 96);
            GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);

            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(m_testDoc.TestDoc);

            string intermediateXmlFile = Path.GetTempPath() + @"\VDI2617_Template_Print.xml";
            string xslt = "VDI6217_TemplatePlot.xslt";
            string finalOutput = Path.GetTempPath() + @"\VDI2617_Template_Print.html";

            if (!string.IsNullOrEmpty(OutputFileName))
            {
                finalOutput = OutputFileName;
            }

            var printDocument = new PrintDocument<TemplatePrintModel>(xslt, intermediateXmlFile, finalOutput);
            var machine = m_testDoc.TestDoc.AxesUnderTest.Machine;
            ChannelInfo channel = m_channel;
            string axisName = m_testDoc.TestDoc.AxesUnderTest.Name;
            string characteristicName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(channel.DisplayName);

            var templatePrintModel = new TemplatePrintModel
            {
                AnalysisName = m_templateAnalysis.Name + " - " + m_templateAnalysis.Year,
                TestNotes = TestNotesValue,
                CommentExistence = !string.IsNullOrWhiteSpace(TestNotesValue),
                MachineName = machine.Name,
                SerialNumber = machine.SerialNumber,
                TestDateValue = m_testDoc.TestDoc.Date,
                AxisName = axisName,
                CharacteristicName = characteristicName,
                AnalysisUnit = m_currentErrorUnit.Symbol,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                Title = m_testDoc.TestDoc.Method.Title,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath
            };

            // Create print model ready to do the print
            PopulateTestEquipment(templatePrintModel);

            string orientation = "unidir";
            if (m_testDoc.TestDoc.Method.TargetInfo != null)
            {
                if (m_testDoc.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    orientation = "bidir";
                }

                templatePrintModel.RunInfo = m_testDoc.TestDoc.Method.TargetInfo.NumberOfRuns + " "
                                    + m_testDoc.TestDoc.Method.TargetInfo.RunSequenceKind
                                    + " " + orientation;
                templatePrintModel.Targets = m_testDoc.TestDoc.Method.TargetInfo.NumberOfTargets + " "
                                    + m_testDoc.TestDoc.Method.TargetInfo.TargetSequenceKind;
            }

            // Put the logo into the print model
            string applicationPath = AssemblyInformationProvider.GetApplicationPath();
            templatePrintModel.LogoPath = applicationPath + "\\logo.gif";

            AddAnalysisFeatures(templatePrintModel);

            printDocument.Header = new PrintDocumentHeader
            {
                Title = m_templateAnalysis.Name + " - " + m_templateAnalysis.Year + ":" + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_channel.DisplayName),
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_testDoc.TestDoc.Name + "   " + m_testDoc.TestDoc.Method.Title,
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " +
                         m_testDoc.TestDoc.Result.Operator,
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_testDoc.TestDoc.Channels[m_channelName].DisplayName)
            };

            // Create the document and print it.
            if (previewOnly)
            {
                printDocument.ViewPdf(templatePrintModel, PrintLayout.Portrait);
            }
            else
            {
                printDocument.Print(templatePrintModel, PrintLayout.Portrait);
            }
        }

        /// <summary>
        /// Handles the Click event of the print command.
        /// </summary>
        private void PrintHandler()
        {
            PrintDoc();
        }

        /// <summary>
        /// Handles the Click event of the print preview command.
        /// </summary>
        private void PrintPreviewHandler()
        {
            PrintDoc(true);
        }

        /// <summary>
        /// Removes the specified key from the validation error collection dictionary.
        /// </summary>
        /// <param name="key">The key.</param>
        private void RemoveError(string key)
        {
            // Removing a key that is not present does nothing.
            if (m_validationErrors.ContainsKey(key))
            {
                m_validationErrors.Remove(key);
            }
        }

        /// <summary>
        /// Prepares the template boundaries for use in the graph.
        /// </summary>
        private void SetTemplateBoundaries()
        {
            // Builds the tolerance band drawn on the graph. At each target, the half-width is
            // (distance from the origin target × Kp) + Ap/2, capped at Bp − Ap/2. The band is then
            // centred on TemplateCenter. For example, with Ap = 2.5, Kp = 0.005 and Bp = 5, a
            // target 100 units from the origin gets a half-width of 0.5 + 1.25 = 1.75. The cap is
            // 5 − 1.25 = 3.75, which is first reached at a distance of (3.75 − 1.25) / 0.005 =
            // 500.
            double centerLine = (double)m_templateAnalysis.TemplateCenter;
            List<double> tempUpper = new List<double>();
            List<double> tempLower = new List<double>();

            //Get the originPosition
            var orignIndex = m_templateAnalysis.OriginPosition;
            Measurement origin;
            double testParam;

            // OriginPosition is a zero-based index into Targets, so it must lie between 0 and
            // Targets.Count − 1 or this indexer throws.
            Measurement targetPosChan = m_testDoc.TestDoc.Method.TargetInfo.Targets[orignIndex];
            origin = targetPosChan.ToUnit(m_targetUnit);

            //5.4
            testParam = m_bpValue - (m_apValue / 2);

            for (int i = 0; i < m_testDoc.TestDoc.Method.TargetInfo.Targets.Count; i++)
            {
                targetPosChan = m_testDoc.TestDoc.Method.TargetInfo.Targets[i];

                //5.3
                targetPosChan = targetPosChan.ToUnit(m_targetUnit);
                // The distance is taken in the target unit, while Kp and Ap are held in the
                // current error unit. Each target adds one entry, so the upper and lower lists
                // stay index-aligned with Targets.
                var distance = Math.Abs(targetPosChan.Quantity - origin.Quantity);

                var templateVariableVal = (distance * m_kpValue) + (m_apValue / 2);

                //Lock at Bp
                if (templateVariableVal > testParam)
                {
                    templateVariableVal = testParam;
                }

                var templateMax = centerLine + templateVariableVal;
                var templateMin = centerLine - templateVariableVal;

                tempUpper.Add(templateMax);
                tempLower.Add(templateMin);
            }

            // PlotGraph reads these two collections by target index. They must therefore hold at
            // least NumberOfTargets entries.
            m_templateUpperLine = new MeasurementCollection(tempUpper, m_currentErrorUnit);
            m_templateLowerLine = new MeasurementCollection(tempLower, m_currentErrorUnit);
        }

        #region INIT TEMPLATE PARAMETERS

        /// <summary>
        /// Initialises the template factors.
        /// </summary>
        private void InitialiseTemplateFactors()
        {
            // Create measurements from units, only to convert to decided units later
            m_ap = new Measurement(m_apValue, m_originalErrorUnit, m_maxPrecision);
            // Precision 6 matches m_maxPrecision, the number of decimals used for the factor text.
            m_kp = new Measurement(m_kpValue, m_originalErrorUnit, m_maxPrecision);
            m_bp = new Measurement(m_bpValue, m_originalErrorUnit, m_maxPrecision);
        }

        private void ApplyUnitSettings()
        {
            m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(m_testDoc.TestDoc, out m_targetRes);
            m_currentErrorUnit = SettingsManager.Instance.GetMeasurementUnit(m_testDoc.TestDoc.Channels[m_channelName], out m_errorRes);

            // Each factor is converted to the current error unit, then written back through its
            // string setter. The setter parses the text again with m_curCulture, so the culture
            // has to match the one used to format the text.
            m_ap = m_ap.ToUnit(m_currentErrorUnit);
            ApValueString = m_ap.Quantity.ToString(m_curCulture);

            m_kp = m_kp.ToUnit(m_currentErrorUnit);
            KpValueString = m_kp.Quantity.ToString(m_curCulture);

            m_bp = m_bp.ToUnit(m_currentErrorUnit);
            BpValueString = m_bp.Quantity.ToString(m_curCulture);
        }

        /// <summary>
        /// Event handler for changes to the selected target position.
        /// </summary>
        /// <param name="sender">Collection view</param>
        /// <param name="e">event param</param>
        private void TargetPositions_CurrentChanged(object sender, EventArgs e)
        {
            // CurrentPosition is zero-based and is −1 when nothing is selected. CanAnalyse treats
            // a negative value as "cannot analyse".
            m_templateOriginPosition = (sender as ListCollectionView).CurrentPosition;
            m_analyseCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Sends validate command to the model.
        /// </summary>
        private void Validate()
        {
            // These null checks matter because the setters can run before the commands are
            // created.
            if (m_analyseCommand != null)
            {
                m_analyseCommand.RaiseCanExecuteChanged();
            }
            if (m_worstCaseCommand != null)
            {
                m_worstCaseCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Worst case bg worker do work.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="DoWorkEventArgs" /> instance containing the event data.</param>
        private void WorstCaseBgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            if (m_templateAnalysis != null)
            {
                // This runs only when an analysis exists. It relies on the state left by the last
                // Analyse call.
                m_templateAnalysis.FindWorstCaseOriginPosition();
            }
        }

        /// <summary>
        /// Worst case bg worker completed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="RunWorkerCompletedEventArgs" /> instance containing the event data.</param>
        private void WorstCaseBgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            m_loadingProgressViewModel.RequestViewClose = true;
            if (e.Error == null)
            {
                AddWorstPosToCharacteristics();
            }

            // These flags are restored after AddWorstPosToCharacteristics so the commands are
            // re-enabled only once the table is updated.
            m_canAnalyse = true;
            m_canFindWorstPos = true;
            m_worstCaseCommand.RaiseCanExecuteChanged();
            m_analyseCommand.RaiseCanExecuteChanged();

            if (e.Error != null)
            {
                ExceptionDispatchInfo.Capture(e.Error).Throw();
            }

            WorstPositionFound = true;
        }

        #endregion INIT TEMPLATE PARAMETERS
    }
}
