namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph
{
    /// <summary>
    /// A struct to represent the range of a graph axis
    /// </summary>
    public struct AxisScale
    {
        /// <summary>
        /// Gets or sets the key for the scaling - used in the position info resource file
        /// </summary>
        public string Key;

        /// <summary>
        /// Gets or sets the maximum value
        /// </summary>
        public double MaxValue;

        /// <summary>
        /// Gets or sets the minimum value
        /// </summary>
        public double MinValue;
    }

    /// <summary>
    /// Enum to hold graph line scale modes
    /// </summary>
    public enum AxisScaleMode
    {
        /// <summary>
        /// Automatic
        /// </summary>
        Automatic = 0,

        /// <summary>
        /// Manual
        /// </summary>
        Manual = 1,

        /// <summary>
        /// Centered
        /// </summary>
        Centered = 2
    }

    /// <summary>
    /// GraphTypes enumeration.
    /// </summary>
    public enum GraphTypes
    {
        /// <summary>
        /// Line.
        /// </summary>
        Line = 0,

        /// <summary>
        /// Area.
        /// </summary>
        Area = 1,

        /// <summary>
        /// Points.
        /// </summary>
        Points = 2,

        /// <summary>
        /// SimpleLine.
        /// </summary>
        SimpleLine = 3
    }

    /// <summary>
    /// GraphViewStyles.
    /// </summary>
    public enum GraphViewStyles
    {
        /// <summary>
        /// MarkerStyle
        /// </summary>
        MarkerStyle = 0
    }
}
