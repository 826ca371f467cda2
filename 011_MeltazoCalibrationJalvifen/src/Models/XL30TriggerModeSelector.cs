/*
 * Trigger mode selector that never offers TPin and also drops PositionBased in Angular mode,
 * otherwise keeping the base list order. After each refresh the selection is adjusted: TPin
 * becomes PositionBased, then in Angular mode PositionBased becomes Manual, so a saved TPin in
 * Angular mode ends as Manual. The reassignment goes through the base setter, so a value that is
 * still unavailable is ignored and the old selection remains.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class XL30TriggerModeSelector : TriggerModeSelectorBase
    {
        public XL30TriggerModeSelector()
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
            if (re == "TPin")
            {
                re = "PositionBased";
            }

            if (mode == MeasurementMode.Angular && re == "PositionBased")
            {
                re = "Manual";
            }
            SelectedTriggerMode = re;
        }

        /// <summary>
        /// Modes other than Linear and Angular keep every trigger except TPin.
        /// </summary>
        private static IList<string> GetAvailableTriggerModes(MeasurementMode mode)
        {
            // List.Remove on an absent item does nothing, so the repeated TPin removals leave the
            // list unchanged. Angular yields Manual and TimeBased; Linear yields PositionBased,
            // Manual and TimeBased.
            IList<string> availableModes = new List<string>(AllAvailableTriggerModes);
            availableModes.Remove("TPin");
            switch (mode)
            {
                case MeasurementMode.Linear:
                    availableModes.Remove("TPin");
                    break;
                case MeasurementMode.Angular:
                    availableModes.Remove("PositionBased");
                    availableModes.Remove("TPin");
                    break;
            }
            return availableModes;
        }
    }
}
