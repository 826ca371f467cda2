/*
 * Builds an angle icon: a 32-unit Default set and a 16-unit Compact set at x 48..64, y 8..24. Each
 * set has a transparent frame, an outline with arrow tips and a wedge at 0.4 opacity. The entries
 * go into four parallel lists and then to the inherited AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Represents the angular icon
    /// </summary>
    public class Angular : IconPresenter
    {
        /// <summary>
        /// Aligned by index with the other three lists; each block adds one entry to each.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public Angular()
        {
            // Markup is validated by parsing and re-serialized with invariant-culture decimals.
            // The zero-opacity rectangle spans 0 to 32 on both axes.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // One figure traces both arms with arrowheads: the base ends in the tip at (28,27) and
            // the diagonal in the tip near (27.8,5.8). Both arms meet at the vertex (4,28).
            m_pathData.Add(Geometry.Parse("M22,23L28,27 22,31 22,28 4,28 22.9,9.3 20.7,7.2 27.8,5.8 26.4,12.9 24.3,10.8 8.8,26 22,26 22,26 22,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // At opacity 0.4 this wedge shows lighter than the arms. It is bounded by the base
            // along y 28 and an arc from (15.4,16.7) to (20,28), and shares the vertex (4,28).
            m_pathData.Add(Geometry.Parse("M4,28L15.4,16.7C18.3,19.6,20,23.6,20,28L4,28z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.400000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Compact frame, 16 by 16, from (48,8) to (64,24).
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M64,21L61,18 61,20 53.8,20 61.7,11.7 63,13 63,9 59,9 60.2,10.2 49,22 50,22 51.9,22 61,22 61,24 64,21z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // Compact wedge at 0.4 opacity, sharing the compact vertex area near (49,22).
            m_pathData.Add(Geometry.Parse("M55.9,14.7C57.8,16.5,59,19.1,59,22L49,22").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.400000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");


            // Receives six aligned entries per list.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
