/*
 * Backs a settings page where the user edits unit preferences, error channel naming, theme,
 * angular optics, trigger audio, live target editing and calibration notification options.
 * InitialiseCurrentUnitPreferences fills a working copy from application settings and the unit
 * service, both at construction and on Cancel. The bound properties then hold edits in memory
 * only. The Save command writes the working values back to settings and the unit service, applies
 * the theme, publishes change events and invokes CloseAction. Choosing a default-units index runs
 * a metric or English preset, and setting the target or temperature unit also picks a hidden
 * alignment or expansion unit that is saved with the visible ones.
 */
namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    using Infrastructure;
    using Models;
    using Microsoft.Practices.Prism.Commands;
    using Microsoft.Practices.Prism.PubSubEvents;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Windows.Input;
    using UnitService.Interface;
    using Meltazo.Calibration.Jalvifen.Properties;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// The view model for the modify settings page.
    /// </summary>
    public class ModifySettingsViewModel : ViewModelBase
    {
        #region Fields
        /// <summary>
        /// The unit service
        /// </summary>
        private IUnitService m_service;
        /// <summary>
        /// Used only while saving, to publish the naming, calibration-notification and angular
        /// optics change events.
        /// </summary>
        private IEventAggregator m_eventAggregator;

        /// <summary>
        /// private members for command objects
        /// </summary>
        private StrongRefDelegateCommand m_saveSettings;
        private StrongRefDelegateCommand m_cancel;

        /// <summary>
        /// private lists for available units
        /// </summary>
        private List<IUnit> m_targetUnits;
        /// <summary>
        /// Working copies of the catalogue's units, rebuilt on every
        /// InitialiseCurrentUnitPreferences call and exposed read-only through the Available*
        /// properties.
        /// </summary>
        private List<IUnit> m_translationUnits;
        private List<IUnit> m_rotationUnits;
        private List<IUnit> m_temperatureUnits;
        private List<IUnit> m_pressureUnits;

        /// <summary>
        /// private fields for the selectable types
        /// </summary>
        private IUnit m_targetUnit;
        /// <summary>
        /// Derived units: the user never picks these. The target and temperature setters choose
        /// them, and SelectedUnitPreferences includes them so they are saved with the rest.
        /// </summary>
        private IUnit m_alignmentUnit;
        private IUnit m_temperatureUnit;
        private IUnit m_expansionUnit;
        /// <summary>
        /// Applies the selected theme, but only when settings are saved.
        /// </summary>
        private IThemeHandler m_themeHandler;

        /// <summary>
        /// private fields for modify settings items
        /// </summary>
        private int m_defaultUnitsSelectedIndex;
        /// <summary>
        /// Index into ErrorNameOptions: 0 selects the Meltazo names and 1 the ISO names, which is
        /// the mapping used both when loading and when saving.
        /// </summary>
        private int m_errorNamesSelectedIndex;
        private bool m_triggerAudioEnabled;
        private bool m_liveEditingTargetsEnabled;
        private string m_selectedAngularOptics;
        private int m_calibrationNotificationPeriod;
        private bool m_calibraitonNotificationEnabled;
        private string m_selectedTheme;
        /// <summary>
        /// The save writes the edited precisions back onto these unit objects before handing them
        /// to the unit service.
        /// </summary>
        private IUnit m_selectedTranslationUnit;
        private IUnit m_selectedRotationUnit;
        #endregion

        #region Properties

        /// <summary>
        /// Gets the save settings command.
        /// </summary>
        /// <value>The save settings command.</value>
        public ICommand SaveSettings
        {
            // Runs HandleSaveSettings and is enabled only while CanSaveSettings finds no
            // validation errors.
            get { return m_saveSettings; }
        }

        /// <summary>
        /// Discards edits by reloading every value. It does not call CloseAction.
        /// </summary>
        public ICommand Cancel
        {
            get { return m_cancel; }
        }

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="ModifySettingsViewModel"/> class.
        /// </summary>
        /// <param name="service">The service.</param>
        /// <param name="eventAggregator">The event aggregator.</param>
        /// <param name="themeHandler">The theme handler.</param>
        public ModifySettingsViewModel(IUnitService service, 
                                       IEventAggregator eventAggregator,
                                       IThemeHandler themeHandler)
        {
            // All three dependencies are required, because construction itself calls into the unit
            // service.
            Guard.ArgumentNotNull(service, "service");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(themeHandler, "themeHandler");

            // Assign the dependancies
            m_service = service;
            m_eventAggregator = eventAggregator;
            m_themeHandler = themeHandler;

            // Initialise the collections used by the combo boxes
            DefaultUnitOptions = new ObservableCollection<string> { Resources.ModifyUnits_Metric, Resources.ModifyUnits_English };
            // Order matters in these lists. DefaultUnitOptions must put Metric at 0 and English at
            // 1, matching the DefaultUnitOptionMetric mapping, and ErrorNameOptions must put ISO
            // at 1. Both lists must exist before InitialiseCurrentUnitPreferences runs, because
            // the index setter looks entries up in them.
            ErrorNameOptions = new ObservableCollection<string> { Resources.ModifyUnits_MeltazoErrorNames, Resources.ModifyUnits_IsoErrorNames };
            // These strings are compared directly with the values stored in settings. For example,
            // the save publishes the optics event when the stored AngularOptics differs from
            // SelectedAngularOptics.
            AvailableThemes = new ObservableCollection<string> { "Onyx", "Opal" };
            AvailableAngularOptics = new ObservableCollection<string> { "Meltazo", "HP" };

            // Initialise the command dependencies
            DefaultEnglishUnits = new DelegateCommand(SetEnglishDefaultUnits);
            // The commands must be created before InitialiseCurrentUnitPreferences, because the
            // SelectedDefaultUnitsIndex setter executes DefaultEnglishUnits or DefaultMetricUnits.
            DefaultMetricUnits = new DelegateCommand(SetMetricDefaultUnits);
            // Save is gated by CanSaveSettings. Cancel has no condition.
            m_saveSettings = new StrongRefDelegateCommand(HandleSaveSettings, CanSaveSettings);
            m_cancel = new StrongRefDelegateCommand(HandleCancel);

            // Set up initial default values for the unit preferences fields
            InitialiseCurrentUnitPreferences();
        }

        /// <summary>
        /// Leaves the page open. Only a save calls CloseAction.
        /// </summary>
        private void HandleCancel()
        {
            // Cancel reloads every option from the stored settings and unit preferences,
            // discarding any unsaved changes.
            InitialiseCurrentUnitPreferences();
        }

        /// <summary>
        /// The precisions are copied onto the unit objects first, so that SaveUnitPreferences later
        /// persists them together with the selected units.
        /// </summary>
        private void HandleSaveSettings()
        {
            // Update the translation and rotational unit precision
            m_selectedTranslationUnit.DefaultPrecision = TranslationUnitPrecision;
            // Precision edits live only in the precision properties until this point. Any later
            // change of the selected unit would reset them to the unit's DefaultPrecision.
            m_selectedRotationUnit.DefaultPrecision = RotationUnitPrecision;

            // Update the error naming convention, if needed
            bool isoSelected = SelectedErrorNamesIndex == ErrorNameOptions.IndexOf(Resources.ModifyUnits_IsoErrorNames);
            // The ISO option sits at index 1, so an index of 1 makes isoSelected true. The naming
            // event is published only when the stored flag actually flips.
            if(Settings.Default.DisplayIsoChannelNames != isoSelected)
            {
                Settings.Default.DisplayIsoChannelNames = isoSelected;

                // Trigger the naming convention change event
                m_eventAggregator.GetEvent<ErrorNamingConventionChangedEvent>().Publish(EventArgs.Empty);
            }

            // Save the trigger audio prefereces
            Settings.Default.TriggerAudioEnabled = TriggerAudioEnabled;

            // Save the live editing target prefereces
            Settings.Default.LiveEditingTargetsAllowed = LiveEditingTargetsEnabled;

            // Save the value for the calibration notifications
            Settings.Default.DisplayCalibrationNotifications = CalibrationNotificationEnabled;

            // Save the period value for the calibration notifications
            Settings.Default.CalibrationNotificationPeriod = CalibrationNotificationPeriod;

            // Save the users default unit preference
            Settings.Default.DefaultUnitOptionMetric = SelectedDefaultUnitsIndex == 0 ? true : false;

            // The theme is applied immediately through the handler, then its name is stored.
            UpdateTheme();
            Settings.Default.Theme = SelectedTheme;

            // Trigger the calibration notification
            m_eventAggregator.GetEvent<CalibrationNotificationChangedEvent>().Publish(EventArgs.Empty);

            // If the Angular Optics have changed, update and publish an event.
            if (Settings.Default.AngularOptics != SelectedAngularOptics)
            {
                // The optics are stored and announced only when they differ from the current
                // setting. Unlike the calibration event above, this one is not published on every
                // save.
                Settings.Default.AngularOptics = SelectedAngularOptics;
                m_eventAggregator.GetEvent<AngularOpticalFactorChangedEvent>().Publish(EventArgs.Empty);
            }

            // Persist the updated unit preferences
            m_service.SaveUnitPreferences(SelectedUnitPreferences);

            // CloseAction is optional. When it is unset, the save completes and the page stays
            // open.
            if (CloseAction != null)
            {
                CloseAction();
            }
        }

        /// <summary>
        /// Assigned by the hosting view. It is invoked only at the end of HandleSaveSettings.
        /// </summary>
        public Action CloseAction { get; set; }

        /// <summary>
        /// Delegates to the theme handler using the current SelectedTheme string.
        /// </summary>
        private void UpdateTheme()
        {
            m_themeHandler.SetTheme(SelectedTheme);
        }

        /// <summary>
        /// Initialises the currently selected unit preferences.
        /// </summary>
        public void InitialiseCurrentUnitPreferences()
        {
            // Load the default units preference
            SelectedDefaultUnitsIndex = Settings.Default.DefaultUnitOptionMetric ? 0 : 1;

            // First, create a in-memory copy of the current database to work on
            m_targetUnits = InitializeAvailableUnits("UT_LENGTH", "Target");
            // SelectedDefaultUnitsIndex was set just above, which already ran the metric or
            // English preset. The FindLocaleUnit calls below then replace those selections. Every
            // unit setter except pressure rejects null, so those lookups must return a unit.
            m_translationUnits = InitializeAvailableUnits("UT_LENGTH", "Error");
            m_rotationUnits = InitializeAvailableUnits("UT_ANGLE", "AngularError");
            // Temperature and pressure list the whole dimension, with no scale filter.
            m_temperatureUnits = InitializeAvailableUnits("UT_TEMPERATURE");
            m_pressureUnits = InitializeAvailableUnits("UT_PRESSURE");

            // Then set the default values for the working data
            SelectedTargetUnit = m_service.FindLocaleUnit("UT_LENGTH", "Target");
            // The translation and rotation setters also reset each precision to the unit's
            // DefaultPrecision.
            SelectedTranslationUnit = m_service.FindLocaleUnit("UT_LENGTH", "Error");
            SelectedRotationUnit = m_service.FindLocaleUnit("UT_ANGLE", "AngularError");
            SelectedTemperatureUnit = m_service.FindLocaleUnit("UT_TEMPERATURE");
            SelectedPressureUnit = m_service.FindLocaleUnit("UT_PRESSURE");

            // Load the naming convention preference
            SelectedErrorNamesIndex = Settings.Default.DisplayIsoChannelNames ? 1 : 0;

            // Load the trigger audio preference
            TriggerAudioEnabled = Settings.Default.TriggerAudioEnabled;

            // Load the live editing target preference
            LiveEditingTargetsEnabled = Settings.Default.LiveEditingTargetsAllowed;

            // Load the selected theme
            SelectedTheme = Settings.Default.Theme;

            // Load the selected angular optics
            SelectedAngularOptics = Settings.Default.AngularOptics;

            // Load the selected calibration notification status
            CalibrationNotificationEnabled = Settings.Default.DisplayCalibrationNotifications;

            // Load the selected calibration notification period
            CalibrationNotificationPeriod = Settings.Default.CalibrationNotificationPeriod;

            // Issue change notifications for all selected values
            RaisePropertyChanged("SelectedAngularOptics");
            // The target, temperature and pressure setters raise no notification of their own, so
            // these explicit raises are what refresh the bound selections.
            RaisePropertyChanged("SelectedTargetUnit");
            RaisePropertyChanged("SelectedTranslationUnit");
            RaisePropertyChanged("SelectedRotationUnit");
            RaisePropertyChanged("SelectedTemperatureUnit");
            RaisePropertyChanged("SelectedPressureUnit");
            RaisePropertyChanged("SelectedTheme");
        }

        /// <summary>
        /// Fixed at construction. The setters are private.
        /// </summary>
        public ObservableCollection<string> DefaultUnitOptions { get; private set; }
        public ObservableCollection<string> ErrorNameOptions { get; private set; }
        public ObservableCollection<string> AvailableThemes { get; private set; }
        public ObservableCollection<string> AvailableAngularOptics { get; private set; }

        /// <summary>
        /// Copies every unit in the named dimension of the service's catalogue into a new list,
        /// with no scale filtering.
        /// </summary>
        private List<IUnit> InitializeAvailableUnits(string dimension)
        {
            var exportedUnits = new List<IUnit>();
            foreach (IUnit unit in m_service.DimensionCatalog.Dimensions[dimension].Units.Values)
            {
                exportedUnits.Add(unit);
            }
            return exportedUnits;
        }

        /// <summary>
        /// Like the overload above, but takes only the units under the named scale of that
        /// dimension.
        /// </summary>
        private List<IUnit> InitializeAvailableUnits(string dimension, string scale)
        {
            var exportedUnits = new List<IUnit>();
            foreach (IUnit unit in m_service.DimensionCatalog.Dimensions[dimension].Scales[scale].Units.Values)
            {
                exportedUnits.Add(unit);
            }
            return exportedUnits;
        }

        /// <summary>
        /// Metric preset. The translation and rotation setters raise their own notifications, so
        /// only the other three are raised here.
        /// </summary>
        private void SetMetricDefaultUnits()
        {
            SelectedTargetUnit = m_service.FindUnit("millimetres", "UT_LENGTH", "Target");
            SelectedTranslationUnit = m_service.FindUnit("micrometres", "UT_LENGTH", "Error");
            SelectedRotationUnit = m_service.FindUnit("microradians", "UT_ANGLE", "AngularError");
            SelectedTemperatureUnit = m_service.FindUnit("Celsius", "UT_TEMPERATURE");
            SelectedPressureUnit = m_service.FindUnit("millibar", "UT_PRESSURE");

            // Flag that the preview unit properties have changed
            RaisePropertyChanged("SelectedTargetUnit");
            RaisePropertyChanged("SelectedTemperatureUnit");
            RaisePropertyChanged("SelectedPressureUnit");
        }

        /// <summary>
        /// English preset. Choosing inches also makes the target setter pick the inches alignment
        /// unit. Rotation and pressure are the same as in the metric preset.
        /// </summary>
        private void SetEnglishDefaultUnits()
        {
            SelectedTargetUnit = m_service.FindUnit("inches", "UT_LENGTH", "Target");
            SelectedTranslationUnit = m_service.FindUnit("thou", "UT_LENGTH", "Error");
            SelectedRotationUnit = m_service.FindUnit("microradians", "UT_ANGLE", "AngularError");
            SelectedTemperatureUnit = m_service.FindUnit("Fahrenheit", "UT_TEMPERATURE");
            SelectedPressureUnit = m_service.FindUnit("millibar", "UT_PRESSURE");

            // Flag that the preview unit properties have changed
            RaisePropertyChanged("SelectedTargetUnit");
            RaisePropertyChanged("SelectedTemperatureUnit");
            RaisePropertyChanged("SelectedPressureUnit");
        }

        /// <summary>
        /// Setting this index applies the matching preset at once, replacing any units chosen
        /// individually. The choice is made by comparing resource strings, not by position. For
        /// example, 1 reads DefaultUnitOptions[1], which is English, and so runs
        /// SetEnglishDefaultUnits. An index outside 0 to 1 makes the collection indexer throw
        /// ArgumentOutOfRangeException after the field has already been assigned.
        /// </summary>
        public int SelectedDefaultUnitsIndex
        {
            get { return m_defaultUnitsSelectedIndex; }
            set
            {
                m_defaultUnitsSelectedIndex = value;
                if (DefaultUnitOptions[m_defaultUnitsSelectedIndex] == Resources.ModifyUnits_English)
                {
                    DefaultEnglishUnits.Execute(null);
                }
                else if (DefaultUnitOptions[m_defaultUnitsSelectedIndex] == Resources.ModifyUnits_Metric)
                {
                    DefaultMetricUnits.Execute(null);
                }

                RaisePropertyChanged("SelectedDefaultUnitsIndex");
            }
        }

        /// <summary>
        /// Raises no notification. The value is only read when saving.
        /// </summary>
        public int SelectedErrorNamesIndex
        {
            get { return m_errorNamesSelectedIndex; }
            set { m_errorNamesSelectedIndex = value; }
        }

        /// <summary>
        /// Rejects null. It also recalculates the derived alignment unit, but raises no property
        /// change itself.
        /// </summary>
        public IUnit SelectedTargetUnit
        {
            get { return m_targetUnit; }
            set
            {
                if (value == null)
                    throw new ArgumentNullException("value");

                m_targetUnit = value;

                // Update the alignment scale's unit, based on the selected target unit
                switch (m_targetUnit.Name)
                {
                    // Only the name "inches" selects the inches alignment unit. Any other name,
                    // such as millimetres, falls to the millimetre alignment unit.
                    case "inches":
                        m_alignmentUnit = m_service.FindUnit("alignmentInches", "UT_LENGTH", "LinearAlignment");
                        break;
                    default:
                        m_alignmentUnit = m_service.FindUnit("alignmentMillimetres", "UT_LENGTH", "LinearAlignment");
                        break;
                }
            }
        }

        /// <summary>
        /// Plain notifying flag. It reaches Settings only in HandleSaveSettings, as do the similar
        /// properties below.
        /// </summary>
        public bool TriggerAudioEnabled
        {
            get { return m_triggerAudioEnabled; }
            set
            {
                m_triggerAudioEnabled = value;
                RaisePropertyChanged("TriggerAudioEnabled");
            }
        }

        public bool LiveEditingTargetsEnabled
        {
            get { return m_liveEditingTargetsEnabled; }
            set
            {
                m_liveEditingTargetsEnabled = value;
                RaisePropertyChanged("LiveEditingTargetsEnabled");
            }
        }

        public string SelectedAngularOptics
        {
            get { return m_selectedAngularOptics; }
            set
            {
                m_selectedAngularOptics = value;
                RaisePropertyChanged("SelectedAngularOptics");
            }
        }

        /// <summary>
        /// No range check is made here. The value is stored as-is on save.
        /// </summary>
        public int CalibrationNotificationPeriod
        {
            get { return m_calibrationNotificationPeriod; }
            set
            {
                m_calibrationNotificationPeriod = value;
                RaisePropertyChanged("CalibrationNotificationPeriod");
            }
        }

        public bool CalibrationNotificationEnabled
        {
            get { return m_calibraitonNotificationEnabled; }
            set
            {
                m_calibraitonNotificationEnabled = value;
                RaisePropertyChanged("CalibrationNotificationEnabled");
            }
        }

        /// <summary>
        /// Setting this changes nothing visible. The theme is applied only by UpdateTheme during a
        /// save.
        /// </summary>
        public string SelectedTheme
        {
            get { return m_selectedTheme; }
            set
            {
                m_selectedTheme = value;
                RaisePropertyChanged("SelectedTheme");
            }
        }

        /// <summary>
        /// Guard replaces the explicit null check used by the target setter. Each assignment resets
        /// TranslationUnitPrecision, so a precision edited before changing the unit is lost.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="0")]
        public IUnit SelectedTranslationUnit
        {
            get { return m_selectedTranslationUnit; }
            set
            {
                Guard.ArgumentNotNull(value);

                m_selectedTranslationUnit = value;
                TranslationUnitPrecision = m_selectedTranslationUnit.DefaultPrecision;
                RaisePropertyChanged("SelectedTranslationUnit");
                RaisePropertyChanged("TranslationUnitPrecision");
            }
        }

        /// <summary>
        /// Raises no notification itself. The unit setter raises it on its behalf, and
        /// HandleSaveSettings reads it back.
        /// </summary>
        public int TranslationUnitPrecision { get; set;}
            
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="0")]
        public IUnit SelectedRotationUnit
        {
            get { return m_selectedRotationUnit; }
            set
            {
                Guard.ArgumentNotNull(value);

                m_selectedRotationUnit = value;
                RotationUnitPrecision = m_selectedRotationUnit.DefaultPrecision;
                RaisePropertyChanged("SelectedRotationUnit");
                RaisePropertyChanged("RotationUnitPrecision");
            }
        }

        /// <summary>
        /// Same pattern as TranslationUnitPrecision, reset by the SelectedRotationUnit setter.
        /// </summary>
        public int RotationUnitPrecision { get; set;}

        /// <summary>
        /// Returns a read-only wrapper over the current list. The list is replaced on each reload,
        /// so a wrapper fetched earlier still shows the old list.
        /// </summary>
        public IList<IUnit> AvailableTargetUnits
        {
            get
            {
                return m_targetUnits.AsReadOnly();
            }
        }

        public IList<IUnit> AvailableTranslationUnits
        {
            get
            {
                return m_translationUnits.AsReadOnly();
            }
        }

        public IList<IUnit> AvailableRotationUnits
        {
            get
            {
                return m_rotationUnits.AsReadOnly();
            }
        }

        /// <summary>
        /// Rejects null and recalculates the derived expansion-coefficient unit.
        /// </summary>
        public IUnit SelectedTemperatureUnit
        {
            get { return m_temperatureUnit; }
            set
            {
                if (value == null)
                    throw new ArgumentNullException("value");

                m_temperatureUnit = value;

                // Update the expansion scale's unit, based on the selected temperature unit
                switch (m_temperatureUnit.Name)
                {
                    // Fahrenheit selects the per-degree-F coefficient. Every other name falls to
                    // the per-degree-C unit.
                    case "Fahrenheit":
                        m_expansionUnit = m_service.FindUnit("ppm_per_degrees_F", "UT_EXPANSION_COEFF");
                        break;
                    default:
                        m_expansionUnit = m_service.FindUnit("ppm_per_degrees_C", "UT_EXPANSION_COEFF");
                        break;
                }
            }
        }

        /// <summary>
        /// Has no null check and no notification. Callers that change it raise SelectedPressureUnit
        /// themselves.
        /// </summary>
        public IUnit SelectedPressureUnit { get; set; }

        public IList<IUnit> AvailableTemperatureUnits
        {
            get
            {
                return m_temperatureUnits.AsReadOnly();
            }
        }

        public IList<IUnit> AvailablePressureUnits
        {
            get
            {
                return m_pressureUnits.AsReadOnly();
            }
        }

        /// <summary>
        /// Created once in the constructor. They are executed both from the view and from the
        /// SelectedDefaultUnitsIndex setter.
        /// </summary>
        public ICommand DefaultEnglishUnits { get; private set; }
        public ICommand DefaultMetricUnits { get; private set; }

        /// <summary>
        /// Builds a new seven-entry list on each read, in a fixed order. The two derived units come
        /// last, so the service receives them along with the five visible choices.
        /// </summary>
        public IList<IUnit> SelectedUnitPreferences
        {
            get
            {
                var units = new List<IUnit> { SelectedTargetUnit, SelectedTranslationUnit, SelectedRotationUnit, SelectedTemperatureUnit, SelectedPressureUnit, m_alignmentUnit, m_expansionUnit };
                return units.AsReadOnly();
            }
        }

        /// <summary>
        /// Save is allowed only when the externally maintained error count is exactly zero.
        /// </summary>
        public bool CanSaveSettings()
        {
            return(ValidationErrorCount == 0); 
        }

        /// <summary>
        /// Set from outside this class. Any non-zero value disables the save command.
        /// </summary>
        public int ValidationErrorCount { get; set; }
    }
}
