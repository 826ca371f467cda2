namespace Meltazo.Tamhini.Client.PartProgramService {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="WcfPartProgramInput", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting.Data")]
    [System.SerializableAttribute()]
    public class WcfPartProgramInput : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AxisUnderTestField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DeviceModelField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double DwellField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int FeedrateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IncludeAutomaticSignDetectionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IncludeWarningTextField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool IsBidirectionalField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> LineNumberIncrementField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> LineNumberStartField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int NumberOfRunsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double OverrunField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PartProgramIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PartProgramUnitField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> ShowLineNumbersField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] SignDetectionAxesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double SignDetectionMovesAmountField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private double[] TargetPositionsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private WcfTargetSequenceKind TargetSequenceKindField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string VersionField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AxisUnderTest {
            get {
                return this.AxisUnderTestField;
            }
            set {
                if ((object.ReferenceEquals(this.AxisUnderTestField, value) != true)) {
                    this.AxisUnderTestField = value;
                    this.RaisePropertyChanged("AxisUnderTest");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DeviceModel {
            get {
                return this.DeviceModelField;
            }
            set {
                if ((object.ReferenceEquals(this.DeviceModelField, value) != true)) {
                    this.DeviceModelField = value;
                    this.RaisePropertyChanged("DeviceModel");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double Dwell {
            get {
                return this.DwellField;
            }
            set {
                if ((this.DwellField.Equals(value) != true)) {
                    this.DwellField = value;
                    this.RaisePropertyChanged("Dwell");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Feedrate {
            get {
                return this.FeedrateField;
            }
            set {
                if ((this.FeedrateField.Equals(value) != true)) {
                    this.FeedrateField = value;
                    this.RaisePropertyChanged("Feedrate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IncludeAutomaticSignDetection {
            get {
                return this.IncludeAutomaticSignDetectionField;
            }
            set {
                if ((this.IncludeAutomaticSignDetectionField.Equals(value) != true)) {
                    this.IncludeAutomaticSignDetectionField = value;
                    this.RaisePropertyChanged("IncludeAutomaticSignDetection");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IncludeWarningText {
            get {
                return this.IncludeWarningTextField;
            }
            set {
                if ((this.IncludeWarningTextField.Equals(value) != true)) {
                    this.IncludeWarningTextField = value;
                    this.RaisePropertyChanged("IncludeWarningText");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool IsBidirectional {
            get {
                return this.IsBidirectionalField;
            }
            set {
                if ((this.IsBidirectionalField.Equals(value) != true)) {
                    this.IsBidirectionalField = value;
                    this.RaisePropertyChanged("IsBidirectional");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> LineNumberIncrement {
            get {
                return this.LineNumberIncrementField;
            }
            set {
                if ((this.LineNumberIncrementField.Equals(value) != true)) {
                    this.LineNumberIncrementField = value;
                    this.RaisePropertyChanged("LineNumberIncrement");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> LineNumberStart {
            get {
                return this.LineNumberStartField;
            }
            set {
                if ((this.LineNumberStartField.Equals(value) != true)) {
                    this.LineNumberStartField = value;
                    this.RaisePropertyChanged("LineNumberStart");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int NumberOfRuns {
            get {
                return this.NumberOfRunsField;
            }
            set {
                if ((this.NumberOfRunsField.Equals(value) != true)) {
                    this.NumberOfRunsField = value;
                    this.RaisePropertyChanged("NumberOfRuns");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double Overrun {
            get {
                return this.OverrunField;
            }
            set {
                if ((this.OverrunField.Equals(value) != true)) {
                    this.OverrunField = value;
                    this.RaisePropertyChanged("Overrun");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PartProgramId {
            get {
                return this.PartProgramIdField;
            }
            set {
                if ((object.ReferenceEquals(this.PartProgramIdField, value) != true)) {
                    this.PartProgramIdField = value;
                    this.RaisePropertyChanged("PartProgramId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PartProgramUnit {
            get {
                return this.PartProgramUnitField;
            }
            set {
                if ((object.ReferenceEquals(this.PartProgramUnitField, value) != true)) {
                    this.PartProgramUnitField = value;
                    this.RaisePropertyChanged("PartProgramUnit");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> ShowLineNumbers {
            get {
                return this.ShowLineNumbersField;
            }
            set {
                if ((this.ShowLineNumbersField.Equals(value) != true)) {
                    this.ShowLineNumbersField = value;
                    this.RaisePropertyChanged("ShowLineNumbers");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string[] SignDetectionAxes {
            get {
                return this.SignDetectionAxesField;
            }
            set {
                if ((object.ReferenceEquals(this.SignDetectionAxesField, value) != true)) {
                    this.SignDetectionAxesField = value;
                    this.RaisePropertyChanged("SignDetectionAxes");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double SignDetectionMovesAmount {
            get {
                return this.SignDetectionMovesAmountField;
            }
            set {
                if ((this.SignDetectionMovesAmountField.Equals(value) != true)) {
                    this.SignDetectionMovesAmountField = value;
                    this.RaisePropertyChanged("SignDetectionMovesAmount");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double[] TargetPositions {
            get {
                return this.TargetPositionsField;
            }
            set {
                if ((object.ReferenceEquals(this.TargetPositionsField, value) != true)) {
                    this.TargetPositionsField = value;
                    this.RaisePropertyChanged("TargetPositions");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public WcfTargetSequenceKind TargetSequenceKind {
            get {
                return this.TargetSequenceKindField;
            }
            set {
                if ((this.TargetSequenceKindField.Equals(value) != true)) {
                    this.TargetSequenceKindField = value;
                    this.RaisePropertyChanged("TargetSequenceKind");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Version {
            get {
                return this.VersionField;
            }
            set {
                if ((object.ReferenceEquals(this.VersionField, value) != true)) {
                    this.VersionField = value;
                    this.RaisePropertyChanged("Version");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="WcfCartoGenerateFault", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting")]
    [System.SerializableAttribute()]
    public class WcfCartoGenerateFault : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MessageField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Message {
            get {
                return this.MessageField;
            }
            set {
                if ((object.ReferenceEquals(this.MessageField, value) != true)) {
                    this.MessageField = value;
                    this.RaisePropertyChanged("Message");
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
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="WcfControllerDefinition", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting.Data")]
    [System.SerializableAttribute()]
    public class WcfControllerDefinition : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ControllerNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string FileExtensionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string PreferredEncodingField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ControllerName {
            get {
                return this.ControllerNameField;
            }
            set {
                if ((object.ReferenceEquals(this.ControllerNameField, value) != true)) {
                    this.ControllerNameField = value;
                    this.RaisePropertyChanged("ControllerName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FileExtension {
            get {
                return this.FileExtensionField;
            }
            set {
                if ((object.ReferenceEquals(this.FileExtensionField, value) != true)) {
                    this.FileExtensionField = value;
                    this.RaisePropertyChanged("FileExtension");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string PreferredEncoding {
            get {
                return this.PreferredEncodingField;
            }
            set {
                if ((object.ReferenceEquals(this.PreferredEncodingField, value) != true)) {
                    this.PreferredEncodingField = value;
                    this.RaisePropertyChanged("PreferredEncoding");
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
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="PartProgramService.ICartoGenerateService")]
    public interface ICartoGenerateService {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/GenerateIntermediateCode", ReplyAction="http://tempuri.org/ICartoGenerateService/GenerateIntermediateCodeResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Meltazo.Tamhini.Client.PartProgramService.WcfCartoGenerateFault), Action="http://tempuri.org/ICartoGenerateService/GenerateIntermediateCodeWcfCartoGenerateFaultF" +
            "ault", Name="WcfCartoGenerateFault", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting")]
        string GenerateIntermediateCode(Meltazo.Tamhini.Client.PartProgramService.WcfPartProgramInput specification);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/GenerateIntermediateCode", ReplyAction="http://tempuri.org/ICartoGenerateService/GenerateIntermediateCodeResponse")]
        System.Threading.Tasks.Task<string> GenerateIntermediateCodeAsync(Meltazo.Tamhini.Client.PartProgramService.WcfPartProgramInput specification);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/GeneratePartProgram", ReplyAction="http://tempuri.org/ICartoGenerateService/GeneratePartProgramResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Meltazo.Tamhini.Client.PartProgramService.WcfCartoGenerateFault), Action="http://tempuri.org/ICartoGenerateService/GeneratePartProgramWcfCartoGenerateFaultFau" +
            "lt", Name="WcfCartoGenerateFault", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting")]
        string GeneratePartProgram(Meltazo.Tamhini.Client.PartProgramService.WcfPartProgramInput specification, string controllerName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/GeneratePartProgram", ReplyAction="http://tempuri.org/ICartoGenerateService/GeneratePartProgramResponse")]
        System.Threading.Tasks.Task<string> GeneratePartProgramAsync(Meltazo.Tamhini.Client.PartProgramService.WcfPartProgramInput specification, string controllerName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/TranslateIntermediateCode", ReplyAction="http://tempuri.org/ICartoGenerateService/TranslateIntermediateCodeResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Meltazo.Tamhini.Client.PartProgramService.WcfCartoGenerateFault), Action="http://tempuri.org/ICartoGenerateService/TranslateIntermediateCodeWcfCartoGenerateFa" +
            "ultFault", Name="WcfCartoGenerateFault", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting")]
        string TranslateIntermediateCode(string intermediateCode, string controllerName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/TranslateIntermediateCode", ReplyAction="http://tempuri.org/ICartoGenerateService/TranslateIntermediateCodeResponse")]
        System.Threading.Tasks.Task<string> TranslateIntermediateCodeAsync(string intermediateCode, string controllerName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/FetchAvailableControllerNames", ReplyAction="http://tempuri.org/ICartoGenerateService/FetchAvailableControllerNamesR" +
            "esponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Meltazo.Tamhini.Client.PartProgramService.WcfCartoGenerateFault), Action="http://tempuri.org/ICartoGenerateService/FetchAvailableControllerNamesWcfCartoGene" +
            "rateFaultFault", Name="WcfCartoGenerateFault", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting")]
        string[] FetchAvailableControllerNames();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/FetchAvailableControllerNames", ReplyAction="http://tempuri.org/ICartoGenerateService/FetchAvailableControllerNamesR" +
            "esponse")]
        System.Threading.Tasks.Task<string[]> FetchAvailableControllerNamesAsync();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/GetControllerDefinition", ReplyAction="http://tempuri.org/ICartoGenerateService/GetControllerDefinitionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Meltazo.Tamhini.Client.PartProgramService.WcfCartoGenerateFault), Action="http://tempuri.org/ICartoGenerateService/GetControllerDefinitionWcfCartoGenerateFau" +
            "ltFault", Name="WcfCartoGenerateFault", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting")]
        Meltazo.Tamhini.Client.PartProgramService.WcfControllerDefinition GetControllerDefinition(string controllerName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/GetControllerDefinition", ReplyAction="http://tempuri.org/ICartoGenerateService/GetControllerDefinitionResponse")]
        System.Threading.Tasks.Task<Meltazo.Tamhini.Client.PartProgramService.WcfControllerDefinition> GetControllerDefinitionAsync(string controllerName);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/GetInvalidControllersWarning", ReplyAction="http://tempuri.org/ICartoGenerateService/GetInvalidControllersWarningRe" +
            "sponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(Meltazo.Tamhini.Client.PartProgramService.WcfCartoGenerateFault), Action="http://tempuri.org/ICartoGenerateService/GetInvalidControllersWarningWcfCartoGener" +
            "ateFaultFault", Name="WcfCartoGenerateFault", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting")]
        string GetInvalidControllersWarning();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ICartoGenerateService/GetInvalidControllersWarning", ReplyAction="http://tempuri.org/ICartoGenerateService/GetInvalidControllersWarningRe" +
            "sponse")]
        System.Threading.Tasks.Task<string> GetInvalidControllersWarningAsync();
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class CartoGenerateServiceClient : System.ServiceModel.ClientBase<Meltazo.Tamhini.Client.PartProgramService.ICartoGenerateService>, Meltazo.Tamhini.Client.PartProgramService.ICartoGenerateService {
        
        public CartoGenerateServiceClient() {
        }
        
        public CartoGenerateServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public CartoGenerateServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public CartoGenerateServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public CartoGenerateServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public string GenerateIntermediateCode(Meltazo.Tamhini.Client.PartProgramService.WcfPartProgramInput specification) {
            return base.Channel.GenerateIntermediateCode(specification);
        }
        
        public System.Threading.Tasks.Task<string> GenerateIntermediateCodeAsync(Meltazo.Tamhini.Client.PartProgramService.WcfPartProgramInput specification) {
            return base.Channel.GenerateIntermediateCodeAsync(specification);
        }
        
        public string GeneratePartProgram(Meltazo.Tamhini.Client.PartProgramService.WcfPartProgramInput specification, string controllerName) {
            return base.Channel.GeneratePartProgram(specification, controllerName);
        }
        
        public System.Threading.Tasks.Task<string> GeneratePartProgramAsync(Meltazo.Tamhini.Client.PartProgramService.WcfPartProgramInput specification, string controllerName) {
            return base.Channel.GeneratePartProgramAsync(specification, controllerName);
        }
        
        public string TranslateIntermediateCode(string intermediateCode, string controllerName) {
            return base.Channel.TranslateIntermediateCode(intermediateCode, controllerName);
        }
        
        public System.Threading.Tasks.Task<string> TranslateIntermediateCodeAsync(string intermediateCode, string controllerName) {
            return base.Channel.TranslateIntermediateCodeAsync(intermediateCode, controllerName);
        }
        
        public string[] FetchAvailableControllerNames() {
            return base.Channel.FetchAvailableControllerNames();
        }
        
        public System.Threading.Tasks.Task<string[]> FetchAvailableControllerNamesAsync() {
            return base.Channel.FetchAvailableControllerNamesAsync();
        }
        
        public Meltazo.Tamhini.Client.PartProgramService.WcfControllerDefinition GetControllerDefinition(string controllerName) {
            return base.Channel.GetControllerDefinition(controllerName);
        }
        
        public System.Threading.Tasks.Task<Meltazo.Tamhini.Client.PartProgramService.WcfControllerDefinition> GetControllerDefinitionAsync(string controllerName) {
            return base.Channel.GetControllerDefinitionAsync(controllerName);
        }
        
        public string GetInvalidControllersWarning() {
            return base.Channel.GetInvalidControllersWarning();
        }
        
        public System.Threading.Tasks.Task<string> GetInvalidControllersWarningAsync() {
            return base.Channel.GetInvalidControllersWarningAsync();
        }
    }
}

namespace Meltazo.Tamhini.Client.PartProgramService {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="WcfTargetSequenceKind", Namespace="http://schemas.datacontract.org/2004/07/Meltazo.Tamhini.Remoting.Data")]
    public enum WcfTargetSequenceKind {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Linear = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Pilgrim = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Pendulum = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Iso10360 = 3,
    }
}
