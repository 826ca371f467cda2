/*
 * Draws an orange wavy line with two small default-filled double-headed vertical arrows, one above
 * its left half and one below its right half, in a Default 0–32 set and a Compact 48–64 set. Each
 * set holds one transparent box square plus three visible paths, appended to four parallel lists.
 * Both sets list the wave before the arrows, and AddPathsToCanvas receives all eight entries at
 * once.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;

    public class StraightnessLongRange : IconPresenter
    {
        List<string> m_pathData = new List<string>();
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();

        public StraightnessLongRange()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // The wave runs from about x 4.8 to 27.6 around y 16 as one closed outline of curves,
            // so its thickness is part of the shape itself.
            m_pathData.Add(Geometry.Parse("M27.2,16.6C26.8,17 26.2,16.9 25.8,16.5 25.4,16.1 21.6,12.3 16.8,16.6 14.9,18.3 12.9,19.1 10.9,19.1 10.8,19.1 10.6,19.1 10.5,19.1 7.3,18.9 5.2,16.6 5.1,16.5 4.7,16.1 4.8,15.5 5.2,15.1 5.6,14.7 6.2,14.8 6.6,15.2 7,15.6 10.6,19.4 15.4,15.1 21.8,9.4 27.1,15.1 27.2,15.2 27.6,15.6 27.6,16.3 27.2,16.6z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default1");

            // This arrow is centred on x 21.5 and spans y 17–26, below the right half of the wave.
            m_pathData.Add(Geometry.Parse("M21.5,17L24,20 22,20 22,23 24,23 21.5,26 19,23 21,23 21,20 19,20 21.5,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // This arrow is centred on x 11.5 and spans y 6–15, above the left half of the wave.
            m_pathData.Add(Geometry.Parse("M11.5,6L14,9 12,9 12,12 14,12 11.5,15 9,12 11,12 11,9 9,9 11.5,6z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M62.8,16.5C62.5,16.7 62.2,16.7 61.9,16.5 61.6,16.2 59.3,13.9 56.4,16.5 55.2,17.5 54,18 52.8,18 52.7,18 52.6,18 52.5,18 50.5,17.9 49.3,16.5 49.2,16.4 49,16.1 49,15.8 49.3,15.5 49.6,15.3 49.9,15.3 50.2,15.6 50.4,15.9 52.7,18.2 55.6,15.5 59.5,12 62.8,15.5 62.8,15.5 63,15.8 63,16.2 62.8,16.5z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact1");

            // Compact arrows span 8 units (y 8–16 at x 52.5, y 16–24 at x 59.5), against 9 in the
            // Default set.
            m_pathData.Add(Geometry.Parse("M52.5,8L54,10 53,10 53,14 54,14 52.5,16 51,14 52,14 52,10 51,10 52.5,8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            m_pathData.Add(Geometry.Parse("M59.5,16L61,18 60,18 60,22 61,22 59.5,24 58,22 59,22 59,18 58,18 59.5,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
