/*
 * Builds one layered icon by filling four parallel lists, one entry per path, and passing them to
 * the inherited AddPathsToCanvas at the end of the constructor. Each entry is added as a group of
 * four calls, so index i of every list describes the same path. Entries fall into two groups.
 * Default entries lie inside a 32 by 32 square at the origin, and Compact entries lie inside a 16
 * by 16 square from 48,8 to 64,24. Every path string goes through Geometry.Parse before it is
 * stored, so a malformed string throws while the icon is being constructed.
 */
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
    public class Material : IconPresenter
    {
        /// <summary>
        /// Path geometry strings. The four m_path lists are parallel and must stay the same length,
        /// or index i in one list stops lining up with index i in the others.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// Opacity per path: 0 for the two frame squares, 0.6 for Compact2, 0.8 for Compact3 and 1
        /// for every other entry.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        /// <summary>
        /// Names are a group prefix plus an index within that group, running Default0 to Default4
        /// and Compact0 to Compact4.
        /// </summary>
        private List<string> m_pathName = new List<string>();
        /// <summary>
        /// Every entry in this class gets the same fill string.
        /// </summary>
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        /// After the last group of adds, each list holds 10 entries, 5 Default and 5 Compact, in
        /// the order they were added.
        /// </summary>
        public Material()
        {
            // Parsing and then calling ToString with the invariant culture stores WPF's own
            // serialization of the geometry. That text uses '.' as the decimal separator whatever
            // the thread culture, and it may differ in form from the literal. This entry is the
            // square 0,0 to 32,32 at opacity 0, covering the whole Default area.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Two closed figures both start and end at 18.6,12.2, and the second traces a loop
            // just inside the first (26.3,20.9 against 27,21.4). The string has no F1 prefix, so
            // the even-odd fill rule applies and only the band between the loops is filled.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M18.6,12.2C20.5,13.3 22.3,14.5 23.9,16 24.7,16.8 25.5,17.6 26.1,18.5 26.4,19 26.7,19.5 26.8,20.1 27,20.7 27,21.4 26.6,22 26.3,22.6 25.7,23.1 25.1,23.3 24.5,23.5 23.9,23.6 23.3,23.7 22.1,23.8 21,23.6 19.8,23.4 17.6,22.9 15.5,22 13.5,20.9 11.6,19.8 9.7,18.4 8.2,16.7 7.4,15.9 6.7,14.9 6.2,13.9 5.9,13.4 5.7,12.8 5.6,12.2 5.5,11.6 5.6,10.9 6,10.2 6.1,10 6.2,9.9 6.3,9.7 6.4,9.6 6.6,9.5 6.7,9.4 7,9.2 7.3,9.1 7.6,9 8.2,8.8 8.8,8.8 9.3,8.8 10.4,8.8 11.5,9.1 12.6,9.4 14.7,10.1 16.7,11.1 18.6,12.2z M18.6,12.2C16.7,11.1 14.7,10.3 12.6,9.8 11.5,9.6 10.5,9.4 9.4,9.5 8.4,9.6 7.3,9.9 6.9,10.7 6.6,11.4 7,12.4 7.5,13.2 8,14 8.8,14.8 9.5,15.5 11,16.9 12.8,18.1 14.6,19.2 16.4,20.3 18.3,21.2 20.3,21.8 21.3,22.1 22.3,22.3 23.3,22.4 24.3,22.4 25.3,22.3 25.8,21.6 26.3,20.9 26,19.8 25.6,18.9 25.1,18 24.5,17.1 23.8,16.3 22.2,14.6 20.4,13.3 18.6,12.2z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            // Same two-loop build as Default1, from and back to 14,11.8. Here the first loop is
            // the inner one, reaching x 26 where the second reaches 27.1.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M14,11.8C12.1,12.9 10.4,14.2 8.9,15.8 8.2,16.6 7.5,17.5 7.1,18.4 6.6,19.3 6.4,20.4 6.9,21.1 7.3,21.8 8.4,22 9.3,22 10.3,22 11.3,21.7 12.3,21.4 14.3,20.8 16.2,19.9 18,18.8 19.8,17.7 21.6,16.5 23.1,15.1 23.9,14.4 24.6,13.6 25.1,12.8 25.6,12 26,11 25.7,10.3 25.4,9.6 24.3,9.2 23.2,9.1 22.2,9 21.1,9.2 20,9.4 18,9.9 15.9,10.8 14,11.8z M14,11.8C15.9,10.7 17.9,9.8 20,9.1 21.1,8.8 22.1,8.5 23.3,8.5 23.9,8.5 24.4,8.5 25,8.7 25.6,8.8 26.2,9.2 26.6,9.8 27,10.4 27.1,11.1 27,11.8 26.9,12.4 26.7,13 26.4,13.5 25.9,14.6 25.2,15.5 24.4,16.3 22.9,18 21,19.4 19.1,20.5 17.1,21.6 15,22.5 12.8,23 11.7,23.2 10.5,23.4 9.3,23.3 8.7,23.3 8.1,23.2 7.5,22.9 6.9,22.7 6.3,22.2 6,21.6 5.7,21 5.7,20.3 5.8,19.7 5.9,19.1 6.2,18.6 6.5,18.1 7.1,17.1 7.9,16.3 8.7,15.6 10.3,14.2 12.1,12.9 14,11.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            // A third pair of loops, this one upright, spanning y 4.1 to 27.9 and x 10.9 to 20.8.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M20.1,9.6C20.6,11.7 20.8,13.9 20.8,16.1 20.8,18.3 20.6,20.5 20.1,22.6 19.8,23.7 19.5,24.7 19,25.7 18.7,26.2 18.4,26.7 18,27.1 17.6,27.5 17,27.9 16.3,27.9 15.6,27.9 14.9,27.6 14.5,27.2 14,26.8 13.6,26.3 13.3,25.8 12.7,24.8 12.2,23.7 11.9,22.7 11.2,20.5 11,18.3 10.9,16 10.9,13.8 11.2,11.5 11.9,9.3 12.2,8.2 12.7,7.1 13.3,6.2 13.6,5.7 14,5.2 14.5,4.8 15,4.4 15.6,4.1 16.3,4.1 17,4.1 17.6,4.5 18,4.9 18.4,5.3 18.8,5.8 19,6.3 19.5,7.1 19.7,8 20,8.9 M19.7,9.2C19.4,8.3 19,7.5 18.5,6.8 17.9,5.9 17.1,5.2 16.2,5.2 15.4,5.3 14.7,6.1 14.2,7 13.7,7.9 13.4,8.9 13.2,9.9 12.7,11.9 12.5,14.1 12.5,16.2 12.5,18.3 12.7,20.4 13.1,22.5 13.3,23.5 13.6,24.5 14.1,25.4 14.6,26.3 15.2,27.1 16.1,27.2 16.9,27.3 17.8,26.5 18.4,25.6 19,24.7 19.4,23.7 19.7,22.7 20.4,20.6 20.6,18.4 20.6,16.3 20.6,14.1 20.3,11.9 19.7,9.9").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            // Four cubic segments pass through 13.9,15.4, 16.3,13, 18.7,15.4 and 16.3,17.8.
            // Together they form a closed loop 4.8 units across, centred on 16.3,15.4.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M13.9,15.4C13.9,14.1 15,13 16.3,13 17.6,13 18.7,14.1 18.7,15.4 18.7,16.7 17.6,17.8 16.3,17.8 15,17.8 13.9,16.7 13.9,15.4z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default4");
            // The Compact frame is the square 48,8 to 64,24 at opacity 0, half the side of the
            // Default square. Every later Compact path stays inside it.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // The Compact counterpart of Default4 is a loop 2.6 units across, from 55 to 57.6,
            // centred on 56.3,16.4.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M55,16.4C55,15.7 55.6,15.1 56.3,15.1 57,15.1 57.6,15.7 57.6,16.4 57.6,17.1 57,17.7 56.3,17.7 55.6,17.7 55,17.1 55,16.4z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            // Two closed loops start and end at 58.5,14 and span x 48.7 to 62.7; this entry takes
            // opacity 0.6 instead of 1.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M58.5,14C58.5,14 58.9,14.3 59.7,15 60.4,15.7 61.4,16.7 62.2,18.3 62.4,18.7 62.6,19.1 62.6,19.6 62.7,20.1 62.6,20.7 62.2,21.2L62,21.4C62,21.4,62,21.4,61.9,21.5L61.9,21.5 61.8,21.6C61.7,21.7 61.6,21.8 61.4,21.8 61.1,22 60.8,22 60.5,22.1 59.9,22.2 59.3,22.2 58.7,22.1 57.5,22 56.4,21.6 55.4,21.1 54.3,20.6 53.4,19.9 52.4,19.2L51.8,18.6C51.6,18.4 51.4,18.2 51.2,18 50.8,17.6 50.4,17.1 50.1,16.6 49.4,15.6 48.8,14.5 48.7,13.3 48.6,12.7 48.7,11.9 49.2,11.4 49.3,11.3 49.4,11.2 49.6,11L49.6,11 49.7,11 49.7,11 49.7,11 49.8,11 50,10.9C50.1,10.8 50.3,10.8 50.5,10.7 50.7,10.7 50.8,10.7 50.9,10.6 52,10.5 52.9,10.8 53.7,11.1 55.3,11.8 56.5,12.6 57.3,13.1 58,13.6 58.5,14 58.5,14z M58.5,14C58.5,14 58.1,13.6 57.3,13.1 56.9,12.8 56.4,12.5 55.8,12.2 55.2,11.9 54.5,11.6 53.7,11.4 52.9,11.2 52,11.1 51.2,11.3 51.1,11.3 51,11.4 50.9,11.4 50.8,11.4 50.8,11.5 50.7,11.5L50.6,11.6 50.5,11.7 50.5,11.7 50.5,11.7C50.6,11.6,50.5,11.7,50.5,11.7L50.5,11.7C50.5,11.8 50.4,11.8 50.4,11.9 50.3,12.2 50.3,12.5 50.4,13 50.5,13.4 50.7,13.8 51,14.2 51.2,14.6 51.5,15 51.9,15.4 52.2,15.8 52.6,16.2 53,16.5 53.2,16.7 53.4,16.9 53.6,17L54.2,17.5C55,18.2 55.9,18.8 56.8,19.3 57.7,19.8 58.6,20.3 59.5,20.6 60,20.7 60.4,20.8 60.8,20.8 61,20.8 61.2,20.8 61.4,20.7 61.5,20.7 61.6,20.6 61.7,20.6L61.8,20.6 61.8,20.6C61.7,20.7,61.8,20.6,61.8,20.6L61.9,20.5C62.5,20 62.4,19 62.1,18.3 61.9,17.5 61.4,16.9 61.1,16.3 60.7,15.7 60.3,15.3 60,14.9 58.9,14.3 58.5,14 58.5,14z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.6);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            // Two loops run from and back to 53.2,14, spanning x 49 to 63 and y 10.4 to 22.1, at
            // opacity 0.8.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M53.2,14C53.2,14 52.8,14.4 52.1,15.1 51.8,15.5 51.4,15.9 51,16.5 50.6,17.1 50.2,17.7 50,18.5 49.7,19.2 49.7,20.3 50.2,20.7L50.3,20.8C50.3,20.8,50.4,20.8,50.3,20.8L50.3,20.8 50.4,20.8C50.5,20.9 50.6,20.9 50.7,20.9 50.8,20.9 51.1,21 51.3,21 51.7,21 52.2,20.9 52.6,20.8 53.5,20.5 54.4,20.1 55.3,19.5 56.2,18.9 57.1,18.3 57.9,17.7L58.5,17.2C58.7,17 58.9,16.9 59.1,16.7 59.5,16.3 59.8,15.9 60.2,15.6 60.5,15.2 60.8,14.8 61.1,14.4 61.4,14 61.6,13.6 61.7,13.2 61.8,12.8 61.8,12.4 61.7,12.1 61.7,12 61.6,12 61.6,11.9L61.6,11.9C61.6,11.9,61.6,11.9,61.6,11.9L61.6,11.9 61.6,11.9 61.5,11.8 61.4,11.7C61.3,11.7 61.3,11.6 61.2,11.6 61.1,11.6 61,11.5 60.9,11.5 60.1,11.3 59.2,11.4 58.4,11.6 57.6,11.8 56.9,12.1 56.3,12.4 55.7,12.7 55.2,13 54.8,13.3 53.6,13.6 53.2,14 53.2,14z M53.2,14C53.2,14 53.6,13.6 54.4,13 55.2,12.4 56.4,11.6 58,11 58.8,10.7 59.7,10.4 60.8,10.5 60.9,10.5 61.1,10.5 61.2,10.6 61.4,10.6 61.5,10.7 61.7,10.8L61.9,10.9 62,10.9 62,10.9 62,10.9 62.1,10.9 62.1,10.9C62.2,11 62.4,11.1 62.5,11.3 62.9,11.9 63,12.6 63,13.2 62.9,14.5 62.3,15.6 61.6,16.5 61.3,17 60.9,17.5 60.5,17.9 60.3,18.1 60.1,18.3 59.9,18.5L59.3,19.1C58.3,19.9 57.4,20.5 56.3,21 55.2,21.5 54.1,21.9 53,22 52.4,22.1 51.8,22.1 51.2,22 50.9,21.9 50.6,21.9 50.3,21.7 50.1,21.6 50,21.5 49.9,21.5L49.8,21.4 49.8,21.4C49.7,21.3,49.8,21.4,49.7,21.3L49.5,21.1C49.1,20.6 49,20 49.1,19.5 49.2,19 49.3,18.6 49.5,18.2 50.3,16.6 51.3,15.7 52,14.9 52.7,14.3 53.2,14 53.2,14z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.8);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");
            // An upright pair of loops runs from and back to 59.5,16.2, spanning y 9 to 23.6; it
            // is the last entry added.
            m_pathData.Add(System.Windows.Media.Geometry.Parse("M59.5,16.2C59.5,16.2 59.5,16.7 59.4,17.6 59.3,18.5 59.2,19.8 58.6,21.3 58.4,22 58,22.9 57,23.4 56.7,23.5 56.5,23.6 56.1,23.6 56,23.6 55.9,23.6 55.7,23.6 55.5,23.6 55.3,23.5 55.2,23.5 54.6,23.3 54.2,22.9 53.8,22.5 53.1,21.6 52.6,20.6 52.3,19.6 52,18.5 51.9,17.4 51.8,16.3L51.8,15.5C51.8,15.2 51.8,14.9 51.9,14.7 52,14.2 52.1,13.6 52.2,13.1 52.5,12 53,11 53.7,10.2 54.1,9.8 54.5,9.4 55.1,9.2 55.4,9.1 55.7,9 56,9 56.1,9 56,9 56.2,9L56.3,9 56.5,9C56.6,9 56.8,9.1 56.9,9.1 57.9,9.6 58.3,10.5 58.6,11.2 59.2,12.7 59.3,14 59.4,14.9 59.6,15.6 59.5,16.2 59.5,16.2z M59.5,16.2C59.5,16.2 59.5,16.1 59.5,15.8 59.5,15.6 59.5,15.2 59.4,14.8 59.3,14.4 59.3,13.8 59.1,13.2 58.9,12.6 58.7,11.9 58.3,11.3 57.9,10.7 57.3,10 56.7,9.8 56,9.6 55.5,10.1 55,10.8 54.6,11.5 54.3,12.4 54.2,13.3 54.1,13.8 54.1,14.2 54,14.7L54,15.4 54,16.1C54,17.1 54.1,18 54.2,19 54.4,19.9 54.6,20.8 55,21.5 55.2,21.9 55.5,22.2 55.7,22.3 55.8,22.4 55.8,22.4 55.9,22.4 55.9,22.4 56.1,22.5 56.2,22.5 56.3,22.5 56.5,22.5 56.7,22.5 57.4,22.3 58,21.7 58.3,21 58.7,20.4 58.9,19.7 59.1,19.1 59.3,18.5 59.4,18 59.4,17.5 59.4,17.1 59.5,16.7 59.5,16.5 59.5,16.3 59.5,16.2 59.5,16.2z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact4");

            // The lists go in as name, data, fill, opacity, which is not the order the fields are
            // declared in. Three of them are List<string>, so swapping name, data or fill would
            // still compile.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
