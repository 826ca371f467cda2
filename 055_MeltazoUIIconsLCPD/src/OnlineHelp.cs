/*
 * Builds a help icon from separately filled paths: in each variant, a circular outline and an
 * irregular shape inside it use the default fill key, while a question mark uses the blue key.
 * Every path appends one entry to each of four lists (markup, opacity, fill key and name), keeping
 * them index-aligned, and AddPathsToCanvas receives the lists once at the end. Default paths stay
 * within 0–32, and Compact paths stay within x 48–64 and y 8–24.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    public class OnlineHelp : IconPresenter
    {
        // Store path data associated with the icon.
        private List<string> m_pathData = new List<string>();
        // Store path opacity associated with the icon.
        private List<double> m_pathOpacity = new List<double>();
        // Store path names.
        private List<string> m_pathName = new List<string>();
        // Store path fill colours.
        private List<string> m_pathFill = new List<string>();

        public OnlineHelp()
        {
            // Invisible full-frame rectangle at opacity 0.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // Irregular polygon spanning x 12 to 22 and y 12.2 to 23, drawn inside the ring added
            // next.
            m_pathData.Add(Geometry.Parse("M20.4,15.5L22,15.5 20.3,18.8 20.3,20.5 18.7,23 17,23 14.8,20.5 14.8,19.7 14.8,18 14,18 12,17.2 12,13.9 13.7,12.2 17,13 19.5,13 19.5,13.8 20.4,15.5z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // A band between radius 9 and radius 11 around (16,16): the outer edge passes (5,16)
            // and (27,16), and the inner edge passes (7,16) and (25,16). The outline breaks off in
            // the lower right, between about (26.9,17.1) and (22,25), which is the corner the
            // question mark occupies.
            m_pathData.Add(Geometry.Parse("M27,16C27,16.4 27,16.7 26.9,17.1 26,17.2 25.4,17.4 24.8,17.7 24.9,17.1 25,16.6 25,16 25,15.1 24.9,14.2 24.6,13.4 24.6,13.3 24.6,13.3 24.5,13.2 24.4,13 24.4,12.8 24.3,12.7L24,13 22,14 20,12 20,11 16,11 12,12 11,12 11,10 13,10 15,8 17,8 18.7,7.4C18.7,7.4 18.7,7.4 18.6,7.4 18.2,7.3 17.9,7.2 17.5,7.1 17.4,7.1 17.3,7.1 17.2,7 16.9,7 16.5,7 16.1,7 16.1,7 16.1,7 16,7 11,7 7,11 7,16 7,21 11,25 16,25 18.2,25 20.3,24.2 21.9,22.8 21.9,22.9 21.9,22.9 21.9,23L22,23 22,25 22.3,25C22.2,25.1,22.1,25.1,22,25.2L22,25.2C21.9,25.2 21.8,25.3 21.8,25.3 21.7,25.4 21.6,25.4 21.5,25.5 21.4,25.6 21.2,25.7 21.1,25.7 21,25.7 20.9,25.8 20.8,25.8 20.6,25.9 20.5,26 20.3,26 20.2,26 20.1,26.1 20.1,26.1 19.9,26.2 19.7,26.2 19.5,26.3 19.4,26.3 19.4,26.3 19.3,26.4 19.1,26.5 18.9,26.5 18.7,26.6 18.7,26.6 18.6,26.6 18.6,26.6 18.3,26.7 18.1,26.7 17.8,26.8 17.8,26.8 17.8,26.8 17.8,26.8 17.2,27 16.6,27 16,27 16,27 16,27 16,27 16,27 16,27 16,27 9.9,27 5,22.1 5,16 5,9.9 9.9,5 16,5 16,5 16,5 16,5 16,5 16,5 16,5 21.8,5 26.5,9.4 27,15.1 27,15.1 27,15.1 27,15.1 27,15.4 27,15.7 27,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Question mark in the lower-right corner, covering x 23.9 to 32 and y 19 to 32. Its
            // hook ends in a stem down to y 28, followed by a separate 2x2 dot from (27,30) to
            // (29,32).
            m_pathData.Add(Geometry.Parse("M23.9,23C23.9,20.4 25.4,19 28,19 30.2,19 32,20.7 32,23 32,24.7 30.7,25.3 30.4,25.6 29.5,26.3 29,26.3 29,28L27,28C27,25.9 27.4,25.8 28.3,25 29.1,24.3 30,24.2 30,23 30,21.6 28.6,21 28,21 26.3,21 26,22.1 26,23L23.9,23z M27,30L29,30 29,32 27,32 27,30z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default3");

            // Invisible 16x16 Compact frame.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact question mark. Its subpaths begin with the 2x2 dot at (60,22)–(62,24), and
            // then the hook reaches the frame's right edge at x 64.
            m_pathData.Add(Geometry.Parse("M62,24L60,24 60,22 62,22 62,24z M62.6,20.1C63.2,19.5 64,18.6 64,17 64,15.3 62.7,14 61,14 59.3,14 58,15.3 58,17L60,17C60,16.4 60.4,16 61,16 61.6,16 62,16.4 62,17 62,17.7 61.7,18.1 61.1,18.7 60.6,19.3 60,19.9 60,21L62,21C62,20.7,62.2,20.5,62.6,20.1z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact1");

            // A smaller copy of the inner polygon, whose right edge curves in at (57,14).
            m_pathData.Add(Geometry.Parse("M56,18.5L55,18.5 53.7,17 53.7,16.5 53.7,15.5 53.2,15.5 52,15 52,13 53,12 55,12.5 56.5,12.5 56.5,13 57,14 57,14C56.4,14.8,56,15.9,56,17L56,18.5z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            // Arc band around (56,16), with an outer radius of 7 (x 49 to 63) and an inner radius
            // of 5.5, so it is 1.5 thick. It is cut off at x 58 near the bottom and near
            // (61.8,12.1), so it stops short of the question mark.
            m_pathData.Add(Geometry.Parse("M58,22.7C57.4,22.9 56.7,23 56,23 52.1,23 49,19.9 49,16 49,12.1 52.1,9 56,9 58.4,9 60.5,10.2 61.8,12.1 61.5,12 61.3,12 61,12 60.6,12 60.3,12.1 59.9,12.1 58.9,11.1 57.5,10.5 56,10.5 53,10.5 50.5,13 50.5,16 50.5,19 53,21.5 56,21.5 56.7,21.5 57.4,21.4 58,21.1L58,22.7z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
