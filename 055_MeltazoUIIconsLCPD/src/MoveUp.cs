/*
 * Builds an up-arrow-beside-bars icon in two variants by filling four parallel lists and handing
 * them to AddPathsToCanvas, which is inherited from IconPresenter. Each path adds its markup,
 * opacity, fill key and name in one group, so index i refers to the same path in every list.
 * Default paths lie in the 0–32 square, and Compact paths lie in the 16-unit square from (48,8) to
 * (64,24).
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    public class MoveUp : IconPresenter
    {
        // Store path data associated with the icon.
        private List<string> m_pathData = new List<string>();
        // Store path opacity associated with the icon.
        private List<double> m_pathOpacity = new List<double>();
        // Store path names.
        private List<string> m_pathName = new List<string>();
        // Store path fill colours.
        private List<string> m_pathFill = new List<string>();

        public MoveUp()
        {
            // Geometry.Parse reads the markup, and ToString with InvariantCulture writes it back
            // with '.' as the decimal separator under any current culture, so values such as 15.9
            // keep their meaning. Malformed markup would throw here, inside the constructor.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            // Opacity 0 makes this 32x32 frame rectangle invisible while it still spans the whole
            // Default area.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // Up arrow: a 2-wide shaft at x 9–11 runs from y 26 up to 15.9, under a head whose
            // base runs from x 6 to 14 and whose tip is at (10,10).
            m_pathData.Add(Geometry.Parse("M11,15.9L11,26 9,26 9,15.9 6,15.9 10,10 14,15.9 11,15.9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default1");

            // A 2x2 square at (9,6)–(11,8), plus four 10-wide bars at x 16–26 starting at y 6, 12,
            // 18 and 24.
            m_pathData.Add(Geometry.Parse("M11,8L9,8 9,6 11,6 11,8z M26,6L16,6 16,8 26,8 26,6z M26,12L16,12 16,14 26,14 26,12z M26,18L16,18 16,20 26,20 26,18z M26,24L16,24 16,26 26,26 26,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Compact frame: a 16x16 rectangle from (48,8) to (64,24), also at opacity 0.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M63,21L57,21 57,23 63,23 63,21z M63,17L57,17 57,19 63,19 63,17z M63,13L57,13 57,15 63,15 63,13z M63,9L57,9 57,11 63,11 63,9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M54,16L54,23 52,23 52,16 50,16 53,12 56,16 54,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact2");

            // The 2x2 square at (52,9)–(54,11) sits right above the Compact arrow tip at (53,12).
            m_pathData.Add(Geometry.Parse("M54,11L52,11 52,9 54,9 54,11z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            // Runs only after all seven entries exist, so adding or removing a path means changing
            // all four lists together.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
