/*
 * Adds an Order position; TestMethod numbers nominal targets 0, 1, 2 in input order.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public abstract class Orderable : Identifiable
    {
        public int Order { get; set; }
    }
}
