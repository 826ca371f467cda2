namespace Vallerix.Cmm.Server.Calibration
{
    /// <summary>
    /// The structure for the single point measured results
    /// </summary>
    public struct TMeasuredPoint
    {
        /// <summary>
        /// The machine coordinate location value of the single point measure result
        /// </summary>
        public TLocation Location;
        /// <summary>
        /// The machine coordinate direction value of the single point measure result
        /// </summary>
        public TDirection Direction;
        /// <summary>
        /// The ID number of the single point measured result
        /// </summary>
        public int PointID;
        /// <summary>
        /// The time stamp in millisecond of the single point measured result
        /// Time stamp indicates when the point is measured.
        /// </summary>
        public double TimeStamp;
    };
}
