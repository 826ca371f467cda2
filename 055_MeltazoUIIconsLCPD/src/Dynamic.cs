using System.Collections.Generic;
using System.Windows.Media;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Axis and wave icon.
    /// </summary>
    public class Dynamic : IconPresenter
    {
        #region Member data

        // Data for the icon
        List<string> m_pathData = new List<string>();
        /// <summary>
        /// Opacity for each path, in the order the paths are added.
        /// </summary>
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();
        #endregion

        /// <summary>
        /// Constructor for the dynamic icon
        /// </summary>
        public Dynamic()
        {
            #region Base structure paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            // An invisible frame that holds the bounds at 32 by 32.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            #endregion

            #region Default paths

            // Path for the vertical line
            m_pathData.Add(Geometry.Parse("M8,26L6,26 6,6 8,6 8,26z").ToString(CultureInfo.InvariantCulture));
            // The vertical axis runs from y 6 to 26.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Path for the sine wave
            m_pathData.Add(Geometry.Parse("M21.5,21C19.6,21 17.8,19.9 16.2,17.6 14.9,15.8 13.7,15 12.4,15 10.4,15.1 8.9,17.5 8.9,17.5L7.2,16.5C7.3,16.4 9.3,13.1 12.4,13 14.3,12.9 16.2,14.1 17.9,16.4 19.2,18.2 20.4,19 21.7,19 23.7,18.9 25.2,16.5 25.2,16.5L26.9,17.5C26.8,17.6 24.8,20.9 21.7,21 21.6,21 21.6,21 21.5,21z").ToString(CultureInfo.InvariantCulture));
            // The wave is a filled band of curves rather than a stroked line.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            #endregion
            #region Compact paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            // Invisible frame for the compact size.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Path for the icon
            m_pathData.Add(Geometry.Parse("M63.8,16.6C63.7,16.7 62.5,18.4 60.4,18.6 60.3,18.6 60.2,18.6 60,18.6 58.7,18.6 57.4,18 56.2,16.7 55.3,15.8 54.3,15.3 53.4,15.4 52.2,15.5 51.3,16.2 50.9,16.6L50.9,23 48.9,23 48.9,9 50.9,9 50.9,14.1C51.6,13.7 52.4,13.4 53.3,13.4 54.8,13.3 56.3,14 57.6,15.3 58.5,16.2 59.4,16.6 60.2,16.6 61.3,16.5 62.1,15.5 62.1,15.5L63.8,16.6z").ToString(CultureInfo.InvariantCulture));
            // In the compact size the axis and the wave are drawn as a single path.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            #endregion

            // run throught the lists and add all the paths to the canvas
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
