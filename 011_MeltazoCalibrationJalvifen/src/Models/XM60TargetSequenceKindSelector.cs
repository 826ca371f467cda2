/*
 * Target sequence selector that offers all four kinds and never narrows the list or changes the
 * selection. UpdateTargetSequenceKinds accepts only MultiAxis and throws InvalidOperationException
 * for any other mode, leaving the kind as loaded from Settings.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class XM60TargetSequenceKindSelector : TargetSequenceSelectorBase
    {
        public XM60TargetSequenceKindSelector()
        {
            AvailableTargetSequenceKinds = AllAvailableTargetSequenceKinds;
        }

        public override void UpdateTargetSequenceKinds(MeasurementMode mode)
        {
            Guard.ArgumentNotNull(mode, "mode");
            if (mode != MeasurementMode.MultiAxis)
            {
                throw new InvalidOperationException("Invalid measurement mode " + mode);
            }
        }
    }
}
