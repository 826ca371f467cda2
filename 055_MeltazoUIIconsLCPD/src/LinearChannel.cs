using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Icon to be to use for LinearChannel, list of possible locations
    /// </summary>
    public class LinearChannel : IconPresenter
    {        
        // Holders required for paths
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// Index i in each of these lists must refer to the same path; adding to one list without
        /// the others would misalign names, fills and opacities.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();
        /// <summary>
        /// Constructor for this presenter
        /// Builds the icon at runtime from paths and stores them in lists of same size
        /// The lists can then be fed in to the IconPresenter AddPathsToCanvas method
        /// </summary>
        public LinearChannel()
        {
            // Path Background 
            m_pathData.Add(Geometry.Parse(@"M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Invisible square that pins the full-size bounds to 0..32.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            
            // One closed outline forms the diagonal shape with an arrowhead at each end.
            m_pathData.Add(Geometry.Parse(@"M12,25.7L5,27 6.4,20 8.5,22.1 22,8.5 22,8.5 22,8.5 20,6.4 27,5 25.6,12 23.5,9.9 9.9,23.5 9.9,23.5 9.9,23.5 12,25.7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Path Background for compact icon (needed for Custom Controls toolbox)
            m_pathData.Add(Geometry.Parse(@"M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Invisible 16x16 square at 48..64 by 8..24 that sets the compact bounds.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Smaller version of the same diagonal outline, sized for the compact area.
            m_pathData.Add(Geometry.Parse(@"M63,9L63,13 61.7,11.7 51.7,21.7 53,23 49,23 49,19 50.3,20.3 60.3,10.3 59,9 63,9z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");


            // Use the lists to add paths onto the canvas
            AddPathsToCanvas(m_pathName, m_pathData,m_pathFill,m_pathOpacity);
        }
    }
}
