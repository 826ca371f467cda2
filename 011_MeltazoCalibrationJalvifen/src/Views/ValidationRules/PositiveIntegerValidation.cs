using Meltazo.Calibration.Jalvifen.Properties;
using System;
using System.Globalization;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.ValidationRules
{
    /// <summary>
    /// The validation rule for the input of a unsigned Integer
    /// </summary>
    public class PositiveIntegerValidation : ValidationRule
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
                // Every failure path returns the positive-integer message.
                return new ValidationResult(false, Resources.Validation_ValidPositiveInteger);
            }

            // Cast the parameter
            string data = value as string;

            // Non-string input turns into null through the as cast and is rejected here.
            if (string.IsNullOrEmpty(data))
            {
                return new ValidationResult(false, Resources.Validation_ValidPositiveInteger);
            }

            // Ensure data is tryable to an integer
            int valid = 0;
            // Values above Int32.MaxValue fail to parse and are rejected with the same message,
            // not treated as large positives.
            if (!Int32.TryParse(data, NumberStyles.Any, cultureInfo, out valid))
            {
                return new ValidationResult(false, Resources.Validation_ValidPositiveInteger);
            }

            // Data is tryable to an intger but need to be an unsigned integer
            if(valid < 0)
            {
                return new ValidationResult(false, Resources.Validation_ValidPositiveInteger);
            }

            // Within range so valid
            return new ValidationResult(true, null);
        }
    }
}
