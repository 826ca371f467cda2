/*
 * Holds three independent floating-point values with no logic of its own.
 */
namespace Meltazo.Calibration.Devices.XM
{
    public class XM60Lambdas
    {
        public double LambdaA { get; set; }
        public double LambdaB { get; set; }
        public double LambdaC { get; set; }
    }
}
