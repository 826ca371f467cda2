using System.Collections.Generic;
using System.Windows.Media;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Double-headed arrow icon.
    /// </summary>
    public class Distance : IconPresenter
    {
        #region Member data

        // Data for the icon
        List<string> m_pathData = new List<string>();
        /// <summary>
        /// Opacity for each path, kept in step with the other three lists.
        /// </summary>
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();
        #endregion

        /// <summary>
        /// Builds the full-size and compact arrow together with their invisible frames.
        /// </summary>
        public Distance()
        {
            #region Base structure paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            // An invisible frame, so the horizontal arrow does not shrink the bounds to its own
            // height.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            #endregion

            #region Default paths

            // Path for the distance icon
            m_pathData.Add(Geometry.Parse("M26,16L22,20 19,20 21.7,17 9.9,17 13,20 10,20 6,16 10,12 13,12 9.9,15 21.8,15 19,12 22,12 26,16z").ToString(CultureInfo.InvariantCulture));
            // The arrow runs from x 6 to 26, centred on y 16.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            #endregion
            #region Compact paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            // Invisible frame for the compact size.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The compact arrow runs from x 49 to 63 and also sits on y 16.
            m_pathData.Add(Geometry.Parse("M63,16L61,18 59.3,18 60.6,16.7 51.6,16.7 52.9,18 51,18 49,16 51,14 52.7,14 51.4,15.3 60.4,15.3 59.2,14 61,14 63,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            #endregion

            // run throught the lists and add all the paths to the canvas
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
