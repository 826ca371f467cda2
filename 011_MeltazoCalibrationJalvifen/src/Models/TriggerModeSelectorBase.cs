/*
 * Shared state for device-specific trigger mode selectors. The selected mode starts from the value
 * saved in Settings, and accepted changes are written back there. Unlike the target sequence
 * selector, an assignment not found in AvailableTriggerModes is ignored without an error, keeping
 * the previous mode.
 */
using System.Collections.Generic;
using System.Linq;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public abstract class TriggerModeSelectorBase 
    {
        private string m_selectedTriggerMode;
        private static readonly IReadOnlyList<string> s_allTriggerModes = new List<string> { "PositionBased", "Manual", "TPin", "TimeBased" };
        public abstract void UpdateTriggerModes(MeasurementMode mode);

        protected TriggerModeSelectorBase()
        {
            m_selectedTriggerMode = Settings.Default.TriggerMode;
        }

        protected static IReadOnlyList<string> AllAvailableTriggerModes { get { return s_allTriggerModes; } }

        public string SelectedTriggerMode
        {
            get
            {
                return m_selectedTriggerMode;
            }

            set
            {
                // Checks the derived class's AvailableTriggerModes, so derived constructors set
                // that list before assigning a mode; Enumerable.Contains throws
                // ArgumentNullException on a null list.
                if (AvailableTriggerModes.Contains(value))
                {
                    m_selectedTriggerMode = value;
                    Settings.Default.TriggerMode = m_selectedTriggerMode;
                }
            }
        }

        public IEnumerable<string> AvailableTriggerModes { get; protected set; }
    }
}
