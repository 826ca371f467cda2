namespace Meltazo.Calibration.Jalvifen.Views.Behaviours
{
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using Microsoft.Practices.Prism.Mvvm;
    using Meltazo.Calibration.Jalvifen.Views.Controls;

    /// <summary>
    /// Defines the various columns types that can be used in the data capture grid.
    /// </summary>
    public enum DataCaptureHeaderType
    {
        /// <summary>
        /// The data capture column index
        /// </summary>
        RunIndex,

        /// <summary>
        /// The data capture target index
        /// </summary>
        TargetIndex,

        /// <summary>
        /// The data capture direction
        /// </summary>
        Direction,

        /// <summary>
        /// The data capture target value
        /// </summary>
        TargetValue,

        /// <summary>
        /// The data capture error
        /// </summary>
        ErrorChannel,
    }
}
