namespace Meltazo.Calibration.CheckForUpdatesService.SlmService {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="UpdateItem", Namespace="http://www.meltazo.com/SLM/")]
    [System.SerializableAttribute()]
    public class UpdateItem : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        private bool UpdateAvailableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DescriptionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string UrlField;
        
        private bool RequiredField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true)]
        public bool UpdateAvailable {
            get {
                return this.UpdateAvailableField;
            }
            set {
                if ((this.UpdateAvailableField.Equals(value) != true)) {
                    this.UpdateAvailableField = value;
                    this.RaisePropertyChanged("UpdateAvailable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string Description {
            get {
                return this.DescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.DescriptionField, value) != true)) {
                    this.DescriptionField = value;
                    this.RaisePropertyChanged("Description");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string Url {
            get {
                return this.UrlField;
            }
            set {
                if ((object.ReferenceEquals(this.UrlField, value) != true)) {
                    this.UrlField = value;
                    this.RaisePropertyChanged("Url");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(IsRequired=true, Order=3)]
        public bool Required {
            get {
                return this.RequiredField;
            }
            set {
                if ((this.RequiredField.Equals(value) != true)) {
                    this.RequiredField = value;
                    this.RaisePropertyChanged("Required");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}

namespace Meltazo.Calibration.CheckForUpdatesService.SlmService {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.meltazo.com/SLM/")]
    public class CheckForUpdatesRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=0)]
        public System.Guid applicationId;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public int major;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public int minor;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public int build;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public int revision;
        
        public CheckForUpdatesRequestBody() {
        }
        
        public CheckForUpdatesRequestBody(System.Guid applicationId, int major, int minor, int build, int revision) {
            this.applicationId = applicationId;
            this.major = major;
            this.minor = minor;
            this.build = build;
            this.revision = revision;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.meltazo.com/SLM/")]
    public class CheckUpdatesRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=0)]
        public System.Guid applicationId;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public int major;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public int minor;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public int build;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public int revision;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=5)]
        public string clientId;
        
        public CheckUpdatesRequestBody() {
        }
        
        public CheckUpdatesRequestBody(System.Guid applicationId, int major, int minor, int build, int revision, string clientId) {
            this.applicationId = applicationId;
            this.major = major;
            this.minor = minor;
            this.build = build;
            this.revision = revision;
            this.clientId = clientId;
        }
    }
}

namespace Meltazo.Calibration.CheckForUpdatesService.SlmService {
    using System;
    using System.Runtime.Serialization;
    using System.Threading.Tasks;
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://www.meltazo.com/SLM/", ConfigurationName="SlmService.ServiceSoap")]
    public interface ServiceSoap
    {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.meltazo.com/SLM/Ping", ReplyAction="*")]
        bool Ping();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.meltazo.com/SLM/Ping", ReplyAction="*")]
        System.Threading.Tasks.Task<bool> PingAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.meltazo.com/SLM/CheckForUpdates", ReplyAction="*")]
        CheckForUpdatesResponse CheckForUpdates(CheckForUpdatesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.meltazo.com/SLM/CheckForUpdates", ReplyAction="*")]
        System.Threading.Tasks.Task<CheckForUpdatesResponse> CheckForUpdatesAsync(CheckForUpdatesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.meltazo.com/SLM/CheckUpdates", ReplyAction="*")]
        CheckUpdatesResponse CheckUpdates(CheckUpdatesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.meltazo.com/SLM/CheckUpdates", ReplyAction="*")]
        System.Threading.Tasks.Task<CheckUpdatesResponse> CheckUpdatesAsync(CheckUpdatesRequest request);
    }
}
