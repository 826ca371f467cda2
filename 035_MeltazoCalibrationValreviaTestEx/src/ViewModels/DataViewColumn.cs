/*
 * Pairs a column name with its values for a data view, plus a resolution that defaults to zero.
 */
using System.Collections;

namespace Meltazo.Calibration.Valrevia.TestExplorer.ViewModels
{
    public class DataViewColumn
    {
        public DataViewColumn(string name, IEnumerable values, int resolution = 0)
        {
            Name       = name;
            // The as cast leaves Values null when the sequence does not implement IList, such as a
            // lazy LINQ query.
            Values     = values as IList;
            Resolution = resolution;
        }

        public string Name { get; set; }
        public IList  Values { get; set; }
        public int    Resolution { get; set; }
    }
}
