using Meltazo.Calibration.Jalvifen.Properties;
using System;
using System.Globalization;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.ValidationRules
{
    /// <summary>
    /// The validation rule for the input of a Double
    /// </summary>
    public class DoubleValidationRule : ValidationRule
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
                // Cleared input reports the same message as unparseable text.
                return new ValidationResult(false, Resources.Validation_ValidNumber);
            }

            // Cast the parameter
            string data = value as string;

            // A non-string value also lands here, because the as cast yields null and is treated
            // like empty input.
            if (string.IsNullOrEmpty(data))
            {
                return new ValidationResult(false, Resources.Validation_ValidNumber);
            }

            // Ensure data is tryable to a Double
            double valid = 0;
            // NumberStyles.Any accepts currency symbols, thousands separators, exponents and
            // parentheses in the given culture, so "1,234.5" passes under an English culture.
            if (!Double.TryParse(data, NumberStyles.Any, cultureInfo, out valid))
            {
                return new ValidationResult(false, Resources.Validation_ValidNumber);
            }

            // Within range so valid
            return new ValidationResult(true, null);
        }
    }
}
