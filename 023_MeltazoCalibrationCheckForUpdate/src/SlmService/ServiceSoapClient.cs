namespace Meltazo.Calibration.CheckForUpdatesService.SlmService {
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using System.Threading.Tasks;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class ServiceSoapClient : System.ServiceModel.ClientBase<Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap>, Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap {
        
        public ServiceSoapClient() {
        }
        
        public ServiceSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ServiceSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ServiceSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ServiceSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public bool Ping() {
            return base.Channel.Ping();
        }
        
        public System.Threading.Tasks.Task<bool> PingAsync() {
            return base.Channel.PingAsync();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesResponse Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap.CheckForUpdates(Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesRequest request) {
            return base.Channel.CheckForUpdates(request);
        }
        
        public Meltazo.Calibration.CheckForUpdatesService.SlmService.UpdateItem CheckForUpdates(System.Guid applicationId, int major, int minor, int build, int revision) {
            Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesRequest inValue = new Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesRequest();
            inValue.Body = new Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesRequestBody();
            inValue.Body.applicationId = applicationId;
            inValue.Body.major = major;
            inValue.Body.minor = minor;
            inValue.Body.build = build;
            inValue.Body.revision = revision;
            Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesResponse retVal = ((Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap)(this)).CheckForUpdates(inValue);
            return retVal.Body.CheckForUpdatesResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesResponse> Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap.CheckForUpdatesAsync(Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesRequest request) {
            return base.Channel.CheckForUpdatesAsync(request);
        }
        
        public System.Threading.Tasks.Task<Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesResponse> CheckForUpdatesAsync(System.Guid applicationId, int major, int minor, int build, int revision) {
            Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesRequest inValue = new Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesRequest();
            inValue.Body = new Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckForUpdatesRequestBody();
            inValue.Body.applicationId = applicationId;
            inValue.Body.major = major;
            inValue.Body.minor = minor;
            inValue.Body.build = build;
            inValue.Body.revision = revision;
            return ((Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap)(this)).CheckForUpdatesAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesResponse Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap.CheckUpdates(Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesRequest request) {
            return base.Channel.CheckUpdates(request);
        }
        
        public Meltazo.Calibration.CheckForUpdatesService.SlmService.UpdateItem CheckUpdates(System.Guid applicationId, int major, int minor, int build, int revision, string clientId) {
            Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesRequest inValue = new Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesRequest();
            inValue.Body = new Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesRequestBody();
            inValue.Body.applicationId = applicationId;
            inValue.Body.major = major;
            inValue.Body.minor = minor;
            inValue.Body.build = build;
            inValue.Body.revision = revision;
            inValue.Body.clientId = clientId;
            Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesResponse retVal = ((Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap)(this)).CheckUpdates(inValue);
            return retVal.Body.CheckUpdatesResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesResponse> Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap.CheckUpdatesAsync(Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesRequest request) {
            return base.Channel.CheckUpdatesAsync(request);
        }
        
        public System.Threading.Tasks.Task<Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesResponse> CheckUpdatesAsync(System.Guid applicationId, int major, int minor, int build, int revision, string clientId) {
            Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesRequest inValue = new Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesRequest();
            inValue.Body = new Meltazo.Calibration.CheckForUpdatesService.SlmService.CheckUpdatesRequestBody();
            inValue.Body.applicationId = applicationId;
            inValue.Body.major = major;
            inValue.Body.minor = minor;
            inValue.Body.build = build;
            inValue.Body.revision = revision;
            inValue.Body.clientId = clientId;
            return ((Meltazo.Calibration.CheckForUpdatesService.SlmService.ServiceSoap)(this)).CheckUpdatesAsync(inValue);
        }
    }
}
