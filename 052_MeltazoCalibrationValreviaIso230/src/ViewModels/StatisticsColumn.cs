using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels
{
    /// <summary>
    /// A colummn containing all core results from a subset to form one column in the results table.
    /// </summary>
    public class StatisticsColumn
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public StatisticsColumn(string name, List<string> values)
        {
            // Name is cleaned once at construction. Assigning the Name property later skips the
            // filter, so a dotted heading can still be set that way.
            Name = GetFilteredName(name);
            // The list is stored as given rather than copied, so later changes the caller makes to
            // it show up in this column.
            Values = values;
        }

        /// <summary>
        /// This is used to construct the csv heading e.g R+, L-, etc
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// This is derived from the statistics type selection e.g repeatability = 1 decimal place
        /// </summary>
        public int Resolution { get; set; }

        /// <summary>
        /// Container for the compiled measurements for each line of the report
        /// </summary>
        public List<string> Values { get; set; }

        /// <summary>
        /// Strips out unwanted characters from a name to enable use in database column
        /// </summary>
        /// <param name="name">the name string</param>
        /// <returns>A filtered name which can be used to create a database column</returns>
        private string GetFilteredName(string name)
        {
            // Only dots are removed and everything else is kept, so "R+.1" becomes "R+1". Two
            // names differing only by dots end up identical, and a null name throws here.
            return name.Replace(".", "");
        }
    }
}
