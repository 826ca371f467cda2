namespace Meltazo.Calibration.Valrevia.Meltazo.ViewModels
{
    using Microsoft.Practices.Prism.Mvvm;
    using Model.Interface;
    using Model.Library;
    using UnitService.Interface;
    using Infrastructure.Services;

    /// <summary>
    /// The Meltazo Analysis ViewModel base class.
    /// </summary>
    public class EvvaRelViewModelBase : BindableBase
    {
        private string m_analysisUnit;
        private IStringService m_stringService;

        /// <summary>
        /// Initializes a new instance of the EvvaRelViewModelBase class.
        /// </summary>
        /// <param name="channelName">The name of the measurement channel in the test, whose results will be analyzed.</param>
        /// <param name="test">The test.</param>
        /// <param name="stringService">The settings culture string service.</param>
        protected EvvaRelViewModelBase(string channelName, ITestDocument test, IStringService stringService)
        {
            Test = test;
            // The indexer runs before any field is set, so a channel name missing from the test
            // fails construction here rather than on first use.
            ChannelInfo channel = test.Channels[channelName];
            Channel = channel;
            m_stringService = stringService;
        }

        /// <summary>
        /// Gets the analysis unit as a string.
        /// </summary>
        public string AnalysisUnit
        {
            get
            {
                return m_analysisUnit;
            }

            // Setting the unit name also raises FeatureHeading, because that heading embeds the
            // error unit symbol and would otherwise show the old unit after a settings change.
            private set
            {
                m_analysisUnit = value;
                OnPropertyChanged(() => AnalysisUnit);
                OnPropertyChanged(() => FeatureHeading);
            }
        }

        /// <summary>
        /// Gets the channel info.
        /// </summary>
        public ChannelInfo Channel { get; private set; }

        /// <summary>
        /// Gets The Data Column Header Name.
        /// </summary>
        public string DataColumnHeaderName
        {
            get
            {
                return m_stringService.GetSettingsCultureString("LblName");
            }
        }

        /// <summary>
        /// Gets the error resolution.
        /// </summary>
        public int ErrorRes { get; private set; }

        /// <summary>
        /// Gets the error unit.
        /// </summary>
        public IUnit ErrorUnit { get; private set; }

        /// <summary>
        /// Gets the feature heading.
        /// </summary>
        public string FeatureHeading
        {
            get
            {
                // ErrorUnit stays null until LoadCurrentUnits has run, so bindings read before
                // then get the bare label without a unit suffix.
                if (ErrorUnit != null)
                {
                    return m_stringService.GetSettingsCultureString("LblValue") + " [" + ErrorUnit.Symbol + "]";
                }
                else
                {
                    return m_stringService.GetSettingsCultureString("LblValue");
                }
            }
        }

        /// <summary>
        /// Gets the End label.
        /// </summary>
        public string LblEnd { get; private set; }

        /// <summary>
        /// Gets the Max label.
        /// </summary>
        public string LblMax { get; private set; }

        /// <summary>
        /// Gets the Min label.
        /// </summary>
        public string LblMin { get; private set; }

        /// <summary>
        /// Gets the Sensor label.
        /// </summary>
        public string LblSensor { get; private set; }

        /// <summary>
        /// Gets the Start label.
        /// </summary>
        public string LblStart { get; private set; }

        /// <summary>
        /// Gets the target resolution.
        /// </summary>
        public int TargetRes { get; private set; }

        /// <summary>
        /// Gets the target unit.
        /// </summary>
        public IUnit TargetUnit { get; private set; }

        /// <summary>
        /// Gets the test document.
        /// </summary>
        public ITestDocument Test { get; private set; }

        /// <summary>
        /// Loads values from the current settings.
        /// </summary>
        public void LoadCurrentUnits()
        {
            int resolution;
            // Target and error units come from separate settings lookups: targets follow the test,
            // errors follow the channel, so the two can differ in unit and resolution.
            TargetUnit = Infrastructure.Entities.SettingsManager.Instance.GetLocalTargetUnit(Test, out resolution);
            TargetRes = resolution;

            int measResolution;
            ErrorUnit = Infrastructure.Entities.SettingsManager.Instance.GetMeasurementUnit(Channel, out measResolution);
            ErrorRes = measResolution;

            // This must stay after ErrorUnit is assigned; it dereferences ErrorUnit, and the
            // setter's FeatureHeading notification reads it too.
            AnalysisUnit = ErrorUnit.Name;
        }

        /// <summary>
        /// Load static strings for reporting.
        /// </summary>
        protected void LoadStaticStrings()
        {
            // The labels are re-read from the settings culture on every call, so a locale change
            // refreshes them when this runs again.
            LblSensor = m_stringService.GetSettingsCultureString("LblSensor");
            LblStart = m_stringService.GetSettingsCultureString("LblStart");
            LblEnd = m_stringService.GetSettingsCultureString("LblEnd");
            LblMin = m_stringService.GetSettingsCultureString("LblMin");
            LblMax = m_stringService.GetSettingsCultureString("LblMax");
            OnPropertyChanged(() => LblSensor);
            OnPropertyChanged(() => LblStart);
            OnPropertyChanged(() => LblEnd);
            OnPropertyChanged(() => LblMin);
            OnPropertyChanged(() => LblMax);
            // FeatureHeading and DataColumnHeaderName are computed on read, so they need an
            // explicit notification to pick up the new culture.
            OnPropertyChanged(() => FeatureHeading);
            OnPropertyChanged(() => DataColumnHeaderName);
        }
    }
}
