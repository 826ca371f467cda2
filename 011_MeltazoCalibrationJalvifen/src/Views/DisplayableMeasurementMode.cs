using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Views
{
    /// <summary>
    /// Lightweight object for displaying information corresponding to a particular measurement mode.
    /// </summary>
    public class DisplayableMeasurementMode
    {
        /// <summary>
        /// Numerical measurement mode.
        /// </summary>
        public MeasurementMode Mode { get; set; }

        /// <summary>
        /// As displayed in the GUI.
        /// </summary>
        public string DisplayableMode { get; set; }

    }
}
