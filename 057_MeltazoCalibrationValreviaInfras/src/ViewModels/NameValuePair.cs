/*
 * Holds a name and a value as two settable strings.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    public class NameValuePair
    {
        public string Name { get; set; }
        public string Value { get; set; }
    }
}
