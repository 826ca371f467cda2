/*
 * Holds the display state of one review command entry: a name, an icon key, a rank and a
 * specification state. The Error and Warning flags are derived from that state on each read.
 */
using Microsoft.Practices.Prism.Mvvm;
using Meltazo.Calibration.Valrevia.Infrastructure;
using Constants = Meltazo.Calibration.Valrevia.Infrastructure.Constants;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    public class ReviewCommand : BindableBase
    {
        private bool m_isSelected;

        /// <summary>
        /// Only the name and icon key are set here, so SpecificationState keeps its default until
        /// it is assigned.
        /// </summary>
        public ReviewCommand(string name, string iconKey)
        {
            Name = name;
            IconKey = iconKey;
        }

        public bool Error
        {
            get { return SpecificationState == Constants.SpecificationConformance.Error; }
        }

        public string IconKey { get; set; }

        public bool IsSelected
        {
            get { return m_isSelected; }
            set
            {
                // The field is always updated, so a later read sees the new value even when no
                // notification was raised.
                m_isSelected = value;
                // Only notify of the change if the state is a pass
                if (SpecificationState == Constants.SpecificationConformance.Satisfied)
                {
                    OnPropertyChanged(() => IsSelected);
                }
            }
        }

        public bool IsSortingEnabled { get; set; }

        public string Message { get; set; }

        public string Name { get; set; }

        public bool NotApplicable { get; set; }

        public int PositionRank { get; set; }

        public Constants.SpecificationConformance SpecificationState { get; set; }

        public bool Unlicenced
        {
            // This is an exact, case-sensitive comparison, and a null Message gives false.
            get { return Message == "Invalid licence"; }
        }

        public bool Warning
        {
            get { return SpecificationState == Constants.SpecificationConformance.Warning; }
        }
    }
}
