/*
 * Pairs a column name with its measurement collection and resolution; unless keepTheDots is set,
 * every '.' is removed from the name, so "1.5 mm" becomes "15 mm".
 */
using Meltazo.Calibration.UnitService.Interface;


namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    public class MeasurementTableColumn
    {
        public MeasurementTableColumn(string name, MeasurementCollection values, int resolution, bool keepTheDots = false)
        {
            if (!keepTheDots)
            {
                Name = GetFilteredName(name);
            }
            else
            {
                Name = name;
            }

            Values = values;
            Resolution = resolution;
            // The same resolution is pushed into the collection, so a null values argument throws
            // here.
            Values.Resolution = resolution;
        }

        public string Name { get; set; }

        public MeasurementCollection Values { get; set; }

        public int Resolution { get; set; }

        private string GetFilteredName(string name)
        {
            // Remove the '.' characters from the name.
            return name.Replace(".", "");
        }
    }
}
