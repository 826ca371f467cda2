/*
 * Builds a select-all icon in which, in each size, a green check mark sits inside a square frame.
 * The Default set also adds an L-shaped shape at opacity 0.4, up and to the left of the frame.
 * Default paths use a 32 by 32 box and Compact paths a 16 by 16 box at x 48 to 64, y 8 to 24. Each
 * path adds one entry to each of four index-aligned lists, which are passed to the inherited
 * AddPathsToCanvas.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    /// <summary>
    ///     Auto-generated class to create an SVG icon.
    /// </summary>
    public class SelectAll : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="SelectAll"/> class.
        /// </summary>
        public SelectAll()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            m_pathData.Add(Geometry.Parse("M16.6,22.9L15.9,22.2 15.9,22.2 13,19.4 14.4,18 16.5,20.1 22.6,14 24,15.4 16.6,22.9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Default1");

            // This path has two figures, an inner square from 12 to 25 and an outer one from 10 to
            // 27; even-odd filling fills only the 2-unit border between them.
            m_pathData.Add(Geometry.Parse("M25,12L25,25 12,25 12,12 25,12 M27,10L10,10 10,27 27,27 27,10 27,10z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // This shape spans x and y 4 to 21 with its inner corner at 9,9, one unit short of the
            // frame, which starts at 10.
            m_pathData.Add(Geometry.Parse("M9,9L9,21 4,21 4,4 21,4 21,9 9,9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.4);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M54.6,20L53.9,19.3 53.9,19.3 51.7,17.4 53,16 54.5,17.2 58.6,12.6 60,14 54.6,20z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M61,11L61,21 51,21 51,11 61,11 M63,9L49,9 49,23 63,23 63,9 63,9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
