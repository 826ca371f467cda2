/*
 * Lays out the pressure glyph with a corner marker as six filled paths and hands them once to the
 * inherited AddPathsToCanvas. Every path shares PressureOrange's markup and opacity. Only Default1
 * and Compact2 differ, taking the UI.BrushesRed key.
 */
using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    public class PressureRed : IconPresenter
    {
        private List<string>   m_pathData    = new List<string>();
        private List<double>   m_pathOpacity = new List<double>();
        private List<string>   m_pathName    = new List<string>();
        private List<string>   m_pathFill    = new List<string>();
        
        public PressureRed() : base()
        {
            

            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Nine-unit square from 23,23 to 32,32, touching the bottom and right edges of the
            // Default box. It takes the red fill key instead of the default one.
            m_pathData.Add(Geometry.Parse("M23,23L32,23 32,32 23,32 23,23z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Default1");
            // Holds two figures: the downward arrow with its tip at 15.9,21, and a bar from x 7 to
            // 21 along y 23 to 25. The bar leaves a two-unit gap before the marker.
            m_pathData.Add(Geometry.Parse("M17,13L17,6.1C17,5.5 16.6,5.1 16,5.1 15.4,5.1 15,5.5 15,6.1L15,13 11.3,13 15.9,21 20.5,13 17,13z M21,25L18.5,25C17.9,26 16.9,26 15.8,26 15,26 14,26 13.1,25L8,25C7.4,25 7,24.6 7,24 7,23.4 7.4,23 8,23L13.8,23 14.1,23.3C15.8,24.7,17.2,23.6,17.4,23.4L17.7,23.1 18.1,23.1 21,23.1 21,25z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            m_pathData.Add(Geometry.Parse("M57,13L57,8 55,8 55,13 52,13 56,19 60,13 57,13z M58,22.8C55,24.3,53,22,53,22L48,22 48,20 54,20C54,20,56,23,58,20L58,22.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            // Compact counterpart of the marker, 4 units square from 60,20 to 64,24. The bar in
            // Compact1 ends at x 58, two units to its left.
            m_pathData.Add(Geometry.Parse("M60,20L64,20 64,24 60,24 60,20z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Compact2");
           
            
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
