/*
 * Defines the HT400 toolbox's per-user settings: the window's location, size and state, and the
 * status refresh delay. These are held on ApplicationSettingsBase behind one synchronized Default
 * instance. The properties convert their DefaultSettingValue strings into typed values and keep
 * changes only after Save is called.
 */
using System.ComponentModel;
using System.Configuration;
using System.Drawing;
using System.Windows.Forms;

namespace Vallerix.Cmm.Support.Toolbox.HT400 {
  /// <summary>User settings of the HT400 toolbox: window bounds and the status poll time.</summary>
  internal sealed class ServiceSettings : ApplicationSettingsBase {
    private static ServiceSettings defaultInstance = (ServiceSettings)Synchronized(new ServiceSettings());

    public static ServiceSettings Default {
      get { return defaultInstance; }
    }

    [UserScopedSetting, Browsable(false), DefaultSettingValue("0, 0")]
    public Point Location {
      get { return (Point)this["Location"]; }
      set { this["Location"] = value; }
    }

    /// <summary>
    /// The HT400 window defaults to 640 by 480, smaller than the 800 by 600 of the CAA wizard's
    /// settings.
    /// </summary>
    [UserScopedSetting, Browsable(false), DefaultSettingValue("640, 480")]
    public Size Size {
      get { return (Size)this["Size"]; }
      set { this["Size"] = value; }
    }

    [UserScopedSetting, Browsable(false), DefaultSettingValue("Normal")]
    public FormWindowState WindowState {
      get { return (FormWindowState)this["WindowState"]; }
      set { this["WindowState"] = value; }
    }

    [UserScopedSetting, DefaultSettingValue("500"), Category("Task"), Description("Minimum delay time for status refresh [ms]")]
    public long DispatchThreadTime {
      get { return (long)this["DispatchThreadTime"]; }
      set { this["DispatchThreadTime"] = value; }
    }
  }
}
