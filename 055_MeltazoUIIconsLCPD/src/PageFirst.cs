/*
 * Draws a left-pointing triangle with a vertical bar at its apex, in a Default and a Compact
 * variant. Each path's markup, opacity, fill key and name are added to four lists together, and
 * the lists are then handed to AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    public class PageFirst : IconPresenter
    {
        // Store path data associated with the icon.
        private List<string> m_pathData = new List<string>();
        // Store path opacity associated with the icon.
        private List<double> m_pathOpacity = new List<double>();
        // Store path names.
        private List<string> m_pathName = new List<string>();
        // Store path fill colours.
        private List<string> m_pathFill = new List<string>();

        public PageFirst()
        {
            // Transparent 32x32 frame.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Triangle with its apex at (12,16) pointing left and its base on x 22 from y 10 to
            // 22, so it is 12 tall and 10 deep.
            m_pathData.Add(Geometry.Parse("M22,10L22,22 12,16 22,10z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Bar 2 wide at x 10–12, from y 7 to 25. Its right edge meets the triangle apex at x
            // 12.
            m_pathData.Add(Geometry.Parse("M12,25L10,25 10,7 12,7 12,25z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Compact frame at opacity 0.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact triangle with its apex at (54,16) and its base on x 60 from y 12.4 to 19.6.
            // At 7.2 by 6 it is exactly 0.6 times the Default triangle's 12 by 10.
            m_pathData.Add(Geometry.Parse("M60,12.4L60,19.6 54,16 60,12.4z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // Compact bar at x 52–54 from y 10 to 22, again touching the apex at x 54. It is 12
            // tall, against the Default bar's 18.
            m_pathData.Add(Geometry.Parse("M52,10L54,10 54,22 52,22 52,10z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
