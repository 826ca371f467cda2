/*
 * Draws a single left-pointing triangle in Default and Compact variants. Each path's markup,
 * opacity, fill key and name go into four aligned lists, which AddPathsToCanvas receives at the
 * end.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    public class PagePrevious : IconPresenter
    {
        // Store path data associated with the icon.
        private List<string> m_pathData = new List<string>();
        // Store path opacity associated with the icon.
        private List<double> m_pathOpacity = new List<double>();
        // Store path names.
        private List<string> m_pathName = new List<string>();
        // Store path fill colours.
        private List<string> m_pathFill = new List<string>();

        public PagePrevious()
        {
            // Transparent 32x32 frame.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Apex at (11,16) and base on x 21 from y 10 to 22: this is the PageNext triangle
            // mirrored about x 16.
            m_pathData.Add(Geometry.Parse("M21,10L21,22 11,16 21,10z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Compact frame at opacity 0.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact triangle with its apex at (53,16) and its base on x 59 from y 12 to 20: this
            // is the PageNext Compact triangle mirrored about x 56.
            m_pathData.Add(Geometry.Parse("M59,12L59,20 53,16 59,12z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
