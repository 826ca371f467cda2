/*
 * Wraps a Measurement so a view can bind to it and be notified when it changes. It can be built
 * from a measurement, copied from another wrapper, or left empty. An empty wrapper holds
 * Measurement.Null rather than a null reference.
 */
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.UnitService.Interface;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class DisplayableMeasurement : ViewModelBase
    {
        /// <summary>
        /// Construct display item explicity
        /// </summary>
        public DisplayableMeasurement(Measurement measurement)
        {
            Value = measurement;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public DisplayableMeasurement(DisplayableMeasurement measurement)
        {
            // Only the copy constructor guards its argument, because it dereferences it.
            Guard.ArgumentNotNull(measurement, "measurement");

            Value = measurement.Value;
        }

        public DisplayableMeasurement()
        {
        }
        /// <summary>
        /// Display Measurement value
        /// </summary>
        public Measurement Value
        {
            get { return m_value; }
            set
            {
                m_value = value;
                RaisePropertyChanged("Value");
            }
        }

        /// <summary>
        /// This initializer runs before every constructor body, so the parameterless constructor
        /// leaves Measurement.Null in place.
        /// </summary>
        private Measurement m_value = Measurement.Null;
    }
}
