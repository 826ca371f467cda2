using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Icon to be to use for Info, list of possible locations
    /// </summary>
    public class Info : IconPresenter
    {        
        // Holders required for paths
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// The four lists are parallel: entry i of each describes the same path, so every step
        /// below adds exactly one item to each list.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();
        /// <summary>
        /// Constructor for this presenter
        /// Builds the icon at runtime from paths and stores them in lists of same size
        /// The lists can then be fed in to the IconPresenter AddPathsToCanvas method
        /// </summary>
        public Info()
        {
            // Path Background 
            m_pathData.Add(Geometry.Parse(@"M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Opacity 0 keeps this 32x32 square invisible while still fixing the drawing bounds to
            // 0..32 on both axes, so the glyph is not shrunk to its own extent.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            
            // Path character I
            m_pathData.Add(Geometry.Parse(@"M16,8.7C16,7.8 16.8,7 17.7,7 18.6,7 19.4,7.8 19.4,8.7 19.4,9.6 18.6,10.4 17.7,10.4 16.8,10.4 16,9.6 16,8.7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Names ending in a running index tie each entry to its group; Default entries form
            // the full-size icon drawn in the 0..32 area.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            
            // Path character c
            m_pathData.Add(Geometry.Parse(@"M19.2,21C19.2,24.1,13.1,25,13.4,22.8L15.6,13.1C14.5,12.9 12.9,15 12.6,15.4 12.7,11.9 19,11 18.4,12.8L16.1,23C17.3,22.9,18.9,21.8,19.2,21z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            // Path Background for compact icon (needed for Custom Controls toolbox)
            m_pathData.Add(Geometry.Parse(@"M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // The compact background spans 48..64 by 8..24, a 16x16 square offset to the right of
            // the full icon; compact paths must stay inside it.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Path Character c
            m_pathData.Add(Geometry.Parse(@"M56,9C52.1,9 49,12.1 49,16 49,19.9 52.1,23 56,23 59.9,23 63,19.9 63,16 63,12.1 59.9,9 56,9z M57,16L57,21 55,21 55,14.7 54,14 55,14 57,14 57,16z M57,13L55,13 55,11 57,11 57,13z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // This compact glyph is the only part of this icon that takes the blue theme brush
            // instead of the default one.
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact1");


            // Use the lists to add paths onto the canvas
            AddPathsToCanvas(m_pathName, m_pathData,m_pathFill,m_pathOpacity);
        }
    }
}
