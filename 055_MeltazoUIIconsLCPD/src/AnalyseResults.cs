/*
 * Builds a chart-with-magnifier icon as a 32-unit Default set and a 16-unit Compact set placed at
 * x 48..64, y 8..24. Each set starts with an invisible frame rectangle and is followed by its
 * visible shapes. Each path is appended as one entry to four parallel lists holding markup,
 * opacity, fill brush name and path name. The constructor then passes those lists to the inherited
 * AddPathsToCanvas, ten entries per list.
 */
using System.Collections.Generic;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Represents the analyse results icon
    /// </summary>
    public class AnalyseResults : IconPresenter
    {
        /// <summary>
        /// Index i of each of the four lists describes one path; every block below appends once to
        /// all of them to keep that alignment.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public AnalyseResults()
        {
            // Parsing validates the markup immediately, and invariant-culture output keeps '.' as
            // the decimal separator. The zero-opacity rectangle covers 0 to 32 on both axes so the
            // set always spans the full box.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // The three bars share the baseline y 25. This one is 4 wide and 9 tall (y 16 to 25),
            // the next is 18 tall (y 7 to 25), and the third stops short with a curve near the
            // lens.
            m_pathData.Add(Geometry.Parse("M8,16L12,16 12,25 8,25 8,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M14,7L18,7 18,25 14,25 14,7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            m_pathData.Add(Geometry.Parse("M21,25L20,25 20,11 24,11 24,19C22.2,20.2 21,22.2 21,24.5 21,24.6 21,24.8 21,25z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            // Lens ring plus handle. The second figure is a circle of radius 2.5 at (27.5,24.5)
            // inside the outer one, so the default even-odd fill rule cuts it out as the ring's
            // hole.
            m_pathData.Add(Geometry.Parse("M27.5,20C25,20 23,22 23,24.5 23,25.3 23.2,26 23.6,26.7L19.6,30.7 21,32 24.9,28.1C25.6,28.6 26.5,28.9 27.5,28.9 30,28.9 32,26.9 32,24.4 32,21.9 30,20 27.5,20z M27.5,27C26.1,27 25,25.9 25,24.5 25,23.1 26.1,22 27.5,22 28.9,22 30,23.1 30,24.5 30,25.9 28.9,27 27.5,27z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default4");

            // Compact frame: 16 by 16, from (48,8) to (64,24), at zero opacity.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M49,16L52,16 52,23 49,23 49,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M57,14.5L57,11 60,11 60,12.8C59,12.9 58,13.4 57.4,14.1 57.2,14.3 57.1,14.4 57,14.5z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            m_pathData.Add(Geometry.Parse("M53,22.1L53,9 56,9 56,19.1 53,22.1z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            // Compact lens built the same way, with an inner circle of radius about 1.4 around
            // (60.5,17.3) left hollow by even-odd filling.
            m_pathData.Add(Geometry.Parse("M63,14.8C61.6,13.4 59.4,13.4 58.1,14.8 57,15.9 56.8,17.6 57.5,19L53.9,22.6 55.3,23.9 58.9,20.4C60.2,21.1 61.9,21 63.1,19.8 64.3,18.4 64.3,16.2 63,14.8z M61.9,18.7C61.1,19.5 59.9,19.5 59.1,18.7 58.3,17.9 58.3,16.7 59.1,15.9 59.9,15.1 61.1,15.1 61.9,15.9 62.7,16.7 62.7,17.9 61.9,18.7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact4");


            // Called after all ten entries are in place in each list.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
