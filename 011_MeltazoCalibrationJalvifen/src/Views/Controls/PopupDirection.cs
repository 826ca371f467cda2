namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media.Effects;
    using Microsoft.Practices.ServiceLocation;
    using Meltazo.Calibration.Jalvifen.Services;

    /// <summary>
    /// Indicates which direction the popup should open
    /// </summary>
    public enum PopupDirection 
    {
        /// <summary>
        /// The popup will open to the left of the control
        /// </summary>
        Left,

        /// <summary>
        /// The popup will open to the right of the control
        /// </summary>
        Right,

        /// <summary>
        /// The popup will open above the control
        /// </summary>
        Up,

        /// <summary>
        /// The popup will open below the control
        /// </summary>
        Down
    }
}
