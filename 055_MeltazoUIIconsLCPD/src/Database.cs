/*
 * Builds a database icon in two layouts by filling four parallel lists with one entry per path,
 * then passing them to the inherited AddPathsToCanvas once every path is added. A path's outline,
 * opacity, fill key and name share one index across the lists, so each group of four Add calls
 * must stay together and in the same order. The Default layout covers a 32×32 area at the origin,
 * and the Compact layout a 16×16 area from x 48–64, y 8–24. Each layout opens with an invisible
 * square that marks its bounds.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;
    using System.Globalization;

    public class Database : IconPresenter
    {
        #region Member data

        // Data for the icon
        List<string> m_pathData = new List<string>();
        /// <summary>
        /// Opacity per path: 0 hides the bounds squares, and 1 draws a shape fully.
        /// </summary>
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();
        #endregion

        /// <summary>
        /// Constructor for the default ICS database
        /// </summary>
        public Database()
        {
            #region Base structure paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            // Opacity 0 keeps this bounds square invisible, so it marks the 32×32 area without
            // being seen.
            m_pathOpacity.Add(0);
            // Fill is a brush key string, not a brush, and every path in this icon uses the same
            // key.
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            #endregion
            #region Default paths

            // Block on front of database icon
            m_pathData.Add(Geometry.Parse("M25,8.2C25,6.4 21,5 16,5 11,5 7,6.4 7,8.2 7,8.2 7,8.2 7,8.2L7,8.2 7,8.8 7,9.4 7,13.5 7,17.4 7,19.1 7,19.7C7,21.5 11,22.9 16,22.9 21,22.9 25,21.5 25,19.7L25,19.1 25,17.4 25,13.5 25,9.5 25,8.9 25,8.2 25,8.2C25,8.2,25,8.2,25,8.2z M8.3,14C9.9,14.9 12.7,15.6 16,15.6 19.3,15.6 22.1,15 23.7,14L23.7,15.3C22.1,16.2 19.3,16.9 16,16.9 12.7,16.9 9.9,16.3 8.3,15.3L8.3,14z M23.7,9.9L23.7,11.2C22.1,12.1 19.3,12.8 16,12.8 12.7,12.8 9.9,12.2 8.3,11.2L8.3,9.9C9.9,10.8 12.7,11.5 16,11.5 19.3,11.5 22.1,10.8 23.7,9.9z M8.3,19.1L8.3,17.8C9.9,18.7 12.7,19.4 16,19.4 19.3,19.4 22.1,18.8 23.7,17.8L23.7,19.1C22.1,20 19.3,20.7 16,20.7 12.7,20.7 9.9,20.1 8.3,19.1z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Stand under the cylinder: a bar from x 7 to 25 at y 26–28, with a stem at x 15–17
            // reaching up to y 22.5, which overlaps the cylinder's lower edge near y 22.9.
            m_pathData.Add(Geometry.Parse("M25,26L25,28 7,28 7,26 15,26 15,22.5 17,22.5 17,26 25,26z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            #endregion

            #region Compact paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The same cylinder, scaled into the compact square: x 49–63 and y 9–23 leave a
            // one-unit margin inside the 48–64 by 8–24 bounds. The compact layout has no stand, so
            // it has one path fewer than the default layout.
            m_pathData.Add(Geometry.Parse("M63,11.5C63,10.1 59.9,9 56,9 52.1,9 49,10.1 49,11.5 49,11.5 49,11.5 49,11.5L49,11.5 49,12 49,12.5 49,15.7 49,18.7 49,20 49,20.5C49,21.9 52.1,23 56,23 59.9,23 63,21.9 63,20.5L63,20 63,18.7 63,15.7 63,12.5 63,12 63,11.5 63,11.5C63,11.5,63,11.5,63,11.5z M50,16C51.2,16.7 53.5,17.2 56,17.2 58.5,17.2 60.8,16.7 62,16L62,17C60.8,17.7 58.6,18.2 56,18.2 53.4,18.2 51.2,17.7 50,17L50,16z M62,12.8L62,13.8C60.8,14.5 58.6,15 56,15 53.4,15 51.2,14.5 50,13.8L50,12.8C51.2,13.5 53.5,14 56,14 58.5,14 60.8,13.5 62,12.8z M50,20L50,19C51.2,19.7 53.5,20.2 56,20.2 58.5,20.2 60.8,19.7 62,19L62,20C60.8,20.7 58.6,21.2 56,21.2 53.4,21.2 51.2,20.7 50,20z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            #endregion

            // run throught the lists and add all the paths to the canvas
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
