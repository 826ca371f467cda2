/*
 * Builds a select-inverse icon: an open frame at opacity 0.7 with a green check mark, plus a round
 * shape in the lower right corner that is split along a diagonal. The Default set uses a 32 by 32
 * box and the Compact set a 16 by 16 box at x 48 to 64, y 8 to 24. The Default corner shape is one
 * path with two figures, while the Compact one is two separate paths. Every path adds one entry to
 * each of four index-aligned lists, which are passed once to the inherited AddPathsToCanvas.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    /// <summary>
    ///     Auto-generated class to create an SVG icon.
    /// </summary>
    public class SelectInverse : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="SelectInverse"/> class.
        /// </summary>
        public SelectInverse()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            m_pathData.Add(Geometry.Parse("M12.6,18.9L11.9,18.2 11.9,18.2 9,15.4 10.4,14 12.5,16.1 18.6,10 20,11.4 12.6,18.9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Default1");

            // A single figure traces a 2-unit frame from 6 to 23. Its lower right corner is left
            // open below y 19 and right of x 19, which leaves room for the corner shape.
            m_pathData.Add(Geometry.Parse("M19,23L6,23 6,6 23,6 23,19 21,19 21,8 8,8 8,21 19,21 19,23z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.7);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Two figures meet along the diagonal from 23.6,29.4 to 29.4,23.6. The first joins
            // part of a circle to the corner triangle spanning 21 to 32, and the second closes the
            // rest of the circle.
            m_pathData.Add(Geometry.Parse("M22.5,26.5C22.5,27.6,23,28.6,23.7,29.4L21,32 21,21 32,21 29.4,23.6C28.7,22.9 27.7,22.4 26.5,22.4 24.3,22.5 22.5,24.3 22.5,26.5z M23.6,29.4C24.3,30.1 25.3,30.6 26.5,30.6 28.7,30.6 30.5,28.8 30.5,26.6 30.5,25.5 30,24.5 29.3,23.7L23.6,29.4z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M55,18L48,18 48,8 58,8 58,15 57,15 57,9 49,9 49,17 55,17 55,18z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.7);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M51.8,16.5L51.8,16.5 51.8,16.5 48.5,13.2 49.9,11.8 51.7,13.6 56,9.5 57.4,10.9 51.8,16.5z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Compact2");

            // The compact corner shape is split into this path and the next one, which share the
            // edge from 57.9,22.1 to 62.1,17.9.
            m_pathData.Add(Geometry.Parse("M57,20C57,20.8,57.3,21.6,57.9,22.1L56,24 56,16 64,16 62.1,17.9C61.6,17.3 60.8,17 60,17 58.3,17 57,18.3 57,20z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            m_pathData.Add(Geometry.Parse("M62.1,17.9C62.6,18.4 63,19.2 63,20 63,21.7 61.7,23 60,23 59.2,23 58.4,22.7 57.9,22.1L62.1,17.9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact4");
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
