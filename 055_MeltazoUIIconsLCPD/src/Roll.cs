/*
 * Builds the roll icon from index-aligned lists of path markup, opacity, fill key and name, passed
 * to AddPathsToCanvas at the end of the constructor. The Default size in the 0 to 32 square uses
 * six entries, two of them at 0.5 opacity. The Compact size, in the square from 48,8 to 64,24,
 * uses four entries. Blue fills are used for the curved arrow parts and the default key for the
 * rest.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic; 
    using System.Windows.Media; 
    using System.Globalization;

    /// <summary>
    /// Dynamically build the Action.Roll icon on demand only.
    /// </summary>
    public class Roll : IconPresenter
    {
        /// <summary>
        /// Markup after a Geometry.Parse round trip with the invariant culture; malformed markup
        /// throws while the icon is built.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// Opacity per path: 0 for the two bounding rectangles, 0.5 for two half-strength parts,
        /// and 1 otherwise.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        /// <summary>
        /// Fill key strings; this icon uses only UI.BrushesDefault and UI.BrushesBlue.
        /// </summary>
        private List<string> m_pathFill = new List<string>();

        public Roll()
        {
            // Transparent rectangle covering the full 32 by 32 square at index 0.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Blue loop with an arrowhead. The curve runs around the left area, about x 3.4 to
            // 13.6 and y 13 to 26, and the straight run through 12.3,14.2, 13.4,16.2, 12.3,19.9,
            // 8.6,18.8 and 7.5,16.8 forms the head.
            m_pathData.Add(Geometry.Parse("M13.6,22C13.6,23.6 13,24.8 11.9,25.5 11.4,25.8 10.9,25.9 10.3,25.9 9.6,25.9 8.8,25.7 8,25.2 5.4,23.7 3.4,20.3 3.4,17.3 3.4,15.7 4,14.5 5.1,13.8 6.2,13.2 7.6,13.3 9,14.1 10,14.7 10.9,15.5 11.6,16.6L12.3,14.2 13.4,16.2 12.3,19.9 8.6,18.8 7.5,16.8 9.6,17.4C9.1,16.8 8.5,16.2 7.9,15.9 7.1,15.5 6.5,15.4 6,15.6 5.6,15.8 5.3,16.5 5.3,17.3 5.3,19.5 6.9,22.3 8.9,23.4 9.7,23.8 10.3,23.9 10.8,23.7 11.2,23.5 11.5,22.8 11.5,22 11.5,21.4 11.9,21 12.5,21 13.1,21 13.6,21.5 13.6,22z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default1");
            // Half-opacity piece reaching from about 7.6,11.9 to 12.2,12.9.
            m_pathData.Add(Geometry.Parse("M7.6,11.9C7.8,11.4,8.4,11.2,8.9,11.4L12.2,12.9 11.9,14 11.7,14.8 9.5,13.8C9.5,13.8 9.4,13.7 9.4,13.7 9,13.5 8.6,13.3 8.2,13.2L8.2,13.2C7.6,13,7.3,12.4,7.6,11.9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            // Half-opacity shape: a vertical bar from x 15.5 to 17.5 running from y 5.6 to 26.3,
            // with an arm out to 25.3,20.1.
            m_pathData.Add(Geometry.Parse("M25.3,20.1C25.1,20.5 24.8,20.7 24.4,20.7 24.3,20.7 24.1,20.7 24,20.6L17.5,17.6 17.5,25.3C17.5,25.9 17.1,26.3 16.5,26.3 15.9,26.3 15.5,25.9 15.5,25.3L15.5,16.7 14,16 12.9,14.1 12.3,13.1 15.5,14.6 15.5,6.6C15.5,6 15.9,5.6 16.5,5.6 17.1,5.6 17.5,6 17.5,6.6L17.5,15.3 24.9,18.7C25.3,19,25.5,19.6,25.3,20.1z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            // Small full-opacity piece spanning about x 7.6 to 10.5 and y 18.8 to 20.7.
            m_pathData.Add(Geometry.Parse("M8.1,18.8L8.1,18.8 8.3,19.1 8.4,19.3 8.6,19.4 10.5,19.9 9,20.6C8.9,20.7 8.7,20.7 8.6,20.7 8.2,20.7 7.9,20.5 7.7,20.1 7.4,19.6 7.6,19 8.1,18.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default4");
            // Full-opacity arm rising from 13.3,18.5 to the right, ending near 25.2,11.8.
            m_pathData.Add(Geometry.Parse("M24.7,13.1L13.3,18.5 13.9,16.3 14,16.1 13.9,16 23.9,11.3C24.4,11.1 25,11.3 25.2,11.8 25.5,12.3 25.2,12.8 24.7,13.1z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default5");
            // Transparent rectangle spanning the compact area from 48,8 to 64,24.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // One entry with two closed figures separated by the second M; both share this entry's
            // opacity and fill.
            m_pathData.Add(Geometry.Parse("M58.9,13.9L59.8,13.5C60.3,13.3 60.9,13.5 61.1,14 61.3,14.5 61.1,15.1 60.6,15.3L59.6,15.8C59.5,15.1,59.2,14.5,58.9,13.9z M49.9,20.1C50,20.1,50.2,20.1,50.3,20L56.9,17C56.9,16.2,56.3,15.2,56.3,15.2L49.5,18.1C49,18.4 48.8,19 49,19.5 49.2,19.9 49.5,20.1 49.9,20.1z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            // Blue arc whose arrowhead is the triangle through 51.8,13, 56.1,12.3 and 53.4,9.
            m_pathData.Add(Geometry.Parse("M51.4,13.4C51.4,12,51.9,11.7,52.3,11.6L51.8,13 56.1,12.3 53.4,9 53.1,9.8C52.5,9.6 51.8,9.7 51.6,9.8 50.3,10.3 49.5,11.7 49.5,13.5 49.5,14.7 49.9,16.1 50.5,17.3L52.3,16.5C51.7,15.4,51.4,14.4,51.4,13.4z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact2");
            // Blue curve running from 58.3,13.8 down around 56.2,22 and back to 52,19.7.
            m_pathData.Add(Geometry.Parse("M58.3,13.8C58,13.3 57.4,12.5 57.4,12.5 56.7,11.9 55.8,13.4 56.4,14.6 56.4,14.6 56.8,15.3 56.9,15.6 57.3,16.4 57.5,17.3 57.5,18.1 57.5,19 57.3,19.6 56.8,19.8 56.4,20.1 55.7,19.9 54.9,19.5 54.6,19.3 54.3,19.1 54,18.8L52,19.7C52.6,20.3 53.2,20.9 53.9,21.3 54.7,21.8 55.5,22 56.2,22 56.8,22 57.3,21.9 57.8,21.6 58.9,21 59.5,19.7 59.5,18.1 59.5,16.7 59.1,15.2 58.3,13.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact3");

            // Hands over ten entries, Default0 to Default5 and Compact0 to Compact3, in the order
            // they were added.
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
