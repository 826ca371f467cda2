/*
 * Builds the redo icon as one transparent bounding rectangle plus one arrow outline for each size.
 * These are held in four index-aligned lists and handed to AddPathsToCanvas once filled.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic; 
    using System.Windows.Media; 
    using System.Globalization;

    /// <summary>
    /// Dynamically build the Action.Redo icon on demand only.
    /// </summary>
    public class Redo : IconPresenter
    {
        /// <summary>
        /// Each entry is markup normalized by Geometry.Parse and ToString with the invariant
        /// culture, so decimals print with a dot.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        public Redo()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // One closed band two units thick. The arrowhead 18,6 / 23.9,10 / 18,14 points right,
            // and the cubic segments (C) bend the band around the left side from y 9 down to y 25.
            m_pathData.Add(Geometry.Parse("M15.1,9L18,9 18,6 23.9,10 18,14 18,11 15.1,11C11.8,11 9.1,13.7 9.1,17 9.1,20.3 11.8,23 15.1,23L23,23 23,25 15.1,25C10.7,25 7.1,21.4 7.1,17 7.1,12.6 10.7,9 15.1,9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // Same shape redrawn for the 16 by 16 compact area, with the arrow tip at 62.3,13.3.
            m_pathData.Add(Geometry.Parse("M55.3,12L57,12 57,9.5 62.3,13.3 57,17.4 57,15 55.3,15C53.8,15 52.1,15.5 52.1,17.5 52.1,19.5 53.8,20 55.3,20L59,20 59,23 55.3,23C51.9,23 49.5,20.6 49.5,17.5 49.4,14.4 51.9,12 55.3,12z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // The four lists hold four entries each when they are passed on.
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
