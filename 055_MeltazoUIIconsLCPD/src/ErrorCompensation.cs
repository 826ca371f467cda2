using System.Collections.Generic;
using System.Windows.Media;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Icon with two plots over a pair of axes, the upper plot in red.
    /// </summary>
    public class ErrorCompensation : IconPresenter
    {
        #region Member data

        // Data for the icon
        List<string> m_pathData = new List<string>();
        /// <summary>
        /// Opacity list, which must line up by index with the data, name and fill lists.
        /// </summary>
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();
        #endregion

        /// <summary>
        /// Constructor for the software error compensation icon
        /// </summary>
        public ErrorCompensation()
        {
            #region Base structure paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            // Invisible frame for the full-size icon.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            #endregion

            #region Default paths

            // Path for the top error plot
            m_pathData.Add(Geometry.Parse("M10.8,18L9.2,16.8 17,6.8 21,11.8 25,7.1 26.5,8.4 21,15 17,10 10.8,18z").ToString(CultureInfo.InvariantCulture));
            // Only the upper plot uses the red brush.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Default1");

            // Path for the bottom error plot
            m_pathData.Add(Geometry.Parse("M11,26L9.4,24.8 16.8,15 20.8,20 24.8,15.3 26.3,16.6 20.8,23.2 16.8,18.2 11,26z").ToString(CultureInfo.InvariantCulture));
            // The lower plot uses the default brush.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Path for the CMM borders
            m_pathData.Add(Geometry.Parse("M26,24L26,26 8,26 6,26 6,24 6,6 8,6 8,24 26,24z").ToString(CultureInfo.InvariantCulture));
            // The L-shaped axes run along the left and bottom edges.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            #endregion

            #region Compact paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            // Invisible frame for the compact size.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The compact upper plot is also red.
            m_pathData.Add(Geometry.Parse("M52.6,16.8L51.3,15.3 58,9.7 62.6,13.2 61.4,14.8 58,12.3 52.6,16.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Compact1");

            // The compact lower plot.
            m_pathData.Add(Geometry.Parse("M52.6,22.8L51.3,21.3 57.9,15.8 62.5,19.3 61.3,20.9 58,18.3 52.6,22.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            // The compact axes.
            m_pathData.Add(Geometry.Parse("M63,21L63,23 51,23 49,23 49,21 49,9 51,9 51,21 63,21z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");
            #endregion

            // run throught the lists and add all the paths to the canvas
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
