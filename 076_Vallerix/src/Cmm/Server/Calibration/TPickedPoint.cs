namespace Vallerix.Cmm.Server.Calibration
{
    /// <summary>
    /// The picked point resule structure
    /// </summary>
    public struct TPickedPoint
    {
        /// <summary>
        /// The machine coordinate location of the picked point in tip ball center
        /// </summary>
        public TLocation Location;
        /// <summary>
        /// The machine coordinate direction of the picked point
        /// </summary>
        public TDirection Direction;
        /// <summary>
        /// The time stamp when the picked point is verified.
        /// </summary>
        public double TimeStamp;
    }
}
