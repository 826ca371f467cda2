/*
 * Holds the same target and error pairing as CapturePoint, but with the error in its
 * DisplayableError form, and notifies bindings on every assignment.
 */
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class DisplayableCapturePoint : ViewModelBase
    {
        private TargetMeasurement m_target;
        private DisplayableError m_displayableError;

        public TargetMeasurement Target
        {
            get
            {
                return m_target;
            }

            set
            {
                m_target = value;
                RaisePropertyChanged("Target");
            }
        }

        public DisplayableError Error
        {
            get
            {
                return m_displayableError;
            }

            set
            {
                // The field name differs, but the notification uses the property name "Error",
                // which is what bindings listen for.
                m_displayableError = value;
                RaisePropertyChanged("Error");
            }

        }
    }
}
