namespace Meltazo.Calibration.Valrevia.Iso230.Part6.ViewModels
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Windows.Data;
    using System.Windows.Input;
    using Iso230.Part2.ViewModels;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.Mvvm;
    using Microsoft.Practices.Prism.PubSubEvents;
    using OxyPlot;
    using OxyPlot.Axes;
    using OxyPlot.Series;
    using OxyPlot.Wpf;
    using Printing;
    using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;
    using Meltazo.Calibration.Valrevia.Iso230.Part6.Analysis;
    using Meltazo.Calibration.Valrevia.Iso230.Part6.Printing;
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using Meltazo.Calibration.UnitService.Interface;

    /// <summary>
    /// This is the view Model that Analysis the Tests and display
    /// the summary visually .
    /// </summary>
    [SuppressMessage(
        "StyleCop.CSharp.MaintainabilityRules",
        "SA1401:FieldsMustBePrivate",
        Justification = "Reviewed.")]
    public class AnalysisViewModel : BindableBase, IViewModel, IDisposable
    {
        /// <summary>
        /// Min runs required by the standard
        /// </summary>
        private const int MinReqRuns = 5;

        /// <summary>
        /// Min targets required by the standard
        /// </summary>
        private const int MinReqTargets = 5;

        /// <summary>
        /// Contains the list of the Diagonal names written to display in the Graph
        /// </summary>
        private List<string> m_diagonal = new List<string>();

        /// <summary>
        /// Eventaggregator instance
        /// </summary>
        private readonly IEventAggregator m_eventAggregator;

        /// <summary>
        /// Instance of String Service
        /// </summary>
        private readonly IStringService m_stringService;

        /// <summary>
        /// Test repo.
        /// </summary>
        private readonly ITestRepository m_testRepo;

        /// <summary>
        /// The unit service.
        /// </summary>
        private readonly IUnitService m_unitService;

        /// <summary>
        /// Command attached to the AnalysisButton.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private DelegateCommand m_analyseCommand;

        /// <summary>
        /// Holds the Analysis File Name entered in the textBox
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private string m_analysisName;

        /// <summary>
        /// List containing all the dissimilar diagonal analyseResults
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private List<AnalysisService> m_analysisServices;

        /// <summary>
        /// Holds the Axis Localised Label.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private string m_axisPositionLbl;

        /// <summary>
        /// Check if the reports can be rendered
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private bool m_canGenerateReport;

        /// <summary>
        /// Holds the Channel Info for the loaded test
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private ChannelInfo m_channel;

        /// <summary>
        /// Holds the Channel Unit.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private IUnit m_channelUnit;

        /// <summary>
        /// Holds the current culture.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private CultureInfo m_curCulture;

        /// <summary>
        /// Holds Path of single Loaded Test
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private string m_currentFileName;

        /// <summary>
        /// List of the Diagonal Tests those are loaded for the Analysis
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private List<DiagonalTestInfo> m_diagonalTests;

        /// <summary>
        /// Error label.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private string m_errorLabel;

        /// <summary>
        /// Command attached to the Exit Button.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private DelegateCommand m_exitViewCommand;

        /// <summary>
        /// Instance of FileOpen Service
        /// </summary>
        private readonly IOpenFileDialogService m_fileOpenDialogService;

        /// <summary>
        /// Holds the Forword Localised Label.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private string m_forwordMeanLbl;

        /// <summary>
        /// Holds the Graph Specs
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private GraphUnitSpecs m_graphSpecs;

        /// <summary>
        /// Holds the most recently loaded test info.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private ITest m_lastLoadedTest;

        /// <summary>
        /// Holds the Diagonal Tests which are loaded for Analysis
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private Dictionary<string, string> m_loadedFiles;

        /// <summary>
        /// Holds the Labels
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private string m_loadTestsMessage;

        /// <summary>
        /// Holds the Measured Unit Resolution.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private int m_measResolution;

        /// <summary>
        /// The colour used for graph rendering.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private List<OxyColor> m_oxyCololors;

        /// <summary>
        /// Holds the GraphUnit Control
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private GraphControlViewModel m_plotModel;

        /// <summary>
        /// Reference to the results calculator.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private ResultCalculator m_resultsCalculator;

        /// <summary>
        /// Holds the Reversal Localised Label.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private string m_reverseMeanLbl;

        /// <summary>
        /// Holds the Plot Visibility .
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private string m_showPlot;

        /// <summary>
        /// Holds the Plot Visibility.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private bool m_showPlotView;

        /// <summary>
        /// Update of the language subscriber token.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private SubscriptionToken m_subToken;

        /// <summary>
        /// Holds the Target info for the connecting dissimilar tests
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private TargetInfo m_targetInfoRef;

        /// <summary>
        /// Holds the Target Unit.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private IUnit m_targetUnit;

        /// <summary>
        /// Holds the Target Unit Resolution.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private int m_targResolution;

        /// <summary>
        /// Holds the TestNotes Displayed
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1401:FieldsMustBePrivate",
            Justification = "Reviewed.")]
        private string m_testNotesValue;

        /// <summary>
        /// Holds the test comments added to the notes by the most recent print.
        /// </summary>
        private string m_printedTestComments;

        /// <summary>
        /// Initializes a new instance of the <see cref="AnalysisViewModel"/> class.
        /// </summary>
        /// <param name="testRepo">The test repository.</param>
        /// <param name="unitService">The unit service.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        /// <param name="openFileService">The open file service.</param>
        /// <param name="stringService">The string service.</param>
        public AnalysisViewModel(ITestRepository testRepo, IUnitService unitService, IEventAggregator eventAggregator, IOpenFileDialogService openFileService, IStringService stringService)
        {
            this.MaxDiagonals = 4;
            this.MinDiagonals = 4;
            this.m_fileOpenDialogService = openFileService;
            this.m_unitService = unitService;
            this.m_eventAggregator = eventAggregator;
            this.m_stringService = stringService;

            this.m_canGenerateReport = false;
            this.ShowPlotView = false;
            this.ShowPlot = "Collapsed";

            // The open dialog is restricted to .rtl linear test files.
            this.m_fileOpenDialogService.Filter = "Linear files | *.rtl";
            this.m_exitViewCommand = new DelegateCommand(this.CloseViewHandler);
            this.m_analyseCommand = new DelegateCommand(this.AnalyseHandler, this.CanAnalyse);
            this.PrintCommand = new DelegateCommand(this.PrintHandler, this.CanGeneratePdf);
            this.ViewPdfCommand = new DelegateCommand(this.PrintPreviewHandler, this.CanGeneratePdf);
            this.m_curCulture = SettingsManager.Instance.GetCurrentCulture();
            // The token is kept so that Dispose can unsubscribe.
            this.m_subToken = this.m_eventAggregator.GetEvent<SettingsChangedEvent>().Subscribe(this.SettingsChanged);
            this.m_testRepo = testRepo;
            this.m_loadedFiles = new Dictionary<string, string>();
            this.m_diagonalTests = new List<DiagonalTestInfo>();
        }

        /// <summary>
        /// Event fired when request to close this view.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Usage",
            "CA2214:DoNotCallOverridableMethodsInConstructors",
            Justification = "Reviewed.")]
        public event EventHandler CloseViewRequest;

        /// <summary>
        /// Gets the Analysis command.
        /// This command is defined in XAML view - Analysis button (HomeView.xaml).
        /// </summary>
        /// <value>Attached to the Analysis Button.</value>
        public ICommand AnalysisCommand
        {
            get
            {
                return this.m_analyseCommand;
            }
        }

        /// <summary>
        /// Gets or sets the analysis name.
        /// This property is bound to the model name text box (HomeView.xaml).
        /// </summary>
        /// <value>Binded to the TextBox.</value>
        public string AnalysisName
        {
            get
            {
                return this.m_analysisName;
            }

            set
            {
                this.m_analysisName = value;
                this.OnPropertyChanged(() => this.AnalysisName);
            }
        }

        /// <summary>
        /// Gets or sets the data col header name.
        /// </summary>
        public string DataColHeaderName { get; set; }

        /// <summary>
        /// Gets the exit view command.
        /// This command is defined in the XAML view - Exit button.
        /// </summary>
        /// <value>Attached to the Exit Button</value>
        public ICommand ExitViewCommand
        {
            get
            {
                return this.m_exitViewCommand;
            }
        }

        /// <summary>
        /// Gets the graph model.
        /// This property is bound to the graph view graph model xaml.
        /// </summary>
        /// <value>Binded to the Graph Control</value>
        public GraphControlViewModel GraphModel
        {
            get
            {
                return this.m_plotModel;
            }

            protected set
            {
                this.m_plotModel = value;
                this.OnPropertyChanged(() => this.GraphModel);
            }
        }

        /// <summary>
        /// Gets or sets the load tests message.
        /// </summary>
        public string LoadTestsMessage
        {
            get
            {
                return this.m_loadTestsMessage;
            }

            set
            {
                this.m_loadTestsMessage = value;
                this.OnPropertyChanged(() => this.LoadTestsMessage);
            }
        }

        /// <summary>
        /// Gets or sets the max feature heading.
        /// </summary>
        public string MaxFeatureHeading { get; set; }

        /// <summary>
        /// Gets or sets the List of Max Analysis Features
        /// This Property is bound to the  ListView as ItemsSource
        /// </summary>
        public ICollectionView MaxFeatures { get; set; }

        /// <summary>
        /// Gets or sets the output file name.
        /// </summary>
        public string OutputFileName { get; set; }

        /// <summary>
        /// Gets the print command.
        /// </summary>
        /// <value>Attached to the PDF button.</value>
        public ICommand PrintCommand { get; private set; }

        /// <summary>
        /// Gets or sets the reversal col header.
        /// </summary>
        public string ReversalColHeader { get; set; }

        /// <summary>
        /// Gets a value indicating whether to show plot.
        /// </summary>
        public string ShowPlot
        {
            get
            {
                return this.m_showPlot;
            }

            private set
            {
                this.m_showPlot = value;
                this.OnPropertyChanged(() => this.ShowPlot);
            }
        }

        /// <summary>
        /// Gets a value indicating whether show plot view.
        /// </summary>
        public bool ShowPlotView
        {
            get
            {
                return this.m_showPlotView;
            }

            private set
            {
                this.m_showPlotView = value;
                this.OnPropertyChanged(() => this.ShowPlotView);
            }
        }

        /// <summary>
        /// Gets or sets the sys dev col header.
        /// </summary>
        public string SysDevColHeader { get; set; }

        /// <summary>
        /// Gets or sets the List of Loaded Tests Analysis Features (Dissimilar).
        /// This Property is bound to the Test Information ListView as ItemsSource.
        /// </summary>
        public ListCollectionView TestFeatures { get; set; }

        /// <summary>
        /// Gets or sets the test label.
        /// </summary>
        public string TestLabel { get; set; }

        /// <summary>
        /// Gets or sets the test notes value for print.
        /// </summary>
        /// <value>Test Notes binded to the Print.</value>
        public string TestNotesValue
        {
            get
            {
                return this.m_testNotesValue;
            }

            set
            {
                this.m_testNotesValue = value;
            }
        }

        /// <summary>
        /// Gets the Name  of the view.
        /// </summary>
        public string ViewName
        {
            get { return "Iso230-6:2002"; }
        }

        /// <summary>
        /// Gets the View Pdf command.
        /// </summary>
        /// <value>Attached to the Preview button</value>
        public ICommand ViewPdfCommand { get; private set; }

        /// <summary>
        /// Gets the Rank of the view.
        /// </summary>
        public int ViewRank
        {
            get { return 1; }
        }

        /// <summary>
        /// Gets or sets the label diagonals type.
        /// </summary>
        protected string LabelDiagonalsType { get; set; }

        /// <summary>
        /// Gets or sets the max diagonals.
        /// </summary>
        protected int MaxDiagonals { get; set; }

        /// <summary>
        /// Gets or sets the min diagonals.
        /// </summary>
        protected int MinDiagonals { get; set; }

        /// <summary>
        /// Gets or sets the plane face.
        /// </summary>
        protected string PlaneFace { get; set; }

        /// <summary>
        /// All Dispose Implementations will function exactly the same.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Deleting a loaded Diagonal Test from the ListView
        /// </summary>
        /// <param name="diagonalTest">The diagonal test.</param>
        /// <param name="newFileName">New name of the file.</param>
        /// <exception cref="ArgumentException"> Throws argument exception when there is no such test to be deleted in the listview</exception>
        protected void DeleteLoadedTest(DiagonalTestInfo diagonalTest, string newFileName = "")
        {
            if (diagonalTest != null)
            {
                // The new path must not already be loaded. With the default empty string this only
                // matches an entry stored under an empty key.
                if (this.m_loadedFiles.ContainsKey(newFileName))
                {
                    throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, this.m_stringService.GetString("TestAlreadyLoaded"), this.m_currentFileName));
                }
                else
                {
                    string selectedTestName = diagonalTest.TestName;

                    // The file entry is found by test name, not by path; FirstOrDefault picks the
                    // first file whose test has that name.
                    KeyValuePair<string, string> kvpair = this.m_loadedFiles.Where(M => M.Value.Equals(selectedTestName)).FirstOrDefault();
                    int diagonalIndex = this.m_diagonalTests.IndexOf(diagonalTest);
                    if (diagonalIndex >= 0 && diagonalIndex < this.m_diagonal.Count)
                    {
                        this.m_diagonal.RemoveAt(diagonalIndex);
                    }

                    this.m_diagonalTests.Remove(diagonalTest);
                    this.m_loadedFiles.Remove(kvpair.Key);
                    this.m_canGenerateReport = false;
                    this.m_resultsCalculator = null;

                    // Once every test is removed, the reference is cleared so that the next load
                    // sets a new one.
                    if (this.m_diagonalTests.Count == 0)
                    {
                        this.m_targetInfoRef = null;
                        this.m_canGenerateReport = false;
                        this.ShowPlotView = false;
                        this.ShowPlot = "Collapsed";
                    }

                    this.UpdateCommandStatus();
                }
            }
        }

        /// <summary>
        /// Disposes the service.
        /// </summary>
        /// <param name="disposing">if set to <c>true</c> [disposing].</param>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.PrintCommand = null;
                this.ViewPdfCommand = null;
                this.m_exitViewCommand = null;
                // Unsubscribing stops the settings event from calling into a disposed view model.
                this.m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(this.m_subToken);
            }
        }

        /// <summary>
        /// Loading the Newly Opened file as a User Input
        /// </summary>
        /// <param name="name">name of the particular diagonal</param>
        /// <returns>Reference to the most recently loaded file Info.</returns>
        [SuppressMessage(
            "StyleCop.CSharp.SpacingRules",
            "SA1008:OpeningParenthesisMustBeSpacedCorrectly",
            Justification = "Reviewed.")]
        protected DiagonalTestInfo LoadDiagonal(string name)
        {
            DiagonalTestInfo diagonalInfo = null;
            var loadedTestPath = this.m_fileOpenDialogService.ShowOpenFileDialog(SettingsManager.Instance.LastOpenedFilesLocation, this.m_stringService.GetString("LoadaDiagonalTest"));

            if (string.IsNullOrEmpty(loadedTestPath))
            {
                return null;
            }

            // Only .rtl files are accepted, case-insensitively. Cancelling the dialog returns null
            // instead of throwing.
            if (!Path.GetExtension(loadedTestPath).Trim().Equals(".rtl", StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException(this.m_stringService.GetString("ErrorInvalidFileTitle"));
            }

            if (diagonalInfo != null)
            {
                this.DeleteLoadedTest(diagonalInfo, loadedTestPath);
                diagonalInfo = null;
            }

            diagonalInfo = this.LoadDiagonal(loadedTestPath, name);

            return diagonalInfo;
        }

        /// <summary>
        /// Adds the diagonal info.
        /// </summary>
        /// <param name="diagonal">The diagonal info.</param>
        /// <param name="loadedTest">The loaded test.</param>
        /// <param name="axisName">Name of the axis.</param>
        /// <returns>Test information item that will be used in the reports.</returns>
        private static TestInformation AddDiagonalInfo(DiagonalTestInfo diagonal, ITest loadedTest, string axisName)
        {
            return new TestInformation()
                     {
                         MachineName = loadedTest.TestDoc.AxesUnderTest.Machine.Name,
                         SerialNumber = loadedTest.TestDoc.AxesUnderTest.Machine.SerialNumber,
                         TestDateValue = loadedTest.TestDoc.Date,
                         AxisName = axisName,
                         Title = loadedTest.TestDoc.Name,
                         DiagonalName = diagonal.DiagonalName
                     };
        }

        /// <summary>
        /// Adds the targets info details.
        /// </summary>
        /// <param name="loadedTest">The loaded test.</param>
        /// <param name="dir">The direction.</param>
        /// <param name="info">The print info.</param>
        /// <returns>Returns a string that indicates the direction of the test.</returns>
        private static string AddTargetsInfoDetails(ITest loadedTest, string dir, TestInformation info)
        {
            if (loadedTest.TestDoc.Method.TargetInfo != null)
            {
                if (loadedTest.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    dir = "bidir";
                }

                // Run info is written as count, sequence kind and direction; dir becomes "bidir"
                // only for bidirectional targets.
                info.RunInfo = loadedTest.TestDoc.Method.TargetInfo.NumberOfRuns + " " + loadedTest.TestDoc.Method.TargetInfo.RunSequenceKind.ToString() + " " + dir;

                info.Targets = loadedTest.TestDoc.Method.TargetInfo.NumberOfTargets + " " + loadedTest.TestDoc.Method.TargetInfo.TargetSequenceKind.ToString();
            }

            return dir;
        }

        /// <summary>
        /// Validates the loaded file and registers the diagonal name.
        /// </summary>
        /// <param name="diagonalName">name of the particular diagonal</param>
        private void AddDiagonalFiles(string diagonalName)
        {
            // FileValidation opens the file into m_lastLoadedTest, and every check after it reads
            // that test, so it must come first.
            this.FileValidation();
            this.CheckTargetIntervals();

            // The first accepted diagonal becomes the reference that all later diagonals are
            // compared against. It also fixes the display units.
            if (this.m_targetInfoRef == null)
            {
                this.m_targetInfoRef = this.m_lastLoadedTest.TestDoc.Method.TargetInfo;
                this.LoadCurrentUnits();
            }

            // The name is recorded before the duplicate and target checks in ValidateAndLoadTests.
            // CompareTargetDetails therefore removes this last entry again before it throws.
            this.m_diagonal.Add(diagonalName);
        }

        /// <summary>
        /// Runs the analysis on the loaded diagonal tests and displays the results.
        /// </summary>
        private void AnalyseHandler()
        {
            // The calculator must run before any of the Set methods and RenderGraph, because they
            // all read its maxima or the AnalysisServices list taken from it.
            this.m_resultsCalculator = new ResultCalculator(this.m_diagonalTests, this.m_stringService);
            this.m_resultsCalculator.ComputeMaxResults();
            this.m_analysisServices = this.m_resultsCalculator.AnalysisServices;

            this.SetMaxResultFeatures();
            this.SetTestResultDetails();
            this.SetStaticText();
            this.RenderGraph();

            // Report commands only turn on after a successful analysis; any later load or delete
            // clears this flag again.
            this.m_canGenerateReport = true;
            ((DelegateCommand)this.ViewPdfCommand).RaiseCanExecuteChanged();
            ((DelegateCommand)this.PrintCommand).RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Determines whether the analysis can be run.
        /// </summary>
        /// <returns><c>true</c> if the number of loaded diagonals is within the limits.</returns>
        private bool CanAnalyse()
        {
            // MinDiagonals and MaxDiagonals are both 4, so analysis is only enabled with exactly
            // four diagonals loaded.
            return this.m_diagonalTests.Count >= this.MinDiagonals && this.m_diagonalTests.Count <= this.MaxDiagonals;
        }

        /// <summary>
        /// Determines whether the PDF can be generated and shows the plot if so.
        /// </summary>
        /// <returns><c>true</c> if the reports can be generated.</returns>
        private bool CanGeneratePdf()
        {
            // This CanExecute check has a side effect: whenever WPF queries it and reports are
            // possible, the plot is made visible.
            if (this.CanGenerateReports())
            {
                this.ShowPlotView = true;
                this.ShowPlot = "Visible";
            }

            return this.CanGenerateReports();
        }

        /// <summary>
        /// Determines whether the reports can be generated.
        /// </summary>
        /// <returns><c>true</c> if the analysis has been run on a valid number of diagonals.</returns>
        private bool CanGenerateReports()
        {
            return this.m_diagonalTests.Count <= this.MaxDiagonals && this.m_diagonalTests.Count >= this.MinDiagonals && this.m_canGenerateReport;
        }

        /// <summary>
        /// Checks that the sixth target lies within one metre of the first target.
        /// </summary>
        private void CheckTargetIntervals()
        {
            // Only the sixth target (index 5) is actually checked; it must lie no more than 1
            // metre from the first target, measured in metres. Example: a first target at 0 mm and
            // a sixth at 1200 mm gives a distance of 1.2, so the check throws.
            IUnit metreUnit = this.m_unitService.FindUnit("metres", "UT_LENGTH");
            double maxDistance = 1d;
            double distance = 0d;
            // A test with exactly five targets, the minimum FileValidation allows, never reaches
            // index 5, so it passes without this check.
            for (int targetIndex = 0; targetIndex < this.m_lastLoadedTest.TestDoc.Method.TargetInfo.NumberOfTargets; targetIndex++)
            {
                double firstTarget = this.m_lastLoadedTest.TestDoc.Method.TargetInfo.FirstTarget.ToUnit(metreUnit).Quantity;
                distance = Math.Abs(firstTarget - this.m_lastLoadedTest.TestDoc.Method.TargetInfo.Targets[targetIndex].ToUnit(metreUnit).Quantity);

                if (targetIndex == 5)
                {
                    if (distance <= maxDistance)
                    {
                        break;
                    }

                    throw new ArgumentException(this.m_stringService.GetString("FewTargetsInOneMetre"));
                }
            }
        }

        /// <summary>
        /// Raises the close view request.
        /// </summary>
        private void CloseViewHandler()
        {
            if (this.CloseViewRequest != null)
            {
                this.CloseViewRequest(this, new EventArgs());
            }
        }

        /// <summary>
        /// Compares the targets and runs of the loaded test with the reference target info.
        /// </summary>
        private void CompareTargetDetails()
        {
            // Runs, target counts and every target position must equal the reference. The graph
            // relies on this, because it uses one test's targets as the x values for all
            // diagonals.
            TargetInfo loadedTargetInfo = this.m_lastLoadedTest.TestDoc.Method.TargetInfo;
            bool targetsMatching = true;

            if (this.m_targetInfoRef.NumberOfTargets != loadedTargetInfo.NumberOfTargets)
            {
                // Drop the name that AddDiagonalFiles just appended, so that m_diagonal stays
                // index-aligned with m_diagonalTests after a rejected file.
                this.m_diagonal.RemoveAt(this.m_diagonal.Count - 1);
                throw new ArgumentException(this.m_stringService.GetString("TargetsNotMatching"));
            }

            if (this.m_targetInfoRef.NumberOfRuns != loadedTargetInfo.NumberOfRuns)
            {
                this.m_diagonal.RemoveAt(this.m_diagonal.Count - 1);
                throw new ArgumentException(this.m_stringService.GetString("RunsNotMatching"));
            }

            for (int targetIndex = 0; targetIndex < this.m_targetInfoRef.NumberOfTargets; targetIndex++)
            {
                // Quantities are compared exactly, in whatever unit each is stored, with no
                // tolerance.
                if (loadedTargetInfo.Targets[targetIndex].Quantity != this.m_targetInfoRef.Targets[targetIndex].Quantity)
                {
                    targetsMatching = false;
                    break;
                }
            }

            if (!targetsMatching)
            {
                this.m_diagonal.RemoveAt(this.m_diagonal.Count - 1);
                throw new ArgumentException(this.m_stringService.GetString("TargetsNotMatching"));
            }
        }

        /// <summary>
        /// Checks the existence of the loaded Test already and loading the Diagonal Info(metadata about test)
        /// using the Infra Library
        /// </summary>
        /// <param name="diagonalName">name of the particular diagonal</param>
        /// <returns>Reference to the most recently loaded file Info.</returns> 
        private Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities.DiagonalTestInfo DiagonalFileInfo(string diagonalName, Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities.DiagonalTestInfo diagonalInfo)
        {
            // Comparison runs before anything is added, so a rejected test leaves m_diagonalTests
            // and m_loadedFiles unchanged.
            this.CompareTargetDetails();
            diagonalInfo = new Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities.DiagonalTestInfo(this.m_lastLoadedTest);
            diagonalInfo.DiagonalName = diagonalName;
            this.m_diagonalTests.Add(diagonalInfo);
            // The key is the file path and the value is the test name. Loading the same path twice
            // is refused in FileValidation.
            this.m_loadedFiles.Add(this.m_currentFileName, this.m_lastLoadedTest.TestDoc.Name);

            return diagonalInfo;
        }

        /// <summary>
        /// Validation for the file path of the file loaded.
        /// </summary>
        private void FileValidation()
        {
            // This duplicate check runs before the file is opened, so an already loaded path is
            // never read again.
            if (this.m_loadedFiles.ContainsKey(this.m_currentFileName))
            {
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, this.m_stringService.GetString("TestAlreadyLoaded"), this.m_currentFileName));
            }

            this.m_lastLoadedTest = this.m_testRepo.OpenTest(this.m_currentFileName, null);
            if (this.m_lastLoadedTest.TestDoc.Method.TargetInfo.ContainsPseudoTargets)
            {
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, this.m_stringService.GetString("specNoPseuodoTargets"), new object[0]));
            }

            // Five runs and five targets are the minimum the file must have; pseudo-targets are
            // rejected outright.
            if (this.m_lastLoadedTest.TestDoc.Method.TargetInfo.NumberOfRuns < MinReqRuns)
            {
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, this.m_stringService.GetString("LessThanFiveRuns"), new object[0]));
            }

            if (this.m_lastLoadedTest.TestDoc.Method.TargetInfo.NumberOfTargets < MinReqTargets)
            {
                throw new ArgumentException(string.Format(CultureInfo.CurrentCulture, this.m_stringService.GetString("LessThanFiveTargets"), new object[0]));
            }
        }

        /// <summary>
        /// Initializing the Print document for the included Tests.
        /// </summary>
        /// <returns>Print Document object is returned.</returns>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1407:ArithmeticExpressionsMustDeclarePrecedence",
            Justification = "Reviewed.")]
        private PrintDocument<PlotPrintModel> InitializingThePrintDocument()
        {
            string xmlOutputFile = Path.GetTempPath() + @"\ISO230_6_Print.xml";
            string xslFilename = @"ISO230_6_Plot.xslt";
            string outputFile = Path.GetTempPath() + @"\ISO230_6_Print.html";
            // A non-empty OutputFileName replaces the default HTML output in the temp folder.
            if (!string.IsNullOrEmpty(this.OutputFileName))
            {
                outputFile = this.OutputFileName;
            }

            PrintDocument<PlotPrintModel> printDocument = new PrintDocument<PlotPrintModel>(xslFilename, xmlOutputFile, outputFile);
            return printDocument;
        }

        /// <summary>
        /// Initializes the print model.
        /// </summary>
        /// <param name="testInfo">The test information.</param>
        /// <returns>Providing the information of the Tests Included for generating the Reports.</returns>
        private PlotPrintModel InitializingThePrintModel(List<TestInformation> testInfo)
        {
            PlotPrintModel printModel = new PlotPrintModel
            {
                AnalysisName = this.AnalysisName,
                TestNotes = this.TestNotesValue,
                CommentExistence = this.TestNotesValue != null ? true : false,
                PrintDate = DateTime.Now.ToShortDateString(),
                AnalysisUnit = this.m_channelUnit.Symbol,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                TestInformation = testInfo,
                ApplicationNameVersion = AssemblyInformationProvider.GetLonsbroughVersion(),
                PlaneFace = this.PlaneFace
            };

            return printModel;
        }

        /// <summary>
        /// Loads the current units.
        /// This function is used to load the units for channel ,targets and resolution numbers.
        /// </summary>
        private void LoadCurrentUnits()
        {
            // Units and the channel come from the first channel key of the reference test. The out
            // arguments receive the display resolutions.
            string channelKey = this.m_lastLoadedTest.TestDoc.Channels.Keys.First();

            this.m_channelUnit = SettingsManager.Instance.GetMeasurementUnit(this.m_lastLoadedTest.TestDoc.Channels[channelKey], out this.m_measResolution);
            this.m_targetUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_lastLoadedTest.TestDoc, out this.m_targResolution);
            this.m_channel = this.m_lastLoadedTest.TestDoc.Channels[channelKey];
        }

        /// <summary>
        /// Loading the Newly Opened file as a User Input.
        /// </summary>
        /// <param name="loadedTestPath">The loaded test path.</param>
        /// <param name="diagonalName">name of the particular diagonal.</param>
        /// <returns>Reference to the most recently loaded file Info.</returns>
        private DiagonalTestInfo LoadDiagonal(string loadedTestPath, string diagonalName)
        {
            this.m_currentFileName = loadedTestPath;

            DiagonalTestInfo diagonalInfo = this.ValidateAndLoadTests(diagonalName);
            this.UpdateCommandStatus();
            return diagonalInfo;
        }

        /// <summary>
        /// Calling the PrintHandler to perform the task.
        /// Print the diagonal displacement measurements
        /// i. Loads the data in Model for the PDF rendering
        /// ii. Loads the Image to be displayed on PDF
        /// iii. Includes Header
        /// </summary>
        /// <param name="previewOnly">if set to <c>true</c> [preview only].</param>
        private void Print(bool previewOnly = false)
        {
            // Printing needs analysed results and at least one loaded test.
            if (this.TestFeatures == null || this.m_diagonalTests == null || this.m_diagonalTests.Count == 0)
            {
                throw new ArgumentException(this.m_stringService.GetString("NullTestDocumentMessage"));
            }

            // The PNG export has to happen before the print document is built.
            this.SwitchingTheStyleInGraph();

            PrintDocument<PlotPrintModel> printDocument = this.InitializingThePrintDocument();

            if (!string.IsNullOrEmpty(this.m_printedTestComments) && this.m_testNotesValue != null && this.m_testNotesValue.EndsWith(this.m_printedTestComments, StringComparison.Ordinal))
            {
                this.m_testNotesValue = this.m_testNotesValue.Substring(0, this.m_testNotesValue.Length - this.m_printedTestComments.Length);
            }

            this.m_printedTestComments = string.Empty;

            List<TestInformation> testInfo = new List<TestInformation>();
            foreach (var diagonal in this.m_diagonalTests)
            {
                var loadedTest = diagonal.DiagonalTest;
                string dir = "unidir";
                string axisName = loadedTest.TestDoc.AxesUnderTest.Name;
                var info = AddDiagonalInfo(diagonal, loadedTest, axisName);

                dir = AddTargetsInfoDetails(loadedTest, dir, info);

                this.AddTestEquipmentDetails(loadedTest, info);
                testInfo.Add(info);

                // Each diagonal's test comments are appended to the stored notes; comments added by
                // an earlier call are removed first.
                var testComments = ModuleTestNoteProvider.GetTestComments(loadedTest.TestDoc);
                this.m_testNotesValue += testComments;
                this.m_printedTestComments += testComments;
            }

            var printModel = this.InitializingThePrintModel(testInfo);

            this.AddingFeaturesOnPrintModel(printModel);

            printDocument.Header.Author = string.Empty;
            printDocument.Header.Title = this.AnalysisName + ": " + this.LabelDiagonalsType;
            printDocument.Header.LogoImagePath = SettingsManager.Instance.LogoPath;
            printDocument.Header.Information = string.Empty;

            if (previewOnly)
            {
                // Both paths use the same landscape model; preview only shows it.
                printDocument.ViewPdf(printModel, PrintLayout.Landscape);
            }
            else
            {
                printDocument.Print(printModel, PrintLayout.Landscape);
            }
        }

        /// <summary>
        /// Prints the report.
        /// </summary>
        private void PrintHandler()
        {
            this.Print(false);
        }

        /// <summary>
        /// Shows the report preview.
        /// </summary>
        private void PrintPreviewHandler()
        {
            this.Print(true);
        }

        /// <summary>
        /// Renders the graphs.
        /// This function to render graph using the Graph Library in Infra project.
        /// </summary>
        private void RenderGraph()
        {
            var analysisUnit = this.m_channelUnit;

            this.GraphModel = new GraphControlViewModel(this.m_curCulture, this.m_eventAggregator);

            // Colours are picked by test index, so at most six diagonals can be drawn;
            // MaxDiagonals of 4 keeps within this.
            this.m_oxyCololors = new List<OxyColor>();
            this.m_oxyCololors.Add(OxyColors.Green);
            this.m_oxyCololors.Add(OxyColors.Gray);
            this.m_oxyCololors.Add(OxyColors.Tomato);
            this.m_oxyCololors.Add(OxyColors.Teal);
            this.m_oxyCololors.Add(OxyColors.Blue);
            this.m_oxyCololors.Add(OxyColors.Cyan);

            this.m_graphSpecs = new GraphUnitSpecs(this.m_targetUnit.Symbol, this.m_targResolution, analysisUnit.Symbol, this.m_measResolution);
            this.m_forwordMeanLbl = this.m_stringService.GetSettingsCultureString("FwMean");
            this.m_reverseMeanLbl = this.m_stringService.GetSettingsCultureString("BwMean");
            this.m_axisPositionLbl = this.m_stringService.GetSettingsCultureString("AxisPosition");
            this.m_errorLabel = this.m_stringService.GetSettingsCultureString("Error");

            // Reset comes before new data and axes so that a redraw after a settings change does
            // not keep the old series.
            this.GraphModel.Reset();
            this.GraphModel.GraphData = new PlotModel { Title = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_channel.DisplayName) ?? string.Empty };

            this.GraphModel.AddXAxis(this.m_axisPositionLbl, this.m_targetUnit.Symbol, "X", AxisPosition.Bottom, true);
            this.GraphModel.AddYAxis(this.m_errorLabel, analysisUnit.Symbol, this.m_errorLabel, AxisPosition.Left, true);
            for (int testCount = 0; testCount < this.m_analysisServices.Count; testCount++)
            {
                this.AddTestSeriesToGraphModel(this.m_analysisServices[testCount], testCount);
            }

            this.GraphModel.UpdateGraph(true);
        }

        /// <summary>
        /// Once all conditions get satisfied then loading the diagonal test where the diagonal name is replaced by the
        /// diagonal name found in the listview.
        /// </summary>
        /// <param name="diagonalName">name of the particular diagonal</param>
        /// <param name="diagonalInfo">All the details about test are stored in the diagonalInfo(metadata)</param>
        /// <param name="positionOfRepeatedDiagonal">Location of Diagonal in ListView which needs to replaced</param>
        /// <returns>Reference to the most recently loaded file Info.</returns>
        private DiagonalTestInfo SameDiagonalChannelFileInfo(string diagonalName, ref DiagonalTestInfo diagonalInfo, int positionOfRepeatedDiagonal)
        {
            // With other diagonals still present, the new test must match the existing reference.
            if (this.m_diagonal.Count > 2)
            {
                this.CompareTargetDetails();
            }

            // Removes the older occurrence of the name; the new one, appended last, stays.
            this.m_diagonal.RemoveAt(positionOfRepeatedDiagonal);
            // If the replaced diagonal was the only one, the new test becomes the reference and
            // supplies the units.
            if (this.m_diagonal.Count == 1)
            {
                this.m_targetInfoRef = this.m_lastLoadedTest.TestDoc.Method.TargetInfo;
                this.LoadCurrentUnits();
            }

            diagonalInfo = new Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities.DiagonalTestInfo(this.m_lastLoadedTest);
            diagonalInfo.DiagonalName = diagonalName;

            string loadedTestName = string.Empty;

            // Index-based removal relies on m_diagonalTests being in the same order as m_diagonal.
            if (this.m_diagonalTests.Count > positionOfRepeatedDiagonal)
            {
                loadedTestName = this.m_diagonalTests[positionOfRepeatedDiagonal].TestName;
                this.m_diagonalTests.RemoveAt(positionOfRepeatedDiagonal);
            }

            int countOfReplacingTest = 0;
            foreach (var testDoc in this.m_loadedFiles)
            {
                if (testDoc.Value == loadedTestName)
                {
                    this.m_loadedFiles.Remove(testDoc.Key);
                    countOfReplacingTest++;
                }

                // Stop straight after removing an entry; continuing the foreach over a changed
                // Dictionary would throw InvalidOperationException.
                if (countOfReplacingTest > 0)
                {
                    break;
                }
            }

            // The replacement goes to the end of the list, which changes the order of diagonals in
            // the results and graph.
            this.m_diagonalTests.Add(diagonalInfo);
            this.m_loadedFiles.Add(this.m_currentFileName, this.m_lastLoadedTest.TestDoc.Name);

            return diagonalInfo;
        }

        /// <summary>
        /// Sets the max result features.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Usage",
            "CA2214:DoNotCallOverridableMethodsInConstructors",
            Justification = "Reviewed.")]
        private void SetMaxResultFeatures()
        {
            var testFeatures = new ArrayList();

            var maxgaphBiValue = new FeatureViewModel()
            {
                Name = this.m_stringService.GetSettingsCultureString("SysDevE"),
                ForwardValue = string.Empty,
                ReverseValue = string.Empty
            };
            // Maxima over all diagonals are converted to the channel unit and formatted at the
            // measurement resolution in the current culture.
            var m = this.m_resultsCalculator.MaxStandardDeviation.Value.ToUnit(this.m_channelUnit);
            maxgaphBiValue.BidirectionalValue = m.ToString(this.m_measResolution, this.m_curCulture);
            var maxgapBiFeature = maxgaphBiValue;

            var maxReversalBiValue = new FeatureViewModel()
            {
                Name = this.m_stringService.GetSettingsCultureString("LblReversal"),
                ForwardValue = string.Empty,
                ReverseValue = string.Empty
            };
            m = this.m_resultsCalculator.MaxReversal.Value.ToUnit(this.m_channelUnit);
            maxReversalBiValue.BidirectionalValue = m.ToString(this.m_measResolution, this.m_curCulture);
            var maxReversalBiFeature = maxReversalBiValue;

            testFeatures.Add(maxgapBiFeature);
            testFeatures.Add(maxReversalBiFeature);

            this.MaxFeatures = new ListCollectionView(testFeatures);
            this.OnPropertyChanged(() => this.MaxFeatures);
        }

        /// <summary>
        /// Sets the static text.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Usage",
            "CA2214:DoNotCallOverridableMethodsInConstructors",
            Justification = "Reviewed.")]
        private void SetStaticText()
        {
            this.MaxFeatureHeading = this.m_stringService.GetSettingsCultureString("LblValue") + " [" + this.m_channelUnit.Symbol + "]";
            this.DataColHeaderName = this.m_stringService.GetSettingsCultureString("LblName");
            this.SysDevColHeader = this.m_stringService.GetSettingsCultureString("SysDevE") + " [" + this.m_channelUnit.Symbol + "]";
            this.ReversalColHeader = this.m_stringService.GetSettingsCultureString("LblReversal") + " [" + this.m_channelUnit.Symbol + "]";
            this.TestLabel = this.m_stringService.GetSettingsCultureString("Test");

            this.OnPropertyChanged(() => this.MaxFeatureHeading);
            this.OnPropertyChanged(() => this.DataColHeaderName);
            this.OnPropertyChanged(() => this.SysDevColHeader);
            this.OnPropertyChanged(() => this.ReversalColHeader);
            this.OnPropertyChanged(() => this.TestLabel);
        }

        /// <summary>
        /// Sets the test result details.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Usage",
            "CA2214:DoNotCallOverridableMethodsInConstructors",
            Justification = "Reviewed.")]
        private void SetTestResultDetails()
        {
            var testFeatures = new List<FeatureViewModel>();
            for (int testCount = 0; testCount < this.m_analysisServices.Count; testCount++)
            {
                Iso230.Part2.Analysis.AnalysisService analysisResult = this.m_analysisServices[testCount];

                var testInfoValue = new FeatureViewModel()
                {
                    Name = this.m_diagonalTests[testCount].DiagonalTest.TestDoc.Name + " (" + m_diagonalTests[testCount].DiagonalName + ")",
                };
                var testInfoValue2 = testInfoValue;
                var m = analysisResult.AnalysisResult.Results["LblReversal"].Value.ToUnit(this.m_channelUnit);
                testInfoValue2.ReverseValue = m.ToString(this.m_measResolution, this.m_curCulture);

                var testInfoValue3 = testInfoValue;
                m = analysisResult.AnalysisResult.Results["SysDevE"].Value.ToUnit(this.m_channelUnit);
                testInfoValue3.BidirectionalValue = m.ToString(this.m_measResolution, this.m_curCulture);

                var testInfo = testInfoValue;
                testFeatures.Add(testInfo);
            }

            this.TestFeatures = new ListCollectionView(testFeatures);
            this.OnPropertyChanged(() => this.TestFeatures);
        }

        /// <summary>
        /// Settingses the changed. Event handler for language changing.
        /// </summary>
        /// <param name="settings">The settings.</param>
        private void SettingsChanged(SettingsModelPayload settings)
        {
            // Only unit or locale changes matter here. The culture is always refreshed, units need
            // a loaded test, and results are only rebuilt once an analysis exists.
            if (settings.SettingsKey.Contains("Units") || settings.SettingsKey.Contains("Locale"))
            {
                this.m_curCulture = SettingsManager.Instance.GetCurrentCulture();
                if (this.m_lastLoadedTest == null)
                {
                    return;
                }

                this.LoadCurrentUnits();
                if (this.m_resultsCalculator == null)
                {
                    return;
                }

                this.SetMaxResultFeatures();
                this.SetTestResultDetails();
                this.SetStaticText();
                this.RenderGraph();
            }
        }

        /// <summary>
        /// For Printing and reporting, the dark theme of the graph has to be switched to light because
        /// the graph is exported to image in dark theme.
        /// </summary>
        [SuppressMessage(
            "StyleCop.CSharp.MaintainabilityRules",
            "SA1407:ArithmeticExpressionsMustDeclarePrecedence",
            Justification = "Reviewed.")]
        private void SwitchingTheStyleInGraph()
        {
            // The graph is switched to the light style only while exporting: 1100×520 pixels at 96
            // dpi on white. It is then set back to dark.
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.White);
            PngExporter.Export(this.GraphModel.GraphData, Path.GetTempPath() + "ISO230_6_Plot.png", 1100, 520, OxyColors.White, 96);
            this.GraphModel.SwitchStyle(GraphControlViewModel.Styles.Black);
        }

        /// <summary>
        /// Updates the command statuses.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Usage",
            "CA2214:DoNotCallOverridableMethodsInConstructors",
            Justification = "Reviewed.")]
        private void UpdateCommandStatus()
        {
            ((DelegateCommand)this.AnalysisCommand).RaiseCanExecuteChanged();
            ((DelegateCommand)this.ViewPdfCommand).RaiseCanExecuteChanged();
            ((DelegateCommand)this.PrintCommand).RaiseCanExecuteChanged();
        }

        /// <summary>
        /// This function validates the File if Loaded , how many diagonals are loaded other conditions)
        /// And checks the dissimilarities between the diagonals loaded
        /// </summary>
        /// <param name="diagonalName">name of the particular diagonal</param>
        /// <returns>Reference to the most recently loaded file Info.</returns>
        private DiagonalTestInfo ValidateAndLoadTests(string diagonalName)
        {
            DiagonalTestInfo diagonalInfo = null;
            if (!string.IsNullOrEmpty(this.m_currentFileName))
            {
                this.AddDiagonalFiles(diagonalName);

                // When the same diagonal name is loaded again, the new test replaces the earlier
                // one instead of being added.
                int count = 0, i = 0;
                // With only one name there is nothing to repeat, and the reference was just taken
                // from this same test, so the comparison matches itself.
                if (this.m_diagonal.Count == 1)
                {
                    diagonalInfo = this.DiagonalFileInfo(diagonalName, diagonalInfo);
                }
                else if (this.m_diagonal.Count > 1)
                {
                    // count == 1 means some earlier name appears exactly once more later, and i is
                    // the index of the earlier occurrence.
                    this.GetRepeatCount(ref count, ref i);
                    if (count == 1)
                    {
                        return this.SameDiagonalChannelFileInfo(diagonalName, ref diagonalInfo, i);
                    }

                    diagonalInfo = this.DiagonalFileInfo(diagonalName, diagonalInfo);
                }
            }

            return diagonalInfo;
        }

        /// <summary>
        /// Adds the features on print model.
        /// </summary>
        /// <param name="printModel">The print model.</param>
        private void AddingFeaturesOnPrintModel(PlotPrintModel printModel)
        {
            string applicationPath = AssemblyInformationProvider.GetApplicationPath();
            printModel.LogoPath = applicationPath + @"\logo.gif";
            printModel.MaxResults = new List<FeatureViewModel>();
            // The report takes the same feature objects shown in the lists, so it prints the
            // values as currently formatted.
            foreach (FeatureViewModel eachResult in this.MaxFeatures.SourceCollection)
            {
                printModel.MaxResults.Add(eachResult);
            }

            printModel.AnalysisFeaturesSingular = new List<FeatureViewModel>();
            foreach (FeatureViewModel testFeature in this.TestFeatures.SourceCollection)
            {
                printModel.AnalysisFeaturesSingular.Add(testFeature);
            }
        }

        /// <summary>
        /// Adds the test equipment details.
        /// </summary>
        /// <param name="loadedTest">The loaded test.</param>
        /// <param name="info">The information.</param>
        private void AddTestEquipmentDetails(ITest loadedTest, TestInformation info)
        {
            foreach (var calibrationItem in loadedTest.TestDoc.Result.Equipment)
            {
                TestEquipmentPrintItem equipDetail = new TestEquipmentPrintItem();
                equipDetail.SerialNumber = calibrationItem.DeviceInfo.SerialNumber;
                equipDetail.Model = this.m_stringService.TryGetLocalisedString(calibrationItem.DeviceInfo.Model);

                // A calibration date is only set when the item has calibration details.
                if (calibrationItem.HasCalibrationDetails)
                {
                    equipDetail.CalibrationDateValue = calibrationItem.CalibrationInfo.CalibrationDate;
                }

                info.TestEquipment.Add(equipDetail);
            }
        }

        /// <summary>
        /// Adding test series to the Graph Model.
        /// This function is responsible for adding up the forward and reverse mean series of a test to the graph.
        /// </summary>
        /// <param name="analysisResult">The analysis result.</param>
        /// <param name="testNum">The test num.</param>
        private void AddTestSeriesToGraphModel(Iso230.Part2.Analysis.AnalysisService analysisResult, int testNum)
        {
            // The as-cast gives null for any other AnalysisService type, and DiagonalName would
            // then fail.
            AnalysisService analysisResultTest = analysisResult as AnalysisService;
            var forwardMeanSeries = GraphFactory.CreateSimpleLineSeries(
                this.m_oxyCololors[testNum],
                analysisResultTest.DiagonalName + " " + this.m_forwordMeanLbl,
                this.m_graphSpecs);
            // The YAxisKey values are the localised mean labels.
            forwardMeanSeries.YAxisKey = this.m_forwordMeanLbl;
            forwardMeanSeries.LineStyle = LineStyle.Dash;
            forwardMeanSeries.MarkerSize = 2;

            var reverseMeanSeries = GraphFactory.CreateSimpleLineSeries(
                this.m_oxyCololors[testNum],
                analysisResultTest.DiagonalName + " " + this.m_reverseMeanLbl,
                this.m_graphSpecs);

            reverseMeanSeries.YAxisKey = this.m_reverseMeanLbl;
            reverseMeanSeries.LineStyle = LineStyle.Dash;
            reverseMeanSeries.MarkerSize = 1;

            var forwardMeans = analysisResult.Series["Fw Mean Deviations"];
            var reverseMeans = analysisResult.Series["Bw Mean Deviations"];

            // The x positions come from the first run of this diagonal's loaded test; all
            // diagonals share identical targets.
            for (int num = 0; num < this.m_targetInfoRef.NumberOfTargets; num++)
            {
                double tar1 = this.m_diagonalTests[testNum].DiagonalTest.TestDoc.Result.Runs[0].NominalTargets[num].ToUnit(this.m_targetUnit).Quantity;
                double fwValue1 = forwardMeans[num].ToUnit(this.m_channelUnit).Quantity;
                double reverseValue1 = reverseMeans[num].ToUnit(this.m_channelUnit).Quantity;

                forwardMeanSeries.Points.Add(new DataPoint(tar1, fwValue1));
                reverseMeanSeries.Points.Add(new DataPoint(tar1, reverseValue1));
            }

            this.GraphModel.AddSeries(forwardMeanSeries);
            this.GraphModel.AddSeries(reverseMeanSeries);
        }

        /// <summary>
        /// Finds a diagonal name that has been loaded more than once.
        /// </summary>
        /// <param name="count">The number of repeats found.</param>
        /// <param name="i">The position of the repeated diagonal.</param>
        private void GetRepeatCount(ref int count, ref int i)
        {
            // The scan stops at the first name that has exactly one later duplicate. Example: for
            // names A, B, A it ends with i = 0 and count = 1.
            while (i < this.m_diagonal.Count)
            {
                for (int next = i + 1; next < this.m_diagonal.Count; next++)
                {
                    if (this.m_diagonal[i] == this.m_diagonal[next])
                    {
                        count = count + 1;
                    }
                }

                if (count == 1)
                {
                    break;
                }

                i = i + 1;
            }
        }
    }
}
