/*
 * Defines the SOAP message and body types for the two update-check operations, CheckForUpdates and
 * CheckUpdates, which have the same shape. Each request and response message is unwrapped and
 * carries exactly one body part named after the operation or its response element, and each
 * response body holds a single UpdateItem result.
 */
namespace Meltazo.Calibration.CheckForUpdatesService.SlmService {
    using System.Runtime.Serialization;
    using System.ServiceModel;
    
    // The message contracts that ServiceSoapClient and ServiceSoap use, in the form of the bodies
    // in Reference.cs: an unwrapped message whose one body part is the operation's element.
    
    [MessageContract(IsWrapped=false)]
    public class CheckForUpdatesRequest {
        
        /// <summary>
        /// With IsWrapped false there is no wrapper element named after the message; this member is
        /// written directly as the body's CheckForUpdates element.
        /// </summary>
        [MessageBodyMember(Name="CheckForUpdates", Namespace="http://www.meltazo.com/SLM/", Order=0)]
        public CheckForUpdatesRequestBody Body;
    }
    
    /// <summary>
    /// The response message follows the same rule, with the body element named
    /// CheckForUpdatesResponse.
    /// </summary>
    [MessageContract(IsWrapped=false)]
    public class CheckForUpdatesResponse {
        
        [MessageBodyMember(Name="CheckForUpdatesResponse", Namespace="http://www.meltazo.com/SLM/", Order=0)]
        public CheckForUpdatesResponseBody Body;
    }
    
    /// <summary>
    /// The data contract namespace matches the body member's namespace so that the result element
    /// is read inside the same XML namespace.
    /// </summary>
    [DataContract(Namespace="http://www.meltazo.com/SLM/")]
    public class CheckForUpdatesResponseBody {
        
        /// <summary>
        /// With EmitDefaultValue false, a null result is left out of the XML instead of being
        /// written as a nil element.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public UpdateItem CheckForUpdatesResult;
    }
    
    [MessageContract(IsWrapped=false)]
    public class CheckUpdatesRequest {
        
        [MessageBodyMember(Name="CheckUpdates", Namespace="http://www.meltazo.com/SLM/", Order=0)]
        public CheckUpdatesRequestBody Body;
    }
    
    [MessageContract(IsWrapped=false)]
    public class CheckUpdatesResponse {
        
        [MessageBodyMember(Name="CheckUpdatesResponse", Namespace="http://www.meltazo.com/SLM/", Order=0)]
        public CheckUpdatesResponseBody Body;
    }
    
    [DataContract(Namespace="http://www.meltazo.com/SLM/")]
    public class CheckUpdatesResponseBody {
        
        /// <summary>
        /// The second operation returns its UpdateItem under CheckUpdatesResult, otherwise the same
        /// as CheckForUpdatesResult.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public UpdateItem CheckUpdatesResult;
    }
}
