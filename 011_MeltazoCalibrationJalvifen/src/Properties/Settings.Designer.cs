namespace Meltazo.Calibration.Jalvifen.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0")]
    public sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.5")]
        public double AbsolutePitchToleranceDegrees {
            get {
                return ((double)(this["AbsolutePitchToleranceDegrees"]));
            }
            set {
                this["AbsolutePitchToleranceDegrees"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.5")]
        public double AbsoluteYawToleranceDegrees {
            get {
                return ((double)(this["AbsoluteYawToleranceDegrees"]));
            }
            set {
                this["AbsoluteYawToleranceDegrees"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool AmbientLightMonitoringEnabled {
            get {
                return ((bool)(this["AmbientLightMonitoringEnabled"]));
            }
            set {
                this["AmbientLightMonitoringEnabled"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("2000")]
        public int AmbientLightRecordingTimeMs {
            get {
                return ((int)(this["AmbientLightRecordingTimeMs"]));
            }
            set {
                this["AmbientLightRecordingTimeMs"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("100")]
        public double AmbientLightWarningLevel {
            get {
                return ((double)(this["AmbientLightWarningLevel"]));
            }
            set {
                this["AmbientLightWarningLevel"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Meltazo")]
        public string AngularOptics {
            get {
                return ((string)(this["AngularOptics"]));
            }
            set {
                this["AngularOptics"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool AutoDetectAxis {
            get {
                return ((bool)(this["AutoDetectAxis"]));
            }
            set {
                this["AutoDetectAxis"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("X")]
        public string AxisName {
            get {
                return ((string)(this["AxisName"]));
            }
            set {
                this["AxisName"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("30")]
        public int CalibrationNotificationPeriod {
            get {
                return ((int)(this["CalibrationNotificationPeriod"]));
            }
            set {
                this["CalibrationNotificationPeriod"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool DefaultUnitOptionMetric {
            get {
                return ((bool)(this["DefaultUnitOptionMetric"]));
            }
            set {
                this["DefaultUnitOptionMetric"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool DisplayCalibrationNotifications {
            get {
                return ((bool)(this["DisplayCalibrationNotifications"]));
            }
            set {
                this["DisplayCalibrationNotifications"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool DisplayIsoChannelNames {
            get {
                return ((bool)(this["DisplayIsoChannelNames"]));
            }
            set {
                this["DisplayIsoChannelNames"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool FirstStartup {
            get {
                return ((bool)(this["FirstStartup"]));
            }
            set {
                this["FirstStartup"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public double FirstTarget {
            get {
                return ((double)(this["FirstTarget"]));
            }
            set {
                this["FirstTarget"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("20")]
        public double FixedMaterialTemperature {
            get {
                return ((double)(this["FixedMaterialTemperature"]));
            }
            set {
                this["FixedMaterialTemperature"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool IsBidirectional {
            get {
                return ((bool)(this["IsBidirectional"]));
            }
            set {
                this["IsBidirectional"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool IsMaterialTemperatureFixed {
            get {
                return ((bool)(this["IsMaterialTemperatureFixed"]));
            }
            set {
                this["IsMaterialTemperatureFixed"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public double LastTarget {
            get {
                return ((double)(this["LastTarget"]));
            }
            set {
                this["LastTarget"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8734/")]
        public string LicenceServer {
            get {
                return ((string)(this["LicenceServer"]));
            }
            set {
                this["LicenceServer"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool LiveEditingTargetsAllowed {
            get {
                return ((bool)(this["LiveEditingTargetsAllowed"]));
            }
            set {
                this["LiveEditingTargetsAllowed"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool LogPackets {
            get {
                return ((bool)(this["LogPackets"]));
            }
            set {
                this["LogPackets"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string MachineName {
            get {
                return ((string)(this["MachineName"]));
            }
            set {
                this["MachineName"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string MachineSerialNumber {
            get {
                return ((string)(this["MachineSerialNumber"]));
            }
            set {
                this["MachineSerialNumber"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.001")]
        public double MachineTargetResolution {
            get {
                return ((double)(this["MachineTargetResolution"]));
            }
            set {
                this["MachineTargetResolution"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.0000117")]
        public double MaterialExpansionCoefficient {
            get {
                return ((double)(this["MaterialExpansionCoefficient"]));
            }
            set {
                this["MaterialExpansionCoefficient"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("10000")]
        public int MaxNumberOfDataPoints {
            get {
                return ((int)(this["MaxNumberOfDataPoints"]));
            }
            set {
                this["MaxNumberOfDataPoints"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("mongodb://127.0.0.1:27017")]
        public string MongoConnectionString {
            get {
                return ((string)(this["MongoConnectionString"]));
            }
            set {
                this["MongoConnectionString"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("CARTO")]
        public string MongoRepositoryName {
            get {
                return ((string)(this["MongoRepositoryName"]));
            }
            set {
                this["MongoRepositoryName"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("5")]
        public int NumberOfRuns {
            get {
                return ((int)(this["NumberOfRuns"]));
            }
            set {
                this["NumberOfRuns"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("11")]
        public int NumberOfTargetsPerRun {
            get {
                return ((int)(this["NumberOfTargetsPerRun"]));
            }
            set {
                this["NumberOfTargetsPerRun"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OnlineRegistrationComplete {
            get {
                return ((bool)(this["OnlineRegistrationComplete"]));
            }
            set {
                this["OnlineRegistrationComplete"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool OpenTest_AxisNameVisible {
            get {
                return ((bool)(this["OpenTest_AxisNameVisible"]));
            }
            set {
                this["OpenTest_AxisNameVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool OpenTest_ChannelNameVisible {
            get {
                return ((bool)(this["OpenTest_ChannelNameVisible"]));
            }
            set {
                this["OpenTest_ChannelNameVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OpenTest_FirstTargetVisible {
            get {
                return ((bool)(this["OpenTest_FirstTargetVisible"]));
            }
            set {
                this["OpenTest_FirstTargetVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OpenTest_FixedMaterialTemperatureVisible {
            get {
                return ((bool)(this["OpenTest_FixedMaterialTemperatureVisible"]));
            }
            set {
                this["OpenTest_FixedMaterialTemperatureVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OpenTest_IntervalVisible {
            get {
                return ((bool)(this["OpenTest_IntervalVisible"]));
            }
            set {
                this["OpenTest_IntervalVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OpenTest_IsBidirectionalVisible {
            get {
                return ((bool)(this["OpenTest_IsBidirectionalVisible"]));
            }
            set {
                this["OpenTest_IsBidirectionalVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OpenTest_LastTargetVisible {
            get {
                return ((bool)(this["OpenTest_LastTargetVisible"]));
            }
            set {
                this["OpenTest_LastTargetVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool OpenTest_MachineNameVisible {
            get {
                return ((bool)(this["OpenTest_MachineNameVisible"]));
            }
            set {
                this["OpenTest_MachineNameVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool OpenTest_MeasurementMode {
            get {
                return ((bool)(this["OpenTest_MeasurementMode"]));
            }
            set {
                this["OpenTest_MeasurementMode"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OpenTest_NumberOfRunsVisible {
            get {
                return ((bool)(this["OpenTest_NumberOfRunsVisible"]));
            }
            set {
                this["OpenTest_NumberOfRunsVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OpenTest_RandomTargetsVisible {
            get {
                return ((bool)(this["OpenTest_RandomTargetsVisible"]));
            }
            set {
                this["OpenTest_RandomTargetsVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OpenTest_SequenceVisible {
            get {
                return ((bool)(this["OpenTest_SequenceVisible"]));
            }
            set {
                this["OpenTest_SequenceVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool OpenTest_SerialNumberVisible {
            get {
                return ((bool)(this["OpenTest_SerialNumberVisible"]));
            }
            set {
                this["OpenTest_SerialNumberVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool OpenTest_StartDateVisible {
            get {
                return ((bool)(this["OpenTest_StartDateVisible"]));
            }
            set {
                this["OpenTest_StartDateVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool OpenTest_TriggerVisible {
            get {
                return ((bool)(this["OpenTest_TriggerVisible"]));
            }
            set {
                this["OpenTest_TriggerVisible"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.001")]
        public double Overrun {
            get {
                return ((double)(this["Overrun"]));
            }
            set {
                this["Overrun"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ReminderOffForVersion {
            get {
                return ((string)(this["ReminderOffForVersion"]));
            }
            set {
                this["ReminderOffForVersion"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.005")]
        public double SignDetection_Threshold {
            get {
                return ((double)(this["SignDetection_Threshold"]));
            }
            set {
                this["SignDetection_Threshold"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.1")]
        public double TargetInterval {
            get {
                return ((double)(this["TargetInterval"]));
            }
            set {
                this["TargetInterval"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("10")]
        public int TargetRandomizerPercentage {
            get {
                return ((int)(this["TargetRandomizerPercentage"]));
            }
            set {
                this["TargetRandomizerPercentage"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Linear")]
        public string TargetSequenceKind {
            get {
                return ((string)(this["TargetSequenceKind"]));
            }
            set {
                this["TargetSequenceKind"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Onyx")]
        public string Theme {
            get {
                return ((string)(this["Theme"]));
            }
            set {
                this["Theme"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool TriggerAudioEnabled {
            get {
                return ((bool)(this["TriggerAudioEnabled"]));
            }
            set {
                this["TriggerAudioEnabled"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public double TriggerDwell {
            get {
                return ((double)(this["TriggerDwell"]));
            }
            set {
                this["TriggerDwell"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("PositionBased")]
        public string TriggerMode {
            get {
                return ((string)(this["TriggerMode"]));
            }
            set {
                this["TriggerMode"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("1")]
        public double TriggerPeriod {
            get {
                return ((double)(this["TriggerPeriod"]));
            }
            set {
                this["TriggerPeriod"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.000002")]
        public double TriggerStability {
            get {
                return ((double)(this["TriggerStability"]));
            }
            set {
                this["TriggerStability"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0.000005")]
        public double TriggerWidth {
            get {
                return ((double)(this["TriggerWidth"]));
            }
            set {
                this["TriggerWidth"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("60")]
        public int XM60TemperatureLoggingTimeS {
            get {
                return ((int)(this["XM60TemperatureLoggingTimeS"]));
            }
            set {
                this["XM60TemperatureLoggingTimeS"] = value;
            }
        }
    }
}
