using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Icon to be to use for Magnify, list of possible locations
    /// </summary>
    public class Magnify : IconPresenter
    {        
        // Holders required for paths
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// The entries of all four lists are matched by index, so they are always added as a group.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();
        /// <summary>
        /// Constructor for this presenter
        /// Builds the icon at runtime from paths and stores them in lists of same size
        /// The lists can then be fed in to the IconPresenter AddPathsToCanvas method
        /// </summary>
        public Magnify()
        {
            // Path Background 
            m_pathData.Add(Geometry.Parse(@"M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Opacity 0 lets this square fix the 0..32 bounds without being seen.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            
            // Each path holds an outer and an inner figure; the inner one leaves a hollow ring,
            // and the handle is drawn as part of the same path.
            m_pathData.Add(Geometry.Parse(@"M18.6,8.7C16.1,6 11.9,5.9 9.2,8.4 6.5,10.9 6.3,15.1 8.8,17.8 11.1,20.3 14.8,20.6 17.5,18.7L24,25.8 25.3,24.6 18.8,17.5C20.9,15,20.9,11.2,18.6,8.7z M17,16.8C15,18.6 11.9,18.5 10.1,16.5 8.3,14.5 8.4,11.4 10.4,9.6 12.4,7.8 15.5,7.9 17.3,9.9 19.1,11.9 19,15 17,16.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            
            // The plus sign is centred near 13.5,13.5 inside the lens ring.
            m_pathData.Add(Geometry.Parse(@"M14,13L16,13 16,14 14,14 14,16 13,16 13,14 11,14 11,13 13,13 13,11 14,11 14,13z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Path Background for compact icon (needed for Custom Controls toolbox)
            m_pathData.Add(Geometry.Parse(@"M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Transparent square that sets the compact bounds to 48..64 by 8..24.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            
            // The compact icon has no plus sign; only the lens and handle are drawn at this size.
            m_pathData.Add(Geometry.Parse(@"M58.2,11.1C56.3,9.2 53.1,9.2 51.1,11.1 49.1,13 49.2,16.2 51.1,18.2 52.8,19.9 55.5,20.1 57.4,18.8L61,22.4 62.4,21 58.8,17.4C60.1,15.4,59.9,12.8,58.2,11.1z M56.7,16.7C55.5,17.9 53.6,17.9 52.5,16.7 51.4,15.5 51.3,13.6 52.5,12.5 53.7,11.4 55.6,11.3 56.7,12.5 57.8,13.7 57.9,15.5 56.7,16.7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");


            // Use the lists to add paths onto the canvas
            AddPathsToCanvas(m_pathName, m_pathData,m_pathFill,m_pathOpacity);
        }
    }
}
