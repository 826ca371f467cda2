namespace Meltazo.Calibration.Valrevia.Presentation.UI.Services
{
    using System;
    using System.Windows.Data;

    /// <summary>
    /// Converts string (a key) to its planar distribution resource
    /// </summary>
    public class KeyToResourceConverter : IValueConverter
    {
        /// <summary>
        /// Gets or sets the XY plane.
        /// </summary>
        /// <value>The XY plane.</value>
        public object PlaneXY { get; set; }

        /// <summary>
        /// Gets or sets the XZ plane.
        /// </summary>
        /// <value>The XZ plane.</value>
        public object PlaneXZ { get; set; }

        /// <summary>
        /// Gets or sets the YZ plane.
        /// </summary>
        /// <value>The YZ plane.</value>
        public object PlaneYZ { get; set; }

        /// <summary>
        /// Converts a string to an object
        /// </summary>
        /// <param name="value">The value to convert</param>
        /// <param name="targetType">Type we need</param>
        /// <param name="parameter">Param we pass in e.g. an index</param>
        /// <param name="culture">Culture info</param>
        /// <returns>An object of the specified target type</returns>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Matching is by exact, case-sensitive string; non-string values never match.
            if (value != null)
            {
                if ((value as string) == "PlaneXY")
                {
                    return this.PlaneXY;
                }
                else if ((value as string) == "PlaneXZ")
                {
                    return this.PlaneXZ;
                }
                else if ((value as string) == "PlaneYZ")
                {
                    return this.PlaneYZ;
                }
            }

            // DoNothing leaves the target's current value in place for null or unknown keys
            // instead of clearing it.
            return Binding.DoNothing;
        }

        /// <summary>
        /// Converts back
        /// </summary>
        /// <param name="value">The value to convert</param>
        /// <param name="targetType">Type we need</param>
        /// <param name="parameter">Param we pass in e.g. an index</param>
        /// <param name="culture">Culture info</param>
        /// <returns>An object of the specified target type</returns>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
