/*
 * Draws the arrows and wave of StraightnessLongRange with the wave split in two: a left piece in
 * orange and a right piece in the default brush at opacity 0.6. The Default 0–32 set and the
 * Compact 48–64 set each hold one transparent box square and four visible paths in four parallel
 * lists, passed to AddPathsToCanvas after the last entry. The arrows come before the wave pieces
 * in the Default set but after them in the Compact set.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;

    public class StraightnessShortRange : IconPresenter
    {
        List<string> m_pathData = new List<string>();
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();

        public StraightnessShortRange()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            m_pathData.Add(Geometry.Parse("M21.5,17L24,20 22,20 22,23 24,23 21.5,26 19,23 21,23 21,20 19,20 21.5,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M11.5,6L14,9 12,9 12,12 14,12 11.5,15 9,12 11,12 11,9 9,9 11.5,6z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // The right piece of the wave ends in a flat cut at x 15 between y 15.5 and 17.9, and
            // is drawn at opacity 0.6.
            m_pathData.Add(Geometry.Parse("M27.2,16.6C26.8,17 26.2,16.9 25.8,16.5 25.4,16.1 21.6,12.3 16.8,16.6 16.2,17.1 15.6,17.6 15,17.9L15,15.5C15.2,15.4 15.3,15.3 15.5,15.1 21.9,9.4 27.2,15.1 27.3,15.2 27.6,15.6 27.6,16.3 27.2,16.6z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.6);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            // The left orange piece is cut flat at x 13 between y 16.7 and 18.8, so a 2-unit gap
            // at x 13–15 separates it from the right piece.
            m_pathData.Add(Geometry.Parse("M13,18.8C12.3,19 11.6,19.1 10.9,19.1 10.8,19.1 10.6,19.1 10.5,19.1 7.3,18.9 5.2,16.6 5.1,16.5 4.7,16.1 4.8,15.5 5.2,15.1 5.6,14.7 6.2,14.8 6.6,15.2 6.9,15.6 9.4,18.2 13,16.7L13,18.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default4");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The compact right piece is cut at x 55 between y 16 and 17.4, with the same 0.6
            // opacity as in the Default set.
            m_pathData.Add(Geometry.Parse("M62.8,16.5C62.5,16.7 62.2,16.7 61.9,16.5 61.6,16.2 59.3,13.9 56.4,16.5 55.9,16.9 55.5,17.2 55,17.4L55,16C55.2,15.9 55.4,15.7 55.6,15.5 59.5,12 62.8,15.5 62.8,15.5 63,15.8 63,16.2 62.8,16.5z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.6);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // The compact left piece ends near x 54, leaving about a 1-unit gap before the right
            // piece at x 55.
            m_pathData.Add(Geometry.Parse("M54,17.8C53.6,17.9 53.2,18 52.8,18 52.7,18 52.6,18 52.5,18 50.5,17.9 49.3,16.5 49.2,16.4 49,16.1 49,15.8 49.3,15.5 49.6,15.3 49.9,15.3 50.2,15.6 50.4,15.8 51.9,17.4 54.1,16.5L54.1,17.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact2");

            // Because the order is reversed, Compact3 matches Default2 (the upper-left arrow) and
            // Compact4 matches Default1 (the lower-right arrow).
            m_pathData.Add(Geometry.Parse("M52.5,8L54,10 53,10 53,14 54,14 52.5,16 51,14 52,14 52,10 51,10 52.5,8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            m_pathData.Add(Geometry.Parse("M59.5,16L61,18 60,18 60,22 61,22 59.5,24 58,22 59,22 59,18 58,18 59.5,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact4");

            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
