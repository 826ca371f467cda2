/*
 * Target sequence selector that offers all four kinds in Linear mode and drops ISO-10360 in every
 * other mode. The constructor starts in Linear mode, after the base constructor has loaded the
 * saved kind. Each refresh replaces the available list and turns a selected ISO-10360 into Linear
 * outside Linear mode. It then reassigns through the base setter, which persists the value and
 * throws ArgumentException if the saved string is not one of the four kinds.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class XL80TargetSequenceKindSelector : TargetSequenceSelectorBase
    {
        public XL80TargetSequenceKindSelector()
        {
            InternalUpdateTargetSequenceKinds(MeasurementMode.Linear);
        }

        public override void UpdateTargetSequenceKinds(MeasurementMode mode)
        {
            Guard.ArgumentNotNull(mode, "mode");
            InternalUpdateTargetSequenceKinds(mode);
        }

        private void InternalUpdateTargetSequenceKinds(MeasurementMode mode)
        {
            IList<string> availableTargetSequenceKinds = GetAvailableTargetSequenceKinds(mode);

            AvailableTargetSequenceKinds = availableTargetSequenceKinds;

            UpdateSelectedTargetSequenceKind(mode);
        }

        private void UpdateSelectedTargetSequenceKind(MeasurementMode mode)
        {
            var re = SelectedTargetSequenceKind;
            if(mode != MeasurementMode.Linear && re == "ISO-10360")
            {
                re = "Linear";
            }
            SelectedTargetSequenceKind = re;
        }

        private static IList<string> GetAvailableTargetSequenceKinds(MeasurementMode mode)
        {
            IList<string> availableSequenceKinds = new List<string>(AllAvailableTargetSequenceKinds);

            if (mode != MeasurementMode.Linear)
            {
                availableSequenceKinds.Remove("ISO-10360");
            }

            return availableSequenceKinds;
        }
    }
}
