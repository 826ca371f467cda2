using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Icon to be to use for Invisible, list of possible locations
    /// </summary>
    public class Invisible : IconPresenter
    {        
        // Holders required for paths
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// Paths are appended in drawing order, so each later path is layered over the earlier
        /// ones.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();
        /// <summary>
        /// Constructor for this presenter
        /// Builds the icon at runtime from paths and stores them in lists of same size
        /// The lists can then be fed in to the IconPresenter AddPathsToCanvas method
        /// </summary>
        public Invisible()
        {
            // Path Background 
            m_pathData.Add(Geometry.Parse(@"M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Transparent 32x32 square that keeps the full-size icon bounds fixed at 0..32.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            
            // This single path holds several closed figures, the shape pieces plus the diagonal
            // slash, so they share one fill and one opacity.
            m_pathData.Add(Geometry.Parse(@"M8.4,20.6C7.1,19.3 5.9,17.8 5,16 7.5,11.2 11.5,8.1 16,8.1 17.2,8.1 18.4,8.3 19.5,8.8L17.2,11.2C16.9,11.1 16.4,11 16,11 13.2,11 11,13.3 11,16 11,16.5 11.1,17 11.3,17.5L8.4,20.6z M21,16C21,16 21,16 21,16 21,18.7 18.9,20.7 16.4,20.9L13.8,23.7C14.5,23.9 15.3,24 16.1,24 20.6,24 24.6,20.9 27.1,16.1 26.4,14.7 25.5,13.5 24.6,12.4L21,16z M13.7,15L15.4,13.2C15.2,12.5 14.7,12 13.9,12 13.1,12 12.4,12.7 12.4,13.5 12.4,14.2 13,14.9 13.7,15z M26.6,7.2L25.1,5.8 7.1,24.8 8.6,26.2 26.6,7.2z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Path Background for compact icon (needed for Custom Controls toolbox)
            m_pathData.Add(Geometry.Parse(@"M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Compact area is 48..64 by 8..24; its transparent square keeps the small icon at
            // 16x16 even though the glyph inside does not reach every edge.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The compact glyph is drawn separately at the small size rather than scaled from the
            // full path above.
            m_pathData.Add(Geometry.Parse(@"M61.2,13.5C61.9,14.2 62.5,15.1 63,16 61.4,19 58.9,21 56,21 55.7,21 55.5,21 55.2,20.9L56.7,19C58.1,18.7 59.2,17.5 59.2,16 59.2,16 59.2,16 59.2,15.9L61.2,13.5z M51.5,19.2L53.1,17.2C52.9,16.8 52.8,16.4 52.8,16 52.8,14.3 54.2,12.8 56,12.8 56.2,12.8 56.4,12.8 56.5,12.9L57.8,11.3C57.2,11.1 56.6,11 56,11 53.1,11 50.6,13 49,16 49.7,17.3 50.5,18.3 51.5,19.2z M55.6,14L54,14 54,16 54,16 55.6,14z M62,10.8L60.4,9.5 51,21.3 52.6,22.6 62,10.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");


            // Use the lists to add paths onto the canvas
            AddPathsToCanvas(m_pathName, m_pathData,m_pathFill,m_pathOpacity);
        }
    }
}
