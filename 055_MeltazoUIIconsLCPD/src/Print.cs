/*
 * Represents a printer glyph as eight filled paths, four per size, passed in one call to the
 * inherited AddPathsToCanvas. Each size has a transparent backing square, a page shape, a body
 * with a notch, and a lower panel drawn at 0.6 opacity.
 */
using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    public class Print : IconPresenter
    {
        private List<string>   m_pathData    = new List<string>();
        private List<double>   m_pathOpacity = new List<double>();
        private List<string>   m_pathName    = new List<string>();
        private List<string>   m_pathFill    = new List<string>();
        
        public Print() : base()
        {
            

            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Page from 10,5 to 22,13, 12 wide and 8 tall, with its top right corner cut from 18,5
            // to 22,9. The second figure is a triangle at 17,6, 17,10 and 21,10, inside that cut.
            m_pathData.Add(Geometry.Parse("M18,5L10,5 10,13 22,13 22,9 18,5z M17,10L17,6 21,10 17,10z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            // Body from x 6 to 26 and y 14 to 23, with a notch cut up to y 19 between x 9 and 23.
            // The panel below sits within this notch, at x 10 to 22 from y 20.
            m_pathData.Add(Geometry.Parse("M26,14L26,23 23,23 23,19 9,19 9,23 6,23 6,14 26,14z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            m_pathData.Add(Geometry.Parse("M22,26L10,26 10,20 22,20 22,26z").ToString(CultureInfo.InvariantCulture));
            // At 0.6 opacity this panel shows lighter than the paths at 1. The compact panel uses
            // the same value.
            m_pathOpacity.Add(0.6);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            m_pathData.Add(Geometry.Parse("M57.3,9L52,9 52,14 60,14 60,11.7 57.3,9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            m_pathData.Add(Geometry.Parse("M63,15L63,21 61,21 61,18 51,18 51,21 49,21 49,15 63,15z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            m_pathData.Add(Geometry.Parse("M60,23L52,23 52,19 60,19 60,23z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.6);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");
           
            
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
