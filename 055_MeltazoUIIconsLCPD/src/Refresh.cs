/*
 * Builds the refresh icon from index-aligned lists of markup, fill key, opacity and name, then
 * hands them to AddPathsToCanvas. Each size has a transparent rectangle spanning its area and two
 * blue arrow arcs. Default covers 0 to 32 and Compact covers the square from 48,8 to 64,24.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media; 
    using System.Globalization;

    /// <summary>
    /// Dynamically build the Action.Refresh icon on demand only.
    /// </summary>
    public class Refresh : IconPresenter
    {
        /// <summary>
        /// Normalized markup; Geometry.Parse rejects malformed strings with an exception while the
        /// constructor runs.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        public Refresh()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Upper arc, about two units wide, from the left edge (x 5 to 7) over the top. It ends
            // in the triangle through 25.6,6, 27,13 and 20,11.6.
            m_pathData.Add(Geometry.Parse("M20,11.6L22.2,9.4C20.5,7.9 18.4,7 16,7 11,7 7,11 7,16L5,16C5,9.9 9.9,5 16,5 18.9,5 21.6,6.2 23.6,8L25.6,6 27,13 20,11.6z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default1");
            // Lower arc, the counterpart of the upper one. Its band runs from 27 to 24.9 on the
            // right, and it ends in the triangle through 6.4,26, 5,19 and 12,20.4.
            m_pathData.Add(Geometry.Parse("M27,16C27,22.1 22.1,27 16,27 13.1,27 10.4,25.8 8.4,24L6.4,26 5,19 12,20.4 9.8,22.6C11.4,24.1 13.6,25 15.9,25 20.9,25 24.9,21 24.9,16L27,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default2");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // The C segments here mix commas and spaces between numbers; the parser accepts either
            // separator.
            m_pathData.Add(Geometry.Parse("M56,9C58.2,9,60.1,10,61.4,11.6L63,10 63,15 58,15 59.7,13.3C58.9,12.1 57.5,11.4 56,11.4 53.8,11.4 51.9,13 51.4,15.1L49,15.1C49.6,11.6,52.5,9,56,9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact1");
            // Lower compact arc, with its arrowhead at the left end through 49,17, 54,17 and
            // 49,22.
            m_pathData.Add(Geometry.Parse("M49,17L54,17 52.3,18.7C53.1,19.9 54.5,20.6 56,20.6 58.2,20.6 60.1,19 60.6,16.9L63,16.9C62.5,20.3 59.6,22.9 56.1,22.9 53.9,22.9 52,21.9 50.7,20.3L49,22 49,17z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact2");

            // Passes six entries: Default0 to Default2, then Compact0 to Compact2.
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
