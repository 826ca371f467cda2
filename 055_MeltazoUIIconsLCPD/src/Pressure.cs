/*
 * Composes a pressure glyph from six filled paths passed together to the inherited
 * AddPathsToCanvas. Index 0 of each group is a transparent backing square: 32 by 32 at the origin
 * for Default, and 16 by 16 at x 48 to 64, y 8 to 24 for Compact. In each size, the visible paths
 * are a downward arrow with a horizontal bar beneath it.
 */
using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    public class Pressure : IconPresenter
    {
        private List<string>   m_pathData    = new List<string>();
        private List<double>   m_pathOpacity = new List<double>();
        private List<string>   m_pathName    = new List<string>();
        private List<string>   m_pathFill    = new List<string>();
        
        public Pressure() : base()
        {
            

            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // The shaft runs from x 15 to 17 and y 5 to 16. The head then widens to x 12 to 20,
            // with its tip at 16,21.9.
            m_pathData.Add(Geometry.Parse("M15,16L15,5 17,5 17,16 20,16 16,21.9 12,16 15,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            // A bar with rounded ends spans x 7 to 25 between y 23 and 25. Its top edge curves
            // down to y 24 around x 16, under the arrow tip.
            m_pathData.Add(Geometry.Parse("M25,24C25,24.6,24.6,25,24,25L21,25 18.7,25C18.1,25.9 17.3,26 16.3,26 16.2,26 16.1,26 16,26 16,26 16,26 16,26 16,26 16,26 16,26 15.9,26 15.8,26 15.7,26 14.7,26 13.9,25.9 13.3,25L11,25 8,25C7.4,25 7,24.6 7,24 7,23.4 7.4,23 8,23L11,23 13.7,23 14,23 14,23 14,23 14.3,23.3C15,23.8 15.5,24 16,24 16.5,24 17,23.8 17.6,23.3L17.9,23 17.9,23 17.9,23 18.2,23 21,23 24,23C24.6,23,25,23.4,25,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            m_pathData.Add(Geometry.Parse("M57,10L57,15 59,15 56,19 53,15 55,15 55,14 55,11.4 55,8 57,8 57,10z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            // The compact bar spans the whole compact width, x 48 to 64, at y 20 to 22. It curves
            // down to y 23.3 below the arrow.
            m_pathData.Add(Geometry.Parse("M64,20L64,22 59,22C59,22 57.9,23.3 56,23.3 54.1,23.3 53,22 53,22L48,22 48,20 54,20 54,20 54,20C54,20.1 54.1,20.1 54.1,20.2 54.4,20.6 55.1,21.3 56,21.3 56.9,21.3 57.6,20.5 57.9,20.2 57.9,20.1 58,20.1 58,20L58,20 58,20 64,20z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
           
            
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
