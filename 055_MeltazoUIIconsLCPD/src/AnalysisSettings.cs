/*
 * Builds a chart-with-gear icon in two sizes: a 32-unit Default set at the origin and a 16-unit
 * Compact set in the box from (48,8) to (64,24). The constructor appends each path to four
 * parallel per-instance lists (normalized markup, opacity, brush name, path name) in lockstep. It
 * finally gives them to the inherited AddPathsToCanvas. Each set begins with a transparent frame
 * rectangle, and every visible path here uses the default brush name at full opacity. Because the
 * work is done in the constructor, each new instance repeats the parsing.
 */
using System.Collections.Generic;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Represents the analysis settings icon
    /// </summary>
    public class AnalysisSettings : IconPresenter
    {
        /// <summary>
        /// The four lists are parallel: entry i of each belongs to the same path, so any new path
        /// must be added to all four.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public AnalysisSettings()
        {
            // A markup error throws here rather than later, and invariant-culture formatting
            // writes decimals with '.' on any locale. The invisible rectangle gives the Default
            // set its 32 by 32 extent.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // Zigzag polyline stroke through (9.2,16.8), (17,6.8), (21,11.8) and (25,7.1), drawn
            // as a thin filled outline rather than a stroked line.
            m_pathData.Add(Geometry.Parse("M10.8,18L9.2,16.8 17,6.8 21,11.8 25,7.1 26.5,8.4 21,15 17,10 10.8,18z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // L-shaped axis, 2 units thick: vertical from y 6 to 26 at x 6..8, and horizontal
            // along y 24..26 out to x 18.
            m_pathData.Add(Geometry.Parse("M18,26L8,26 6,26 6,24 6,6 8,6 8,24 18,24 18,26z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            m_pathData.Add(Geometry.Parse("M17,18.2L12.5,24 10,24 17,15 20.7,19.7 19.3,21.1 17,18.2z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            // Gear outline centred on (26,26) with teeth between about 20 and 32. The second
            // figure, a circle of radius 2.3, lies inside, so even-odd filling leaves it as the
            // gear's hole.
            m_pathData.Add(Geometry.Parse("M32,26.9L32,25.1 30.4,24.8C30.3,24.4,30.2,24.1,30,23.8L30.9,22.5 29.6,21.2 28.2,22C27.9,21.8,27.6,21.7,27.2,21.6L26.9,20 25.1,20 24.8,21.6C24.4,21.7,24.1,21.8,23.8,22L22.5,21.1 21.2,22.4 22.1,23.7C21.9,24,21.8,24.3,21.7,24.7L20,25.1 20,26.9 21.6,27.2C21.7,27.6,21.8,27.9,22,28.2L21.1,29.5 22.4,30.8 23.7,29.9C24,30.1,24.3,30.2,24.7,30.3L25,31.9 26.8,31.9 27.1,30.3C27.5,30.2,27.8,30.1,28.1,29.9L29.4,30.8 30.7,29.5 30,28.2C30.2,27.9,30.3,27.6,30.4,27.2L32,26.9z M28.3,26C28.3,27.3 27.3,28.3 26,28.3 24.7,28.3 23.7,27.3 23.7,26 23.7,24.7 24.7,23.7 26,23.7 27.3,23.7 28.3,24.7 28.3,26z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default4");

            // Compact frame from (48,8) to (64,24), fully transparent.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact gear centred on (60,20), spanning x 56 to 64, with an inner circle of radius
            // 1.9 left hollow by even-odd filling.
            m_pathData.Add(Geometry.Parse("M64,20.6L64,19.4 62.9,19.2C62.8,19,62.7,18.7,62.6,18.5L63.2,17.6 62.3,16.7 61.4,17.3C61.2,17.2,61,17.1,60.7,17L60.6,16 59.4,16 59.2,17.1C59,17.2,58.7,17.3,58.5,17.4L57.6,16.8 56.7,17.7 57.3,18.6C57.2,18.8,57.1,19,57,19.3L56,19.4 56,20.6 57.1,20.8C57.2,21,57.3,21.3,57.4,21.5L56.8,22.4 57.7,23.3 58.6,22.7C58.8,22.8,59,22.9,59.3,23L59.5,24.1 60.7,24.1 60.9,23C61.1,22.9,61.4,22.8,61.6,22.7L62.5,23.3 63.4,22.4 62.8,21.5C62.9,21.3,63,21.1,63.1,20.8L64,20.6z M61.9,20C61.9,21 61.1,21.9 60,21.9 58.9,21.9 58.1,21 58.1,20 58.1,19 58.9,18.1 60,18.1 61.1,18.1 61.9,19 61.9,20z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M50.8,18.3L49.3,17 54.9,10.3 58,12.3 62.3,8 63.7,9.4 58.1,15 55.2,13 50.8,18.3z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            // Compact axis: x 49..51 up from y 8 to 23, and y 21..23 across to x 55.
            m_pathData.Add(Geometry.Parse("M55,23L49,23 49,21 49,8 51,8 51,21 55,21 55,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");


            // Called once each list holds its nine aligned entries.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
