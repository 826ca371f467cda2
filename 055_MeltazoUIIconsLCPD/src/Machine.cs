/*
 * Builds a vector icon in its constructor by appending one entry per path to four parallel lists
 * (markup, opacity, fill key, name), then passing all four to the inherited AddPathsToCanvas.
 * Default-named paths lie in the 0–32 square and Compact-named paths in x 48–64, y 8–24, so both
 * variants share one coordinate space. Each path string is parsed with Geometry.Parse and written
 * back with the invariant culture, so dots stay the decimal separator; malformed markup throws
 * from the constructor.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Icon to be to use for Machine, list of possible locations
    /// </summary>
    public class Machine : IconPresenter
    {        
        // Holders required for paths
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// Index i in this list and in m_pathData, m_pathName and m_pathFill describes the same
        /// path, so every block below adds to all four together; skipping one Add shifts each later
        /// path onto another path's opacity, fill and name.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();
        /// <summary>
        /// Constructor for this presenter
        /// Builds the icon at runtime from paths and stores them in lists of same size
        /// The lists can then be fed in to the IconPresenter AddPathsToCanvas method
        /// </summary>
        public Machine()
        {
            // Path Background 
            m_pathData.Add(Geometry.Parse(@"M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Opacity 0 leaves this rectangle unpainted while its markup still spans the whole
            // 0–32 default area.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            
            m_pathData.Add(Geometry.Parse(@"M14,8L14,6.8C14,5.4,15.1,4,16.4,4L18.2,4C19.5,4,21,5.4,21,6.8L21,10 19.1,10 19.1,6.7C19.1,6,18.3,6,18.3,6L16.4,6C16.4,6,15.6,6.2,15.5,7.1L15.5,8 14,8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // At 0.7 opacity, this shape across x 14–21, y 4–10 renders lighter than the fully
            // opaque shapes around it.
            m_pathOpacity.Add(0.7);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            
            m_pathData.Add(Geometry.Parse(@"M18,10L25.8,10C25.9,10,26.1,10.2,26.1,10.4L26.1,23.9C26.1,24,26,24,25.8,24L23,24C22.9,24,23,24.2,23,24.4L23,26.7C23,26.8,22.6,27,22.5,27L9.5,27C9.3,27,9,26.9,9,26.7L9,24.4C9,24.2,9,24,8.9,24L6.3,24C6.1,24,6,24,6,23.9L6,10.4C6,10.2,6.1,10,6.3,10L11.5,10C11.6,10,12.1,10.2,12.1,10.4L12.1,13.9C12.1,14,11.7,14,11.5,14L10.3,14C10.2,14,10,14.2,10,14.4L10,19.9C10,20,10.1,20,10.3,20L21.8,20C21.9,20,22.1,20,22.1,19.9L22.1,14.4C22.1,14.3,22,14,21.8,14L18,14C17.9,14,18,14,18,13.9L18,10.4C18,10.2,17.8,10,18,10z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            
            m_pathData.Add(Geometry.Parse(@"M14,17L13,17 13,8 13.9,8 15.4,8 15.4,8 16,8 16,17 15,17 15,18 14,18 14,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            // Path Background for compact icon (needed for Custom Controls toolbox)
            m_pathData.Add(Geometry.Parse(@"M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Numbering restarts at 0 under the Compact prefix, and this transparent rectangle
            // spans the compact area x 48–64, y 8–24.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            
            m_pathData.Add(Geometry.Parse(@"M62,12L62,21 60,21 60,23 52,23 52,21 50,21 50,12 53,12 53,14 52,14 52,19 60,19 60,14 57,14 57,12 62,12z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            
            m_pathData.Add(Geometry.Parse(@"M56,17L54,17 54,11 56,11 56,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            
            m_pathData.Add(Geometry.Parse(@"M59.5,13.1L58.5,13C58.7,11.7 58.4,10.8 57.7,10.3 57.2,10 56.6,10 56.2,10.3 55.7,10.6 55.5,11.3 55.6,12L54.6,12.1C54.5,10.9 54.9,9.9 55.7,9.4 56.5,8.9 57.5,8.9 58.3,9.4 59.3,10.1 59.7,11.4 59.5,13.1z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // The same markup appears as MachineInformation's Compact1, also at reduced opacity,
            // and this path is the last one appended.
            m_pathOpacity.Add(0.6);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");


            // Use the lists to add paths onto the canvas
            AddPathsToCanvas(m_pathName, m_pathData,m_pathFill,m_pathOpacity);
        }
    }
}
