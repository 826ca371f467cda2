/*
 * Builds the rotate icon: an elliptical arrow for each size plus a transparent rectangle spanning
 * that size's area. All of these are passed as four index-aligned lists to AddPathsToCanvas.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic; 
    using System.Windows.Media; 
    using System.Globalization;

    /// <summary>
    /// Dynamically build the Action.Rotate icon on demand only.
    /// </summary>
    public class Rotate : IconPresenter
    {
        /// <summary>
        /// Markup normalized by Geometry.Parse and written with the invariant culture, so decimals
        /// use a dot.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        public Rotate()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Open ellipse from x 4 to 28 around y 19, with a gap on the right between y 14.6 and
            // 16.8. The arrowhead through 14,10, 20,14 and 14,18 points right.
            m_pathData.Add(Geometry.Parse("M14,13.1L14,10 20,14 14,18 14,15.1C9.1,15.5 6,17.6 6,19 6,20.6 9.9,23 16,23 22.1,23 26,20.6 26,19 26,18.3 25.3,17.5 24,16.8L24,14.6C26.4,15.7 28,17.3 28,19.1 28,22.4 22.6,25.1 16,25.1 9.4,25.1 4,22.3 4,19 4,16 8.3,13.6 14,13.1z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // Compact version: the ellipse spans x 48 to 64 around y 16.9, with its arrowhead
            // through 55,9.9, 59,12.9 and 55,15.9.
            m_pathData.Add(Geometry.Parse("M55,11.9L55,9.9 59,12.9 55,15.9 55,13.9C52.1,14.2 50,15.6 50,16.9 50,18.3 52.6,19.9 56,19.9 59.4,19.9 62,18.3 62,16.9 62,16.4 61.6,15.8 61,15.3L61,13C62.8,13.9 64,15.3 64,16.9 64,19.7 60.4,21.9 56,21.9 51.6,21.9 48,19.7 48,16.9 48,14.3 51.1,12.2 55,11.9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // The four lists hold four entries each at this point.
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
