/*
 * Builds a ring icon in two sizes: a Default set in a 32 by 32 box and a Compact set in a 16 by 16
 * box at x 48 to 64, y 8 to 24. The constructor adds each path to four parallel lists, one entry
 * per path at the same index, then passes all four lists to the inherited AddPathsToCanvas in one
 * call. Each set has a bounding square at opacity 0 and two concentric rings.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    /// <summary>
    ///     Auto-generated class to create an SVG icon.
    /// </summary>
    public class RotationalParallelism : IconPresenter
    {
        /// <summary>
        /// Index i of these four lists describes one path, so every path must add exactly one entry
        /// to each list, in the same order.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="RotationalParallelism"/> class.
        /// </summary>
        public RotationalParallelism()
        {
            // Geometry.Parse reads the path markup and ToString with the invariant culture writes
            // it back with a period as the decimal separator, whatever the machine's culture;
            // malformed markup makes Parse throw here.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // Outer ring: a circle of radius 11 around 16,16 and one of radius 9 inside it, so
            // even-odd filling leaves a 2-unit band.
            m_pathData.Add(Geometry.Parse("M16,5C9.9,5 5,9.9 5,16 5,22.1 9.9,27 16,27 22.1,27 27,22.1 27,16 27,9.9 22.1,5 16,5z M16,25C11,25 7,21 7,16 7,11 11,7 16,7 21,7 25,11 25,16 25,21 21,25 16,25z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M16,10C12.7,10 10,12.7 10,16 10,19.3 12.7,22 16,22 19.3,22 22,19.3 22,16 22,12.7 19.3,10 16,10z M16,20C13.8,20 12,18.2 12,16 12,13.8 13.8,12 16,12 18.2,12 20,13.8 20,16 20,18.2 18.2,20 16,20z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M56,9C52.1,9 49,12.1 49,16 49,19.9 52.1,23 56,23 59.9,23 63,19.9 63,16 63,12.1 59.9,9 56,9z M56,21C53.2,21 51,18.8 51,16 51,13.2 53.2,11 56,11 58.8,11 61,13.2 61,16 61,18.8 58.8,21 56,21z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M56,13C54.3,13 53,14.3 53,16 53,17.7 54.3,19 56,19 57.7,19 59,17.7 59,16 59,14.3 57.7,13 56,13z M56,18C54.9,18 54,17.1 54,16 54,14.9 54.9,14 56,14 57.1,14 58,14.9 58,16 58,17.1 57.1,18 56,18z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
