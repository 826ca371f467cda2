using Meltazo.Calibration.Jalvifen.Properties;
using System;
using System.Globalization;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.ValidationRules
{
    /// <summary>
    /// The validation rule for the input of a Precision setting
    /// </summary>
    public class PrecisionValidationRule : ValidationRule
    {
        /// <summary>
        /// Method used to validate the setting entry
        /// </summary>
        /// <param name="value">The value upon which to base the validation.</param>
        /// <param name="cultureInfo">The culture information.</param>
        /// <returns></returns>
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // If the user deletes all input value is null
            if (value == null)
            {
                return new ValidationResult(false, Resources.Validation_ValidNumber);
            }

            // Cast the parameter
            string data = value as string;

            // Non-string input becomes null through the as cast and fails here.
            if (string.IsNullOrEmpty(data))
            {
                return new ValidationResult(false, Resources.Validation_ValidNumber);
            }

            // Ensure data is tryable to a Double
            double valid = 0;
            // The value is parsed as a double, so a fractional precision such as "3.7" is not
            // rejected as a non-integer.
            if (!Double.TryParse(data, NumberStyles.Any, cultureInfo, out valid))
            {
                return new ValidationResult(false, Resources.Validation_ValidNumber);
            }

            // Setting is out of range of valid values
            if (valid < 0 || valid > 12)
            {
                // Only the range failure uses the precision message; parse failures share the
                // generic number message.
                return new ValidationResult(false, Resources.Validation_ValidNumberPrecision);
            }

            // Within range so valid
            return new ValidationResult(true, null);
        }
    }
}
