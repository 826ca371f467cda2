/*
 * Trigger mode selector that offers only PositionBased and selects it on construction and on every
 * update, whatever mode is passed; the assignment also writes PositionBased to Settings. The list
 * is assigned before the selection because the base setter ignores modes missing from
 * AvailableTriggerModes.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class XM60TriggerModeSelector : TriggerModeSelectorBase
    {
        public XM60TriggerModeSelector()
        {
            InternalUpdateTriggerModes();
        }

        public override void UpdateTriggerModes(MeasurementMode mode)
        {
            InternalUpdateTriggerModes();
        }

        private void InternalUpdateTriggerModes()
        {
            IList<string> availableTriggerModes = GetAvailableTriggerModes();
            AvailableTriggerModes = availableTriggerModes;
            UpdateSelectedTriggerMode();
        }

        private void UpdateSelectedTriggerMode()
        {
            SelectedTriggerMode = "PositionBased";
        }

        private static IList<string> GetAvailableTriggerModes()
        {
            var modes = new List<string>
            {
                "PositionBased",
            };
            return modes;
        }
    }
}
