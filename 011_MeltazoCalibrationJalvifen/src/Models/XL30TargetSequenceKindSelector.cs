/*
 * Target sequence selector that offers Linear, Pendulum and Pilgrim in every measurement mode,
 * never ISO-10360. Each refresh replaces the available list, turns a selected ISO-10360 into
 * Linear, and reassigns the selection through the base setter. That setter writes the value back
 * to Settings and throws for a stored value outside the four known kinds. The mode argument is
 * only passed to Guard.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class XL30TargetSequenceKindSelector : TargetSequenceSelectorBase
    {
        public XL30TargetSequenceKindSelector()
        {
            InternalUpdateTargetSequenceKinds();
        }

        public override void UpdateTargetSequenceKinds(MeasurementMode mode)
        {
            Guard.ArgumentNotNull(mode, "mode");
            InternalUpdateTargetSequenceKinds();
        }

        private void InternalUpdateTargetSequenceKinds()
        {
            IList<string> availableTargetSequenceKinds = GetAvailableTargetSequenceKinds();
            AvailableTargetSequenceKinds = availableTargetSequenceKinds;
            UpdateSelectedTargetSequenceKind();
        }

        private void UpdateSelectedTargetSequenceKind()
        {
            var kind = SelectedTargetSequenceKind;
            if (kind == "ISO-10360")
            {
                kind = "Linear";
            }
            SelectedTargetSequenceKind = kind;
        }

        private static IList<string> GetAvailableTargetSequenceKinds()
        {
            IList<string> availableSequenceKinds = new List<string>
            {
                "Linear",
                "Pendulum",
                "Pilgrim"
            };

            return availableSequenceKinds;
        }
    }
}
