/*
 * Pairs a captured target measurement with its Error and raises a property-change notification
 * each time either one is assigned, so bound views refresh.
 */
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class CapturePoint : ViewModelBase
    {
        private TargetMeasurement m_target;
        private Error m_error;

        public TargetMeasurement Target
        {
            get
            {
                return m_target;
            }

            set
            {
                m_target = value;
                // The notification name must match the property name for bindings to pick up the
                // change.
                RaisePropertyChanged("Target");
            }
        }

        public Error Error
        {
            get
            {
                return m_error;
            }

            set
            {
                m_error = value;
                RaisePropertyChanged("Error");
            }

        }
    }
}
