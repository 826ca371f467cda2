/*
 * Builds a select-negative icon from a square frame at opacity 0.7, a green check mark inside it
 * and a solid minus bar at the lower right. It has a Default set in a 32 by 32 box and a Compact
 * set in a 16 by 16 box at x 48 to 64, y 8 to 24. Each path adds one entry at the same index to
 * four lists, and the last step passes all four lists to the inherited AddPathsToCanvas.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    /// <summary>
    ///     Auto-generated class to create an SVG icon.
    /// </summary>
    public class SelectNegative : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="SelectNegative"/> class.
        /// </summary>
        public SelectNegative()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            m_pathData.Add(Geometry.Parse("M12.6,18.9L11.9,18.2 11.9,18.2 9,15.4 10.4,14 12.5,16.1 18.6,10 20,11.4 12.6,18.9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Default1");

            // The outer square runs from 6 to 23 and the inner from 8 to 21; even-odd filling
            // keeps only the 2-unit border, drawn at opacity 0.7.
            m_pathData.Add(Geometry.Parse("M21,8L21,21 8,21 8,8 21,8 M23,6L6,6 6,23 23,23 23,6 23,6z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.7);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // The minus bar is 10 by 2, at x 22 to 32 and y 26 to 28, and reaches the right edge
            // of the box.
            m_pathData.Add(Geometry.Parse("M32,28L22,28 22,26 32,26 32,28z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M64,21L56,21 56,19 64,19 64,21z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // Here the outer figure (48 to 58) is drawn first and the inner one (49 to 57) second,
            // which gives a 1-unit border at the compact size.
            m_pathData.Add(Geometry.Parse("M48,8L48,18 58,18 58,8 48,8z M57,17L49,17 49,9 57,9 57,17z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.7);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            m_pathData.Add(Geometry.Parse("M51.8,16.5L51.8,16.5 51.8,16.5 48.5,13.2 49.9,11.8 51.7,13.6 56,9.5 57.4,10.9 51.8,16.5z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Compact3");
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
