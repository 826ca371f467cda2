namespace Meltazo.Calibration.UnitService.Properties {
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0")]
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("millimetres")]
        public string UT_LENGTH_MM {
            get {
                return ((string)(this["UT_LENGTH_MM"]));
            }
            set {
                this["UT_LENGTH_MM"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("micrometres")]
        public string UT_LENGTH_UM {
            get {
                return ((string)(this["UT_LENGTH_UM"]));
            }
            set {
                this["UT_LENGTH_UM"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("millimetres_per_minute")]
        public string UT_FEEDRATE {
            get {
                return ((string)(this["UT_FEEDRATE"]));
            }
            set {
                this["UT_FEEDRATE"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("degrees_C")]
        public string UT_TEMPERATURE {
            get {
                return ((string)(this["UT_TEMPERATURE"]));
            }
            set {
                this["UT_TEMPERATURE"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("ppm_per_degrees_C")]
        public string UT_EXPANSION_COEFF {
            get {
                return ((string)(this["UT_EXPANSION_COEFF"]));
            }
            set {
                this["UT_EXPANSION_COEFF"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("parts_per_million")]
        public string UT_SCALE_ERROR {
            get {
                return ((string)(this["UT_SCALE_ERROR"]));
            }
            set {
                this["UT_SCALE_ERROR"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("degrees")]
        public string UT_ANGLE {
            get {
                return ((string)(this["UT_ANGLE"]));
            }
            set {
                this["UT_ANGLE"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("milliseconds")]
        public string UT_SERVO_MISMATCH {
            get {
                return ((string)(this["UT_SERVO_MISMATCH"]));
            }
            set {
                this["UT_SERVO_MISMATCH"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("ranking")]
        public string UT_RANKING {
            get {
                return ((string)(this["UT_RANKING"]));
            }
            set {
                this["UT_RANKING"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("percent")]
        public string UT_PERCENT {
            get {
                return ((string)(this["UT_PERCENT"]));
            }
            set {
                this["UT_PERCENT"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("hertz")]
        public string UT_FREQUENCY {
            get {
                return ((string)(this["UT_FREQUENCY"]));
            }
            set {
                this["UT_FREQUENCY"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("microns_per_metre")]
        public string UT_SQUARENESS {
            get {
                return ((string)(this["UT_SQUARENESS"]));
            }
            set {
                this["UT_SQUARENESS"] = value;
            }
        }
    }
}
