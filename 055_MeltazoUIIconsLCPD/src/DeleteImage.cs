/*
 * Builds an icon of a framed picture with a red cross, in a 32×32 Default layout and a 16×16
 * Compact layout at x 48–64, y 8–24. The constructor parses each path string with Geometry.Parse
 * and writes it back with the invariant culture, so decimals always use a dot. It adds outline,
 * opacity, fill key and name at matching indexes of four lists, then passes all four to the
 * inherited AddPathsToCanvas. A malformed path string would make Geometry.Parse throw while the
 * icon is being constructed.
 */
using System.Collections.Generic;
using System.Windows.Media;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    public class DeleteImage : IconPresenter
    {
        #region Member data

        // Data for the icon
        List<string> m_pathData = new List<string>();
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();
        #endregion

        /// <summary>
        /// Constructor for the delete image icon
        /// </summary>
        public DeleteImage()
        {
            #region Base structure paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            #endregion

            #region Default paths
            // Round shape of radius about 2, centred near (10.9, 11.1) inside the frame.
            m_pathData.Add(Geometry.Parse("M12.9,11.1C12.9,12.1 12,13 11,13 10,13 9,12.1 9,11.1 9,10.1 9.9,9.2 10.9,9.2 11.9,9.2 12.9,10 12.9,11.1z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M19.7,23L9,23 11.8,18.1 14.5,13.4 17.2,18.1 18.6,20.5 20,18.1 21.8,21 19.7,23z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Frame with an outer square of 6–26 and an inner cutout of 8–24. The bottom-right
            // corner is cut away from 21,26 to 26,21, leaving room for the red cross.
            m_pathData.Add(Geometry.Parse("M21,26L18,26 16,26 8.1,26 6,26 6,23.6 6,8.1 6,6 8.1,6 23.6,6 26,6 26,8.1 26,16 26,18 26,21 25.2,21 24,19.8 24,18 24,16 24,8 8,8 8,24 16,24 18,24 19.7,24 21,25.3 21,26z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            // Red cross in the bottom-right corner, spanning x 22.1–32 and y 22.2–32, so it
            // reaches the edge of the transparent Default0 square.
            m_pathData.Add(Geometry.Parse("M28.5,27.1L32,30.6 30.6,32 27.1,28.5 23.5,32 22.1,30.6 25.6,27.1 22.1,23.6 23.5,22.2 27,25.7 30.5,22.2 31.9,23.6 28.5,27.1z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // Only the cross uses the red key, and every other path uses the default key.
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Default4");

            #endregion

            #region Compact paths
            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            // Opacity 0 keeps this bounds square invisible.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The compact layout has no round shape, so it has four entries against five in the
            // default layout, and names such as Compact3 and Default3 do not refer to the same
            // part.
            m_pathData.Add(Geometry.Parse("M55.4,22L48,22 48,8 62,8 62,15.4 60.5,16.9 60,16.5 60,10 50,10 50,20 56.5,20 57,20.5 55.4,22z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M55.5,19L50.9,19 55,12 57.2,15.9 54.8,18.3 55.5,19z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            // Cross scaled to x 56.9–64 and y 17–24, touching the right and bottom edges of the
            // compact bounds.
            m_pathData.Add(Geometry.Parse("M61.9,20.5L64,22.6 62.6,24 60.5,21.9 58.3,24 56.9,22.6 59,20.5 56.9,18.4 58.3,17 60.4,19.1 62.5,17 63.9,18.4 61.9,20.5z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Compact3");
            #endregion

            // run throught the lists and add all the paths to the canvas
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
