/*
 * Builds a send icon, a curved arrow pointing right, in a Default 32 by 32 box and a Compact 16 by
 * 16 box at x 48 to 64, y 8 to 24. It adds each path to four index-aligned lists and passes them
 * to the inherited AddPathsToCanvas.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    /// <summary>
    ///     Auto-generated class to create an SVG icon.
    /// </summary>
    public class Send : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="Send"/> class.
        /// </summary>
        public Send()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // The arrowhead tip is at 26,13.5 and the head spans y 7.5 to 19.5; the tail curves
            // down to 6,24.5 at the lower left.
            m_pathData.Add(Geometry.Parse("M9.4,15.3C11.4,13,14.3,11.5,18,11.5L18,7.5 26,13.5 25.6,13.8 22.1,16.4 18,19.5 18,15.5C12.8,15.5 6.5,19.5 6,24.5 6.3,20.9 7.4,17.6 9.4,15.3z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The compact arrow has its tip at 63.4,14, a head from y 10 to 18, and a tail ending
            // at 48.5,22.
            m_pathData.Add(Geometry.Parse("M48.5,22L48.5,22C49,17.3,52.8,13.3,57.4,13L57.4,10 63.4,14 57.4,18 57.4,15C53.9,15.3,49,18.4,48.5,22z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
