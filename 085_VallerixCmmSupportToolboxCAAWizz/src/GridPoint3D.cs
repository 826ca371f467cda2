namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>
    /// Einfache 3D Punktklasse für die Anzeige in einem 3D Block
    /// </summary>
    public class GridPoint3D
    {
        // ++ Properties ++++++++++++++++
        public double X { get; set; }
        /// <summary>
        /// X, Y and Z are plain settable values and stay 0 until assigned.
        /// </summary>
        public double Y { get; set; }
        public double Z { get; set; }
    }
}
