using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Icon to be to use for LinearLine, list of possible locations
    /// </summary>
    public class LinearLine : IconPresenter
    {        
        // Holders required for paths
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// All four lists are filled in the same order and must have equal counts when passed to
        /// AddPathsToCanvas.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();
        /// <summary>
        /// Constructor for this presenter
        /// Builds the icon at runtime from paths and stores them in lists of same size
        /// The lists can then be fed in to the IconPresenter AddPathsToCanvas method
        /// </summary>
        public LinearLine()
        {
            // Path Background 
            m_pathData.Add(Geometry.Parse(@"M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Opacity 0 keeps the square invisible while still fixing the full icon to 0..32.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            
            // Path Line
            m_pathData.Add(Geometry.Parse(@"M26,17L6,17 6,15 26,15 26,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The line takes the orange theme brush so it stands out from the default-coloured end
            // markers drawn after it.
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default1");
            
            // Path Min Max
            m_pathData.Add(Geometry.Parse(@"M5,16C5,14.9 5.9,14 7,14 8.1,14 9,14.9 9,16 9,17.1 8.1,18 7,18 5.9,18 5,17.1 5,16z M25,18C26.1,18 27,17.1 27,16 27,14.9 26.1,14 25,14 23.9,14 23,14.9 23,16 23,17.1 23.9,18 25,18z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // The two circles have radius 2 at x 7 and x 25, sitting on the line ends at y 16;
            // drawn after the line, they cover its ends.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Path Background for compact icon (needed for Custom Controls toolbox)
            m_pathData.Add(Geometry.Parse(@"M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Transparent square that sets the compact bounds to 48..64 by 8..24.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Path Line
            m_pathData.Add(Geometry.Parse(@"M63,17L49,17 49,15 63,15 63,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // The compact line runs from x 49 to 63 at y 15..17, so its ends are covered by the
            // circles centred on x 50 and x 62.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact1");
            
            // Path Min
            m_pathData.Add(Geometry.Parse(@"M52,16C52,17.1 51.1,18 50,18 48.9,18 48,17.1 48,16 48,14.9 48.9,14 50,14 51.1,14 52,14.9 52,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Min and Max are separate paths here, unlike the single combined path in the full
            // icon, so each can be named and filled on its own.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            
            // Path Max
            m_pathData.Add(Geometry.Parse(@"M64,16C64,17.1 63.1,18 62,18 60.9,18 60,17.1 60,16 60,14.9 60.9,14 62,14 63.1,14 64,14.9 64,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");


            // Use the lists to add paths onto the canvas
            AddPathsToCanvas(m_pathName, m_pathData,m_pathFill,m_pathOpacity);
        }
    }
}
