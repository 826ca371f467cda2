using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Icon to be to use for LinearParallelism, list of possible locations
    /// </summary>
    public class LinearParallelism : IconPresenter
    {        
        // Holders required for paths
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// These parallel lists must stay the same length; AddPathsToCanvas receives them together
        /// as one path per index.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();
        /// <summary>
        /// Constructor for this presenter
        /// Builds the icon at runtime from paths and stores them in lists of same size
        /// The lists can then be fed in to the IconPresenter AddPathsToCanvas method
        /// </summary>
        public LinearParallelism()
        {
            // Path Background 
            m_pathData.Add(Geometry.Parse(@"M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Invisible square that fixes the full-size drawing area at 0..32.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            
            // Path l
            m_pathData.Add(Geometry.Parse(@"M15.3,5.8L17.1,6.7 6.8,26.2 5,25.2 15.3,5.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            
            // Path l
            m_pathData.Add(Geometry.Parse(@"M25.2,5.8L27,6.8 16.7,26.2 14.9,25.3 25.2,5.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // The second bar is the first bar moved about 9.9 to the right, which keeps the two
            // strokes parallel.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Path Background for compact icon (needed for Custom Controls toolbox)
            m_pathData.Add(Geometry.Parse(@"M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Transparent square that bounds the compact icon to 48..64 by 8..24.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            
            // Path l
            m_pathData.Add(Geometry.Parse(@"M55.6,9.3L57.4,10.2 50.8,22.6 49,21.7 55.6,9.3z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            
            // Path l
            m_pathData.Add(Geometry.Parse(@"M61.3,9.3L63.1,10.2 56.5,22.6 54.7,21.7 61.3,9.3z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Compact bars are offset by 5.7 on x with matching slopes, keeping them parallel at
            // the smaller size.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");


            // Use the lists to add paths onto the canvas
            AddPathsToCanvas(m_pathName, m_pathData,m_pathFill,m_pathOpacity);
        }
    }
}
