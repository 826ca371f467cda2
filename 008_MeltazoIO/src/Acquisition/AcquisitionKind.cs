/*
 * Says whether an acquisition is driven by triggers or by time.
 */
namespace Meltazo.IO.Acquisition
{
    public enum AcquisitionKind
    {
        TriggerBased,
        TimeBased
    };
}
