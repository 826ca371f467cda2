using System.Collections.Generic;

namespace Meltazo.Calibration.CheckForUpdatesService
{
    /// <summary>
    /// The latest release as the update server describes it: the fields below come from the JSON
    /// in UpdateItem.Description; Url and UpdateIsAvailable are set by the service afterwards.
    /// </summary>
    public class SoftwareUpdateInfo
    {
        public bool UpdateIsAvailable { get; set; }

        public string Url { get; set; }

        public string ProductName { get; set; }

        public string ProductVersion { get; set; }

        public string Description { get; set; }

        public List<string> Highlights { get; set; } = new List<string>();
    }
}
