/*
 * Defines the CAA wizard's per-user settings on the .NET ApplicationSettingsBase, reached through
 * one shared, synchronized Default instance. Each property reads and writes the base indexer under
 * its own name, and casts the stored object back to the declared type. Values come from the
 * DefaultSettingValue strings until the user changes them, and those strings are converted to
 * Point, Size, the enum, long or bool. Changes are written to the user's settings store only when
 * Save is called on the instance.
 */
using System.ComponentModel;
using System.Configuration;
using System.Drawing;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>User settings of the CAA wizard: window bounds, dispatch time and the GEC file.</summary>
    internal sealed class ServiceSettings : ApplicationSettingsBase
    {
        /// <summary>
        /// Synchronized wraps the instance so that reads and writes of settings from different
        /// threads are serialized.
        /// </summary>
        private static ServiceSettings defaultInstance = (ServiceSettings)Synchronized(new ServiceSettings());

        public static ServiceSettings Default
        {
            get { return defaultInstance; }
        }

        /// <summary>
        /// Browsable(false) hides the window bounds from a PropertyGrid, while the properties
        /// carrying Category and Description appear there grouped and described.
        /// </summary>
        [UserScopedSetting, Browsable(false), DefaultSettingValue("0, 0")]
        public Point Location
        {
            get { return (Point)this["Location"]; }
            set { this["Location"] = value; }
        }

        [UserScopedSetting, Browsable(false), DefaultSettingValue("800, 600")]
        public Size Size
        {
            get { return (Size)this["Size"]; }
            set { this["Size"] = value; }
        }

        [UserScopedSetting, Browsable(false), DefaultSettingValue("Normal")]
        public FormWindowState WindowState
        {
            get { return (FormWindowState)this["WindowState"]; }
            set { this["WindowState"] = value; }
        }

        /// <summary>
        /// The string "500" is converted to a long because the property is typed long, and the cast
        /// in the getter needs exactly that stored type.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("500"), Category("Task"), Description("Minimum delay time for status refresh [ms]")]
        public long DispatchThreadTime
        {
            get { return (long)this["DispatchThreadTime"]; }
            set { this["DispatchThreadTime"] = value; }
        }

        /// <summary>
        /// The folder and the file name are kept as two separate settings, and both default to an
        /// empty string, not null.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue(""), Category("GEC"), Description("Folder of the GEC compensation file")]
        public string CAAFilePath
        {
            get { return (string)this["CAAFilePath"]; }
            set { this["CAAFilePath"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue(""), Category("GEC"), Description("Name of the GEC compensation file")]
        public string CAAFileName
        {
            get { return (string)this["CAAFileName"]; }
            set { this["CAAFileName"] = value; }
        }

        [UserScopedSetting, DefaultSettingValue("False"), Category("GEC"), Description("Show experimental features")]
        public bool CAAEnableExperimentalFeatures
        {
            get { return (bool)this["CAAEnableExperimentalFeatures"]; }
            set { this["CAAEnableExperimentalFeatures"] = value; }
        }

        /// <summary>
        /// The default points at the local loopback address, so the IP must be set before a laser
        /// on another machine can be reached.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("127.0.0.1"), Category("GEC"), Description("IP address of the API XD laser")]
        public string XDLaserIP
        {
            get { return (string)this["XDLaserIP"]; }
            set { this["XDLaserIP"] = value; }
        }
    }
}
