using Meltazo.Calibration.Jalvifen.Properties;
using System;
using System.Globalization;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.ValidationRules
{
    /// <summary>
    /// The validation rule for the input of a Integer
    /// </summary>
    public class IntegerValidationRule : ValidationRule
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
                // Every failure path returns the same integer message.
                return new ValidationResult(false, Resources.Validation_ValidInteger);
            }

            // Cast the parameter
            string data = value as string;

            // A non-string value becomes null through the as cast and is rejected here along with
            // empty input.
            if (string.IsNullOrEmpty(data))
            {
                return new ValidationResult(false, Resources.Validation_ValidInteger);
            }

            // Ensure data is tryable to a integer
            int valid = 0;
            // NumberStyles.Any allows a decimal point, but a fractional value such as "3.5" still
            // fails to parse, while "3.0" passes.
            if (!Int32.TryParse(data, NumberStyles.Any, cultureInfo, out valid))
            {
                return new ValidationResult(false, Resources.Validation_ValidInteger);
            }

            // Within range so valid
            return new ValidationResult(true, null);
        }
    }
}
