/*
 * Records which software produced a result as a manufacturer, a name and a version. These come
 * either from the caller or from the running program's assembly attributes. The string-based
 * constructor also keeps the version text as typed when it parses, and exposes it through
 * FormattedVersion.
 */
using System;
using System.Linq;
using System.Reflection;

namespace Meltazo.Calibration.Valrevia.Model.Library
{
    /// <summary>
    /// Records the software used to produce a calibration result.
    /// </summary>
    public class SoftwareRecord : ICloneable
    {
        #region Fields

        private string m_manufacturer;
        private string m_name;
        private Version m_version;

        #endregion

        #region Construction and Destruction

        /// <summary>
        /// Fills in a fixed default manufacturer string and forwards to the three-argument
        /// constructor.
        /// </summary>
        public SoftwareRecord( string name, Version version )
            : this( "Meltazo plc", name, version ) {
        }

        public SoftwareRecord( string manufacturer, string name, Version version ) {
            m_manufacturer = manufacturer;
            m_name = name;
            m_version = version;
        }
        #endregion

        #region Properties

        public static SoftwareRecord Current {
            get {
                // Reads the entry assembly's company attribute, product attribute and version, and
                // builds a new record on every read. First throws InvalidOperationException if
                // either attribute is absent.
                Assembly assembly = Assembly.GetEntryAssembly();
                AssemblyProductAttribute assemblyProductAttr = (AssemblyProductAttribute)assembly.GetCustomAttributes( typeof( AssemblyProductAttribute ), false ).First();
                return new SoftwareRecord( ( (AssemblyCompanyAttribute)assembly.GetCustomAttributes( typeof( AssemblyCompanyAttribute ), false ).First() ).Company, assemblyProductAttr.Product, assembly.GetName().Version );
            }
        }
        #endregion

        #region User provided Version
        /// <summary>
        /// Starts empty for the other constructors, so FormattedVersion stays empty unless this
        /// string constructor or the setter provides it.
        /// </summary>
        private string m_formattedVersion = string.Empty;
        public SoftwareRecord( string manufacturer, string name, string formattedVersion ) {
            m_manufacturer = manufacturer;
            m_name = name;
            // When the text does not parse, TryParse sets the version to null and FormattedVersion
            // stays empty. For example, 1.2.3 is kept as both the version and the formatted text,
            // while 1.x leaves Version null and FormattedVersion empty.
            m_formattedVersion = string.Empty;
            if ( Version.TryParse( formattedVersion, out m_version ) ) {
                m_formattedVersion = formattedVersion;
            }
        }
        /// <summary>
        /// The software version encoded in a format that was specificed by the user. This formatted version may not
        /// be equal to the original 'long' version.
        /// </summary>
        public string FormattedVersion {
            get {
                return m_formattedVersion;
            }
            set {
                m_formattedVersion = value;
            }
        }
        #endregion

        public string Manufacturer {
            get {
                return m_manufacturer;
            }
        }

        public string Name {
            get {
                return m_name;
            }
        }

        public Version Version {
            get {
                return m_version;
            }
        }

        #region Methods

        public object Clone() {
            return MemberwiseClone();
        }
        #endregion
    }
}
