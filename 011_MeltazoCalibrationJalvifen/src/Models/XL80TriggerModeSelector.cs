/*
 * Trigger mode selector that keeps all four modes, TPin included, except that Angular,
 * StraightnessShort and StraightnessLong drop PositionBased. Selection is adjusted after each
 * refresh: in any mode other than Linear, a selected PositionBased becomes Manual, even in modes
 * whose list still contains PositionBased. Example: StraightnessShort offers Manual, TPin and
 * TimeBased, and a saved PositionBased becomes Manual. The constructor applies Linear mode, which
 * leaves the saved selection unchanged when it is available.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class XL80TriggerModeSelector : TriggerModeSelectorBase
    {
        public XL80TriggerModeSelector()
        {
            InternalUpdateTriggerModes(MeasurementMode.Linear);
        }

        public override void UpdateTriggerModes(MeasurementMode mode)
        {
            Guard.ArgumentNotNull(mode, "mode");
            InternalUpdateTriggerModes(mode);
        }

        private void InternalUpdateTriggerModes(MeasurementMode mode)
        {
            IList<string> availableTriggerModes = GetAvailableTriggerModes(mode);
            AvailableTriggerModes = availableTriggerModes; 

            UpdateSelectedTriggerMode(mode);

        }

        private void UpdateSelectedTriggerMode(MeasurementMode mode)
        {
            var re = SelectedTriggerMode;
            if (mode != MeasurementMode.Linear && re == "PositionBased")
            {
                re = "Manual";
            }
            SelectedTriggerMode = re;
        }

        private static IList<string> GetAvailableTriggerModes(MeasurementMode mode)
        {
            IList<string> availableModes = new List<string>(AllAvailableTriggerModes);
            switch (mode)
            {
                case MeasurementMode.Angular:
                case MeasurementMode.StraightnessShort:
                case MeasurementMode.StraightnessLong:
                    availableModes.Remove("PositionBased");
                    break;
            }
            return availableModes;
        }
    }
}
