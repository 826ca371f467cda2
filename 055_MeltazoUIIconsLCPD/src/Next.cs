/*
 * Builds a right-pointing arrow icon in a Default and a Compact variant. Each path appends markup,
 * opacity, fill key and name to four parallel lists, with the markup re-serialised in the
 * invariant culture so its decimals keep the same meaning under any locale. The constructor then
 * hands all four lists to AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    public class Next : IconPresenter
    {
        // Store path data associated with the icon.
        private List<string> m_pathData = new List<string>();
        // Store path opacity associated with the icon.
        private List<double> m_pathOpacity = new List<double>();
        // Store path names.
        private List<string> m_pathName = new List<string>();
        // Store path fill colours.
        private List<string> m_pathFill = new List<string>();

        public Next()
        {
            // Fully transparent frame covering the 0–32 Default area.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Arrow tip at (25.6,16.2). The shaft runs left to x 6, and the C segments round its
            // end. The head's back edges start at (18,9) and (17.9,23.4).
            m_pathData.Add(Geometry.Parse("M18,9L16.8,10.2 22.2,15 6.9,15C6.4,15 6,15.5 6,16 6,16.5 6.4,17 6.9,17L22.2,17 16.7,22.1 17.9,23.4 25.6,16.2 18,9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // The same arrow shifted about 37 units right into the Compact square, with its tip at
            // (62.7,16.2).
            m_pathData.Add(Geometry.Parse("M55,9L53.8,10.2 59.2,15 50,15C49.5,15 49.1,15.5 49.1,16 49.1,16.5 49.5,17 50,17L59.3,17 53.8,22.1 55,23.4 62.7,16.2 55,9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
