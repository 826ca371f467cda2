/*
 * Draws an inverted-T glyph by filling four parallel lists, one entry per path, and passing them
 * to the inherited AddPathsToCanvas. Default entries use a 0–32 box; Compact entries use the
 * 16-unit box x 48–64, y 8–24.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;

    public class Squareness : IconPresenter
    {
        /// <summary>
        /// Entries at the same index across these four lists describe one path; each block below
        /// appends once to all four, so the lists keep equal lengths.
        /// </summary>
        List<string> m_pathData = new List<string>();
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();

        public Squareness()
        {
            // Parsing throws on malformed markup; invariant formatting writes decimal points as
            // periods under any thread culture.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // A stem 2 units wide (x 15–17) rises from y 7 to a 20-unit base at y 25–27.
            m_pathData.Add(Geometry.Parse("M26,25L26,27 6,27 6,25 15,25 15,7 17,7 17,25 26,25z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M63,21L63,23 49,23 49,21 55,21 55,10 57,10 57,21 63,21z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
