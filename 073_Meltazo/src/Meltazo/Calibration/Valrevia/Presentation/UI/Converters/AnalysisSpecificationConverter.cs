/*
 * Maps three conformance states to images packed in the presentation assembly and any other state
 * to an empty string, for one-way bindings only.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;

namespace Meltazo.Calibration.Valrevia.Presentation.UI.Converters
{
    //Convert a SpecificationConformance value to the path of the image that is shown for it.
    public class AnalysisSpecificationConverter : IValueConverter
    {
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A binding that writes back through this converter gets a NotSupportedException.
            throw new NotSupportedException();
        }

        private object GetSourceString(object value)
        {
            // The value must be a boxed enum; a null value makes this unboxing cast throw.
            SpecificationConformance analysisType = (SpecificationConformance) value;

            switch (analysisType)
            {
                case SpecificationConformance.Error:
                    return "/Meltazo.Calibration.Valrevia.Presentation.UI;component/Images/error.png";
                case SpecificationConformance.Unlicenced:
                    return "/Meltazo.Calibration.Valrevia.Presentation.UI;component/Images/lock.png";
                case SpecificationConformance.Warning:
                    return "/Meltazo.Calibration.Valrevia.Presentation.UI;component/Images/warningicon.png";
                // Any other state gives an empty string rather than an image path.
                default:
                    return "";
            }            
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return GetSourceString(value);
        }
    }
}
