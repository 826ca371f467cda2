/*
 * Asks a remote SOAP update service whether a newer build exists for a product and client, and
 * turns the answer into a SoftwareUpdateInfo. Failures anywhere in the call are rethrown as
 * CheckForUpdatesException.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;
using System.Threading.Tasks;
using System.Web.Script.Serialization;

namespace Meltazo.Calibration.CheckForUpdatesService
{
    [Serializable()]
    public class CheckForUpdatesException : Exception
    {
        public CheckForUpdatesException() : base() { }
        public CheckForUpdatesException(string message) : base(message) { }
        public CheckForUpdatesException(string message, Exception ex) : base(message, ex) { }

        // Constructor needed for serialization when 
        // exception propagates from a remoting server to the client. 
        protected CheckForUpdatesException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }
    }

    public class CheckForSoftwareUpdatesService : ICheckForSoftwareUpdatesService
    {
        /// <summary>
        /// The blocking Ping and CheckUpdates calls run on a worker task. If Ping returns false,
        /// the result keeps UpdateIsAvailable false. A productId that is not a GUID string throws
        /// FormatException, which is wrapped below.
        /// </summary>
        public async Task<SoftwareUpdateInfo> GetLatestSoftwareVersionInfo(string productId, string clientId, Version currentVersion)
        {
            try
            {
                var latest = new SoftwareUpdateInfo();
                latest.UpdateIsAvailable = false;

                return await Task.Factory.StartNew(() =>
                {
                    var client = new SlmService.ServiceSoapClient("ServiceSoap");
                    if (client.Ping())
                    {
                        // A Version built from two parts, such as new Version(1, 2), has Build and
                        // Revision of -1, and those values are sent as they are.
                        var dto = client.CheckUpdates(new Guid(productId), currentVersion.Major, currentVersion.Minor, currentVersion.Build, currentVersion.Revision, clientId);

                        if (dto.UpdateAvailable)
                        {
                            // Description holds JSON for SoftwareUpdateInfo. Url and the
                            // availability flag are then overwritten from the response.
                            var json = dto.Description;
                            var serializer = new JavaScriptSerializer();
                            latest = (SoftwareUpdateInfo)serializer.Deserialize(json, typeof(SoftwareUpdateInfo));
                            latest.Url = dto.Url;
                            latest.UpdateIsAvailable = true;
                        }
                    }

                    return latest;
                });
            }
            catch (Exception ex)
            {
                // Await rethrows faults from the task, so they reach this block. Only their
                // message is kept.
                throw new CheckForUpdatesException(ex.Message);
            }
        }
    }
}
