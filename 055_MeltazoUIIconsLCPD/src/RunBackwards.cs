/*
 * Builds a left-pointing arrow icon in two sizes, a Default set in a 32 by 32 box and a Compact
 * set in a 16 by 16 box at x 48 to 64, y 8 to 24, by adding each path to four parallel lists and
 * passing them to the inherited AddPathsToCanvas.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    /// <summary>
    ///     Auto-generated class to create an SVG icon.
    /// </summary>
    public class RunBackwards : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="RunBackwards"/> class.
        /// </summary>
        public RunBackwards()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // The arrow tip sits at 4,16, and the shaft, 2 units thick between y 15 and 17, runs
            // right to x 28.
            m_pathData.Add(Geometry.Parse("M7.4,12.6L10.3,12.6 7.9,15 28,15 28,17 7.9,17 10.3,19.4 7.4,19.4 4,16 7.4,12.6z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The same arrow moved into the compact box: the tip is at 50,16 and the shaft ends at
            // x 62.
            m_pathData.Add(Geometry.Parse("M53.4,12.6L56.3,12.6 53.9,15 62,15 62,17 53.9,17 56.3,19.4 53.4,19.4 50,16 53.4,12.6z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
