/*
 * Declares an empty class holding no state, with a parameterless constructor.
 */
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Math.Geometry;


namespace Vallerix.Cmm.Server.ISO10360Test
{
    public class StepGaugeMeasurement
    {
        public StepGaugeMeasurement()
        {
        }
    }
}
