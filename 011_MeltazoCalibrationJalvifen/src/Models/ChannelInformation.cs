using Meltazo.Calibration.UnitService.Interface;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;






namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// This class is the remote ChannelInformation and should only exist when we are
    /// performing a test or read from the database.
    /// </summary>
    public class ChannelInformation
    {   
        public string ChannelName { get; set; }

        public string Unit { get; set; }
    }
}
