using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;



namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// The AxisDefinition handles information about specific machine axis
    /// </summary>
    public class AxisDefinition
    {
        public AxisDefinition() { }

        public string AxisName
        {
            get;
            set;
        }

        public double MaterialExpansionCoefficient
        {
            get;
            set;
        }

        public double Resolution
        {
            get;
            set;
        }

    }
}
