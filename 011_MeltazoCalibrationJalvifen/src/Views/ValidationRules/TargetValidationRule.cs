using Microsoft.Practices.ServiceLocation;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.UnitService.Interface;
using System.Globalization;
using System.Windows.Controls;

namespace Meltazo.Calibration.Jalvifen.Views.ValidationRules
{
    /// <summary>
    /// The validation rule for the input of a Target setting
    /// </summary>
    public class TargetValidationRule : ValidationRule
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

            if (string.IsNullOrEmpty(data))
            {
                return new ValidationResult(false, Resources.Validation_ValidNumber);
            }

            // Need to convert the target value from the current locale simple unit to base units for validation

            // Get the validation service
            ITestDocumentService validationService = ServiceLocator.Current.GetInstance<ITestDocumentService>();

            // We need the unit service in order to get the locale units
            IUnitService unitService = ServiceLocator.Current.GetInstance<IUnitService>();

           // Ensure data is tryable to a Double
            double valid = 0;
            // A parse failure reports the generic number message; only an out-of-range converted
            // value uses the target message.
            if (!double.TryParse(data, NumberStyles.Any, cultureInfo, out valid))
            {
                return new ValidationResult(false, Resources.Validation_ValidNumber);
            }

            // Create a measurment object using the locale simple unit of measure, then convert to metres to pass to validation service
            Measurement actualMeasurement = new Measurement(valid, unitService.FindLocaleUnit("UT_LENGTH", "Target"));
            // The range check is always done in metres, whatever the locale unit. For example, 500
            // entered in millimetres is checked as 0.5.
            double metre = actualMeasurement.ToUnit("metres").Quantity;
            // Setting is out of range of valid values
            if (!validationService.Validate(metre, "Target"))
            {
                // The limits are owned by the document service under the "Target" key, not by this
                // rule.
                return new ValidationResult(false, Resources.Validation_Target);
            }

            // Within range so valid
            return new ValidationResult(true, null);
        }
    }
}
