/*
 * Loads the shared settings model into local fields and bound properties, builds selection lists,
 * tracks which settings the user edits, and on save writes a new settings model back to the shared
 * instance. Most setters and every CurrentChanged handler that records an edit append a tag to
 * m_settingsKey and re-query the save command, whose CanExecute is CanSaveSettings. Text-entered
 * numbers are parsed and range-checked in their setters, which set an error flag on failure so
 * saving stays blocked. Saving assigns SettingsManager.Instance, may persist the selected database
 * configuration, requests the view to close, and publishes SettingsChangedEvent carrying the new
 * model and the accumulated key. Cancel and close only request closing, except that cancel can
 * also persist the selected database configuration and publish the event.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows.Input;
using System.Windows.Data;
using System.Globalization;

using Microsoft.Practices.Prism.Mvvm;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;

using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Events;


using System.IO;
using System.Windows;



namespace Meltazo.Calibration.Valrevia.SettingsModule.ViewModel
{
    public class GlobalSettingsViewModel : BindableBase, IViewModel, ICloseableView
    {
        // Fields.
        //
        private readonly IUnityContainer m_container;
        private readonly IEventAggregator m_eventAggregator;
        /// <summary>
        /// When true, CanSaveSettings enables saving even if nothing has been edited, so the user
        /// can confirm the defaults.
        /// </summary>
        private readonly bool m_firstShowing;
        private readonly IOpenFileDialogService m_openDialogService;
        /// <summary>
        /// Exposed as SaveSettingsCommand with CanSaveSettings as its CanExecute. Every change to
        /// an error flag or to m_settingsKey re-raises CanExecuteChanged so the save button state
        /// follows.
        /// </summary>
        private readonly DelegateCommand m_settingsChangedCommand; // check whether settings data has changed
        private readonly IStringService m_stringService;
        private readonly IUnitService m_unitService;
        private readonly IDatabaseConfigurationService m_databaseConfigService;

        private ICommand m_cancelSettingsCommand;
        private string m_certificateCssPath;
        /// <summary>
        /// Null until the database configuration view model raises its first PropertyChanged.
        /// CancelHandler and SaveSettingsHandler test it for null before reading the selected
        /// configuration.
        /// </summary>
        private DatabaseConfigurationViewModel m_config;
        private string m_connectionString;
        private Locale m_curLocale;
        private string m_curMeasurementAngularUnit;
        private string m_curMeasurementLinearUnit;
        /// <summary>
        /// Id of the selected database configuration seen at the previous configuration
        /// PropertyChanged event. It is compared with the current ids to decide whether a
        /// connection change is recorded.
        /// </summary>
        private Guid m_currentNetworkServerId;
        private string m_currentSlopeUnit;
        private string m_curTargetAngularUnit;
        private string m_curTargetLinearUnit;
        /// <summary>
        /// Read from the model in PopulateSettings and written back unchanged on save. No member
        /// shown here edits it.
        /// </summary>
        private string m_applicationDatabaseMode = "";
        private DatabaseConfigurationViewModel m_dataBaseConfiguration;
        private DetrendMethod m_detrendingMethod;
        private bool m_dynamicNoiseEnabled;
        private int m_dynamicNoiseWindow;
        private ListCollectionView m_encodings;
        /// <summary>
        /// Replaced in PopulateSettings by the encoding the model names, then by the user's pick in
        /// Encodings_CurrentChanged.
        /// </summary>
        private Encoding m_encoding = System.Text.Encoding.Default;
        private EnvironmentalSettingsVM m_envSettings;
        /// <summary>
        /// Kept as the inverse of m_isCustomConnStr: machine selection is enabled only when no
        /// custom connection string is used.
        /// </summary>
        private bool m_ismachineEnabled = true;
        /// <summary>
        /// The seven error flags below are set when a text setter fails to parse or range-check its
        /// input. Any of them blocks saving, and a set flag also forces the next entry to be
        /// re-parsed even if its text matches the stored value.
        /// </summary>
        private bool m_errorInAngMeasurementPrecision;
        private bool m_errorInAngTargPrecision;
        private bool m_errorInLinMeasurementPrecision;
        private bool m_errorInLinTargPrecision;
        private bool m_errorInNoiseSetting;
        private bool m_errorInPrismError;
        private bool m_errorInSlopePrecision;
        private bool m_isChannelNamesInIsoStandard;
        private bool m_isCustomConnStr;
        private string m_lastOpenedErrorCompSettingsLoc;
        private string m_lastOpenedFilesLocation;
        private string m_lastOpenedImagesLocation;
        private string m_logoPath;
        private int m_measurementAngularPrecision;
        private ListCollectionView m_measurementAngularUnits;
        private int m_measurementLinearPrecision;
        private ListCollectionView m_measurementLinearUnits;
        private SettingsModel m_model;
        private double m_prismError;
        /// <summary>
        /// Raw text of the prism error as last typed. It can differ from m_prismError when that
        /// text failed to parse.
        /// </summary>
        private string m_prismErrorStr;
        /// <summary>
        /// Copied from the database configuration view model on each of its PropertyChanged events
        /// and read only by CancelHandler.
        /// </summary>
        private bool m_removeServer;
        private bool m_requestViewClose;
        private string m_serverName;
        /// <summary>
        /// Tags are appended with a leading space, and duplicates accumulate, for example " Units
        /// Units Logo". The value counts as unchanged only when it is empty after trimming.
        /// </summary>
        private string m_settingsKey = ""; // keeps track what settings params has been changed
        private int m_slopePrecision;
        private bool m_slopeRemovalEnabled;
        private ListCollectionView m_slopeUnits;
        private TrendAvgCalcType m_staAveragingType;
        private int m_targetAngularPrecision;
        private ListCollectionView m_targetAngularUnits;
        private int m_targetLinearPrecision;
        private ListCollectionView m_targetLinearUnits;
        private bool m_timeStampSettings;
        private ListCollectionView m_trendAveragingTypes;
        private ListCollectionView m_trendMethodTypes;
        private bool m_useWinAnalPrecision;
        private ListCollectionView m_recordsPerPage;
        /// <summary>
        /// Starts at 0. After SetRecordsPerPage it is always one of the listed counts, 25, 50, 75
        /// or 100, because an unmatched or missing count is replaced by the first entry.
        /// </summary>
        private int m_numOfTestPerPage;        

        // Constructors.
        //
        public GlobalSettingsViewModel(bool firstShowing, IUnityContainer container)
        {
            // Order matters in this constructor: services first, then commands, then population
            // from the model, then clearing the change key so loaded values do not count as edits.
            m_firstShowing = firstShowing;

            m_container = container;
            m_unitService = container.Resolve<IUnitService>();
            m_openDialogService = container.Resolve<IOpenFileDialogService>();
            m_eventAggregator = container.Resolve<IEventAggregator>();
            m_stringService = container.Resolve<IStringService>();
            m_databaseConfigService = container.Resolve<IDatabaseConfigurationService>();
            // Created before PopulateSettings so the Cancel and Save paths can read it. Its
            // PropertyChanged handler is the only place m_config and m_removeServer are set.
            m_dataBaseConfiguration = new DatabaseConfigurationViewModel(this.m_container, false);
            m_dataBaseConfiguration.PropertyChanged += DataBaseConfiguration_PropertyChanged;

            // Construct UI Commands.
            //
            SetImageCommand = new DelegateCommand(ShowSetImageDialog);
            ClearImageCommand = new DelegateCommand(ClearImageCmdHandler);
            m_settingsChangedCommand = new DelegateCommand(SaveSettingsHandler, CanSaveSettings);
            CloseCommand = new DelegateCommand(CloseCommandHandler);
            ResetPrecisionCommand = new DelegateCommand(ResetPrecisionHandler);
            m_cancelSettingsCommand = new DelegateCommand(CancelHandler);

            // Set the options selected for the settings at startup
            //
            SettingsModel model = SettingsManager.Instance;
            // PopulateSettings goes through several public setters, such as LogoPath and
            // SlopeRemovalEnabled, which append tags to m_settingsKey. Those tags are discarded
            // below.
            PopulateSettings(model);

            // Built from the same model instance so the environment units start at the stored
            // values.
            m_envSettings = new EnvironmentalSettingsVM(m_unitService, model);

            RequestViewClose = false;
            // Discards the tags appended while loading. After this, CanSaveSettings returns
            // m_firstShowing until the user makes a real edit.
            m_settingsKey = "";
            m_settingsChangedCommand.RaiseCanExecuteChanged();

            //  Listen to property change on the environment settings.
            //
            m_envSettings.PropertyChanged += EnvSettings_PropertyChanged;
        }

        public ICommand CancelSettingsCommand
        {
            get
            {
                return m_cancelSettingsCommand;
            }
        }

        public ICommand ClearImageCommand { get; private set; }

        public ICommand CloseCommand { get; private set; }

        public string ConnectionString
        {
            get
            {
                return m_connectionString;
            }

            set
            {
                // Only a real change is recorded. Assigning the same text appends no tag and
                // raises no notification.
                if (m_connectionString != value)
                {
                    m_connectionString = value;
                    m_settingsKey += " ConnectionString";
                    m_settingsChangedCommand.RaiseCanExecuteChanged();
                    OnPropertyChanged(() => ConnectionString);
                }
            }
        }

        public Locale CurrentLocale
        {
            get
            {
                return m_curLocale;
            }

            set
            {
                // Also reached from Locales_CurrentChanged. Reselecting the current locale
                // therefore records nothing.
                if (m_curLocale != value)
                {
                    m_curLocale = value;
                    m_settingsKey += " Locale";
                    m_settingsChangedCommand.RaiseCanExecuteChanged();
                    OnPropertyChanged(() => CurrentLocale);
                }
            }
        }

        public DatabaseConfigurationViewModel DatabaseConfiguration
        {
            get
            {
                return m_dataBaseConfiguration;
            }
            set
            {
                // The PropertyChanged handler was attached only to the instance created in the
                // constructor. An instance assigned here does not feed
                // DataBaseConfiguration_PropertyChanged.
                m_dataBaseConfiguration = value;
                OnPropertyChanged(() => DatabaseConfiguration);
            }
        }

        public DelegateCommand DeleteNetworkMachineCommand { get; set; }

        public bool DynamicNoiseRemovalEnabled
        {
            get
            {
                return m_dynamicNoiseEnabled;
            }

            set
            {
                 // Unlike the guarded setters, this one records a change even when the value is
                 // the same.
                 m_dynamicNoiseEnabled = value;
                 m_settingsKey += " NoiseRemoval";
                 m_settingsChangedCommand.RaiseCanExecuteChanged();
                 OnPropertyChanged(() => DynamicNoiseRemovalEnabled);

                // Disabling routes "0" through the DynamicSamplePeriodMS setter, which validates
                // it and appends another tag. If the window is already 0 with no error, that
                // setter does nothing.
                if (!m_dynamicNoiseEnabled)
                    DynamicSamplePeriodMS = "0";
            }
        }

        public string DynamicSamplePeriodMS
        {
            get
            {
                return m_dynamicNoiseWindow.ToString(CultureInfo.InvariantCulture);
            }

            set
            {
                // Null or empty input is ignored and the previous window stays in place.
                if (!String.IsNullOrEmpty(value))
                {
                    // The trimmed text is compared with the stored value's invariant text. For
                    // example, " 250 " against a stored 250 is a no-op, unless the error flag is
                    // set, in which case the text is re-parsed so the flag can clear.
                    if (m_dynamicNoiseWindow.ToString(CultureInfo.InvariantCulture) != value.Trim() || m_errorInNoiseSetting)
                    {
                        try
                        {
                            // The field is assigned before range checking, so 2000 is stored, then
                            // rejected by ValidateNoiseWindowError, which leaves the flag set.
                            // Non-numeric text throws FormatException and too large a number
                            // throws OverflowException, and either one leaves the field untouched.
                            m_dynamicNoiseWindow = Int32.Parse(value, CultureInfo.InvariantCulture);
                            ValidateNoiseWindowError(m_dynamicNoiseWindow);
                            m_errorInNoiseSetting = false;
                            m_settingsKey += " NoiseRemoval";
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            OnPropertyChanged(() => DynamicSamplePeriodMS);
                        }
                        catch (Exception)
                        {
                            // Setting the flag before rethrowing keeps the save command disabled
                            // until a valid window is entered. The exception still reaches the
                            // caller.
                            m_errorInNoiseSetting = true;
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            throw;
                        }
                    }
                }
            }
        }

        public EnvironmentalSettingsVM EnvironmentSettings
        {
            get
            {
                return m_envSettings;
            }

            set
            {
                m_envSettings = value;
                OnPropertyChanged(() => EnvironmentSettings);
            }
        }

        public ICollectionView FileEncodings
        {
            get
            {
                return m_encodings;
            }
        }

        public ICollectionView RecordsPerPage
        {
            get 
            { 
                return m_recordsPerPage; 
            }
        }

        public bool IsChannelNamesInIsoStandard
        {
            get
            {
                return m_isChannelNamesInIsoStandard;
            }

            set
            {
                 // Recorded under the shared " Units" tag and without an equality check, so
                 // toggling back still counts as an edit.
                 m_isChannelNamesInIsoStandard = value;
                 OnPropertyChanged(() => IsChannelNamesInIsoStandard);
                 m_settingsKey += " Units";
                 m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }

        public bool IsCustomConnectionStringEnabled
        {
            get
            {
                return m_isCustomConnStr;
            }

            set
            {
                m_isCustomConnStr = value;
                // Using a custom connection string disables machine selection, and clearing it
                // re-enables machine selection.
                if(m_isCustomConnStr)
                    IsMachineEnabled= false;
                else
                    IsMachineEnabled = true;;
                m_settingsKey += " ConnectionString";
                m_settingsChangedCommand.RaiseCanExecuteChanged();
                OnPropertyChanged(() => IsCustomConnectionStringEnabled);
            }
        }

        public bool IsMachineEnabled
        {
            get
            {
                return m_ismachineEnabled;
            }

            private set
            {
                // The setter is private. SaveSettingsHandler also writes the backing field
                // directly, without a change notification.
                m_ismachineEnabled = value;
                OnPropertyChanged(() => IsMachineEnabled);
            }
        }

        public bool IsTimeFormat24Hours
        {
            get
            {
                return m_timeStampSettings;
            }

            set
            {
                m_timeStampSettings = value;
                OnPropertyChanged(() => IsTimeFormat24Hours);
                m_settingsKey += " Units";
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }

        public ICollectionView Locales { get; private set; }

        public string LogoPath
        {
            get
            {
                return m_logoPath;
            }

            set
            {
                 // An empty path, as set by ClearImageCmdHandler, is recorded like any other
                 // value.
                 m_logoPath = value;
                 OnPropertyChanged(() => LogoPath);
                 m_settingsKey += " Logo";
                 m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }

        public string MachineName
        {
            get
            {
                return m_serverName;
            }

            set
            {
                // Assigned directly to the field during population, so only user edits through
                // this setter add the " ConnectionString" tag.
                if (m_serverName != value)
                {
                    m_serverName = value;
                    m_settingsKey += " ConnectionString";
                    m_settingsChangedCommand.RaiseCanExecuteChanged();
                    OnPropertyChanged(() => MachineName);
                }
            }
        }

        public ICollectionView MachinesInHistory { get; private set; }

        public string MeasurementAngularPrecision
        {
            get
            {
                return m_measurementAngularPrecision.ToString(CultureInfo.InvariantCulture);
            }
            set
            {
                // This setter and the other precision setters below follow the same pattern:
                // ignore empty input, skip text equal to the stored value unless flagged, parse
                // with invariant culture, range-check against SettingsManager limits, and set the
                // matching flag and rethrow on failure.
                if (!String.IsNullOrEmpty(value))
                {
                    if (m_measurementAngularPrecision.ToString(CultureInfo.InvariantCulture) != value.Trim() || m_errorInAngMeasurementPrecision)
                    {
                        try
                        {
                            // Stored before ValidatePrecisionError runs, so an out-of-range number
                            // is kept while its flag blocks saving.
                            m_measurementAngularPrecision = Int32.Parse(value, CultureInfo.InvariantCulture);
                            ValidatePrecisionError(m_measurementAngularPrecision);
                            m_errorInAngMeasurementPrecision = false;
                            m_settingsKey += " Units";
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            OnPropertyChanged(() => MeasurementAngularPrecision);
                        }
                        catch (Exception)
                        {
                            m_errorInAngMeasurementPrecision = true;
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            throw;
                        }
                    }
                }
            }
        }

        public ICollectionView MeasurementAngularUnits
        {
            get
            {
                return m_measurementAngularUnits;
            }
        }

        public string MeasurementLinearPrecision
        {
            get
            {
                return m_measurementLinearPrecision.ToString(CultureInfo.InvariantCulture);
            }

            set
            {
                if (!String.IsNullOrEmpty(value))
                {
                    if (m_measurementLinearPrecision.ToString(CultureInfo.InvariantCulture) != value.Trim() || m_errorInLinMeasurementPrecision)
                    {
                        try
                        {
                            m_measurementLinearPrecision = Int32.Parse(value, CultureInfo.InvariantCulture);
                            ValidatePrecisionError(m_measurementLinearPrecision);
                            m_errorInLinMeasurementPrecision = false;
                            m_settingsKey += " Units";
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            OnPropertyChanged(() => MeasurementLinearPrecision);
                        }
                        catch (Exception)
                        {
                            m_errorInLinMeasurementPrecision = true;
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            throw;
                        }
                    }
                }
            }
        }

        public ICollectionView MeasurementLinearUnits
        {
            get
            {
                return m_measurementLinearUnits;
            }
        }

        public DelegateCommand OpenMachineConfigurationCommand { get; set; }

        public string PrismError
        {
            get
            {
                return m_prismErrorStr;
            }
            set
            {
                if (!String.IsNullOrEmpty(value))
                {
                    // The raw text is kept before parsing, so the getter shows what was typed even
                    // when parsing fails.
                    m_prismErrorStr = value;

                    // The text is compared with the parsed double's invariant form. A stored 0.5
                    // compared with "0.50" differs, so the value is re-parsed and tagged even
                    // though the number is unchanged.
                    if (m_prismError.ToString(CultureInfo.InvariantCulture) != value.Trim() || m_errorInPrismError)
                    {
                        try
                        {
                            // Only parsing is checked here. No range validation is applied to this
                            // value.
                            m_prismError = Double.Parse(value, CultureInfo.InvariantCulture);
                            m_errorInPrismError = false;
                            m_settingsKey += " Prism";
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            OnPropertyChanged(() => PrismError);
                        }
                        catch (Exception)
                        {
                            m_errorInPrismError = true;
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            throw;
                        }
                    }
                }
            }
        }

        public bool RequestViewClose
        {
            get
            {
                return m_requestViewClose;
            }
            // Set to true by the save, cancel and close handlers. Nothing in this class sets it
            // back to true after the constructor's false.
            set
            {
                m_requestViewClose = value;
                OnPropertyChanged(() => RequestViewClose);
            }
        }

        public ICommand ResetPrecisionCommand { get; private set; }

        public ICommand SaveSettingsCommand
        {
            get
            {
                return m_settingsChangedCommand;
            }
        }

        public ICommand SetImageCommand { get; private set; }

        /// <summary>
        /// Also assigned by SlopeUnits_CurrentChanged and by the reset helper, so a unit's default
        /// precision is range-checked here too.
        /// </summary>
        public string SlopePrecision
        {
            get
            {
                return m_slopePrecision.ToString(CultureInfo.InvariantCulture);
            }
            set
            {
                if (!String.IsNullOrEmpty(value))
                {
                    if (m_slopePrecision.ToString(CultureInfo.InvariantCulture) != value.Trim() || m_errorInSlopePrecision)
                    {
                        try
                        {
                            // As with the other precisions, the parsed value is stored before its
                            // range check.
                            m_slopePrecision = Int32.Parse(value, CultureInfo.InvariantCulture);
                            ValidatePrecisionError(m_slopePrecision);
                            m_errorInSlopePrecision = false;
                            m_settingsKey += " Units";
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            OnPropertyChanged(() => SlopePrecision);
                        }
                        catch (Exception)
                        {
                            m_errorInSlopePrecision = true;
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            throw;
                        }
                    }
                }
            }
        }

        public bool SlopeRemovalEnabled
        {
            get
            {
                return m_slopeRemovalEnabled;
            }

            set
            {
                 // Records a change even if the value did not change.
                 m_slopeRemovalEnabled = value;
                 m_settingsKey += " SlopeRemoval";
                 m_settingsChangedCommand.RaiseCanExecuteChanged();
                 OnPropertyChanged(() => SlopeRemovalEnabled);
            }
        }

        public ICollectionView SlopeUnits
        {
            get
            {
                return m_slopeUnits;
            }
        }

        public string TargetAngularPrecision
        {
            get
            {
                return m_targetAngularPrecision.ToString(CultureInfo.InvariantCulture);
            }

            set
            {
                if (!String.IsNullOrEmpty(value))
                {
                    if (m_targetAngularPrecision.ToString(CultureInfo.InvariantCulture) != value.Trim() || m_errorInAngTargPrecision)
                    {
                        try
                        {
                            // A failed parse leaves the previous target angular precision in the
                            // field. A failed range check leaves the new one with the flag set.
                            m_targetAngularPrecision = Int32.Parse(value, CultureInfo.InvariantCulture);
                            ValidatePrecisionError(m_targetAngularPrecision);
                            m_errorInAngTargPrecision = false;
                            m_settingsKey += " Units";
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            OnPropertyChanged(() => TargetAngularPrecision);
                        }
                        catch (Exception)
                        {
                            m_errorInAngTargPrecision = true;
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            throw;
                        }
                    }
                }
            }
        }

        public ICollectionView TargetAngularUnits
        {
            get
            {
                return m_targetAngularUnits;
            }
        }

        public string TargetLinearPrecision
        {
            get
            {
                return m_targetLinearPrecision.ToString(CultureInfo.InvariantCulture);
            }

            set
            {
                if (!String.IsNullOrEmpty(value))
                {
                    if (m_targetLinearPrecision.ToString(CultureInfo.InvariantCulture) != value.Trim() || m_errorInLinTargPrecision)
                    {
                        try
                        {
                            // Same flow as the other precision setters. The error flag is the only
                            // thing that blocks saving an out-of-range value.
                            m_targetLinearPrecision = Int32.Parse(value, CultureInfo.InvariantCulture);
                            ValidatePrecisionError(m_targetLinearPrecision);
                            m_errorInLinTargPrecision = false;
                            m_settingsKey += " Units";
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            OnPropertyChanged(() => TargetLinearPrecision);
                        }
                        catch (Exception)
                        {
                            m_errorInLinTargPrecision = true;
                            m_settingsChangedCommand.RaiseCanExecuteChanged();
                            throw;
                        }
                    }
                }
            }
        }

        public ICollectionView TargetLinearUnits
        {
            get
            {
                return m_targetLinearUnits;
            }
        }

        public string Title
        {
            // Resolved from the string service on every read, so it follows that service's current
            // language.
            get { return m_stringService.GetString("LblSettings"); }
        }

        public ICollectionView TrendAveragingTypes
        {
            get
            {
                return m_trendAveragingTypes;
            }
        }

        public ICollectionView TrendMethodTypes
        {
            get
            {
                return m_trendMethodTypes;
            }
        }

        public string ViewName
        {
            get
            {
                // Fixed, non-localized text, unlike Title.
                return "Global Settings";
            }
        }

        public int ViewRank
        {
            get
            {
                return 0;
            }
        }

        public bool UseWinAnalPrecision
        {
            get
            {
                return m_useWinAnalPrecision;
            }

            set
            {
                // Recorded under the shared " Units" tag with no equality check.
                m_useWinAnalPrecision = value;
                OnPropertyChanged(() => UseWinAnalPrecision);
                m_settingsKey += " Units";
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }
        // Methods.
        //
        public bool CanSaveSettings()
        {
            // Any parse or range error, or invalid environment settings, disables saving
            // regardless of what changed.
            if (m_errorInLinTargPrecision || m_errorInAngTargPrecision || m_errorInLinMeasurementPrecision ||
                 m_errorInAngMeasurementPrecision || m_errorInPrismError || m_errorInSlopePrecision || m_errorInNoiseSetting || !m_envSettings.Validate())
            {
                return false;
            }

            // Once something has changed, saving is allowed. With nothing changed it is allowed
            // only on the first showing. For example, a plain reopen with no edits gives false.
            return m_settingsKey.Trim() == "" ? m_firstShowing : true;
        }

        // Cancel button handler used to remove a config item if 'New' in Database configuration is clicked and it cancel.
        private void CancelHandler()
        {
            // Runs only when the database configuration view model has reported in, asked for
            // removal, and its selected configuration differs from the service's current one. In
            // that case the selection is saved as current before closing.
            if (m_config != null && m_removeServer == true && m_config.CurrentConfigViewModel.Id != m_databaseConfigService.Current.Id)
            {
                // A freshly constructed model, not filled from this view model's fields, is
                // published together with the accumulated key.
                m_model = new SettingsModel();
                SaveNetworkServers();

                SettingsModelPayload payload = new SettingsModelPayload() { Model = m_model, SettingsKey = m_settingsKey };
                m_eventAggregator.GetEvent<SettingsChangedEvent>().Publish(payload);
            }
            // Closing is requested whether or not the configuration was saved.
            RequestViewClose = true;
        }

        private void ClearImageCmdHandler()
        {
            // Goes through the LogoPath setter so clearing the logo is recorded as a " Logo"
            // change.
            LogoPath = "";
        }

        private void CloseCommandHandler()
        {
            RequestViewClose = true;
        }
        //Sets the remove server flag and tracks if settings string is changed
        private void DataBaseConfiguration_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The sender is expected to be the database configuration view model. Each of its
            // property changes refreshes the cached reference and the removal flag.
            m_config = sender as DatabaseConfigurationViewModel;
            m_removeServer = m_config.RemoveServer;

            // Marks a connection change when the id seen last time differs from either the
            // service's current id or the newly selected id.
            if (m_currentNetworkServerId != m_databaseConfigService.Current.Id || m_currentNetworkServerId != m_config.CurrentConfigViewModel.Id)
            {
                m_settingsKey += " ConnectionString";
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
            // Remembers the selection so the next event compares against it.
            m_currentNetworkServerId = m_config.CurrentConfigViewModel.Id;
        }

        private void Encodings_CurrentChanged(object sender, EventArgs e)
        {
            // The list holds display names. SettingsModel.FindEncoding maps the chosen name back
            // to an Encoding, and only a different result is recorded.
            string encodingName = m_encodings.CurrentItem as string;
            if (!string.IsNullOrEmpty(encodingName))
            {
                var newEncoding = SettingsModel.FindEncoding(encodingName);
                if (m_encoding != newEncoding)
                {
                    m_encoding = newEncoding;
                    m_settingsKey += " Encoding";
                    m_settingsChangedCommand.RaiseCanExecuteChanged();
                }
            }
        }

        private void EnvSettings_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Any environment property change counts as a units edit, without checking which
            // property changed.
            m_settingsKey += " Units";
            m_settingsChangedCommand.RaiseCanExecuteChanged();
        }
        /// <summary>
        /// Populates the view averaging type from enum
        /// </summary>
        /// <returns></returns>
        private ListCollectionView GetAveragingTypesList()
        {
            // Labels come from string keys formed as "_" plus each enum name, in Enum.GetNames
            // order. TrendAveragingType_CurrentChanged relies on that order matching
            // Enum.GetValues to map a position back to a value.
            List<string> items = new List<string>();

            foreach (string name in Enum.GetNames(typeof(TrendAvgCalcType)))
            {
                items.Add(m_stringService.GetString("_" + name));
            }

            return new ListCollectionView(items);
        }

        /// <summary>
        /// Populates the view trend by type from enum
        /// </summary>
        /// <returns></returns>
        private ListCollectionView GetTrendingTypesList()
        {
            // Built in the same way as the averaging list. The list position is later mapped back
            // through Enum.GetValues of DetrendMethod.
            List<string> items = new List<string>();

            foreach (string name in Enum.GetNames(typeof(DetrendMethod)))
            {
                items.Add(m_stringService.GetString("_" + name));
            }

            return new ListCollectionView(items);
        }

        private void Locales_CurrentChanged(object sender, EventArgs e)
        {
            // A null current item (no selection) leaves the locale unchanged.
            Locale item = Locales.CurrentItem as Locale;
            if (item != null)
            {
                CurrentLocale = item;
            }
        }

        private void MeasurementAngularUnits_CurrentChanged(object sender, EventArgs e)
        {
            IUnit item = m_measurementAngularUnits.CurrentItem as IUnit;
            // The handler acts only when the unit really changes. A new unit replaces the
            // precision with that unit's default, written straight to the field, so no range check
            // runs.
            if (item != null && m_curMeasurementAngularUnit != item.Name)
            {
                m_curMeasurementAngularUnit = item.Name;
                m_settingsKey += " Units";
                // For example, switching to a unit whose DefaultPrecision is 3 shows "3" in the
                // precision box and records " Units".
                m_measurementAngularPrecision = item.DefaultPrecision;
                OnPropertyChanged(() => MeasurementAngularPrecision);
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }

        private void MeasurementLinearUnits_CurrentChanged(object sender, EventArgs e)
        {
            IUnit item = m_measurementLinearUnits.CurrentItem as IUnit;
            if (item != null && m_curMeasurementLinearUnit != item.Name)
            {
                // Same flow as the angular handler: a new unit name is stored, the default
                // precision is written to the field, and a change is recorded.
                m_curMeasurementLinearUnit = item.Name;
                m_settingsKey += " Units";
                m_measurementLinearPrecision = item.DefaultPrecision;
                OnPropertyChanged(() => MeasurementLinearPrecision);
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }

        private void PopulateSettings(SettingsModel model)
        {
            // Precisions and the noise window are captured first because selecting units and
            // toggling noise removal below can overwrite the fields. They are restored at the end.
            int measPrecision = model.MeasurementPrecision;
            int targPrecision = model.TargetPrecision;
            int slopePrecision = model.SlopePrecision;
            int noiseValue = model.DynamicNoiseWindowMilliseconds;

            // Set the setting elements
            //
            LogoPath = model.LogoPath;
            IsTimeFormat24Hours = model.Is24hrTimeStamp;
            IsChannelNamesInIsoStandard = model.IsChannelNameInIsoStandard;
            IsCustomConnectionStringEnabled = model.IsUsingCustomConnectionStr;
            m_serverName = model.MachineName;
            // In machine mode the connection string is not loaded. SaveSettingsHandler rebuilds it
            // from MachineName.
            if (model.IsUsingCustomConnectionStr)
                ConnectionString = model.ConnectionString;

            // Set before SetUnits so that moving the trend lists to these positions does not look
            // like a user change.
            m_staAveragingType = model.StraightnessAvgType;
            m_detrendingMethod = model.StraightnessDetrendMethod;
            SlopeRemovalEnabled = model.SlopeRemovalEnabled;
            // When the stored flag is false, this forces the noise window field to 0. The stored
            // window is restored below.
            DynamicNoiseRemovalEnabled = model.DynamicNoiseWindowEnabled;

            m_curMeasurementAngularUnit = model.MeasurementAngularUnit;
            m_curMeasurementLinearUnit = model.MeasurementLinearUnit;
            m_measurementLinearPrecision = model.MeasurementPrecision;
            m_measurementAngularPrecision = model.MeasurementAngularPrecision;
                        
            m_currentSlopeUnit = model.SlopeUnit;
            m_slopePrecision = model.SlopePrecision;
            m_certificateCssPath = model.PrintStylePath;
            m_curTargetAngularUnit = model.TargetAngularUnit;
            m_curTargetLinearUnit = model.TargetLinearUnit;
            m_targetLinearPrecision = model.TargetPrecision;
            m_targetAngularPrecision = model.TargetAngularPrecision;
            // Goes through the setter so the display text m_prismErrorStr is filled even when the
            // parsed value already matches.
            PrismError = model.PrismError.ToString(CultureInfo.InvariantCulture);

            // Must be set before SetUnits, which selects this encoding's name in the encodings
            // list.
            m_encoding = SettingsModel.FindEncoding(model.FileEncodingDisplayName);
            m_lastOpenedImagesLocation = model.LastOpenedImagesLocation;
            m_lastOpenedFilesLocation = model.LastOpenedFilesLocation;
            m_lastOpenedErrorCompSettingsLoc = model.LastOpenedErrorCompLocation;
            m_useWinAnalPrecision = model.UseWinAnalPrecision;
            // Locales, records per page and then units, so each list subscribes its handler before
            // its selection is moved.
            SetLocales(model);
            SetRecordsPerPage(model);

            SetUnits(model);
            
            // Reset precision with the values retrieved from the settings model

            m_measurementLinearPrecision = measPrecision;
            // Restores the values captured at the top in case a unit selection handler in SetUnits
            // replaced them with unit defaults. The angular precisions are not captured or
            // restored here.
            m_targetLinearPrecision = targPrecision;
            m_slopePrecision = slopePrecision;
            // Restores the stored window even when noise removal is off. Saving still writes 0 in
            // that case.
            m_dynamicNoiseWindow = noiseValue;
            m_applicationDatabaseMode = model.ApplicationDatabaseMode;
        }

        private void SetRecordsPerPage(SettingsModel model)
        {
            // A zero or negative stored count leaves the field at its current value, 0 on first
            // load, which is then replaced by the first entry.
            if (model.RecordsPerPage > 0)
            {
                m_numOfTestPerPage = model.RecordsPerPage;
            }

            List<int> temp = new List<int> (){25, 50, 75, 100};

            m_recordsPerPage = new ListCollectionView(temp);
            m_recordsPerPage.CurrentChanged += new EventHandler(RecordsPerPage_CurrentChanged);

            // List.Find returns default(int), which is 0, when no element matches, and none of the
            // entries is 0. So both "nothing stored" and "stored value not listed" take the first
            // branch. For example, a stored 30 becomes 25.
            if (m_numOfTestPerPage == 0 || temp.Find(x => x == m_numOfTestPerPage) == 0)
            {
                // A new view already sits on position 0, so RecordsPerPage_CurrentChanged is called
                // directly. That handler replaces an unmatched stored count with 25 and appends "RecordsChange".
                m_recordsPerPage.MoveCurrentToPosition(0);
                RecordsPerPage_CurrentChanged(m_recordsPerPage, EventArgs.Empty);
            }
            else
            {
                // A listed count moves to its index, for example 75 to position 2. The handler
                // then sees an equal count and records nothing.
                m_recordsPerPage.MoveCurrentToPosition(m_recordsPerPage.IndexOf(m_numOfTestPerPage));
            }
        }

        private void ResetPrecisionHandler()
        {
            // Becomes true if any precision actually differed from its unit's default.
            bool resetFlag = false;

            IUnit measLinearUnit = m_measurementLinearUnits.CurrentItem as IUnit;
            if (measLinearUnit != null)
            {
                // Compared as invariant text and assigned through the setter, so the default is
                // range-checked and tagged like user input.
                if (MeasurementLinearPrecision != measLinearUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture))
                {
                    MeasurementLinearPrecision = measLinearUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture);
                    resetFlag = true;
                }

                // Raised even when the value is unchanged, so the view shows the stored value
                // again and replaces any invalid text left in the box.
                OnPropertyChanged(() => MeasurementLinearPrecision);
            }

            IUnit measAngulerUnit = m_measurementAngularUnits.CurrentItem as IUnit;
            if (measAngulerUnit != null)
            {
                if (MeasurementAngularPrecision != measAngulerUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture))
                {
                    MeasurementAngularPrecision = measAngulerUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture);
                    resetFlag = true;
                }

                OnPropertyChanged(() => MeasurementAngularPrecision);
            }

            IUnit targetLinUnit = m_targetLinearUnits.CurrentItem as IUnit;
            if (targetLinUnit != null)
            {
                if (TargetLinearPrecision != targetLinUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture))
                {
                    TargetLinearPrecision = targetLinUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture);
                    resetFlag = true;
                }

                OnPropertyChanged(() => TargetLinearPrecision);
            }

            // Helper method being called to keep large cyclomatic complexity at bay.
            //
            resetFlag = SetTargetAngularAndSlopePrecision(resetFlag);

            // Clears the five precision flags because each precision now holds a unit default. The
            // noise and prism flags are left as they are.
            m_errorInLinMeasurementPrecision = m_errorInAngMeasurementPrecision = m_errorInLinTargPrecision =
            m_errorInAngTargPrecision = m_errorInSlopePrecision = false;

            // The setters already tagged their changes. One more " Units" tag is added and the
            // save command is re-queried after the flags were cleared.
            if (resetFlag)
            {
                m_settingsKey += " Units";
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }

        private void SaveNetworkServers()
        {
            // Callers check m_config for null first. The selected configuration is copied into a
            // new TestRepositoryConfig.
            DatabaseConfigurationViewModel viewModel = m_config;
            TestRepositoryConfig config = new TestRepositoryConfig();
            config.NetworkAddress = viewModel.CurrentConfigViewModel.NetworkAddress;
            // The short name is copied only when there is a non-blank network address.
            if (!string.IsNullOrWhiteSpace(config.NetworkAddress))
            {
                config.ShortName = viewModel.CurrentConfigViewModel.ShortName;
            }
            config.DatabaseType = viewModel.CurrentConfigViewModel.DatabaseType;
            config.Id = viewModel.CurrentConfigViewModel.Id;
            //If there is a current config the current one is saved as well
            m_databaseConfigService.Current = config;
            // The copied configuration becomes the service's current one before Save is called.
            m_databaseConfigService.Save(true);
        }

        private void SaveSettingsHandler()
        {
            // Save the settings
            //
            m_model = new SettingsModel();
            m_model.ApplicationDatabaseMode = m_applicationDatabaseMode;
            m_model.Is24hrTimeStamp = m_timeStampSettings;
            //Records per page
            m_model.RecordsPerPage = m_numOfTestPerPage;

            // The unit service value is already configured correctly by the unit service
            // itself, on-creation 
            //
            m_model.UnitService = m_unitService;
            m_model.IsUsingCustomConnectionStr = m_isCustomConnStr;
            m_model.MachineName = m_serverName; 
            m_model.FileEncodingDisplayName = m_encoding.EncodingName;
            // A custom string is saved as typed. Otherwise a connection string is derived from
            // MachineName by DBConnectionStringBuilder and cached in m_connectionString as well.
            if (IsCustomConnectionStringEnabled)
            {
                m_ismachineEnabled = false;
                m_model.ConnectionString = m_connectionString;
            }
            else
            {
                m_ismachineEnabled = true;
                DBConnectionStringBuilder dbConnStr = new DBConnectionStringBuilder(MachineName);
                m_connectionString = dbConnStr.ConnectionString;
                m_model.ConnectionString = m_connectionString;
            }
            
            m_model.SlopeRemovalEnabled = m_slopeRemovalEnabled;            
            m_model.StraightnessAvgType = m_staAveragingType;
            m_model.StraightnessDetrendMethod = m_detrendingMethod;
            m_model.LogoPath = m_logoPath;
            
            // Set the software to the corret locale
            //
            m_model.SoftwareLocale = m_curLocale.Key;

            // Needs m_model to be assigned already, because it writes into it.
            SaveUnitSettings();

            // Straightness analysis settings
            //
            m_model.StraightnessAvgType = m_staAveragingType;
            m_model.StraightnessDetrendMethod = m_detrendingMethod;
            m_model.PrintStylePath = m_certificateCssPath;

            m_model.PrismError = m_prismError;

            m_model.DynamicNoiseWindowEnabled = m_dynamicNoiseEnabled;
            // A disabled noise filter is stored as 0 ms whatever window the field holds.
            m_model.DynamicNoiseWindowMilliseconds = m_dynamicNoiseEnabled ? m_dynamicNoiseWindow : 0;

            // Environmental units are taken from the child view model at save time.
            m_model.PressureUnit = m_envSettings.CurrentPressureUnit;
            m_model.TemperatureUnit = m_envSettings.CurrentTemperatureUnit;
            m_model.CoefficientOfExpansionUnit = m_envSettings.CurrentCoeffOfExpansionUnit;
            m_model.RelativeHumidityUnit = m_envSettings.CurrentHumidityUnit;

            m_model.LastOpenedImagesLocation = m_lastOpenedImagesLocation;
            m_model.LastOpenedFilesLocation = m_lastOpenedFilesLocation;
            m_model.LastOpenedErrorCompLocation = m_lastOpenedErrorCompSettingsLoc;
            m_model.IsChannelNameInIsoStandard = m_isChannelNamesInIsoStandard;
            m_model.UseWinAnalPrecision = m_useWinAnalPrecision;

            // The database configuration is persisted only if the user selected a configuration
            // other than the service's current one.
            if (m_config != null && m_config.CurrentConfigViewModel.Id != m_databaseConfigService.Current.Id)
            {
                SaveNetworkServers();
            }

            // The shared instance is replaced before the event is published, so subscribers that
            // read SettingsManager.Instance already see the new values.
            SettingsManager.Instance = m_model;

            // Close the page
            //
            RequestViewClose = true;

            // The key tells subscribers which areas changed, for example " Units Logo". After
            // initial population it holds only the user's edits.
            SettingsModelPayload payload = new SettingsModelPayload() { Model = m_model, SettingsKey = m_settingsKey };
            m_eventAggregator.GetEvent<SettingsChangedEvent>().Publish(payload);
        }

        private void SaveUnitSettings()
        {
            // Names and precisions are copied as held in the fields. Precision validity was
            // enforced earlier through the error flags that gate saving.
            m_model.MeasurementLinearUnit = m_curMeasurementLinearUnit;
            m_model.MeasurementAngularUnit = m_curMeasurementAngularUnit;
            m_model.MeasurementPrecision = m_measurementLinearPrecision;
            m_model.MeasurementAngularPrecision = m_measurementAngularPrecision;

            m_model.TargetLinearUnit = m_curTargetLinearUnit;
            m_model.TargetAngularUnit = m_curTargetAngularUnit;
            m_model.TargetPrecision = m_targetLinearPrecision;
            m_model.TargetAngularPrecision = m_targetAngularPrecision;

            m_model.SlopeUnit = m_currentSlopeUnit;
            m_model.SlopePrecision = m_slopePrecision;
        }

        private void SetLocales(SettingsModel model)
        {
            List<Locale> locales = new List<Locale>();
            // SupportedLanguages is a comma-separated list of "key:name" pairs, for example
            // "aa:Alpha, bb:Beta". Each entry must contain a colon, and both parts are trimmed.
            foreach (string locale in ApplicationSettingsMgr.Instance.Settings.SupportedLanguages.Split(','))
            {
                string[] parts = locale.Split(new char[] { ':' });
                locales.Add(new Locale() { Key = parts[0].Trim(), Name = parts[1].Trim() });
            }

            Locales = new ListCollectionView(locales);
            // Subscribed before selecting, so the move below also runs Locales_CurrentChanged,
            // which assigns the same locale and records nothing more.
            Locales.CurrentChanged += new EventHandler(Locales_CurrentChanged);
            // Every match is applied, so if keys repeat, the last matching locale ends up
            // selected.
            foreach (Locale locale in locales)
            {
                if (locale.Key == model.SoftwareLocale)
                {
                    CurrentLocale = locale;
                    Locales.MoveCurrentTo(locale);
                }
            }
        }

        private bool SetTargetAngularAndSlopePrecision(bool reset)
        {
            // Split out of ResetPrecisionHandler. It takes the running reset flag and returns it,
            // set to true if either precision changed.
            IUnit targetAngulerUnit = m_targetAngularUnits.CurrentItem as IUnit;
            if(targetAngulerUnit != null)
            {
                // Same comparison and assignment through the setter as in ResetPrecisionHandler,
                // so the default is validated and tagged.
                if(TargetAngularPrecision != targetAngulerUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture))
                {
                    TargetAngularPrecision = targetAngulerUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture);
                    reset = true;
                }

                OnPropertyChanged(() => TargetAngularPrecision);
            }

            IUnit slopeUnit = m_slopeUnits.CurrentItem as IUnit;
            if(slopeUnit != null)
            {
                // The slope precision is reset to the selected slope unit's default the same way.
                if(SlopePrecision != slopeUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture))
                {
                    SlopePrecision = slopeUnit.DefaultPrecision.ToString(CultureInfo.InvariantCulture);
                    reset = true;
                }

                OnPropertyChanged(() => SlopePrecision);
            }

            return reset;
        }

        // Helper method being called to keep large cyclomatic complexity at bay.
        //
        private void SetUnits(SettingsModel model)
        {
            // The same length and angle unit lists back separate views for measurement and target,
            // so each combo keeps its own selection.
            IDictionary<string, IUnit> dictionaryLinear = m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units;
            m_measurementLinearUnits = new ListCollectionView(dictionaryLinear.Values.ToList());
            m_measurementLinearUnits.CurrentChanged += new EventHandler(MeasurementLinearUnits_CurrentChanged);

            m_targetLinearUnits = new ListCollectionView(dictionaryLinear.Values.ToList());
            m_targetLinearUnits.CurrentChanged += new EventHandler(TargetLinearUnits_CurrentChanged);

            IDictionary<string, IUnit> dictionaryAngular = m_unitService.DimensionCatalog.Dimensions["UT_ANGLE"].Units;
            m_measurementAngularUnits = new ListCollectionView(dictionaryAngular.Values.ToList());
            m_measurementAngularUnits.CurrentChanged += new EventHandler(MeasurementAngularUnits_CurrentChanged);

            m_targetAngularUnits = new ListCollectionView(dictionaryAngular.Values.ToList());
            m_targetAngularUnits.CurrentChanged += new EventHandler(TargetAngularUnits_CurrentChanged);

            m_trendMethodTypes = GetTrendingTypesList();
            m_trendMethodTypes.CurrentChanged += new EventHandler(TrendMethodTypes_CurrentChanged);

            m_trendAveragingTypes = GetAveragingTypesList();
            m_trendAveragingTypes.CurrentChanged += new EventHandler(TrendAveragingType_CurrentChanged);

            // Select the Appropriate values in the combo boxes.
            //
            m_trendMethodTypes.MoveCurrentToPosition((Int32)m_detrendingMethod);
            m_trendAveragingTypes.MoveCurrentToPosition((Int32)m_staAveragingType);

            IDictionary<string, IUnit> dictionarySlope = m_unitService.DimensionCatalog.Dimensions["UT_SQUARENESS"].Units;
            m_slopeUnits = new ListCollectionView(dictionarySlope.Values.ToList());
            m_slopeUnits.CurrentChanged += new EventHandler(SlopeUnits_CurrentChanged);

            var encodingNames = new List<string>();
            // The list is filled with display names, and the current encoding is then selected by
            // its EncodingName. If that name is not in the list, nothing is selected and
            // m_encoding keeps its value.
            foreach (var encoding in Encoding.GetEncodings())
            {
                encodingNames.Add(encoding.DisplayName);
            }
            m_encodings = new ListCollectionView(encodingNames);
            m_encodings.CurrentChanged += new EventHandler(Encodings_CurrentChanged);
            m_encodings.MoveCurrentTo(m_encoding.EncodingName);

            // Select the Appropriate values in the combo boxes.
            //
            m_measurementLinearUnits.MoveCurrentTo(dictionaryLinear[model.MeasurementLinearUnit.Trim()]);
            m_targetLinearUnits.MoveCurrentTo(dictionaryLinear[model.TargetLinearUnit.Trim()]);

            m_measurementAngularUnits.MoveCurrentTo(dictionaryAngular[model.MeasurementAngularUnit.Trim()]);
            m_targetAngularUnits.MoveCurrentTo(dictionaryAngular[model.TargetAngularUnit.Trim()]);

            m_slopeUnits.MoveCurrentTo(dictionarySlope[model.SlopeUnit.Trim()]);
        }

        private void ShowSetImageDialog()
        {
            // The dialog opens in the last image folder. A null or empty result, such as a
            // cancelled dialog, changes nothing.
            string imagePath = m_openDialogService.ShowOpenFileDialog(m_lastOpenedImagesLocation, m_stringService.GetString("SelectImageTitle"));

            if (!String.IsNullOrEmpty(imagePath))
            {
                DirectoryInfo dirInfo = new DirectoryInfo(imagePath);
                // Removes the file name to keep the folder for next time, for example
                // "D:\img\logo.png" minus "logo.png" gives "D:\img\".
                string tmpPath = imagePath.Remove(imagePath.Length - dirInfo.Name.Length);

                m_lastOpenedImagesLocation = tmpPath;

                LogoPath = imagePath;
            }
        }

        private void SlopeUnits_CurrentChanged(object sender, EventArgs e)
        {
            IUnit item = m_slopeUnits.CurrentItem as IUnit;
            // Unlike the other unit handlers, this one sets precision through the SlopePrecision
            // setter, so the unit default is range-checked and can set the slope error flag.
            if (item != null && m_currentSlopeUnit != item.Name)
            {
                m_currentSlopeUnit = item.Name;
                m_settingsKey += " Units";
                SlopePrecision = item.DefaultPrecision.ToString(CultureInfo.InvariantCulture);
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }

        private void TargetAngularUnits_CurrentChanged(object sender, EventArgs e)
        {
            IUnit item = m_targetAngularUnits.CurrentItem as IUnit;
            // A changed target angular unit stores its name and writes the unit's default
            // precision straight to the field.
            if (item != null && m_curTargetAngularUnit != item.Name)
            {
                m_curTargetAngularUnit = item.Name;
                m_settingsKey += " Units";
                m_targetAngularPrecision = item.DefaultPrecision;
                OnPropertyChanged(() => TargetAngularPrecision);
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }

        private void TargetLinearUnits_CurrentChanged(object sender, EventArgs e)
        {
            IUnit item = m_targetLinearUnits.CurrentItem as IUnit;
            // A changed target linear unit works the same way: its name is stored and its default
            // precision goes straight to the field.
            if (item != null && m_curTargetLinearUnit != item.Name)
            {
                m_curTargetLinearUnit = item.Name;
                m_settingsKey += " Units";
                m_targetLinearPrecision = item.DefaultPrecision;
                OnPropertyChanged(() => TargetLinearPrecision);
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }

        private void TrendAveragingType_CurrentChanged(object sender, EventArgs e)
        {
            // A position of -1 means nothing is selected and is ignored.
            int itemIndex = m_trendAveragingTypes.CurrentPosition;

            if (itemIndex > -1)
            {
                // The position is mapped back through Enum.GetValues, which lists values in the
                // same order Enum.GetNames used to build the labels. A different value is recorded
                // under " Slope".
                TrendAvgCalcType type = (TrendAvgCalcType)Enum.GetValues(typeof(TrendAvgCalcType)).GetValue(itemIndex);
                if (type != m_staAveragingType)
                {
                    m_staAveragingType = type;
                    m_settingsKey += " Slope";
                    m_settingsChangedCommand.RaiseCanExecuteChanged();
                }
            }
        }

        private void TrendMethodTypes_CurrentChanged(object sender, EventArgs e)
        {
            int itemIndex = m_trendMethodTypes.CurrentPosition;

            if (itemIndex > -1)
            {
                // A position is mapped to a DetrendMethod value the same way, and only a different
                // value is recorded.
                DetrendMethod type = (DetrendMethod)Enum.GetValues(typeof(DetrendMethod)).GetValue(itemIndex);
                if (type != m_detrendingMethod)
                {
                    m_detrendingMethod = type;
                    m_settingsKey += " Slope";
                    m_settingsChangedCommand.RaiseCanExecuteChanged();
                }
            }
        }

        private void ValidateNoiseWindowError(int value)
        {
            // The valid range is 0 to 1000 inclusive. The message uses the precision range
            // template filled with those bounds.
            if (value < 0 || value > 1000)
            {
                throw new InvalidInputException(String.Format(CultureInfo.InvariantCulture,
                    m_stringService.GetString("AllowedPrecisionRangeMessage"), 0, 1000));
            }
        }

        private void ValidatePrecisionError(int value)
        {
            // The bounds are read from the shared settings instance at each call, so they follow
            // whatever model is current.
            if (value < SettingsManager.Instance.MinAllowedPrecision || value > SettingsManager.Instance.MaxAllowedPrecision)
            {
                throw new InvalidInputException(String.Format(CultureInfo.InvariantCulture,
                m_stringService.GetString("AllowedPrecisionRangeMessage"),
                SettingsManager.Instance.MinAllowedPrecision, SettingsManager.Instance.MaxAllowedPrecision));
            }
        }

        private void ValidateRecordsPerPageError(int value)
        {
            if (value < 1 || value > 100)
            {
                throw new InvalidInputException(String.Format(CultureInfo.InvariantCulture,
                    m_stringService.GetString("AllowedPrecisionRangeMessage"), 1, 100));
            }
        }
        private void RecordsPerPage_CurrentChanged(object sender, EventArgs e)
        {
            // Convert.ToInt32 turns a null current item into 0, so clearing the selection would
            // also record a change. Selecting the same count records nothing.
            if (m_numOfTestPerPage != Convert.ToInt32(m_recordsPerPage.CurrentItem))
            {
                m_numOfTestPerPage = Convert.ToInt32(m_recordsPerPage.CurrentItem);
                m_settingsKey += " RecordsChange";
                m_settingsChangedCommand.RaiseCanExecuteChanged();
            }
        }        
    }
}
