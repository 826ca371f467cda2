using System.Collections.Generic;
using System.Windows.Media;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Pencil icon, drawn as a body path and a tip path.
    /// </summary>
    public class Edit : IconPresenter
    {
        #region Member data

        // Data for the icon
        List<string> m_pathData = new List<string>();
        /// <summary>
        /// Opacity for each path, matching the other three lists.
        /// </summary>
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();
        #endregion

        /// <summary>
        /// Constructor for the edit icon
        /// </summary>
        public Edit()
        {
            #region Base structure paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            // The frame gives the full 32 by 32 bounds.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            #endregion

            #region Default paths

            // Path for the pencil
            m_pathData.Add(Geometry.Parse("M11.2,23.8L7.8,25 8.9,21.6 21.1,9.4 23.4,11.7 11.2,23.8z").ToString(CultureInfo.InvariantCulture));
            // The diagonal body, starting from the point at the lower left.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Path for the pencil tip
            m_pathData.Add(Geometry.Parse("M23.9,11.1L21.6,8.8 23.3,7.1 25.6,9.4 23.9,11.1z").ToString(CultureInfo.InvariantCulture));
            // The small block at the upper right, shown as a piece of its own.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            #endregion
            #region Compact paths
            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            // Invisible compact frame.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Path for the pencil
            m_pathData.Add(Geometry.Parse("M52.2,21.9L49,23 50.1,19.8 57.9,12 60,14.1 52.2,21.9z").ToString(CultureInfo.InvariantCulture));
            // The compact body, ending at 49,23.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // Path for the pencil tip
            m_pathData.Add(Geometry.Parse("M61.1,13.1L59,11 60.4,9.6 62.5,11.7 61.1,13.1z").ToString(CultureInfo.InvariantCulture));
            // The compact upper-right piece.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            #endregion

            // run throught the lists and add all the paths to the canvas
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
