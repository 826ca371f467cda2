/*
 * Defines a pivot glyph as four filled paths, two per size, and passes them to the inherited
 * AddPathsToCanvas at the end of the constructor. Each size has a transparent backing square at
 * index 0 and one visible curved arrow.
 */
using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    public class Pivot : IconPresenter
    {
        private List<string>   m_pathData    = new List<string>();
        private List<double>   m_pathOpacity = new List<double>();
        private List<string>   m_pathName    = new List<string>();
        private List<string>   m_pathFill    = new List<string>();
        
        public Pivot() : base()
        {
            

            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // A single closed figure. The arrowhead spans x 15.5 to 23.5 at y 14, with its tip at
            // 19.5,20. The arc reaches left to x 8.5 and runs between y 4 and 28.
            m_pathData.Add(Geometry.Parse("M20.4,14L23.5,14 19.5,20 15.5,14 18.4,14C18,9.1 15.9,6 14.5,6 12.9,6 10.5,9.9 10.5,16 10.5,22.1 12.9,26 14.5,26 15.2,26 16,25.3 16.7,24L19,24C17.9,26.4 16.3,28 14.5,28 11.2,28 8.5,22.6 8.5,16 8.5,9.4 11.2,4 14.5,4 17.5,4 19.9,8.3 20.4,14z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // The same shape at compact scale: the arrowhead spans x 56 to 62 with its tip at
            // 59,19, and the arc runs from y 8 to 24.
            m_pathData.Add(Geometry.Parse("M60,15L62,15 59,19 56,15 58,15C57.7,12.1 56.3,10 55,10 53.6,10 52,12.6 52,16 52,19.4 53.6,22 55,22 55.5,22 56.1,21.6 56.6,21L58.9,21C58,22.8 56.6,24 55,24 52.2,24 50,20.4 50,16 50,11.6 52.2,8 55,8 57.5,8 59.6,11.1 60,15z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
           
            
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
