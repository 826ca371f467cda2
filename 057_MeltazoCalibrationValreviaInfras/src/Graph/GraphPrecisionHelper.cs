/*
 * Builds an OxyPlot tracker format string from per-axis decimal precision and unit text. The
 * series classes rebuild their tracker text from it whenever one of these values changes.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Helper class to deal with the updates of the tracker string.
    /// </summary>
    public class GraphPrecisionHelper
    {
        public int PrecisionX { get; set; }

        public int PrecisionY { get; set; }

        public string XUnit { get; set; }

        public string YUnit { get; set; }

        public string GetTrackerString()
        {
            var xFormatString = "";
            // For example, PrecisionX 3 gives "0.000". A PrecisionX of zero or less gives "0.",
            // which shows no decimals.
            for (var i = 0; i < PrecisionX; i++)
                xFormatString += "0";
            xFormatString = "0." + xFormatString;
            var yFormatString = "";
            for (var i = 0; i < PrecisionY; i++)
                yFormatString += "0";
            yFormatString = "0." + yFormatString;
            // OxyPlot fills {2} and {4} with the x and y values. A null unit adds nothing.
            return "{0}\n{1}:  {2:" + xFormatString + "} " + XUnit + "\n{3}:  {4:" + yFormatString + "} " + YUnit;
        }
    }
}
