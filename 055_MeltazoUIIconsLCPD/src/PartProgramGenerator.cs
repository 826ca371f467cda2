/*
 * Draws a page shape with a clipped corner and a hexagon inside it, plus a separate inner face, in
 * Default and Compact variants. Every path adds one entry to each of four aligned lists, and
 * AddPathsToCanvas then receives those lists.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    public class PartProgramGenerator : IconPresenter
    {
        // Store path data associated with the icon.
        private List<string> m_pathData = new List<string>();
        // Store path opacity associated with the icon.
        private List<double> m_pathOpacity = new List<double>();
        // Store path names.
        private List<string> m_pathName = new List<string>();
        // Store path fill colours.
        private List<string> m_pathFill = new List<string>();

        public PartProgramGenerator()
        {
            // Transparent 32x32 frame.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Three subpaths share one geometry: a page from (7,5) to (25,27) with its corner cut
            // from (20,5) to (25,10), a hexagon spanning x 11–21 and y 13–23.8, and a triangle at
            // (19,6), (19,11) and (24,11). Under the default even-odd fill, overlaps with the page
            // stay unfilled.
            m_pathData.Add(Geometry.Parse("M20,5L7,5 7,27 25,27 25,10 20,5z M21,21.8L16,23.8 11,21.8 11,15.2 16,13 21,15.2 21,21.8z M22.6,11L19,11 19,7.4 19,6 24,11 22.6,11z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Quadrilateral from x 16 to 20 in the right half of the hexagon. The repeated point
            // (20,15.8) adds no edge.
            m_pathData.Add(Geometry.Parse("M16,17.6L20,15.8 20,15.8 20,21.1 16,22.7 16,17.6z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Compact frame at opacity 0.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact counterpart of the inner quadrilateral, from x 56.2 to 58.9. It is added
            // before the Compact page, the reverse of the Default order.
            m_pathData.Add(Geometry.Parse("M56.2,16.8L58.9,15.6 58.9,19.6 56.2,20.7 56.2,16.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // Compact page from (50,9) to (62,23) with its corner cut from (58,9) to (62,13), and
            // a hexagon from x 52 to about 60.5. This variant has no separate corner triangle.
            m_pathData.Add(Geometry.Parse("M58,9L50,9 50,23 62,23 62,13 58,9z M60.5,20.3L56.2,22 52,20.3 52,14.7 56.2,12.8 60.4,14.7 60.4,20.3z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            // Called once all six entries are in place; the lists are not read again in this
            // class.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
