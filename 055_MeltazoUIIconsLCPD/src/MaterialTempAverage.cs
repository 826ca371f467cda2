/*
 * Builds an eight-path icon by adding one entry per path to four parallel lists, then passes them
 * together to AddPathsToCanvas. There are four Default entries in the 0 to 32 square and four
 * Compact entries in the 48,8 to 64,24 square. In each group, index 0 is an opacity-0 frame
 * square.
 */
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
    public class MaterialTempAverage : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        public MaterialTempAverage()
        {
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // A 14 by 2 bar runs from 9,4 to 23,6, higher than every other Default path, which all
            // start at y 8 or below.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M23,6L9,6 9,4 23,4 23,6z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M25,10L25,17 25,19.2 25,26 25,28 23,28 19.3,28 15,28 7,28 7,10 13,10 13,12 9,12 9,26 15,26 20.4,26 23,26 23,21.3 23,17 23,12 19,12 19,10 25,10z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            // One figure has two stems starting at y 8, not at y 3 as in MaterialTemp's Default1,
            // so it stays clear of the bar ending at y 6.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M21,19C21,21.8 18.8,24 16,24 13.2,24 11,21.8 11,19 11,17.4 11.8,15.9 13,15 13,15 13,15 13,15L13,8 15,8 15,14.1 15,16 15,16.2C13.8,16.6 13,17.7 13,19 13,20.7 14.3,22 16,22 17.7,22 19,20.7 19,19 19,17.7 18.2,16.6 17,16.2L17,16 17,14.1 17,8 19,8 19,15C19,15 19,15 19,15 20.2,15.9 21,17.4 21,19z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // The Compact bar is 8 by 2, from 52,9 to 60,11, which is 8 units long against the
            // Default bar's 14.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M60,11L52,11 52,9 60,9 60,11z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            // Same shape as MaterialTemp's Compact1, but the stem starts at y 12 instead of 8, so
            // it sits below the bar ending at y 11.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M58,17C58,18.1 57.1,19 56,19 54.9,19 54,18.1 54,17 54,16.3 54.4,15.6 55,15.3L55,12 57,12 57,15.3C57.6,15.6,58,16.3,58,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            // A single figure traces the outside from 62,11 round to 50,11, then back along the
            // inside from 52,11 to 60,11. Unlike MaterialTemp's Compact2, it leaves the top open
            // between x 52 and 60.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M62,11L62,23 50,23 50,11 52,11 52,13 52,21 60,21 60,13 60,11 62,11z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
