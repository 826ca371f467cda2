/*
 * Holds application-wide settings (display units and precisions, time formats, locale, connection
 * details, file locations and graph limits) and resolves unit names into unit objects through an
 * injected unit service. Assigning UnitService fills each empty unit name with a preferred unit
 * from the service's dimension catalog, or with the first unit in that dimension when the
 * preferred one is absent. Names already set, for example ones loaded from saved settings, are
 * kept. The unit getters, SearchUnit and GetLocalTargetUnit all dereference the service, so
 * UnitService must be assigned before they are called. Three-character channel names can also be
 * rewritten between the VDI and ISO letter orders, as selected by IsChannelNameInIsoStandard.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.Serialization;
using System.Text;
using System.Threading;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Model;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    /// <summary>
    /// Model the stores value of different settings of the application
    /// </summary>
    [Serializable]
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1401:FieldsMustBePrivate", Justification = "Reviewed.")]
    public class SettingsModel
    {
        /// <summary>
        /// OptionalField marks members added in later serialized layouts, numbered by VersionAdded
        /// from 2 to 8. When formatter-based deserialization reads data written before such a field
        /// existed, it leaves the field at its type's default (null, 0 or false) instead of
        /// failing.
        /// </summary>
        [OptionalField(VersionAdded = 4)]
        public string CoefficientOfExpansionPrecision;

        [OptionalField(VersionAdded = 4)]
        public string CoefficientOfExpansionUnit;

        /// <summary>
        /// The constructor does not set this flag, so the noise window starts disabled and its
        /// paired length below starts at 0 milliseconds.
        /// </summary>
        [OptionalField(VersionAdded = 8)]
        public bool DynamicNoiseWindowEnabled;

        [OptionalField(VersionAdded = 8)]
        public int DynamicNoiseWindowMilliseconds;

        [OptionalField(VersionAdded = 5)]
        public string FileEncodingDisplayName;

        [OptionalField(VersionAdded = 2)]
        public bool IsUsingCustomConnectionStr;

        [OptionalField(VersionAdded = 6)]
        public string LastOpenedErrorCompLocation;

        [OptionalField(VersionAdded = 6)]
        public string LastOpenedFilesLocation;

        [OptionalField(VersionAdded = 6)]
        public string LastOpenedImagesLocation;

        [OptionalField(VersionAdded = 2)]
        public string MachineName;

        /// <summary>
        /// The constructor sets this to 250, but formatter-based deserialization does not run the
        /// constructor, so older data without this field leaves it at 0.
        /// </summary>
        [OptionalField(VersionAdded = 7)]
        public int MaximumNumberOfPointsInGraph;

        /// <summary>
        /// SetAngularUnits fills this from the chosen unit's default precision, but only when
        /// MeasurementAngularUnit was empty at the moment UnitService was assigned.
        /// GetMeasurementUnit returns it for every channel that is not a length channel.
        /// </summary>
        [OptionalField(VersionAdded = 3)]
        public int MeasurementAngularPrecision;

        /// <summary>
        /// Pressure precision is stored as a string, and this class never sets or reads it; the
        /// same holds for the other environmental precision strings.
        /// </summary>
        [OptionalField(VersionAdded = 4)]
        public string PressurePrecision;

        [OptionalField(VersionAdded = 4)]
        public string PressureUnit;

        [OptionalField(VersionAdded = 4)]
        public string RelativeHumidityPrecision;

        [OptionalField(VersionAdded = 4)]
        public string RelativeHumidityUnit;

        /// <summary>
        /// Set together with TargetAngularUnit in SetAngularUnits when that name was empty;
        /// GetLocalTargetUnit returns it for angular targets.
        /// </summary>
        [OptionalField(VersionAdded = 3)]
        public int TargetAngularPrecision;

        [OptionalField(VersionAdded = 4)]
        public string TemperaturePrecision;

        [OptionalField(VersionAdded = 4)]
        public string TemperatureUnit;

        /// <summary>
        /// Written only through the UnitService setter, which also fills the default units. It
        /// stays null until that setter runs, and every unit lookup below dereferences it.
        /// </summary>
        [XmlIgnore]
        private IUnitService m_unitService;

        #region Non VersionAdded 1
        /// <summary>
        /// Initializes a new instance of the <see cref="SettingsModel"/> class.
        /// </summary>
        public SettingsModel()
        {
            // The precision default of 4 applies to length measurement, target and slope.
            // SetLinearUnits and SetSlopeUnits overwrite it with a unit's own default precision
            // whenever they pick a unit for an empty name.
            MeasurementPrecision = 4;
            TargetPrecision = 4;
            SlopePrecision = 4;
            // Captures the creating thread's culture name. Under the invariant culture this name
            // is an empty string, which GetCurrentCulture treats as unset, returning the current
            // UI culture instead.
            SoftwareLocale = Thread.CurrentThread.CurrentCulture.Name;
            // The precision bounds and compensation point limits are only stored here; nothing in
            // this class checks other settings against them.
            MinAllowedPrecision = 1;
            MaxAllowedPrecision = 10;
            MaxAllowedCompensationPoints = 1000;
            BattersbyMaxAllowedCompensationPoints = 128;
            PrismError = 0.0;
            MaximumNumberOfPointsInGraph = 250;
            DynamicNoiseWindowMilliseconds = 0;
            RecordsPerPage = 25;
            // Starts as the literal text [DEFAULT]; this class attaches no other meaning to it.
            LogoPath = "[DEFAULT]";
            SlopeRemovalEnabled = true;
        }

        public int BattersbyMaxAllowedCompensationPoints { get; set; }

        public string ConnectionString { get; set; }

        public string DataBaseRepository { get; set; }

        public string DataServerName { get; set; }

        /// <summary>
        /// Computed on each read from Is24hrTimeStamp. The layout is the full weekday name, then
        /// year/month/day, then hours and minutes. The hours use a 24-hour clock (HH), or a 12-hour
        /// clock with an AM/PM designator (hh and tt). Because the property has no setter,
        /// XmlSerializer does not write it.
        /// </summary>
        public string DateTimeFormat
        {
            get
            {
                return this.Is24hrTimeStamp ? "dddd yyyy/MM/dd HH:mm" : "dddd yyyy/MM/dd hh:mm tt";
            }
        }

        /// <summary>
        /// Same layout as DateTimeFormat, but with the abbreviated weekday name (ddd instead of
        /// dddd).
        /// </summary>
        public string ShortDateTimeFormat
        {
            get
            {
                return this.Is24hrTimeStamp ? "ddd yyyy/MM/dd HH:mm" : "ddd yyyy/MM/dd hh:mm tt";
            }
        }

        public bool Is24hrTimeStamp { get; set; }

        /// <summary>
        /// XmlIgnore keeps this flag out of XML output, so each XML load starts it at false.
        /// </summary>
        [XmlIgnore]
        public bool IsAdminMode { get; set; }

        /// <summary>
        /// Also left out of XML, so after an XML load it is null until set again at run time.
        /// </summary>
        [XmlIgnore]
        public string ApplicationDatabaseMode { get; set; }

        public bool IsChannelNameInIsoStandard { get; set; }

        public string LogoPath { get; set; }

        public int MaxAllowedCompensationPoints { get; set; }

        public int MaxAllowedPrecision { get; set; }

        public string MeasurementAngularUnit { get; set; }

        public string MeasurementLinearUnit { get; set; }

        public int MeasurementPrecision { get; set; }

        public int MinAllowedPrecision { get; set; }

        public string PrintStylePath { get; set; }

        public double PrismError { get; set; }

        /// <summary>
        /// Gets or sets the user precision for slope
        /// </summary>
        public int SlopePrecision { get; set; }

        public bool SlopeRemovalEnabled { get; set; }

        public string SlopeUnit { get; set; }

        public string SoftwareLocale { get; set; }

        public TrendAvgCalcType StraightnessAvgType { get; set; }

        public DetrendMethod StraightnessDetrendMethod { get; set; }

        public string TargetAngularUnit { get; set; }

        public string TargetLinearUnit { get; set; }

        public int TargetPrecision { get; set; }

        [XmlIgnore]
        public IUnitService UnitService
        {
            get
            {
                return m_unitService;
            }

            set
            {
                // The service must be stored first, because each Set helper reads m_unitService.
                // The helpers only touch names that are null or empty. For linear, angular and
                // slope units they also reset the matching precision; environmental units get a
                // name but no precision. Each helper indexes its dimension key directly, so the
                // catalog must contain UT_LENGTH, UT_ANGLE, UT_SQUARENESS, UT_PRESSURE,
                // UT_TEMPERATURE, UT_EXPANSION_COEFF and UT_HUMIDITY whenever the matching name is
                // empty.
                m_unitService = value;
                SetLinearUnits();
                SetAngularUnits();
                SetSlopeUnits();
                SetEnvironmentUnits();
            }
        }
        public int RecordsPerPage { get; set; }

        public bool UseWinAnalPrecision { get; set; }
        #endregion

        #region Version 1
        /// <summary>
        /// Returns Encoding.Default when the name is null or empty, or when no installed encoding
        /// has a DisplayName equal to the text (the comparison is exact and case-sensitive).
        /// Otherwise it returns the first matching encoding from Encoding.GetEncodings. An
        /// unrecognised name runs through the whole loop and comes back as Encoding.Default.
        /// </summary>
        public static Encoding FindEncoding(string encodingName)
        {
            Encoding encoding = Encoding.Default;
            if (string.IsNullOrEmpty(encodingName))
            {
                return encoding;
            }

            foreach (var encInfo in Encoding.GetEncodings())
            {
                if (encodingName == encInfo.DisplayName)
                {
                    encoding = encInfo.GetEncoding();
                    break;
                }
            }
            return encoding;
        }

        /// <summary>
        /// Converts a three-character channel name to whichever standard IsChannelNameInIsoStandard
        /// selects, using a leading 'E' to recognise a name already in ISO form. With the flag set,
        /// "YRZ" becomes "ECY"; with the flag clear, "ECY" goes back to "YRZ". Names of any other
        /// length come back unchanged, as do names whose first letter already matches the selected
        /// form. A null name throws at the Length check.
        /// </summary>
        public string DecodeChannelNamesToIsoStandard(string channelName)
        {
            // Should be a 3 character string
            if (channelName.Length != 3)
            {
                return channelName;
            }

            if (IsChannelNameInIsoStandard && (channelName.First() != 'E'))
            {
                return ConvertChannelNameToIsoStandard(channelName);
            }

            if (!IsChannelNameInIsoStandard && (channelName.First() == 'E'))
            {
                return ConvertChannelNameToVdiStandard(channelName);
            }

            return channelName;
        }
        /// <summary>
        /// Looks up the stored coefficient-of-expansion unit name in the UT_EXPANSION_COEFF
        /// dimension; what comes back for an unknown name depends on the unit service's FindUnit.
        /// </summary>
        public IUnit GetCoeffOfExpansionUnit()
        {
            return m_unitService.FindUnit(CoefficientOfExpansionUnit, "UT_EXPANSION_COEFF");
        }

        /// <summary>
        /// A non-empty SoftwareLocale must be a culture name that .NET recognises, otherwise
        /// CultureInfo.GetCultureInfo throws CultureNotFoundException. The culture it returns is
        /// read-only.
        /// </summary>
        public CultureInfo GetCurrentCulture()
        {
            if (!string.IsNullOrEmpty(SoftwareLocale))
            {
                return CultureInfo.GetCultureInfo(SoftwareLocale);
            }

            // fallback (locale should be set, but not specified in GUI)
            return CultureInfo.CurrentUICulture;
        }

        public IUnit GetCurrentSlopeUnit()
        {
            return m_unitService.FindUnit(SlopeUnit, "UT_SQUARENESS");
        }

        /// <summary>
        /// Always looks up inches_per_inch, whatever SlopeUnit holds. SetSlopeUnits prefers
        /// microns_per_metre when it fills an empty SlopeUnit, so the current and default slope
        /// units can differ.
        /// </summary>
        public IUnit GetDefaultSlopeUnit()
        {
            return m_unitService.FindUnit(Constants.UnitNamesList.InchesPerInch, "UT_SQUARENESS");
        }

        /// <summary>
        /// Tests the channel name against ChannelLibrary's categories in a fixed order:
        /// temperature, humidity, pressure, expansion coefficient, then environment factor. It
        /// returns the unit for the first category that matches, or null when none does, so callers
        /// must handle null for other channels.
        /// </summary>
        public IUnit GetEnvironmentalChannelUnit(string channelName)
        {
            if (ChannelLibrary.IsTemperatureChannel(channelName))
            {
                return GetTemperatureUnit();
            }

            if (ChannelLibrary.IsHumidityChannel(channelName))
            {
                return GetHumidtyUnit();
            }

            if (ChannelLibrary.IsPressureChannel(channelName))
            {
                return GetPressureUnit();
            }

            if (ChannelLibrary.IsCoeffOfExpansionChannel(channelName))
            {
                return GetCoeffOfExpansionUnit();
            }

            if (ChannelLibrary.IsEnvironmentFactorChannel(channelName))
            {
                return GetEnvironmentFactorUnit();
            }
            return null;
        }

        /// <summary>
        /// Fixed to micrometres in UT_LENGTH rather than taken from any stored setting.
        /// </summary>
        public IUnit GetEnvironmentFactorUnit()
        {
            return m_unitService.FindUnit(Constants.UnitNamesList.Micrometres, "UT_LENGTH");
        }

        public IUnit GetHumidtyUnit()
        {
            return m_unitService.FindUnit(RelativeHumidityUnit, "UT_HUMIDITY");
        }

        /// <summary>
        /// Picks the display unit for a test's targets from the trimmed dimension name of the
        /// test's own target unit. Length uses TargetLinearUnit with TargetPrecision, and angle
        /// uses TargetAngularUnit with TargetAngularPrecision. Position uses the fixed
        /// Target_Position_Number unit with TargetPrecision. Stored names are used as catalog keys
        /// here, so they must equal a key exactly. For example, a length test with TargetLinearUnit
        /// "millimetres" and TargetPrecision 4 returns the millimetres unit and 4.
        /// </summary>
        public IUnit GetLocalTargetUnit(ITestDocument test, out int precision)
        {
            IUnit targetUnit = null;

            if (test.Method.TargetInfo.TargetUnit.ParentDimension.Name.Trim() == "UT_LENGTH")
            {
                targetUnit = this.m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units[this.TargetLinearUnit];
                precision = this.TargetPrecision;
            }
            else if (test.Method.TargetInfo.TargetUnit.ParentDimension.Name.Trim() == "UT_ANGLE")
            {
                targetUnit = this.m_unitService.DimensionCatalog.Dimensions["UT_ANGLE"].Units[this.TargetAngularUnit];
                precision = this.TargetAngularPrecision;
            }
            else if (test.Method.TargetInfo.TargetUnit.ParentDimension.Name.Trim() == "UT_POSITION")
            {
                targetUnit = this.m_unitService.DimensionCatalog.Dimensions["UT_POSITION"].Units[Constants.UnitNamesList.TargetPosition];
                precision = this.TargetPrecision;
            }
            else if (test.Method.TargetInfo.TargetUnit.ParentDimension.Name.Trim() == "UT_TIME")
            {
                // requirement for the repeatability and Retracal test
                targetUnit = this.m_unitService.DimensionCatalog.Dimensions["UT_TIME"].Units[Constants.UnitNamesList.Seconds];
                // Precision comes from the seconds unit's own default rather than from any stored
                // setting.
                precision = this.m_unitService.DimensionCatalog.Dimensions["UT_TIME"].Units[Constants.UnitNamesList.Seconds].DefaultPrecision;
            }
            else
            {
                // Any other dimension falls back to the test's own unit and that unit's default
                // precision.
                targetUnit = test.Method.TargetInfo.TargetUnit;
                precision = test.Method.TargetInfo.TargetUnit.DefaultPrecision;
            }

            return targetUnit;
        }

        /// <summary>
        /// Only UT_LENGTH channels get the linear measurement unit; every other dimension, not just
        /// angles, is looked up in UT_ANGLE. SearchUnit throws ArgumentException when the stored
        /// name matches nothing. The precision it reports is then replaced by the user's
        /// MeasurementPrecision or MeasurementAngularPrecision.
        /// </summary>
        public IUnit GetMeasurementUnit(ChannelInfo channel, out int precision)
        {
            IUnit targetUnit = null;

            if (channel.Unit.ParentDimension.Name.Trim() == "UT_LENGTH")
            {
                targetUnit = this.SearchUnit("UT_LENGTH", this.MeasurementLinearUnit, out precision);
                precision = this.MeasurementPrecision;
            }
            else
            {
                targetUnit = this.SearchUnit("UT_ANGLE", this.MeasurementAngularUnit, out precision);
                precision = this.MeasurementAngularPrecision;
            }

            return targetUnit;
        }

        public IUnit GetPressureUnit()
        {
            return m_unitService.FindUnit(PressureUnit, "UT_PRESSURE");
        }

        public IUnit GetTemperatureUnit()
        {
            return m_unitService.FindUnit(TemperatureUnit, "UT_TEMPERATURE");
        }

        /// <summary>
        /// Scans the dimension's units in enumeration order and returns the first whose Name,
        /// ShortName or Symbol equals the text (ordinal and case-sensitive), reporting that unit's
        /// DefaultPrecision. A missing dimension or an unmatched name throws ArgumentException, so
        /// precision is only meaningful when a unit is returned.
        /// </summary>
        public IUnit SearchUnit(string dimension, string unit, out int precision)
        {
            precision = 0;
            if (this.m_unitService.DimensionCatalog.Dimensions.ContainsKey(dimension))
            {
                foreach (var item in this.m_unitService.DimensionCatalog.Dimensions[dimension].Units)
                {
                    if (item.Value.Name.Equals(unit) || item.Value.ShortName.Equals(unit) || item.Value.Symbol.Equals(unit))
                    {
                        var foundUnit = item.Value;
                        precision = item.Value.DefaultPrecision;
                        return foundUnit;
                    }
                }   
            }

            throw new ArgumentException("The unit is not found in the dimension catalog");
        }

        /// <summary>
        /// Returns a copy of text with one character replaced. The index must lie within the text,
        /// or the StringBuilder indexer throws.
        /// </summary>
        private static string ReplaceAtIndex(string text, int index, char c)
        {
            StringBuilder sb = new StringBuilder(text);
            sb[index] = c;
            return sb.ToString();
        }

        /// <summary>
        /// The channel names here are in VDI standard, convert them to ISO standard
        /// </summary>
        private string ConvertChannelNameToIsoStandard(string channelName)
        {
            // Remove leading and trailing spaces
            string channel = channelName.Trim();

            // Do no need to translate the value in index 0.
            char index0 = channel.First();

            // Translate value in index 1 from VDI to ISO
            char index1 = channel[1];

            // Translate value in index 2 from VDI to ISO
            char index2 = channel.Last();

            // The result is built in three writes. Position 0 becomes 'E'. Position 1 takes the
            // original last letter, or A, B or C when the middle letter is 'R'. Position 2 takes
            // the original first letter. For example, "XTY" goes to "ETY", then "EYY", then "EYX";
            // "YRZ" goes to "ERZ", then "ECZ", then "ECY".
            string toIsoStandard = ReplaceAtIndex(channel, 0, 'E');

            if (index1 == 'R')
            {
                // A middle 'R' with a last letter other than X, Y or Z leaves position 1 as 'R',
                // so "XRQ" ends as "ERX".
                switch (index2)
                {
                    case 'X':
                        toIsoStandard = ReplaceAtIndex(toIsoStandard, 1, 'A');
                        break;
                    case 'Y':
                        toIsoStandard = ReplaceAtIndex(toIsoStandard, 1, 'B');
                        break;
                    case 'Z':
                        toIsoStandard = ReplaceAtIndex(toIsoStandard, 1, 'C');
                        break;
                    default:
                        break;
                }
            }
            else
            {
                toIsoStandard = ReplaceAtIndex(toIsoStandard, 1, index2);
            }

            toIsoStandard = ReplaceAtIndex(toIsoStandard, 2, index0);
            return toIsoStandard;
        }

        /// <summary>
        /// The channel names here in are in the ISO standard, convert them to the VDI standard
        /// </summary>
        private string ConvertChannelNameToVdiStandard(string channelName)
        {
            // Remove leading and trailing spaces
            string channel = channelName.Trim();

            // Do no need to translate the value in index 0.
            char index0 = channel.First();

            // Translate value in index 1 from ISO to VDI
            char index1 = channel[1];

            // Translate value in index 2 from ISO to VDI
            char index2 = channel.Last();

            // Reverses the ISO conversion. Position 0 takes the last letter, and the leading 'E'
            // is dropped. A middle A, B or C becomes 'R' followed by X, Y or Z; any other middle
            // letter becomes 'T' followed by that letter. For example, "ECY" goes to "YCY", then
            // "YRY", then "YRZ"; "EYX" goes to "XYX", "XTX", then "XTY". Both round-trip the ISO
            // examples.
            string toVdiStandard = ReplaceAtIndex(channel, 0, index2);

            if ((index1 == 'A') || (index1 == 'B') || (index1 == 'C'))
            {
                toVdiStandard = ReplaceAtIndex(toVdiStandard, 1, 'R');
                switch (index1)
                {
                    case 'A':
                        toVdiStandard = ReplaceAtIndex(toVdiStandard, 2, 'X');
                        break;
                    case 'B':
                        toVdiStandard = ReplaceAtIndex(toVdiStandard, 2, 'Y');
                        break;
                    case 'C':
                        toVdiStandard = ReplaceAtIndex(toVdiStandard, 2, 'Z');
                        break;
                    default:
                        break;
                }
            }
            else
            {
                toVdiStandard = ReplaceAtIndex(toVdiStandard, 1, 'T');
                toVdiStandard = ReplaceAtIndex(toVdiStandard, 2, index1);
            }

            return toVdiStandard;
        }

        /// <summary>
        /// Fills empty angular names with arcseconds for measurement and degrees for target, or
        /// with the first UT_ANGLE unit when the preferred key is absent. It then copies that
        /// unit's DefaultPrecision. First() throws InvalidOperationException if UT_ANGLE has no
        /// units. Names that are already set keep both their name and their stored precision.
        /// </summary>
        private void SetAngularUnits()
        {
            // Angular unit for measurement method
            if (string.IsNullOrEmpty(MeasurementAngularUnit))
            {
                if (this.m_unitService.DimensionCatalog.Dimensions["UT_ANGLE"].Units
                        .ContainsKey(Constants.UnitNamesList.Arcseconds))
                {
                    MeasurementAngularUnit = Constants.UnitNamesList.Arcseconds;
                }
                else
                {
                    // Just get the first one name, implies default
                    // does not have default
                    MeasurementAngularUnit = this.m_unitService.DimensionCatalog.Dimensions["UT_ANGLE"].Units
                        .First().Key;
                }

                MeasurementAngularPrecision =
                    this.m_unitService.DimensionCatalog.Dimensions["UT_ANGLE"].Units[MeasurementAngularUnit].DefaultPrecision;
            }

            // Angular unit for target method
            if (string.IsNullOrEmpty(TargetAngularUnit))
            {
                if (this.m_unitService.DimensionCatalog.Dimensions["UT_ANGLE"].Units
                        .ContainsKey(Constants.UnitNamesList.Degrees))
                {
                    TargetAngularUnit = Constants.UnitNamesList.Degrees;
                }
                else
                {
                    TargetAngularUnit = this.m_unitService.DimensionCatalog.Dimensions["UT_ANGLE"].Units
                        .First().Key;
                }

                TargetAngularPrecision =
                    this.m_unitService.DimensionCatalog.Dimensions["UT_ANGLE"].Units[TargetAngularUnit].DefaultPrecision;
            }
        }

        /// <summary>
        /// Pressure and temperature are filled first by the helper. The expansion coefficient
        /// (ppm_per_degrees_C preferred) and humidity (RelativeHumidity preferred) follow, each
        /// falling back to its dimension's first unit. Only the names are set; the string precision
        /// fields for these quantities are left as they were.
        /// </summary>
        private void SetEnvironmentUnits()
        {
            SetPressureAndTemperatureUnit();

            // Set coefficient of expansion
            if (string.IsNullOrEmpty(CoefficientOfExpansionUnit))
            {
                if (m_unitService.DimensionCatalog.Dimensions["UT_EXPANSION_COEFF"].Units
                            .ContainsKey(Constants.UnitNamesList.PpmPerDegreesC))
                {
                    CoefficientOfExpansionUnit = Constants.UnitNamesList.PpmPerDegreesC;
                }
                else
                {
                    CoefficientOfExpansionUnit =
                        m_unitService.DimensionCatalog.Dimensions["UT_EXPANSION_COEFF"].Units.First().Key;
                }
            }

            // Set humidity
            if (string.IsNullOrEmpty(RelativeHumidityUnit))
            {
                if (m_unitService.DimensionCatalog.Dimensions["UT_HUMIDITY"].Units.ContainsKey(
                    "RelativeHumidity"))
                {
                    RelativeHumidityUnit = "RelativeHumidity";
                }
                else
                {
                    RelativeHumidityUnit =
                        m_unitService.DimensionCatalog.Dimensions["UT_HUMIDITY"].Units.First().Key;
                }
            }
        }

        /// <summary>
        /// Prefers millibar for pressure and Celsius for temperature, falling back to each
        /// dimension's first unit key when the preferred one is absent.
        /// </summary>
        private void SetPressureAndTemperatureUnit()
        {
            // Set pressure
            if (string.IsNullOrEmpty(PressureUnit))
            {
                if (m_unitService.DimensionCatalog.Dimensions["UT_PRESSURE"].Units.ContainsKey(
                    Constants.UnitNamesList.Millibar))
                {
                    PressureUnit = Constants.UnitNamesList.Millibar;
                }
                else
                {
                    PressureUnit = m_unitService.DimensionCatalog.Dimensions["UT_PRESSURE"].Units.First().Key;
                }
            }

            // Set temperature
            if (string.IsNullOrEmpty(TemperatureUnit))
            {
                if (m_unitService.DimensionCatalog.Dimensions["UT_TEMPERATURE"].Units.ContainsKey(
                    "Celsius"))
                {
                    TemperatureUnit = "Celsius";
                }
                else
                {
                    TemperatureUnit =
                        m_unitService.DimensionCatalog.Dimensions["UT_TEMPERATURE"].Units.First().Key;
                }
            }
        }

        /// <summary>
        /// Within UT_LENGTH, measurement prefers micrometres and target prefers millimetres. When a
        /// name is chosen, that unit's DefaultPrecision replaces the constructor's value of 4. For
        /// example, a micrometres unit whose default precision is 2 leaves MeasurementPrecision at
        /// 2.
        /// </summary>
        private void SetLinearUnits()
        {
            // Linear units for measurement
            if (string.IsNullOrEmpty(MeasurementLinearUnit))
            {
                if (this.m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units
                        .ContainsKey(Constants.UnitNamesList.Micrometres))
                {
                    MeasurementLinearUnit = Constants.UnitNamesList.Micrometres;
                }
                else
                {
                    // Just get the first one name, implies default
                    // does not have default
                    MeasurementLinearUnit = this.m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units
                        .First().Key;
                }

                MeasurementPrecision =
                    this.m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units[
                        MeasurementLinearUnit].DefaultPrecision;
            }

            // Millimeter units for target
            if (string.IsNullOrEmpty(TargetLinearUnit))
            {
                if (this.m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units
                        .ContainsKey(Constants.UnitNamesList.Millimetres))
                {
                    TargetLinearUnit = Constants.UnitNamesList.Millimetres;
                }
                else
                {
                    TargetLinearUnit = this.m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"]
                        .Units.First()
                        .Key;
                }

                TargetPrecision =
                    this.m_unitService.DimensionCatalog.Dimensions["UT_LENGTH"].Units[
                        TargetLinearUnit].DefaultPrecision;
            }
        }

        /// <summary>
        /// Prefers microns_per_metre in UT_SQUARENESS, otherwise the first unit. It then overwrites
        /// SlopePrecision with that unit's default precision.
        /// </summary>
        private void SetSlopeUnits()
        {
            // Slope unit
            if (string.IsNullOrEmpty(SlopeUnit))
            {
                if (this.m_unitService.DimensionCatalog.Dimensions["UT_SQUARENESS"].Units
                        .ContainsKey(Constants.UnitNamesList.MicronsPerMetre))
                {
                    SlopeUnit = Constants.UnitNamesList.MicronsPerMetre;
                }
                else
                {
                    // Just get the first one name, implies default
                    // does not have default
                    SlopeUnit = this.m_unitService.DimensionCatalog.Dimensions["UT_SQUARENESS"].Units
                        .First().Key;
                }

                SlopePrecision = this.m_unitService.DimensionCatalog.Dimensions["UT_SQUARENESS"].Units[SlopeUnit].DefaultPrecision;
            }
        }
        #endregion
    }

    /// <summary>
    /// Holds one environmental quantity's name, its start, end, minimum and maximum values, and its
    /// start and end timestamps. All of these are already-formatted strings; no formatting happens
    /// here.
    /// </summary>
    public class TestEnvironmentDataModel
    {
        public string Name { get; set; }

        public string FormattedStartValue { get; set; }

        public string FormattedEndValue { get; set; }

        public string FormattedMinValue { get; set; }

        public string FormattedMaxValue { get; set; }

        public string FormattedStartTimeStamp { get; set; }

        public string FormattedEndTimeStamp { get; set; }
    }
}
