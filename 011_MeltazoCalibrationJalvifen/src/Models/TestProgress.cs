/*
 * Plain data carrier for a running test's state text, percent complete, next target index and
 * trigger progress, with no checks on any value.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public class TestProgress
    {
        public string State { get; set; }
        public double PercentComplete { get; set; }
        public int NextTargetIndex { get; set; }
        public double TriggerProgress { get; set; }
    }
}
