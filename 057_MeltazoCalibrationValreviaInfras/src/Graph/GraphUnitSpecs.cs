/*
 * A value type carrying unit text and decimal-place counts for both axes. The series constructors
 * copy these values into their precision helper to build tracker text.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// Contains unit and precision specifications for axis
    /// </summary>
    public struct GraphUnitSpecs
    {
        public string XUnit;
        public int XPrecision;
        public string YUnit;
        public int YPrecision;

        public GraphUnitSpecs(string xUnit, int xPrecision, string yUnit, int yPrecision)
        {
            this.XUnit = xUnit;
            this.XPrecision = xPrecision;
            this.YUnit = yUnit;
            this.YPrecision = yPrecision;
        }
    }
}
