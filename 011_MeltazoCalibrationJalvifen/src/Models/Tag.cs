using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;





namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Tags allows specific comments to be attached to the test run setting.
    /// </summary>
    public class Tag
    {
        public Tag()
        {
            UserDefined = false;
        }

        public string Name {get;set;}

        public bool UserDefined {get;set;}     
    }
}
