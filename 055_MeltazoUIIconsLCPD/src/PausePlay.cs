/*
 * Describes a pause-play glyph as filled vector paths and passes them to the inherited
 * AddPathsToCanvas in one call at the end of the constructor. The paths form two groups. Default
 * is drawn in a 32 by 32 box from the origin. Compact is drawn in a 16 by 16 box at x 48 to 64, y
 * 8 to 24.
 */
using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    public class PausePlay : IconPresenter
    {
        /// <summary>
        /// These four lists run in parallel: entry i of each gives one path's markup, opacity, fill
        /// key and name. Every path must therefore be added to all four lists in the same order.
        /// </summary>
        private List<string>   m_pathData    = new List<string>();
        private List<double>   m_pathOpacity = new List<double>();
        private List<string>   m_pathName    = new List<string>();
        private List<string>   m_pathFill    = new List<string>();
        
        public PausePlay() : base()
        {
            

            // Geometry.Parse followed by ToString with the invariant culture stores the markup
            // with period decimals, whatever the current culture is. Malformed markup throws here.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Pause bar 5 wide and 16 tall, from x 6 to 11 and y 8 to 24.
            m_pathData.Add(Geometry.Parse("M11,24L6,24 6,8 11,8 11,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            m_pathData.Add(Geometry.Parse("M26,16L14,23.8 14,8.2 26,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            m_pathData.Add(Geometry.Parse("M62,16L55,20.8 55,11.2 62,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            m_pathData.Add(Geometry.Parse("M53,21L50,21 50,11 53,11 53,21z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
           
            
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
