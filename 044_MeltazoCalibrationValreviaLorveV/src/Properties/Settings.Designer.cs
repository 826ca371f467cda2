namespace Meltazo.Calibration.Valrevia.LorveVik.Properties {

    /// <summary>
    /// The default trigger settings of a new test method (application settings).
    /// </summary>
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {

        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default {
            get {
                return defaultInstance;
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.5")]
        public double TriggerDwell {
            get {
                return ((double)(this["TriggerDwell"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("TargetStability")]
        public string TriggerMode {
            get {
                return ((string)(this["TriggerMode"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.004")]
        public double TriggerStability {
            get {
                return ((double)(this["TriggerStability"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.1")]
        public double TriggerWidth {
            get {
                return ((double)(this["TriggerWidth"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public double TriggerPeriod {
            get {
                return ((double)(this["TriggerPeriod"]));
            }
        }
    }
}
