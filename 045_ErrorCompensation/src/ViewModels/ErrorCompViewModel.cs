/*
 * View model for the error-compensation view. It takes the start, end and reference positions,
 * point count or spacing, resolution, units, table type and sign convention, keeps the related
 * numbers consistent and records per-field validation errors that enable or disable the generate
 * and save commands. Generating copies these settings into a CompensationCalculator on a
 * BackgroundWorker while a modal progress view is shown. When the worker finishes, the
 * calculator's positions and error arrays fill a table, a raw-versus-compensated graph, printouts
 * and exports. Settings can be saved to and loaded from XML config files. A settings-changed
 * subscription re-expresses the positions in new units and regenerates if a table already exists.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Input;
using ErrorCompensation.Compensation;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.EventHandlers;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.UnitService.Interface;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Prism.UnityExtensions;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;
using System.Collections;
using System.ComponentModel;
using System.Xml;
using System.Xml.Serialization;
using System.Windows.Data;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using OxyPlot;
using OxyPlot.Axes;
using OxyPlot.Wpf;
using Meltazo.Calibration.Valrevia.Infrastructure;
using ErrorCompensation.Printing;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Model.Constants;
using System.Windows;

namespace ErrorCompensation.ViewModels
{
    /// <summary>
    /// Bindable view model that must be disposed so that its SettingsChangedEvent subscription is
    /// removed.
    /// </summary>
    public class ErrorCompViewModel : BindableBase, IDisposable
    {
        #region Declarations

        private readonly IStringService m_stringService;
        /// <summary>
        /// Channel key used to index the test document's channels and measurements, and passed to
        /// the calculator and the backlash computation.
        /// </summary>
        private readonly string m_channel;
        /// <summary>
        /// Calculator created once in the constructor and reused for every generation; tables,
        /// graph, print and export all read its Positions and error arrays.
        /// </summary>
        private readonly CompensationCalculator m_compCal;
        private readonly IUnityContainer m_container;
        private readonly IEventAggregator m_eventAggregator;
        private readonly DelegateCommand m_loadSavedConfigurations;
        /// <summary>
        /// Decimal count for the measurement channel, filled as an out value by
        /// SettingsManager.GetMeasurementUnit; it is used in graph unit specs and BuildResolution.
        /// </summary>
        private readonly int m_measurementRes;
        private readonly IModalDialogService m_modalDialogService;
        private readonly IOpenFileDialogService m_openFileDlgService;
        private readonly DelegateCommand m_saveConfiguration;

        private readonly ISaveFileDialogService m_saveDlgService;
        /// <summary>
        /// Token from the SettingsChangedEvent subscription, kept so Dispose can unsubscribe this
        /// instance.
        /// </summary>
        private readonly SubscriptionToken m_subToken;
        private readonly AnalysisTestDocument m_test;
        private readonly IUnitService m_unitService;
        /// <summary>
        /// Set of property names that currently fail validation; only the keys matter, and any
        /// entry disables generating and saving.
        /// </summary>
        private readonly IDictionary<string, bool> m_valErrors;
        /// <summary>
        /// Volatile because it is cleared before the worker starts and set in the completion
        /// handler, and it is read through AsyncProcessCompleted.
        /// </summary>
        private volatile bool m_asyncProcessCompleted;
        private string m_backlashError;
        /// <summary>
        /// True only while OnSettingsChanged rewrites the positions in new units; the position
        /// setters then skip cross-validation and recomputation.
        /// </summary>
        private bool m_changeInUnits;
        private bool m_collapseFileName;
        /// <summary>
        /// True when the first table type (unidirectional) is selected, giving one combined error
        /// column instead of separate forward and backward columns.
        /// </summary>
        private bool m_combinedTable;
        /// <summary>
        /// Each numeric input keeps a parsed double and the string as typed; the getters return the
        /// string, and the calculations use the double.
        /// </summary>
        private double m_compensationInterval;
        private string m_compensationIntervalStr;
        /// <summary>
        /// Set once a generation has run, so a later unit or locale change regenerates the table in
        /// the new units.
        /// </summary>
        private bool m_compensationIsAlreadyGenerated;
        private double m_compensationResolution;
        private string m_compensationResolutionStr;
        private CompensationType m_compensationType;
        private ListCollectionView m_compensationTypes;
        private ListCollectionView m_compensationUnits;
        private string m_configFileName;
        private string m_currentFileFormat;
        private double m_endPosition;
        private string m_endPositionStr;
        private IUnit m_errUnit;
        private DelegateCommand m_exportCommand;
        private ListCollectionView m_formatTypes;
        private DelegateCommand m_generateCompCommand;
        private bool m_generatedCompTable;
        private GraphControlViewModel m_graphData;
        private string m_graphicsTabTitle;
        private bool m_isLoading;
        private ErrorCompnesationConfiguration m_loadedConfig;
        private string m_loadedFileNmae;
        private ProgressViewModel m_loadingProgressViewModel;
        private string m_lblSave;
        private string m_savebtnToolTip;
        private int m_numOfCompPoints;
        private string m_numOfErrorCompensationStr;
        private DelegateCommand m_printCommand;
        private double m_referencePosition;
        private string m_referencePositionStr;
        private bool m_requestViewClose;
        /// <summary>
        /// True when the "as errors" sign entry is selected; GetCompensatedValue then negates the
        /// interpolated values.
        /// </summary>
        private bool m_signConventionError;
        private ListCollectionView m_signTypes;
        /// <summary>
        /// While true, the three position validators return without checking. This lets the
        /// positions be assigned one at a time during setup.
        /// </summary>
        private bool m_skipValidataion;
        private double m_startPosition;
        private string m_startPositionStr;
        private string m_tablesTabTitle;
        private ListCollectionView m_tableTypes;
        private MeasurementTableViewModel m_tableViewModel;
        /// <summary>
        /// Decimal count for the target unit, filled as an out value whenever TargUnit is fetched;
        /// it sets position column precision and the spacing format.
        /// </summary>
        private int m_targetRes;
        private IUnit m_targUnit;
        private string m_testNotesValue;
        private string m_title;
        private ICollection<IUnit> m_units;
        private DelegateCommand m_viewPdfCommand;
        #endregion Declarations

        #region Construction

        /// <summary>
        /// Builds the view model in a fixed order. The test is chosen first, then services are
        /// resolved and commands created. Units and defaults are set with validation skipped, and
        /// then the generate and save commands, the calculator and the settings subscription are
        /// created.
        /// </summary>
        public ErrorCompViewModel(ITest test, string channel, IUnityContainer container)
        {
            this.m_lblSave = string.Empty;
            this.m_savebtnToolTip = string.Empty;

            // An empty handler is attached, so raising the event does not depend on a subscriber
            // being present.
            this.CloseErrorCompViewEvent = delegate (object e, EventArgs h) { };

            // For straightness channels with slope removal enabled, Detrend is applied to the
            // object returned by Clone, not to the test that was passed in; every other case uses
            // the passed test directly.
            if (ChannelLibrary.IsStraightnessChannel(channel))
            {
                if (SettingsManager.Instance.SlopeRemovalEnabled)
                {
                    var t = test as AnalysisTestDocument;
                    this.m_test = t.Clone() as AnalysisTestDocument;
                    this.m_test.Detrend(channel, SettingsManager.Instance.StraightnessDetrendMethod, SettingsManager.Instance.StraightnessAvgType, SettingsManager.Instance.GetDefaultSlopeUnit());
                }
                else
                {
                    this.m_test = test as AnalysisTestDocument;
                }
            }
            else
            {
                this.m_test = test as AnalysisTestDocument;
            }

            this.m_channel = channel;

            // Validation is skipped while defaults are assigned, because the position setters run
            // one at a time and would otherwise compare a new start against end and reference
            // values that are not set yet.
            m_skipValidataion = true;
            this.m_compensationIsAlreadyGenerated = false;
            this.m_container = container;
            this.m_stringService = this.m_container.Resolve<IStringService>();

            // SetUIDetails reads m_test and m_stringService, so it must come after both are
            // assigned.
            this.SetUIDetails(channel);
            this.m_unitService = this.m_container.Resolve<IUnitService>();
            this.m_eventAggregator = this.m_container.Resolve<IEventAggregator>();
            this.m_modalDialogService = this.m_container.TryResolve<IModalDialogService>();
            this.m_saveDlgService = this.m_container.Resolve<ISaveFileDialogService>();
            this.m_openFileDlgService = this.m_container.Resolve<IOpenFileDialogService>();

            // The print, preview, export and exit commands exist before any setter runs. The
            // generate and save commands are created later, which is why Validate checks for null.
            this.SetCommands();

            this.m_valErrors = new Dictionary<string, bool>();

            // Also fills m_targetRes through the out parameter.
            this.TargUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_test.TestDoc, out m_targetRes);
            
            this.ErrorUnit = SettingsManager.Instance.GetMeasurementUnit(this.m_test.TestDoc.Channels[channel], out m_measurementRes);

            //Default Units for Positioning errors
            if (this.ErrorUnit.ParentDimension.Name == "UT_LENGTH")
            {
                this.ErrorUnit = this.m_unitService.FindUnit("micrometres", "UT_LENGTH");
                this.CompensationResolution = "1";
            }
            else
            {
                this.ErrorUnit = this.m_unitService.FindUnit("degrees", "UT_ANGLE");
                // The number is formatted in the current culture so that the
                // CompensationResolution setter, which parses with CurrentCulture, reads it back.
                // In a comma-decimal culture this gives "0,0001".
                this.CompensationResolution = string.Format(CultureInfo.CurrentCulture, "{0}", 0.0001);
            }

            this.PopulateConfigurationDefaults();

            // From here on, position edits are cross-checked against each other.
            m_skipValidataion = false;

            // Runs after ErrorUnit has its final value, because the unit list is taken from that
            // unit's dimension and that unit is selected.
            this.PopulateCompUnits();

            // Created only after defaults are set, so the constructor's Validate calls do nothing
            // until these commands exist.
            this.m_generateCompCommand = new DelegateCommand(this.ExecuteGenerateCompensation, this.CanGenerateComp);
            this.m_loadSavedConfigurations = new DelegateCommand(this.LoadSavedConfiguration);
            this.m_saveConfiguration = new DelegateCommand(this.SaveCurrentConfiguration, this.CanSaveConfiguration);

            // The calculator keeps the target unit current at construction time.
            this.m_compCal = new CompensationCalculator(this.m_test.TestDoc, TargUnit);

            this.m_subToken =
                this.m_eventAggregator.GetEvent<SettingsChangedEvent>()
                    .Subscribe(this.OnSettingsChanged);

            m_testNotesValue = ModuleTestNoteProvider.GetTestComments(this.m_test.TestDoc);
            

        }

        #endregion Construction

        #region EventHandlers

        public event EventHandler CloseErrorCompViewEvent;

        #endregion EventHandlers

        #region Properties

        public bool AsyncProcessCompleted
        {
            // Read-only view of the volatile flag; false from the start of
            // ExecuteGenerateCompensation until the completion handler has filled the table and
            // graph.
            get { return this.m_asyncProcessCompleted; }
        }
        public string BacklashError
        {
            get { return this.m_backlashError; }
            set
            {
                this.m_backlashError = value;
                OnPropertyChanged(() => BacklashError);
            }
        }

        public bool CollapseFileName
        {
            get
            {
                return this.m_collapseFileName;
            }
            set
            {
                this.m_collapseFileName = value;
                OnPropertyChanged(() => this.CollapseFileName);
            }
        }

        /// <summary>
        /// Spacing between compensation points as typed. Setting it recomputes the point count to
        /// match.
        /// </summary>
        public string CompensationInterval
        {
            get
            {
                return this.m_compensationIntervalStr;

            }

            set
            {
                // The string is stored before parsing, so the view keeps showing what was typed
                // even when parsing or validation fails.
                this.m_compensationIntervalStr = value;

                try
                {
                    this.m_compensationInterval = double.Parse(
                        this.m_compensationIntervalStr,
                        NumberStyles.Float,
                        CultureInfo.CurrentCulture);
                    // The interval must be positive before ComputeNumberOfCompensationPoints
                    // divides by it. The resulting count is then checked against the allowed
                    // range, and the parsed interval stays in the field even if that check throws.
                    this.ValidateCompensationInterval();
                    this.ComputeNumberOfCompensationPoints();
                    this.ValidateNumOfCompensation();

                    this.RaisePositionsPropertyChanged();
                    this.RemoveError("CompensationInterval");
                    this.Validate();
                }
                catch (Exception)
                {
                    // The error key is recorded and the commands are refreshed before the
                    // exception is rethrown, so the setter's caller still sees the failure.
                    AddError("CompensationInterval");
                    this.Validate();

                    throw;
                }
            }
        }

        /// <summary>
        /// Scale factor between one error-unit value and one compensation step. Negative values are
        /// rejected, zero is accepted, and AddPointsToGraph multiplies the interpolated
        /// compensation by it.
        /// </summary>
        public string CompensationResolution
        {
            get
            {
                return this.m_compensationResolutionStr;
            }
            set
            {
                this.m_compensationResolutionStr = value;
                try
                {
                    this.m_compensationResolution = double.Parse(this.m_compensationResolutionStr, NumberStyles.Float, CultureInfo.CurrentCulture);

                    if(this.m_compensationResolution < 0.0)
                    {
                        throw new ArgumentException(m_stringService.GetSettingsCultureString("CompResolutionError"));
                    }

                    this.OnPropertyChanged(() => this.CompensationResolution);

                    this.RemoveError("CompensationResolution");
                    this.Validate();
                }
                catch (Exception)
                {
                    this.AddError("CompensationResolution");
                    this.Validate();

                    throw;
                }
            }
        }

        public ListCollectionView CompensationTypes
        {
            get
            {
                return this.m_compensationTypes;
            }

            set
            {
                this.m_compensationTypes = value;
                this.OnPropertyChanged(() => this.CompensationTypes);
            }
        }

        public ICollectionView CompensationUnits
        {
            get
            {
                return this.m_compensationUnits;
            }
            set
            {
                this.m_compensationUnits = value as ListCollectionView;
                this.OnPropertyChanged(() => this.CompensationUnits);
            }
        }

        /// <summary>
        /// End of the compensation range. Start, end and reference are validated together, so a
        /// valid edit clears the errors of all three positions.
        /// </summary>
        public string EndPosition
        {
            get
            {
                return this.m_endPositionStr;

            }

            set
            {
                this.m_endPositionStr = value;

                try
                {
                    this.m_endPosition = double.Parse(
                        this.m_endPositionStr,
                        NumberStyles.Float,
                        CultureInfo.CurrentCulture);
                    // During a unit change the three positions are rewritten one after another in
                    // the new unit. Cross-validation would compare mixed values, so the setter
                    // only notifies.
                    if (!this.m_changeInUnits)
                    {
                        this.ValidateEndPosition();
                        // The interval is recomputed from the current point count and the new
                        // span; the point count itself stays the same.
                        this.ComputeCompensationInterval();
                        this.RemoveAllErrors();
                        this.RaisePositionsPropertyChanged();
                        this.Validate();
                    }
                    else
                    {
                        OnPropertyChanged(() => this.EndPosition);
                    }
                }
                catch (Exception)
                {
                    // On failure only this field keeps a position error; the other two position
                    // keys are cleared so the error is shown on the field that was just edited.
                    this.AddError("EndPosition");
                    this.RemoveError("ReferencePosition");
                    this.RemoveError("StartPosition");

                    this.RaisePositionsPropertyChanged();
                    this.Validate();

                    throw;
                }
            }
        }

        public IUnit ErrorUnit
        {
            get
            {
                return this.m_errUnit;
            }

            set
            {
                this.m_errUnit = value;
                this.OnPropertyChanged(() => this.ErrorUnit);
            }
        }

        public ICommand ExitCommand { get; private set; }

        public ICommand ExportFileCommand
        {
            get
            {
                return this.m_exportCommand;
            }
        }

        public ICommand GenerateCompensationCommand
        {
            get
            {
                return this.m_generateCompCommand;
            }
        }

        public bool GeneratedCompTable
        {
            get
            {
                return this.m_generatedCompTable;
            }
            set
            {
                this.m_generatedCompTable = value;
                OnPropertyChanged(()=>this.GeneratedCompTable);
            }
        }

        public GraphControlViewModel GraphData
        {
            get
            {
                return this.m_graphData;
            }

            set
            {
                this.m_graphData = value;
                this.OnPropertyChanged(() => this.GraphData);
            }
        }

        /// <summary>
        /// Notifies only when the value actually changes.
        /// </summary>
        public bool IsLoading
        {
            get
            {
                return this.m_isLoading;
            }

            set
            {
                if (value != this.m_isLoading)
                {
                    this.m_isLoading = value;
                    OnPropertyChanged(() => this.IsLoading);
                }
            }
        }
        public string LblCompensationTable
        {
            get
            {
                return this.m_tablesTabTitle;
            }

            set
            {
                this.m_tablesTabTitle = value;
                this.OnPropertyChanged(() => this.LblCompensationTable);
            }
        }

        public string LblGraphicsCompensation
        {
            get
            {
                return this.m_graphicsTabTitle;
            }

            set
            {
                this.m_graphicsTabTitle = value;
                this.OnPropertyChanged(() => this.LblGraphicsCompensation);
            }
        }

        public string LblSave
        {
            get
            {
                return this.m_lblSave;
            }

            set
            {
                this.m_lblSave = value;
                this.OnPropertyChanged(() => this.LblSave);
            }
        }
        public string SaveBtnToolTip
        {
            get
            {
                return this.m_savebtnToolTip;
            }

            set
            {
                this.m_savebtnToolTip = value;
                this.OnPropertyChanged(() => this.SaveBtnToolTip);
            }
        }

        public DelegateCommand LoadConfiguration
        {
            get
            {
                return this.m_loadSavedConfigurations;
            }
        }

        public string LoadedFileNmae
        {
            get
            {
                return this.m_loadedFileNmae;
            }

            set
            {
                this.m_loadedFileNmae = value;
                this.OnPropertyChanged(() => this.LoadedFileNmae);
            }
        }

        /// <summary>
        /// Number of compensation points as typed. Setting it recomputes the spacing, for example
        /// 11 points over 0 to 100 gives spacing 10.
        /// </summary>
        public string NumberOfCompensationPoints
        {
            get
            {
                return this.m_numOfErrorCompensationStr;

            }

            set
            {
                this.m_numOfErrorCompensationStr = value;

                try
                {
                    // Parsing uses integer style, so a value such as "10.5" throws and is recorded
                    // as an error.
                    this.m_numOfCompPoints = int.Parse(this.m_numOfErrorCompensationStr, NumberStyles.Integer, CultureInfo.CurrentCulture);
                    this.ValidateNumOfCompensation();
                    this.ComputeCompensationInterval();

                    this.RaisePositionsPropertyChanged();
                    this.RemoveError("NumberOfCompensationPoints");
                    this.Validate();
                }
                catch (Exception)
                {
                    this.AddError("NumberOfCompensationPoints");
                    this.Validate();

                    throw;
                }
            }
        }

        public string OutputFileName { get; set; }

        public ICommand PrintCommand
        {
            get
            {
                return m_printCommand;
            }
        }

        /// <summary>
        /// Reference position, which must lie between start and end in either direction.
        /// </summary>
        public string ReferencePosition
        {
            get
            {
                return this.m_referencePositionStr;

            }

            set
            {
                this.m_referencePositionStr = value;

                try
                {
                    this.m_referencePosition = double.Parse(
                        this.m_referencePositionStr,
                        NumberStyles.Float,
                        CultureInfo.CurrentCulture);
                    if (!this.m_changeInUnits)
                    {
                        this.ValidateReferencePosition();
                        this.ComputeCompensationInterval();
                        this.RemoveAllErrors();
                        this.RaisePositionsPropertyChanged();
                        this.Validate();
                    }
                    else
                    {
                        OnPropertyChanged(() => this.ReferencePosition);
                    }
                }
                catch (Exception)
                {
                    this.AddError("ReferencePosition");
                    this.RemoveError("EndPosition");
                    this.RemoveError("StartPosition");

                    this.RaisePositionsPropertyChanged();
                    this.Validate();

                    throw;
                }
            }
        }

        public bool RequestViewClose
        {
            get
            {
                return m_requestViewClose;
            }
            set
            {
                m_requestViewClose = value;
                this.OnPropertyChanged("RequestViewClose");
            }
        }

        public ICommand SaveConfiguration
        {
            get
            {
                return this.m_saveConfiguration;
            }
        }

        public ListCollectionView SignTypes
        {
            get
            {
                return this.m_signTypes;
            }

            set
            {
                this.m_signTypes = value;
                this.OnPropertyChanged(() => this.SignTypes);
            }
        }

        /// <summary>
        /// Start of the compensation range. It may be larger than EndPosition; the validators and
        /// calculations take min and max.
        /// </summary>
        public string StartPosition
        {
            get
            {
                return this.m_startPositionStr;

            }

            set
            {
                this.m_startPositionStr = value;

                try
                {
                    this.m_startPosition = double.Parse(
                        this.m_startPositionStr,
                        NumberStyles.Float,
                        CultureInfo.CurrentCulture);
                    if (!this.m_changeInUnits)
                    {
                        this.ValidateStartPosition();
                        this.ComputeCompensationInterval();
                        this.RemoveAllErrors();
                        this.RaisePositionsPropertyChanged();
                        this.Validate();
                    }
                    else
                    {
                        OnPropertyChanged(() => this.StartPosition);
                    }
                }
                catch (Exception)
                {
                    this.AddError("StartPosition");
                    this.RemoveError("EndPosition");
                    this.RemoveError("ReferencePosition");

                    this.RaisePositionsPropertyChanged();
                    this.Validate();

                    throw;
                }
            }
        }

        /// <summary>
        /// The as-cast means a view that is not a ListCollectionView is stored as null.
        /// </summary>
        public ICollectionView SupportedFileFormats
        {
            get
            {
                return this.m_formatTypes;
            }

            set
            {
                this.m_formatTypes = value as ListCollectionView;
                this.OnPropertyChanged(() => this.SupportedFileFormats);
            }
        }

        public ListCollectionView TableTypes
        {
            get
            {
                return this.m_tableTypes;
            }

            set
            {
                this.m_tableTypes = value;
                this.OnPropertyChanged(() => this.TableTypes);
            }
        }

        public MeasurementTableViewModel TableViewModel
        {
            get
            {
                return this.m_tableViewModel;
            }

            set
            {
                this.m_tableViewModel = value;
                this.OnPropertyChanged(() => this.TableViewModel);
            }
        }

        public IUnit TargUnit
        {
            get
            {
                return this.m_targUnit;
            }

            set
            {
                this.m_targUnit = value;
                this.OnPropertyChanged(() => this.TargUnit);
            }
        }

        /// <summary>
        /// Test notes, read from the test document by ModuleTestNoteProvider in the constructor;
        /// PrintDoc uses this value for the print model's notes.
        /// </summary>
        public string TestNotesValue
        {
            get
            {
                return  this.m_testNotesValue;
            }
            set
            {
                this.m_testNotesValue = ModuleTestNoteProvider.GetTestComments(this.m_test.TestDoc);
            }
        }

        public string Title
        {
            get
            {
                return this.m_title;
            }

            set
            {
                this.m_title = value;
                this.OnPropertyChanged(() => this.Title);
            }
        }

        public ICommand ViewPdfCommand
        {
            get
            {
                return this.m_viewPdfCommand;
            }
        }
        #endregion Properties

        #region Methods

        /// <summary>
        /// Standard dispose pattern; all cleanup is in Dispose(bool).
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Sets the three positions directly, without notifying, recomputing spacing or recording
        /// errors. The validators then run in start, end, reference order, and the first
        /// inconsistency throws ArgumentException after the new values are already stored.
        /// </summary>
        public void SetParams(double startPosition, double endPosition, double referencePosition)
        {
            this.m_skipValidataion = true;

            this.m_startPosition = startPosition;
            this.m_referencePosition = referencePosition;
            this.m_endPosition = endPosition;

            this.m_skipValidataion = false;

            this.ValidateStartPosition();
            this.ValidateEndPosition();
            this.ValidateReferencePosition();
        }

        /// <summary>
        /// Releases the commands and removes the settings subscription, so settings changes no
        /// longer reach this instance.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.m_exportCommand = null;
                this.m_viewPdfCommand = null;
                this.m_printCommand = null;
                this.ExitCommand = null;
                this.m_generateCompCommand = null;

                this.m_eventAggregator.GetEvent<SettingsChangedEvent>().Unsubscribe(this.m_subToken);
            }
        }

        /// <summary>
        /// Chooses between a PDF preview and a real print. Both use portrait layout.
        /// </summary>
        private static void PrintandViewPdf(bool previewOnly, PrintDocument<ErrorCompPrintModel> document, ErrorCompPrintModel printModel)
        {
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
        /// Adding a key that is already present has no effect, so repeated failures on one field
        /// still count as one error.
        /// </summary>
        private void AddError(string key)
        {
            if (!this.m_valErrors.ContainsKey(key))
            {
                this.m_valErrors.Add(key, true);
            }
        }

        /// <summary>
        /// Runs on the worker thread. It copies the current UI selections into the calculator
        /// before generating, so a generation always uses the settings as they were when it
        /// started.
        /// </summary>
        private void BgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            this.m_loadingProgressViewModel.RequestViewClose = false;

            // The enum name is passed as a string; GetDataForTableDetails later compares it with
            // "Incremental" and "Absolute".
            this.m_compCal.CompensationType = this.m_compensationType.ToString();
            this.m_compCal.CombinedTable = this.m_combinedTable;
            this.m_compCal.CompensationResolution = this.m_compensationResolution;
            this.m_compCal.CompensationInterval = this.m_compensationInterval;
            this.m_compCal.ReferencePosition = this.m_referencePosition;
            this.m_compCal.StartPosition = this.m_startPosition;
            this.m_compCal.EndPosition = this.m_endPosition;
            this.m_compCal.SignConventionError = this.m_signConventionError;
            this.m_compCal.GenerateCompensationValues(this.m_channel, this.m_errUnit, this.m_targUnit);

            e.Result = true;
        }

        /// <summary>
        /// BackgroundWorker raises this on the synchronization context of the thread that started
        /// it. The progress view is asked to close first, so it closes even when the worker failed.
        /// </summary>
        private void BgWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            this.m_loadingProgressViewModel.RequestViewClose = true;
            if (e.Error != null)
            {
                // Rethrows the worker's exception with its original stack trace, so the table,
                // graph and print steps below are skipped.
                ExceptionDispatchInfo.Capture(e.Error).Throw();
            }

            this.PopulateTables(this.m_compCal);
            this.RenderGraphPlot(this.m_compCal);
            this.EnablePrinting();

            this.m_asyncProcessCompleted = true;
        }

        /// <summary>
        /// Turns the measurement decimal count into a unit step string; for example 3 decimals
        /// gives 10^-3 formatted with "F3", which is "0.001" in invariant culture.
        /// </summary>
        private string BuildResolution()
        {
            double resolution = 0.0;
            string longResolutionString = "D";
            if (this.m_measurementRes > 0)
            {
                resolution = Math.Pow(10, -this.m_measurementRes);
                longResolutionString = string.Format("F{0}", this.m_measurementRes);
            }

            return resolution.ToString(longResolutionString, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Generating is allowed only when no field has a recorded validation error.
        /// </summary>
        private bool CanGenerateComp()
        {
            if (this.m_valErrors.Count > 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Print, preview and export are allowed only after a table has been generated.
        /// </summary>
        private bool CanPrint()
        {
            return this.m_generatedCompTable;
        }

        private bool CanSaveConfiguration()
        {
            if (this.m_valErrors.Count > 0)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Position 0 is the first entry added in PopulateConfigurationDefaults (incremental), and
        /// any other position means absolute.
        /// </summary>
        private void CompensationTypes_CurrentChanged(object sender, EventArgs e)
        {
            if (this.m_compensationTypes.CurrentPosition == 0)
            {
                this.m_compensationType = Compensation.CompensationType.Incremental;
            }
            else
            {
                this.m_compensationType = Compensation.CompensationType.Absolute;
            }
        }

        /// <summary>
        /// The field is changed only when the current item is an IUnit, so a null current item
        /// leaves the previous error unit in place.
        /// </summary>
        private void CompensationUnits_CurrentChanged(object sender, EventArgs e)
        {
            IUnit u = this.m_compensationUnits.CurrentItem as IUnit;

            if (u != null)
            {
                this.m_errUnit = u;
            }
        }

        /// <summary>
        /// Spreads the points evenly over the span, whatever the direction: start 100, end 0 and 11
        /// points give (100 - 0) / 10 = 10. With fewer than two points the old interval is kept and
        /// only its string is refreshed.
        /// </summary>
        private void ComputeCompensationInterval()
        {
            double max = Math.Max(this.m_startPosition, this.m_endPosition);
            double min = Math.Min(this.m_startPosition, this.m_endPosition);

            if (this.m_numOfCompPoints > 1)
            {
                this.m_compensationInterval = (max - min) / (this.m_numOfCompPoints - 1);
            }

            // Writes the backing string directly; the callers raise the property notifications
            // afterwards through RaisePositionsPropertyChanged.
            this.m_compensationIntervalStr =
                this.m_compensationInterval.ToString(CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Derives the point count from the interval. The range is widened outward from the
        /// reference position to whole intervals on the grid, and then grid positions are counted.
        /// Example: start 0, end 100, reference 5, interval 10 gives min 5 - 10*ceil(0.5) = -5 and
        /// upper 5 + 10*ceil(9.5) = 105, so (105 - (-5)) / 10 + 1 = 12 points.
        /// </summary>
        private void ComputeNumberOfCompensationPoints()
        {
            double max = Math.Max(this.m_startPosition, this.m_endPosition);
            double min = Math.Min(this.m_startPosition, this.m_endPosition);

            double tempMax = max, tempMin = min;
            // The quotients are rounded to the decimal count of the compensation resolution before
            // Math.Ceiling, so values such as 10.0000000001 that come from floating-point division
            // are not lifted to the next whole number.
            int resolution = GetResolution();
            min = m_referencePosition - (m_compensationInterval * (Math.Ceiling(Math.Round(((m_referencePosition - tempMin) / m_compensationInterval), resolution))));

            double test = m_referencePosition + (m_compensationInterval * (Math.Ceiling(Math.Round(((tempMax - m_referencePosition) / m_compensationInterval), resolution))));
            double noPoints = (Math.Ceiling(Math.Round((test - min) / m_compensationInterval, this.m_targUnit.DefaultPrecision))) + 1;
            double compInterval = this.m_compensationInterval;
            int count = 0;

            // Counts grid positions up to one interval past the larger end. When every position
            // fits, the loop runs to noPoints and count equals noPoints.
            for (; count < noPoints; count++)
            {
                var position = min + (count * compInterval);
                if (this.m_startPosition < this.m_endPosition)
                {
                    if (Math.Round(position, this.m_targUnit.DefaultPrecision) <= this.m_endPosition + compInterval)
                        continue;
                    else
                        break;
                }
                else
                {
                    if (Math.Round(position, this.m_targUnit.DefaultPrecision) <= this.m_startPosition + compInterval)
                        continue;
                    else
                        break;
                }
            }

            this.m_numOfCompPoints = count;

            this.m_numOfErrorCompensationStr =
                this.m_numOfCompPoints.ToString(CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Setting GeneratedCompTable makes CanPrint true; the three commands must then be told to
        /// re-query it.
        /// </summary>
        private void EnablePrinting()
        {
            this.GeneratedCompTable = true;

            this.m_exportCommand.RaiseCanExecuteChanged();
            this.m_printCommand.RaiseCanExecuteChanged();
            this.m_viewPdfCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Starts generation. The worker is wired and started, and then the progress view is shown
        /// through the modal dialog service; the completion handler closes it by setting
        /// RequestViewClose.
        /// </summary>
        private void ExecuteGenerateCompensation()
        {
            this.IsLoading = true;
            this.m_asyncProcessCompleted = false;

            // A new worker is created on each run, so handlers from earlier runs are not attached
            // to it.
            BackgroundWorker bgWorker = new BackgroundWorker();
            bgWorker.RunWorkerCompleted += this.BgWorker_RunWorkerCompleted;
            bgWorker.DoWork += this.BgWorker_DoWork;

            this.m_loadingProgressViewModel = new ProgressViewModel()
            {
                RequestViewClose = false,
                Status = this.m_stringService.GetSettingsCultureString("LoadingErrorComp")
            };

            IProgressView progressView = m_container.Resolve<IProgressView>("ProgressWindow");
            progressView.DataContext = this.m_loadingProgressViewModel;

            bgWorker.RunWorkerAsync();

            this.m_modalDialogService.ShowDialog(progressView, true);
            // Set after the dialog call returns; from then on unit or locale changes trigger
            // regeneration.
            this.m_compensationIsAlreadyGenerated = true;
        }

        private void ExitCommandHandler()
        {
            if (this.CloseErrorCompViewEvent != null)
            {
                this.CloseErrorCompViewEvent(this, new EventArgs());
            }

        }


        /// <summary>
        /// Exports the calculator's current results in the selected REN format. Export exceptions
        /// are shown as an error message and are not rethrown.
        /// </summary>
        private void ExportLECFile()
        {
            var leCfileExporter = new LecFileExporter(this.m_saveDlgService, this.m_compCal, this.m_test.TestDoc, 
                this.m_errUnit, this.m_modalDialogService, this.TargUnit, m_targetRes, this.m_stringService);

            leCfileExporter.CurrentFileFormat = this.m_currentFileFormat;
            try
            {
                leCfileExporter.Export();
            }
            catch (Exception er)
            {

                this.m_modalDialogService.ShowMsg(this.m_stringService.GetString("FileSavingFailedErrorMessage") + er.Message, "Error", MessageBoxImage.Error);
            }
        }

        private void FormatTypes_CurrentChanged(object sender, EventArgs e)
        {
            this.m_currentFileFormat = this.m_formatTypes.CurrentItem as string;
        }

        /// <summary>
        /// Finds the two calculator positions around a target position, both converted to the
        /// target unit, and the linear weight between them. Example for forward runs with positions
        /// 0, 10, 20 and target 15: the search stops at index 2 (20), so left is 1 and right is 2,
        /// and factor = (15 - 10) / (20 - 10) = 0.5.
        /// </summary>
        private void GetAdjancentPositions(double targetPosition, out int leftCompPosition, out int rightCompPosition, out double factor)
        {
            leftCompPosition = 0;
            rightCompPosition = 0;
            factor = 0.5;

            int count = this.m_compCal.Positions.Count;

            // The direction of the first run decides which way the position list is searched.
            if (this.GetFirstRunDirection() == 0) // Up
            {
                int runPointIndex = 0;
                int maxPointIndex = count - 1;
                double currentTargetPos = 0.0;
                // find the indices just before and after the target position
                do
                {
                    // The index is increased before it is read, so the first position compared is
                    // at index 1. The loop stops at the first position that is not below the
                    // target, or at the last index.
                    runPointIndex++;
                    var tmpPos = this.m_compCal.Positions[runPointIndex];
                    tmpPos = tmpPos.ToUnit(this.m_targUnit);

                    currentTargetPos = tmpPos.Quantity;
                }
                while (targetPosition > currentTargetPos && runPointIndex < maxPointIndex);

                rightCompPosition = runPointIndex;
                leftCompPosition = runPointIndex - 1;
            }
            else // Down
            {
                // The search starts at the last index and moves down, stopping at the first
                // position not above the target, or at index 0. Left is then the higher index:
                // positions 0, 10, 20 and target 15 give left 2 (20), right 1 (10), and factor (15
                // - 20) / (10 - 20) = 0.5.
                int runPointIndex = count - 1;
                double currentTargetPos = 0.0;
                do
                {
                    runPointIndex--;
                    var tmpPos = this.m_compCal.Positions[runPointIndex];
                    tmpPos = tmpPos.ToUnit(this.m_targUnit);

                    currentTargetPos = tmpPos.Quantity;
                }
                while (targetPosition < currentTargetPos && runPointIndex > 0);

                leftCompPosition = runPointIndex + 1;
                rightCompPosition = runPointIndex;
            }

            // percent
            var leftMeasurement = this.m_compCal.Positions[leftCompPosition];
            var leftQuantity = leftMeasurement.ToUnit(this.m_targUnit);
            double positionLeftOfTarget = leftQuantity.Quantity;

            var rightMeasurement = this.m_compCal.Positions[rightCompPosition];
            var rightQuantity = rightMeasurement.ToUnit(this.m_targUnit);
            double positionRightOfTarget = rightQuantity.Quantity;

            // Targets outside the outermost pair give a factor below 0 or above 1, which extends
            // the line between that pair beyond the range.
            factor = (targetPosition - positionLeftOfTarget) / (positionRightOfTarget - positionLeftOfTarget);
        }

        // logic below should match the auto compensating and returning values logic
        private double GetCompensatedValue(IList<double> absError, int leftCompPosition, int rightCompPosition, double factor)
        {
            // Linear interpolation between two compensation values. With values 2 and 4 and factor
            // 0.25 the result is 0.75*2 + 0.25*4 = 2.5, or -2.5 when the "as errors" sign
            // convention is selected.
            double before = 0.0;
            double after = 0.0;
            double sign = 1.0;

            if (this.m_signConventionError)
            {
                sign = -1;
            }

            before = sign * absError[leftCompPosition];
            after = sign * absError[rightCompPosition];

            return (1.0 - factor) * before + factor * after;
        }

        /// <summary>
        /// Captures the settings that are saved to file. The combined-table flag goes into
        /// CompensationType and the incremental or absolute choice into CalculationType.
        /// SetErrorCompConfigurationFromLoadedFile reads them back with the same mapping.
        /// </summary>
        private ErrorCompnesationConfiguration GetCurrentErrorCompConfiguration()
        {
            return new ErrorCompnesationConfiguration
            {
                CompensationType = this.m_combinedTable,
                CalculationType = this.m_compensationType,
                CompensationResolution = this.CompensationResolution,
                ResolutionUnitDimension = this.m_errUnit.ParentDimension.Name,
                ResolutionUnitName = this.m_errUnit.Name,
                SignConvention = this.m_signConventionError,
                ExportFormatType = this.m_currentFileFormat
            };
        }

        /// <summary>
        /// Returns 0 when the first run approaches forward and 1 otherwise; GetAdjancentPositions
        /// uses this to choose its search direction.
        /// </summary>
        private int GetFirstRunDirection()
        {
            if (this.m_test.TestDoc.Result.Runs[0].ApproachDirection == ApproachDirectionKind.Forward)
                return 0;
            return 1;
        }

        /// <summary>
        /// Returns the number of decimals in the compensation resolution, checked up to 9: 1 gives
        /// 0, 0.0001 gives 4. If no rounding up to 9 decimals matches, the loop ends and 10 is
        /// returned.
        /// </summary>
        private int GetResolution()
        {
            int i = 0;
            for (i = 0; i < 10; i++)
            {
                if (m_compensationResolution == Math.Round(m_compensationResolution, i))
                {
                    break;
                }
            }
            return i;
        }

        /// <summary>
        /// Loads a saved configuration. A cancelled dialog, or a path that does not exist, returns
        /// without changes. A file whose root does not match the configuration type clears the
        /// displayed name and throws InvalidOperationException. The reader is closed in the finally
        /// block.
        /// </summary>
        private void LoadSavedConfiguration()
        {
            XmlReader xmlReader = null;
            XmlSerializer s = null;

            this.m_openFileDlgService.Filter = "Error comp. config files|*.config";
            this.m_configFileName = this.m_openFileDlgService.ShowOpenFileDialog(
                SettingsManager.Instance.LastOpenedErrorCompLocation,
                this.m_stringService.GetString("LoadConfiguration"));

            if (string.IsNullOrEmpty(this.m_configFileName))
            {
                return;
            }

            if (File.Exists(this.m_configFileName))
            {
                try
                {
                    var fileInfo = new FileInfo(this.m_configFileName);

                    // The file name is shown before deserialization, so it is visible while the
                    // configuration is applied; the mismatch branch below clears it again.
                    this.LoadedFileNmae = fileInfo.Name;
                    this.CollapseFileName = true;

                    s = new XmlSerializer(typeof(ErrorCompnesationConfiguration));
                    xmlReader = XmlReader.Create(this.m_configFileName);

                    // CanDeserialize checks whether the reader is at the serializer's expected
                    // root element, without consuming the document.
                    if (s.CanDeserialize(xmlReader))
                    {
                        this.m_loadedConfig = (ErrorCompnesationConfiguration)s.Deserialize(xmlReader);
                        // The unit service is attached before
                        // SetErrorCompConfigurationFromLoadedFile reads ResolutionUnit from the
                        // loaded configuration.
                        this.m_loadedConfig.UnitService = this.m_unitService;
                        this.SetErrorCompConfigurationFromLoadedFile();
                        SettingsManager.UpdateLastUsedErrorCompSettingsLocation(this.m_configFileName);
                    }
                    else
                    {
                        string exceptionString = this.m_stringService.GetString("ErrorFileLoading");
                        this.LoadedFileNmae = string.Empty;
                        this.CollapseFileName = false;
                        throw new InvalidOperationException(exceptionString);
                    }
                }
                finally
                {
                    xmlReader.Close();
                }
            }
        }

        /// <summary>
        /// Reacts only to setting keys containing "Unit" or "Locale". Positions and spacing are
        /// reset from the test's first and last targets in the new target unit, a previously
        /// generated table is regenerated, and the title is rebuilt.
        /// </summary>
        private void OnSettingsChanged(SettingsModelPayload changes)
        {
            if (changes.SettingsKey.Contains("Unit") || changes.SettingsKey.Contains("Locale"))
            {
                // Set before the positions are rewritten, so each setter only stores and notifies
                // instead of cross-validating values in mixed units.
                m_changeInUnits = true;
                this.TargUnit = SettingsManager.Instance.GetLocalTargetUnit(this.m_test.TestDoc, out m_targetRes);
                LblCompensationTable = this.m_stringService.GetSettingsCultureString("LblCompensationTable");
                LblGraphicsCompensation = this.m_stringService.GetSettingsCultureString("LblGraphicsCompensation");

                Measurement temp1 = this.m_test.TestDoc.Method.TargetInfo.FirstTarget;
                Measurement temp2 = this.m_test.TestDoc.Method.TargetInfo.LastTarget;
                // Concatenating with "" formats in the current culture, which matches the
                // CurrentCulture parse in the setters. The reference is reset to the first target
                // even if the test has a zero-point offset.
                this.StartPosition = temp1.ToUnit(m_targUnit).Quantity + "";
                this.ReferencePosition = temp1.ToUnit(m_targUnit).Quantity + "";
                this.EndPosition = temp2.ToUnit(m_targUnit).Quantity + "";
                // Even spacing between targets; for example first 0, last 100 and 11 targets gives
                // 100 / 10 = 10. The CompensationInterval setter then recomputes the point count
                // and still validates it.
                double d = Math.Abs(temp2.ToUnit(m_targUnit).Quantity - temp1.ToUnit(m_targUnit).Quantity) / (this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets - 1);
                CompensationInterval = d + "";
                if (m_compensationIsAlreadyGenerated)
                {
                    ExecuteGenerateCompensation();
                }
                m_changeInUnits = false;
                // The title field is written directly and then notified explicitly, so the rebuilt
                // channel name appears in the new locale.
                m_title = this.m_stringService.GetString("ErrorCompensation") + " - " + this.m_test.TestDoc.Name
                + " : " + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_test.TestDoc.Channels[m_channel].DisplayName);
                OnPropertyChanged(() => Title);
            }
        }

        /// <summary>
        /// Offers every unit of the error unit's dimension. The change handler is attached before
        /// MoveCurrentTo, so selecting the default also passes through
        /// CompensationUnits_CurrentChanged.
        /// </summary>
        private void PopulateCompUnits()
        {
            this.m_units = this.ErrorUnit.ParentDimension.Units.Values.ToList();
            // The list view is built from a separate list copy of m_units;
            // SetErrorCompConfigurationFromLoadedFile searches m_units and then selects the match
            // in this view.
            this.m_compensationUnits = new ListCollectionView(this.m_units.ToList());
            this.m_compensationUnits.CurrentChanged += this.CompensationUnits_CurrentChanged;
            this.m_compensationUnits.MoveCurrentTo(this.ErrorUnit);

        }

        /// <summary>
        /// Builds the selection lists, whose order the CurrentChanged handlers depend on: position
        /// 0 is unidirectional (combined), incremental, and "as errors".
        /// </summary>
        private void PopulateConfigurationDefaults()
        {
            var tableTypes = new List<string>();
            tableTypes.Add(this.m_stringService.GetString("RunTypeUnidirectional"));
            // The bidirectional table type is offered only for bidirectional tests, so
            // unidirectional tests get a single table type.
            if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                tableTypes.Add(this.m_stringService.GetString("RunTypeBidirectional"));

            this.m_tableTypes = new ListCollectionView(tableTypes);
            this.m_tableTypes.CurrentChanged += this.TableTypes_CurrentChanged;
            // A new ListCollectionView normally makes its first item current, so the combined
            // table is on by default.
            this.m_combinedTable = this.m_tableTypes.CurrentPosition == 0;

            var compTypes = new[]
            {
                this.m_stringService.GetString("LblIncremental"), this.m_stringService.GetString("LblAbsolute")
            };

            this.m_compensationTypes = new ListCollectionView(compTypes);
            this.m_compensationTypes.CurrentChanged += this.CompensationTypes_CurrentChanged;

            var signTypes = new[]
            {
                this.m_stringService.GetString("LblAsErrors"),
                this.m_stringService.GetString("LblAsCompensation")
            };


            this.m_signTypes = new ListCollectionView(signTypes);
            this.m_signTypes.CurrentChanged += this.SignTypes_CurrentChanged;
            // Selecting the last entry fires SignTypes_CurrentChanged, which makes "as
            // compensation" the default and sets m_signConventionError to false.
            this.m_signTypes.MoveCurrentToLast();

            // The export formats are fixed strings; the saved configuration stores the chosen
            // string, and it is reselected by value.
            var formatTypes = new[] { "LEC.REN", "LEC2.REN" };
            this.m_formatTypes = new ListCollectionView(formatTypes);
            this.m_formatTypes.CurrentChanged += this.FormatTypes_CurrentChanged;

            // Test-derived positions and spacing are filled last, after the lists exist.
            this.PopulateTestParams();
        }

        /// <summary>
        /// Builds the table from the calculator's last results. The first column holds the
        /// positions at the target resolution, followed by one or two error columns. The title
        /// joins the compensation type label, the table label and the error unit symbol in
        /// parentheses.
        /// </summary>
        private void PopulateTables(CompensationCalculator compCal)
        {
            var positionColumn = new MeasurementTableColumn(this.m_stringService.GetSettingsCultureString("Position"), new MeasurementCollection(compCal.Positions), m_targetRes, false);
            var columns = new List<MeasurementTableColumn>();
            columns.Add(positionColumn);


            this.GenerateTableColumns(compCal, columns);

            string compensationTableName = String.Empty;
            if (this.m_compensationType == Compensation.CompensationType.Absolute)
            {
                compensationTableName = this.m_stringService.GetSettingsCultureString("LblAbsolute");
            }
            else
            {
                compensationTableName = this.m_stringService.GetSettingsCultureString("LblIncremental");
            }

            this.TableViewModel = new MeasurementTableViewModel(
                compensationTableName + " " + this.m_stringService.GetSettingsCultureString("ErrorCompensationTable") + " (" + this.m_errUnit.Symbol + ")",
                columns,
                this.m_errUnit,
                this.m_targUnit,
                0, m_targetRes);
        }

        /// <summary>
        /// Combined tables get one column from the first error array. Separate tables get forward
        /// and backward columns from the first and second arrays. Incremental or absolute values
        /// are chosen by the current compensation type. Each header includes the resolution string
        /// as typed.
        /// </summary>
        private void GenerateTableColumns(CompensationCalculator compCal, List<MeasurementTableColumn> columns)
        {
            if (this.m_combinedTable)
            {
                string header1 = string.Format("{0} ({1} : {2})", this.m_stringService.GetSettingsCultureString("RunTypeUnidirectional"), this.m_stringService.GetSettingsCultureString("LblScale"), this.m_compensationResolutionStr);

                if (this.m_compensationType == Compensation.CompensationType.Absolute)
                {
                    var absCollection = new MeasurementCollection(compCal.AbsError1, this.m_errUnit);
                    var absColumn = new MeasurementTableColumn(header1, absCollection, 0, true);
                    columns.Add(absColumn);
                }
                else
                {
                    var incrCollection = new MeasurementCollection(compCal.IncrError1, this.m_errUnit);
                    var incrColumn = new MeasurementTableColumn(header1, incrCollection, 0, true);
                    columns.Add(incrColumn);
                }

                // The backlash line is produced only for combined tables of bidirectional tests.
                if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    var error = compCal.ComputeBacklashError(m_channel, this.m_errUnit);
                    BacklashError = this.m_stringService.GetSettingsCultureString("BacklashError") + ": " + error + " " + this.m_errUnit.Symbol;
                }
            }
            else
            {
                // Separate forward and backward columns clear the backlash text.
                BacklashError = "";

                string header1 = string.Format("{0} ({1} : {2})", this.m_stringService.GetSettingsCultureString("FwDirection"), this.m_stringService.GetSettingsCultureString("LblScale"), this.m_compensationResolutionStr);
                string header2 = string.Format("{0} ({1} : {2})", this.m_stringService.GetSettingsCultureString("BwDirection"), this.m_stringService.GetSettingsCultureString("LblScale"), this.m_compensationResolutionStr);

                if (this.m_compensationType == Compensation.CompensationType.Absolute)
                {
                    var absCollection1 = new MeasurementCollection(compCal.AbsError1, this.m_errUnit);
                    var absColumn1 = new MeasurementTableColumn(header1, absCollection1, 0, true);
                    columns.Add(absColumn1);

                    var absCollection2 = new MeasurementCollection(compCal.AbsError2, this.m_errUnit);
                    var absColumn2 = new MeasurementTableColumn(header2, absCollection2, 0, true);
                    columns.Add(absColumn2);
                }
                else
                {
                    var incrCollection1 = new MeasurementCollection(compCal.IncrError1, this.m_errUnit);
                    var incrColumn1 = new MeasurementTableColumn(header1, incrCollection1, 0, true);
                    columns.Add(incrColumn1);

                    var incrCollection2 = new MeasurementCollection(compCal.IncrError2, this.m_errUnit);
                    var incrColumn2 = new MeasurementTableColumn(header2, incrCollection2, 0, true);
                    columns.Add(incrColumn2);
                }
            }
        }

        /// <summary>
        /// Sets the defaults from the test. Start and end come from the first and last targets, and
        /// the reference comes from the zero-point offset parameter when present, otherwise from
        /// the start. The spacing is the even target step.
        /// </summary>
        private void PopulateTestParams()
        {
            var minimumTarget = this.m_test.TestDoc.Method.TargetInfo.FirstTarget;

            this.StartPosition = minimumTarget.ToUnit(this.m_targUnit).Quantity + "";

            if (this.m_test.TestDoc.Result.TestParameters.ContainsKey("Zero_point_offset_position"))
            {
                var refPos = this.m_test.TestDoc.Result.GetParam<Measurement>("Zero_point_offset_position");
                this.ReferencePosition = refPos.ToUnit(this.m_targUnit).Quantity + "";
            }
            else
            {
                // Copies the start string, so the reference parses to the same value.
                this.ReferencePosition = this.StartPosition;
            }

            var lastTarget = this.m_test.TestDoc.Method.TargetInfo.LastTarget;

            this.EndPosition = lastTarget.ToUnit(this.m_targUnit).Quantity + "";

            double stepSize = Math.Abs(lastTarget.ToUnit(this.m_targUnit).Quantity - minimumTarget.ToUnit(this.m_targUnit).Quantity) / (this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets - 1);
            // The spacing is formatted with the target unit's decimal count; for example a step of
            // 12.5 with 3 decimals becomes "12.500" in the current culture.
            string compResFormat = string.Format("F{0}", this.m_targetRes);
            this.CompensationInterval = (stepSize.ToString(compResFormat)) + "";
            
        }

        /// <summary>
        /// Prints or previews a report. It renders the current graph to a temporary PNG, fills an
        /// ErrorCompPrintModel from the calculator's last results and the test document, and passes
        /// it with a header to the XSLT-based print document.
        /// </summary>
        private void PrintDoc(bool previewOnly = false)
        {
            var dynamicCulture = SettingsManager.Instance.GetCurrentCulture();

            // A test with no runs is rejected before any files are written.
            if (this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns == 0)
            {
                throw new ArgumentException(this.m_stringService.GetString("NullTestDocumentMessage"));
            }

            // The graph is switched to black-and-white only for the PNG export (1100 x 650 at 96
            // dpi) and then set back to the Black style.
            this.GraphData.SwitchStyle(GraphControlViewModel.Styles.BWMode);
            PngExporter.Export(this.GraphData.GraphData, Path.GetTempPath() + "ErrorCompensataion_Stats_Print.png", 1100, 650, OxyColors.White, 96);
            this.GraphData.SwitchStyle(GraphControlViewModel.Styles.Black);

            string inputXmlPath = Path.GetTempPath() + "\\ErrorCompensataion_Stats_Print.xml";
            // Output goes to OutputFileName when it is set; otherwise an HTML file is placed in
            // the temp folder.
            string outputHTMLFile = string.IsNullOrEmpty(this.OutputFileName)
                ? Path.GetTempPath() + "\\ErrorCompensataion_Stats_Print.html"
                : this.OutputFileName;
            var document = new PrintDocument<ErrorCompPrintModel>("ErrorCompensataion_Stats_Print.xslt", inputXmlPath, outputHTMLFile);

            // These labels come from the calculator's stored settings, so they describe the last
            // generation, not the current selections.
            string combinedSelected = this.m_compCal.CombinedTable ? this.m_stringService.GetString("RunTypeUnidirectional") : this.m_stringService.GetString("RunTypeBidirectional");
            string signConvention = this.m_compCal.SignConventionError
                ? this.m_stringService.GetString("LblAsErrors")
                : this.m_stringService.GetString("LblAsCompensation");
            var measAxis = this.m_test.TestDoc.AxesUnderTest.Axes.FirstOrDefault();
            string axisName = "";
            if (measAxis != null)
            {
                axisName = measAxis.Name;
            }   
            
            ErrorCompPrintModel printModel;
            string compType = this.m_compensationType == Compensation.CompensationType.Absolute
                ? this.m_stringService.GetString("LblAbsolute")
                : this.m_stringService.GetString("LblIncremental");
            printModel = new ErrorCompPrintModel
            {
                Tabletype = combinedSelected,
                TestNotes = this.TestNotesValue,
                CommentExistence = ((this.TestNotesValue != null) && (this.TestNotesValue != "")) ? true : false,
                IsCombined = m_compCal.CombinedTable,
                Compensationtype = compType,
                Compensationresolution = m_compCal.CompensationResolution.ToString(dynamicCulture),
                Signconvention = signConvention,
                Referenceposition = m_compCal.ReferencePosition.ToString(dynamicCulture),
                Compensationstart = m_compCal.StartPosition.ToString(dynamicCulture),
                Compensationend = m_compCal.EndPosition.ToString(dynamicCulture),
                Compensationspacing = m_compCal.CompensationInterval.ToString(dynamicCulture),
                NumberofCompensationPoint = this.NumberOfCompensationPoints,
                StyleSheetPath = SettingsManager.Instance.PrintStylePath,
                CompanyLogo = SettingsManager.Instance.LogoPath,
                TestDateValue = this.m_test.TestDoc.Date,
                BacklashError = this.BacklashError,
                ErrorUnit = this.ErrorUnit.Symbol,
                TargetUnit = this.TargUnit.Symbol,
                MachineName = this.m_test.TestDoc.AxesUnderTest.Machine.Name,
                SerialNumber = this.m_test.TestDoc.AxesUnderTest.Machine.SerialNumber,
                AxisName = axisName,
                CharacteristicName = m_channel,
                IsBidirectional = m_test.TestDoc.Method.TargetInfo.IsBidirectional,
                NumTargets = m_test.TestDoc.Method.TargetInfo.NumberOfTargets,
            };

            // Run info joins the run count, the run sequence kind and "unidir" or "bidir"; targets
            // join the target count and the target sequence kind.
            string runType = "unidir";
            if (this.m_test.TestDoc.Method.TargetInfo != null)
            {
                if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                    runType = "bidir";

                printModel.RunInfo = this.m_test.TestDoc.Method.TargetInfo.NumberOfRuns + " " + this.m_test.TestDoc.Method.TargetInfo.RunSequenceKind + " " + runType;
                printModel.Targets = this.m_test.TestDoc.Method.TargetInfo.NumberOfTargets + " " + this.m_test.TestDoc.Method.TargetInfo.TargetSequenceKind;
            }

            this.GetDataForTableDetails(dynamicCulture, printModel);
            document.Header = new PrintDocumentHeader()
            {
                Title = m_stringService.GetString("ErrorCompensation") + " - " + m_test.TestDoc.Name,
                LogoImagePath = SettingsManager.Instance.LogoPath,
                Information = m_test.TestDoc.Method.Title,
                Author = m_stringService.GetSettingsCultureString("LblOperator") + ": " + m_test.TestDoc.Result.Operator,
                ChannelName = SettingsManager.Instance.DecodeChannelNamesToIsoStandard(m_test.TestDoc.Channels[m_channel].DisplayName)
            };
            PrintandViewPdf(previewOnly, document, printModel);


        }

        /// <summary>
        /// Chooses the rows for the printout from the calculator's string type and combined flag:
        /// two error arrays for separate tables, the first array only for combined tables.
        /// </summary>
        private void GetDataForTableDetails(CultureInfo dynamicCulture, ErrorCompPrintModel printModel)
        {
            if (this.m_compCal.CombinedTable == false)
            {
                if (this.m_compCal.CompensationType.Equals("Incremental"))
                {
                    this.GetForwardDataForUncombinedTable(dynamicCulture, printModel, this.m_compCal.IncrError1, this.m_compCal.IncrError2);

                }
                if (this.m_compCal.CompensationType.Equals("Absolute"))
                {
                    this.GetForwardDataForUncombinedTable(dynamicCulture, printModel, this.m_compCal.AbsError1, this.m_compCal.AbsError2);

                }

            }
            else
            {
                if (this.m_compCal.CompensationType.Equals("Incremental"))
                {
                    this.GetForwardDataForCombinedTable(dynamicCulture, printModel, this.m_compCal.IncrError1);
                }
                if (this.m_compCal.CompensationType.Equals("Absolute"))
                {
                    this.GetForwardDataForCombinedTable(dynamicCulture, printModel, this.m_compCal.AbsError1);
                }
            }

        }

        /// <summary>
        /// Adds one printed row per calculator position, numbered from 1, with the position at its
        /// own resolution in the given culture and the forward error value. error1 must have at
        /// least as many entries as Positions.
        /// </summary>
        private void GetForwardDataForCombinedTable(CultureInfo dynamicCulture, ErrorCompPrintModel printModel,
            IList<double> error1)
        {
            for (var i = 0; i < this.m_compCal.Positions.Count; i++)
            {
                var data = new StatsData
                {
                    Index = (i + 1) + "",
                    Positions = this.m_compCal.Positions[i].ToString(this.m_compCal.Positions[i].Resolution, dynamicCulture),
                    FwDirection = error1[i].ToString()
                };

                printModel.ErrorCompensation.Add(data);
            }
        }

        /// <summary>
        /// Like the combined version, but each row also gets a backward value from error2.
        /// </summary>
        private void GetForwardDataForUncombinedTable(CultureInfo dynamicCulture, ErrorCompPrintModel printModel,
            IList<double> error1, IList<double> error2)
        {
            for (var i = 0; i < this.m_compCal.Positions.Count; i++)
            {
                var data = new StatsData
                {
                    Index = (i + 1) + "",
                    Positions = this.m_compCal.Positions[i].ToString(this.m_compCal.Positions[i].Resolution, dynamicCulture),
                    FwDirection = error1[i].ToString(),
                    BwDirection = error2[i].ToString()
                };

                printModel.ErrorCompensation.Add(data);
            }
        }

        private void PrintHandler()
        {
            this.PrintDoc();
        }

        private void PrintPreviewHandler()
        {
            this.PrintDoc(true);
        }

        /// <summary>
        /// Raises change notifications for all five linked inputs, because editing one can change
        /// the others' values or their validation state.
        /// </summary>
        private void RaisePositionsPropertyChanged()
        {
            this.OnPropertyChanged(() => this.StartPosition);
            this.OnPropertyChanged(() => this.EndPosition);
            this.OnPropertyChanged(() => this.ReferencePosition);
            this.OnPropertyChanged(() => this.NumberOfCompensationPoints);
            this.OnPropertyChanged(() => this.CompensationInterval);
        }

        /// <summary>
        /// Clears the error keys of the three positions, which are validated against each other.
        /// </summary>
        private void RemoveAllErrors()
        {
            this.RemoveError("ReferencePosition");
            this.RemoveError("EndPosition");
            this.RemoveError("StartPosition");
        }

        private void RemoveError(string key)
        {
            if (this.m_valErrors.ContainsKey(key))
            {
                this.m_valErrors.Remove(key);
            }
        }

        /// <summary>
        /// Builds a new graph: an x axis in the target unit, a y axis in the error unit, and a raw
        /// and a compensated series for each run. The result is assigned to GraphData only at the
        /// end, so the view keeps the old graph until the new one is complete.
        /// </summary>
        private void RenderGraphPlot(CompensationCalculator compCal)
        {
            if (this.m_test.TestDoc == null)
            {
                return;
            }

            var graphData = new GraphControlViewModel(SettingsManager.Instance.GetCurrentCulture(), this.m_eventAggregator);

            string localizedRunString = m_stringService.GetSettingsCultureString("LblRuns");
            graphData.AddXAxis(this.m_stringService.GetSettingsCultureString("AxisPosition"), this.TargUnit.Symbol, "AxisPosition", AxisPosition.Bottom, true);
            // The y axis is shared by measured errors and compensated values, both in the error
            // unit.
            graphData.AddYAxis(this.m_stringService.GetSettingsCultureString("ErrorAndCompensation"), this.ErrorUnit.Symbol, "ErrorComp", AxisPosition.Left, true, 0.05, 0.95, 20);

            var unitSpecs = new GraphUnitSpecs(
                this.TargUnit.Symbol,
                this.m_targetRes,
                this.m_errUnit.Symbol,
                this.m_measurementRes);

            int count = 1;
            this.GenerateGraphData(compCal, graphData, localizedRunString, ref unitSpecs, ref count);

            if (graphData.BWMode)
            {
                graphData.UpdateGraph(true);
            }

            this.GraphData = graphData;
        }

        /// <summary>
        /// Adds two series per test run. The raw series is translucent with markers, and the
        /// compensated series is a dashed line in the same colour. For bidirectional tests,
        /// backward runs use palette colour 6 and forward runs colour 4; unidirectional tests use
        /// colour 4 for every run.
        /// </summary>
        private void GenerateGraphData(CompensationCalculator compCal, GraphControlViewModel graphData, string localizedRunString, ref GraphUnitSpecs unitSpecs, ref int count)
        {
            foreach (ITestRun run in this.m_test.TestDoc.Result.Runs)
            {
                // for bidirectional don't show reverse runs or they'll just look like
                // it's running backwards.
                var forward = true;
                // For unidirectional tests every run is treated as forward.
                if (this.m_test.TestDoc.Method.TargetInfo.IsBidirectional)
                {
                    forward = run.ApproachDirection == ApproachDirectionKind.Forward;
                }

                var rawColor = OxyColor.FromArgb(255, BrushPalette.ColourList[6].R, BrushPalette.ColourList[6].G, BrushPalette.ColourList[6].B);

                if (forward)
                {
                    rawColor = OxyColor.FromArgb(255, BrushPalette.ColourList[4].R, BrushPalette.ColourList[4].G, BrushPalette.ColourList[4].B);
                }

                var raw = new LonsbroughLineSeries(
                    m_stringService.GetSettingsCultureString("RawLabel") + " " + ((TestRun)run).ToString(localizedRunString),
                    unitSpecs);

                LonsbroughLineSeries comp = new LonsbroughLineSeries(
                    this.m_stringService.GetSettingsCultureString("CompLabel") + " " + ((TestRun)run).ToString(localizedRunString),
                    unitSpecs)
                { StrokeThickness = 2, Color=rawColor};

                this.AddPointsToGraph(compCal, run, forward, raw, comp);

                if (!graphData.BWMode)
                {
                    graphData.UpdateGraph(true);
                }

                // Styling is applied after the points are added; the raw series uses alpha 100 of
                // the run colour.
                raw.Color = OxyColor.FromAColor(100, rawColor);
                raw.MarkerSize = 2;
                raw.MarkerType = MarkerType.Circle;
                raw.MarkerFill = OxyColors.White;
                raw.MarkerStroke = rawColor;
                raw.MarkerStrokeThickness = 1;
                raw.Size = 1;
                raw.StrokeThickness = 1;
                raw.LineStyle = LineStyle.Solid;
                graphData.AddSeries(raw);

                comp.Color = rawColor;
                comp.LineStyle = LineStyle.Dash;
                comp.Size = 2;
                comp.StrokeThickness = 2;
                graphData.AddSeries(comp);

                count++;
            }
        }

        /// <summary>
        /// For each nominal target, the x value is the target in the target unit and the y value is
        /// the measured channel error in the error unit, plotted as a raw point. The compensated
        /// point adds the interpolated compensation times the resolution; for example an error of 3
        /// with interpolated compensation -3 and resolution 1 plots at 0.
        /// </summary>
        private void AddPointsToGraph(CompensationCalculator compCal, ITestRun run, bool forward,
            LonsbroughLineSeries graph, LonsbroughLineSeries compGraph)
        {
            for (var i = 0; i < run.NominalTargets.Count; i++)
            {
                int leftCompPosition, rightCompPosition;
                double factor = 0.0;
                double xVal = 0.0;
                double yVal = 0.0;
                
                var positionMeasurement = (run.NominalTargets[i].ToUnit(this.TargUnit));
                xVal = positionMeasurement.Quantity;
                var errorMeasurement = run.ChannelMeasurements[this.m_channel][i].Value.ValueOf;
                errorMeasurement = (errorMeasurement.ToUnit(this.ErrorUnit));
                yVal = errorMeasurement.Quantity;
                    
                graph.Points.Add(new DataPoint(xVal, yVal));

                double correction = 0.0;

                this.GetAdjancentPositions(xVal, out leftCompPosition, out rightCompPosition, out factor);

                // Forward runs, and every run of a combined table, use the first absolute array;
                // backward runs of separate tables use the second. Absolute arrays are used even
                // when the table shows incremental values.
                if (forward || this.m_combinedTable)
                {
                    correction = yVal;
                    // Compute the compensattion for this scatter plot postion.
                    var absErrCorrected = this.GetCompensatedValue(this.m_compCal.AbsError1, leftCompPosition, rightCompPosition, factor);
                    correction += (absErrCorrected * compCal.CompensationResolution);
                }
                else
                {
                    correction = yVal;
                    // Compute the compensation for this scatter plot postion.
                    var absErrCorrected = this.GetCompensatedValue(this.m_compCal.AbsError2, leftCompPosition, rightCompPosition, factor);
                    correction += (absErrCorrected * compCal.CompensationResolution);
                
                }

                
                compGraph.Points.Add(new DataPoint(xVal, correction));
                
            }
        }        

        /// <summary>
        /// Writes the current settings as XML to a file chosen in a save dialog. A cancelled dialog
        /// returns without writing. After a successful write the displayed file name and the last
        /// used location are updated.
        /// </summary>
        private void SaveCurrentConfiguration()
        {
            string fileName = string.Empty;
            string machineName = string.Empty;
            string filePrefix = string.Empty;
            ErrorCompnesationConfiguration errCompConfig = null;

            machineName = "Machine";
            if (!string.IsNullOrEmpty(machineName))
            {
                Regex illegalInFileName = new Regex(@"[\/:""*?<>|]");
                machineName = illegalInFileName.Replace(
                    this.m_test.TestDoc.AxesUnderTest.Machine.Name,
                    "_");

                machineName = this.m_stringService.GetString("Machine");
            }

            // The suggested name joins the localized "Machine" string and a fixed suffix, giving
            // <prefix>-ErrorCompConfig.config.
            filePrefix = machineName + "-" + "ErrorCompConfig";
            string extn = "config";

            string filenametoSave = filePrefix + "." + extn;
            this.m_saveDlgService.Filter = "Error comp. config files|*.config";
            fileName = this.m_saveDlgService.ShowSaveFileDialog(filenametoSave);
            if (string.IsNullOrEmpty(fileName))
            {
                return;
            }

            errCompConfig = this.GetCurrentErrorCompConfiguration();

            XmlDocument doc = new XmlDocument();
            XmlSerializer s = new XmlSerializer(typeof(ErrorCompnesationConfiguration));

            // The writer is flushed before the existence check, so the check runs after the
            // serialized content has been written out.
            using (XmlWriter writer = XmlWriter.Create(fileName))
            {
                s.Serialize(writer, errCompConfig);
                writer.Flush();
                if (File.Exists(fileName))
                {
                    var fileInfo = new FileInfo(fileName);

                    this.LoadedFileNmae = fileInfo.Name;
                    SettingsManager.UpdateLastUsedErrorCompSettingsLocation(fileName);
                }
            }
        }

        /// <summary>
        /// Applies a loaded configuration by moving the current item of each selection list. This
        /// fires the CurrentChanged handlers, which update the fields, so the fields and the
        /// on-screen selections stay in step.
        /// </summary>
        private void SetErrorCompConfigurationFromLoadedFile()
        {
            IUnit u = null;
            IUnit loadedResUnit = null;

            if (this.m_loadedConfig != null)
            {
                if (this.m_loadedConfig.CompensationType)
                {
                    this.m_tableTypes.MoveCurrentToPosition(0);
                }
                else
                {
                    this.m_tableTypes.MoveCurrentToPosition(1);
                }

                if (this.m_loadedConfig.CalculationType == Compensation.CompensationType.Incremental)
                {
                    this.m_compensationTypes.MoveCurrentToPosition(0);
                }
                else
                {
                    this.m_compensationTypes.MoveCurrentToPosition(1);
                }

                // Goes through the property setter, so the stored resolution is parsed and checked
                // again and may throw for a negative or unreadable value.
                this.CompensationResolution = this.m_loadedConfig.CompensationResolution;
                loadedResUnit = this.m_loadedConfig.ResolutionUnit;

                // The unit is matched by name and dimension name. If none matches, the view moves
                // to null and the handler ignores the null item, so the previous error unit stays
                // selected.
                u = this.m_units.Where(M => M.Name == loadedResUnit.Name && M.ParentDimension.Name == loadedResUnit.ParentDimension.Name).FirstOrDefault();
                this.m_compensationUnits.MoveCurrentTo(u);

                if (this.m_loadedConfig.SignConvention)
                {
                    this.m_signTypes.MoveCurrentToPosition(0);
                }
                else
                {
                    this.m_signTypes.MoveCurrentToPosition(1);
                }

                // Reselected by string value; an unknown format leaves no current item.
                this.m_formatTypes.MoveCurrentTo(this.m_loadedConfig.ExportFormatType);
            }
        }

        private void SignTypes_CurrentChanged(object sender, EventArgs e)
        {
            if (this.m_signTypes.CurrentPosition == 0)
            {
                this.m_signConventionError = true;
            }
            else
            {
                this.m_signConventionError = false;
            }
        }

        private void TableTypes_CurrentChanged(object sender, EventArgs e)
        {
            this.m_combinedTable = this.m_tableTypes.CurrentPosition == 0;
        }

        /// <summary>
        /// Refreshes the CanExecute state of the generate and save commands. The null check matters
        /// because property setters call this during construction, before those commands are
        /// created.
        /// </summary>
        private void Validate()
        {
            if (this.m_generateCompCommand != null)
            {
                this.m_generateCompCommand.RaiseCanExecuteChanged();
                this.m_saveConfiguration.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Zero or negative spacing is rejected before any division by the interval.
        /// </summary>
        private void ValidateCompensationInterval()
        {
            if (this.m_compensationInterval <= 0)
            {
                throw new ArgumentException(this.m_stringService.GetSettingsCultureString("CompensationIntervalError"));
            }
        }

        /// <summary>
        /// The three position validators check the same rule and differ only in their message: the
        /// reference must lie between start and end, whichever end is larger. For example start 0,
        /// end 100, reference 120 throws. When start equals end, the reference must equal both.
        /// </summary>
        private void ValidateEndPosition()
        {
            if (!this.m_skipValidataion)
            {
                if (this.m_endPosition > this.m_startPosition)
                {
                    if (this.m_referencePosition < this.m_startPosition || this.m_referencePosition > this.m_endPosition)
                    {
                        throw new ArgumentException(this.m_stringService.GetSettingsCultureString("EndPositionError"));
                    }
                }
                else
                {
                    if (this.m_referencePosition > this.m_startPosition || this.m_referencePosition < this.m_endPosition)
                    {
                        throw new ArgumentException(this.m_stringService.GetSettingsCultureString("EndPositionError"));
                    }
                }
            }
        }

        /// <summary>
        /// The point count must be at least 2 and no more than the configured maximum; the maximum
        /// is inserted into the message.
        /// </summary>
        private void ValidateNumOfCompensation()
        {
            if (this.m_numOfCompPoints < 2)
            {
                throw new ArgumentException(this.m_stringService.GetSettingsCultureString("MinimumCompensationPoints"));
            }
            if (m_numOfCompPoints > SettingsManager.Instance.MaxAllowedCompensationPoints)
            {
                throw new ArgumentException(string.Format(this.m_stringService.GetSettingsCultureString("ErrorComp_MaxAllowedPoints"), SettingsManager.Instance.MaxAllowedCompensationPoints));
            }
        }

        private void ValidateReferencePosition()
        {
            if (!this.m_skipValidataion)
            {
                if (this.m_endPosition > this.m_startPosition)
                {
                    if (this.m_referencePosition < this.m_startPosition || this.m_referencePosition > this.m_endPosition)
                    {
                        throw new ArgumentException(this.m_stringService.GetSettingsCultureString("ReferencePositionError"));
                    }
                }
                else
                {
                    if (this.m_referencePosition > this.m_startPosition || this.m_referencePosition < this.m_endPosition)
                    {
                        throw new ArgumentException(this.m_stringService.GetSettingsCultureString("ReferencePositionError"));
                    }
                }
            }
        }

        private void ValidateStartPosition()
        {
            if (!this.m_skipValidataion)
            {
                if (this.m_endPosition > this.m_startPosition)
                {
                    if (this.m_referencePosition < this.m_startPosition || this.m_referencePosition > this.m_endPosition)
                    {
                        throw new ArgumentException(this.m_stringService.GetSettingsCultureString("StartPositionError"));
                    }
                }
                else
                {
                    if (this.m_referencePosition > this.m_startPosition || this.m_referencePosition < this.m_endPosition)
                    {
                        throw new ArgumentException(this.m_stringService.GetSettingsCultureString("StartPositionError"));
                    }
                }
            }
        }

        /// <summary>
        /// Print, preview and export share CanPrint, so they stay disabled until EnablePrinting
        /// runs after a generation. Exit only raises CloseErrorCompViewEvent.
        /// </summary>
        private void SetCommands()
        {
            this.m_isLoading = false;
            this.m_generatedCompTable = false;

            this.m_printCommand = new DelegateCommand(this.PrintHandler, this.CanPrint);
            this.m_viewPdfCommand = new DelegateCommand(this.PrintPreviewHandler, this.CanPrint);
            this.m_exportCommand = new DelegateCommand(this.ExportLECFile, this.CanPrint);
            this.ExitCommand = new DelegateCommand(this.ExitCommandHandler);
        }

        /// <summary>
        /// Fills the title, tab and save labels directly into fields without notifications, since
        /// it runs in the constructor before any binding. The title joins the localized name, the
        /// test name and the decoded channel display name.
        /// </summary>
        private void SetUIDetails(string channel)
        {
            this.m_title = m_stringService.GetString("ErrorCompensation") + " - " + this.m_test.TestDoc.Name + " : "
                        + SettingsManager.Instance.DecodeChannelNamesToIsoStandard(this.m_test.TestDoc.Channels[channel].DisplayName);

            this.m_graphicsTabTitle = this.m_stringService.GetSettingsCultureString("LblGraphicsCompensation");
            this.m_tablesTabTitle = this.m_stringService.GetSettingsCultureString("LblCompensationTable");

            string compSave = this.m_stringService.GetString("LblSave");
            this.m_lblSave = compSave;

            this.m_savebtnToolTip = this.m_stringService.GetString("LECSaveBtnToolTip");
        }
        #endregion Methods
    }
}
