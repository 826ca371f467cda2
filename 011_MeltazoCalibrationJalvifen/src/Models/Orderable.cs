/*
 * Abstract base that adds a settable integer Order to derived models.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public abstract class Orderable 
    {
        public int Order { get; set; }
    }
}
