/*
 * Builds a nine-path icon from four parallel lists and hands all of them to AddPathsToCanvas.
 * There are five Default entries in the 0 to 32 square and four Compact entries in the 48,8 to
 * 64,24 square. Unlike the other classes here, one path in each group reaches the group's
 * bottom-right corner: Default4 reaches 32,32 and Compact1 reaches 64,24. The outline paths are
 * cut short to leave room for those corner paths.
 */
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
    public class MaterialTempFixed : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        public MaterialTempFixed()
        {
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M19,15C19,15,19,15,19,15L19,6C19,4.3 17.7,3 16,3 14.3,3 13,4.3 13,6L13,15C13,15 13,15 13,15 11.8,15.9 11,17.3 11,19 11,21.8 13.2,24 16,24 18.8,24 21,21.8 21,19 21,17.4 20.2,15.9 19,15z M16,22C14.3,22 13,20.7 13,19 13,17.7 13.8,16.6 15,16.2L15,16 15,14.1 15,5 17,5 17,14.1 17,16 17,16.2C18.2,16.6 19,17.7 19,19 19,20.7 17.7,22 16,22z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            // The right-hand part of the outline stops with a curve from 25,16.4 to 23,18 instead
            // of running down to y 28. This leaves the area from 22,18 to 32,32 to Default4.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M23,12L19,12 19,10 25,10 25,16.4C24.2,16.7,23.5,17.3,23,18L23,17 23,12z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            // The left and bottom part of the outline ends at x 20 on the bottom edge, where
            // MaterialTemp's Default2 runs on to x 25.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M20,28L19.3,28 15,28 7,28 7,10 13,10 13,12 9,12 9,26 15,26 20,26 20,28z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            // Three closed figures make up this path. The outer one spans 22,18 to 32,32, and the
            // other two, 26,26 to 28,30 and 25,19 to 29,24, lie inside it, so the even-odd rule
            // leaves them as holes.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M30,24L30,21C30,19.4 28.7,18 27,18 25.3,18 24,19.3 24,21L24,24 22,24 22,32 32,32 32,24 30,24z M28,30L26,30 26,26 28,26 28,30z M25,24L25,21 25,21C25,19.9 25.9,19 27,19 28.1,19 29,19.9 29,21L29,21 29,24 25,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default4");
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // Compact version of Default4, spanning 56,12 to 64,24 with the same three-figure
            // layout and the same two holes.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M63,17L63,15C63,13.4 61.7,12 60,12 58.3,12 57,13.3 57,15L57,17 56,17 56,24 64,24 64,17 63,17z M61,22L59,22 59,19 61,19 61,22z M58,17L58,15 58,15C58,13.9 58.9,13 60,13 61.1,13 62,13.9 62,15L62,15 62,17 58,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            // The same string as MaterialTemp's Compact1 shifted 2 units left, covering x 52 to 56
            // instead of 54 to 58.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M56,17C56,18.1 55.1,19 54,19 52.9,19 52,18.1 52,17 52,16.3 52.4,15.6 53,15.3L53,8 55,8 55,15.3C55.6,15.6,56,16.3,56,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            // The left and bottom part of the Compact frame spans 48,11 to 57,23. A curve from
            // 57,11 to 55.4,13 takes the place of the right side, where Compact1 sits.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M54,23L48,23 48,11 57,11C56.3,11.5,55.8,12.2,55.4,13L50,13 50,21 54,21 54,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
