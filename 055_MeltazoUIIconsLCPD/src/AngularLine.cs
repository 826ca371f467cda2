/*
 * Builds a line-angle icon in two sizes, a 32-unit Default set and a 16-unit Compact set at x
 * 48..64, y 8..24. Each set has a transparent frame, an orange wedge and the angle's two lines.
 * Each path is appended once to each of four parallel lists, and the constructor hands the lists
 * to the inherited AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Represents the angular line icon
    /// </summary>
    public class AngularLine : IconPresenter
    {
        /// <summary>
        /// Entry i in all four lists describes one path; each block below keeps that alignment by
        /// appending once to each list.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public AngularLine()
        {
            // Parsing fails fast on bad markup, and invariant-culture ToString keeps '.' decimals.
            // The transparent 32 by 32 rectangle fixes the Default set's extent.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // Orange wedge sitting inside the angle, bounded by the base near y 23 and a curve
            // from (14.7,14.8) down to (17.8,22).
            m_pathData.Add(Geometry.Parse("M17.7,23L7.2,23 7.2,22 8,20.9 8.3,21.2 14.7,14.8C14.8,14.9 14.8,14.9 14.9,15 16.7,16.8 17.8,19.2 17.8,22L17.7,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default1");

            // The angle's two arms as one 2-unit-thick shape: the base runs along y 22..24 from x
            // 5 to 27, and the diagonal rises to (20.6,6.4)–(22,7.8).
            m_pathData.Add(Geometry.Parse("M27,22L27,24 5,24 5,22 20.6,6.4 22,7.8 7.8,22 27,22z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Compact frame from (48,8) to (64,24), at zero opacity.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact orange wedge, from the arc near (54.6,16.8) to the base at y 21.
            m_pathData.Add(Geometry.Parse("M54.6,16.8C56,17.7,56.9,19.2,56.9,21L51.6,21 54.6,16.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M63,21L63,23 49,23 49,21 49.1,21 49,20.9 58.9,11 60.3,12.4 51.7,21 63,21z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");


            // Receives six aligned entries per list.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
