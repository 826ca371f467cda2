/*
 * Builds a six-path icon from four parallel lists filled in lockstep, then passes all four to
 * AddPathsToCanvas. There are three Default entries in the 0 to 32 square, each led by an
 * opacity-0 frame square, and three Compact entries in the 48,8 to 64,24 square.
 */
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
    public class MaterialTemp : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        public MaterialTemp()
        {
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // This is the same string as Default1 in MaterialTempFixed: an outer and an inner
            // closed figure spanning x 11 to 21 and y 3 to 24.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M19,15C19,15,19,15,19,15L19,6C19,4.3 17.7,3 16,3 14.3,3 13,4.3 13,6L13,15C13,15 13,15 13,15 11.8,15.9 11,17.3 11,19 11,21.8 13.2,24 16,24 18.8,24 21,21.8 21,19 21,17.4 20.2,15.9 19,15z M16,22C14.3,22 13,20.7 13,19 13,17.7 13.8,16.6 15,16.2L15,16 15,14.1 15,5 17,5 17,14.1 17,16 17,16.2C18.2,16.6 19,17.7 19,19 19,20.7 17.7,22 16,22z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            // This is the same outline string as Default2 in MaterialTempAverage, given opacity
            // 0.5.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M25,10L25,17 25,19.2 25,26 25,28 23,28 19.3,28 15,28 7,28 7,10 13,10 13,12 9,12 9,26 15,26 20.4,26 23,26 23,21.3 23,17 23,12 19,12 19,10 25,10z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // An upright shape runs from y 8 to 19, centred on x 56; MaterialTempFixed uses the
            // same shape 2 units further left.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M58,17C58,18.1 57.1,19 56,19 54.9,19 54,18.1 54,17 54,16.3 54.4,15.6 55,15.3L55,8 57,8 57,15.3C57.6,15.6,58,16.3,58,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            // The outer square runs from 50,11 to 62,23 and the inner square from 52,13 to 60,21.
            // Under the even-odd rule the inner square is a hole, leaving a band 2 units wide.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M50,11L50,23 62,23 62,11 50,11z M60,21L52,21 52,13 60,13 60,21z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
