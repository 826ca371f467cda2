/*
 * Draws a plus, a minus bar and a diagonal stroke between them, in a Default and a Compact
 * variant. Each path's markup, opacity, fill key and name go into four index-aligned lists, which
 * AddPathsToCanvas receives at the end. Default paths use the 0–32 square, and Compact paths use
 * the square from (48,8) to (64,24).
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    public class NegativePositive : IconPresenter
    {
        // Store path data associated with the icon.
        private List<string> m_pathData = new List<string>();
        // Store path opacity associated with the icon.
        private List<double> m_pathOpacity = new List<double>();
        // Store path names.
        private List<string> m_pathName = new List<string>();
        // Store path fill colours.
        private List<string> m_pathFill = new List<string>();

        public NegativePositive()
        {
            // Invisible 32x32 frame at opacity 0.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // One geometry with three subpaths: a plus centred at (9,10), a bar at x 19–28 and y
            // 21–23, and a diagonal strip running from about (8.2,23.4) to (23.8,10.6).
            m_pathData.Add(Geometry.Parse("M14,11L10,11 10,15 8,15 8,11 4,11 4,9 8,9 8,5 10,5 10,9 14,9 14,11z M28,21L19,21 19,23 28,23 28,21z M23.8,10.6L9.6,24.8 8.2,23.4 22.4,9.2 23.8,10.6z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Invisible 16x16 frame for the Compact set.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact drops the diagonal and keeps only the plus, centred at (56,13), and an
            // 8-wide bar at y 21–23.
            m_pathData.Add(Geometry.Parse("M60,14L57,14 57,17 55,17 55,14 52,14 52,12 55,12 55,9 57,9 57,12 60,12 60,14z M60,21L52,21 52,23 60,23 60,21z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
