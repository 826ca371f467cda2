namespace Meltazo.Calibration.Valrevia.Persistence.Properties {
    
    
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0")]
    internal sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute(".\\DataRepo")]
        public string DataRepository {
            get {
                return ((string)(this["DataRepository"]));
            }
            set {
                this["DataRepository"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("PersistenceSettings.xml")]
        public string SettingsFile {
            get {
                return ((string)(this["SettingsFile"]));
            }
            set {
                this["SettingsFile"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=dbhost1.example\\sqlexpress;Initial Catalog=Meltazo.Calibration.Jalvifen.Data.Goodhe" +
            "wDbContext;Integrated Security=True")]
        public string Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString {
            get {
                return ((string)(this["Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=localhost\\sqlexpress;Initial Catalog=Meltazo.Calibration.Jalvifen.Data" +
            ".JalvifenDbContext;Integrated Security=True")]
        public string Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString1 {
            get {
                return ((string)(this["Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString1"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=.\\sqlexpress;Initial Catalog=Meltazo.Calibration.Jalvifen.Data.Goodhe" +
            "wDbContext;Integrated Security=True")]
        public string Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString2 {
            get {
                return ((string)(this["Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString2"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=(localdb)\\v11.0;Initial Catalog=Meltazo.Calibration.Jalvifen.Data.Good" +
            "hewDbContext;Integrated Security=True")]
        public string Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString3 {
            get {
                return ((string)(this["Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString3"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=.\\xcalsqlexpress;Initial Catalog=Meltazo.Calibration.Jalvifen.Data.G" +
            "oodhewDbContext;User ID=sa;Password=<password>")]
        public string Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString4 {
            get {
                return ((string)(this["Meltazo_Calibration_Jalvifen_Data_JalvifenDbContextConnectionString4"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute(@"Data Source=.\XCALSQLEXPRESS;Initial Catalog=Meltazo.Calibration.Jalvifen.Data.QuantoDbContext;Persist Security Info=True;User ID=sa;Password=<password>")]
        public string Meltazo_Calibration_Jalvifen_Data_QuantoDbContextConnectionString {
            get {
                return ((string)(this["Meltazo_Calibration_Jalvifen_Data_QuantoDbContextConnectionString"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=.\\XCALSQLEXPRESS;Initial Catalog=Meltazo.Calibration.Carto;Persist Se" +
            "curity Info=True;User ID=sa;Password=<password>")]
        public string Meltazo_Calibration_CartoConnectionString {
            get {
                return ((string)(this["Meltazo_Calibration_CartoConnectionString"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=dbhost2.example\\XCALSQLEXPRESS;Initial Catalog=Meltazo.Calibration.Carto;Pers" +
            "ist Security Info=True;User ID=sa;Password=<password>")]
        public string Meltazo_Calibration_CartoConnectionString1 {
            get {
                return ((string)(this["Meltazo_Calibration_CartoConnectionString1"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=dbhost3.example\\XCALSQLEXPRESS;Initial Catalog=Meltazo.Calibration.Carto;Pers" +
            "ist Security Info=True;User ID=sa;Password=<password>")]
        public string Meltazo_Calibration_CartoConnectionString2 {
            get {
                return ((string)(this["Meltazo_Calibration_CartoConnectionString2"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.ConnectionString)]
        [global::System.Configuration.DefaultSettingValueAttribute("Data Source=.\\xcalsqlexpress;Initial Catalog=Meltazo.Calibration.Carto;Persist Security Info=" +
            "True;User ID=sa;Password=<password>")]
        public string Meltazo_Calibration_CartoConnectionString3 {
            get {
                return ((string)(this["Meltazo_Calibration_CartoConnectionString3"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("CARTO")]
        public string MongoRepositoryName {
            get {
                return ((string)(this["MongoRepositoryName"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("mongodb://127.0.0.1:27017")]
        public string MongoConnectionString {
            get {
                return ((string)(this["MongoConnectionString"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool UseMongoDB {
            get {
                return ((bool)(this["UseMongoDB"]));
            }
        }
    }
}
