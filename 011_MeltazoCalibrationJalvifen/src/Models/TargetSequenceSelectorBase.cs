/*
 * Shared state for device-specific selectors of the target sequence kind. The selected kind starts
 * from the value saved in Settings, and each accepted assignment is written back there. Derived
 * classes fill AvailableTargetSequenceKinds from UpdateTargetSequenceKinds.
 */
using System.Collections.Generic;
using System.Linq;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public abstract class TargetSequenceSelectorBase 
    {
        private string m_selectedTargetDequenceKind;
        private static readonly IReadOnlyList<string> s_allTargetSequenceKinds = new List<string> { "Linear", "Pendulum", "Pilgrim", "ISO-10360" };

        public abstract void UpdateTargetSequenceKinds(MeasurementMode mode);

        protected TargetSequenceSelectorBase()
        {
            m_selectedTargetDequenceKind = Settings.Default.TargetSequenceKind;
        }

        protected static IReadOnlyList<string> AllAvailableTargetSequenceKinds { get { return s_allTargetSequenceKinds; } }

        public string SelectedTargetSequenceKind
        {
            get
            {
                return m_selectedTargetDequenceKind;
            }

            set
            {
                // Validated against all four kinds, not AvailableTargetSequenceKinds, so a kind a
                // derived class hides is still accepted. Anything else, including null, throws
                // ArgumentException.
                if (AllAvailableTargetSequenceKinds.Contains(value) == false)
                {
                    throw new System.ArgumentException("Not a valid trigger mode");
                }

                m_selectedTargetDequenceKind = value;
                Settings.Default.TargetSequenceKind = m_selectedTargetDequenceKind;
            }
        }

        public IEnumerable<string> AvailableTargetSequenceKinds { get; protected set; }
    }
}
