/*
 * Draws a randomise glyph as five filled paths and hands them to the inherited AddPathsToCanvas
 * once the lists are filled. Default uses three separate entries for three right-pointing arrows.
 * Compact packs its strokes into one entry of three figures, so the compact arrows cannot get
 * separate fills or opacities through these lists.
 */
using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    public class Randomise : IconPresenter
    {
        private List<string>   m_pathData    = new List<string>();
        private List<double>   m_pathOpacity = new List<double>();
        private List<string>   m_pathName    = new List<string>();
        private List<string>   m_pathFill    = new List<string>();
        
        public Randomise() : base()
        {
            

            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Top arrow: a line leaves x 4 between y 12 and 14 and curves up to y 6 to 8. It ends
            // in a head with its tip at 28,7.
            m_pathData.Add(Geometry.Parse("M10,12L4,12 4,14 10,14C12.9,14 14,12.2 14.8,10.7 15.7,9.2 16.4,8 19,8L23,8 24,8 24,10 28,7 24,4 24,6 23,6 19,6C15.3,6 14.1,8.1 13.1,9.7 12.3,11.1 11.8,12 10,12z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            // Middle arrow, with its tip at 28,18. Default3 below is this shape mirrored about y
            // 21.5: each y pairs to sum 43, so 18 maps to 25 and its tip lands at 28,25.
            m_pathData.Add(Geometry.Parse("M28,18L24,15 24,17 23,17 19,17C16.5,17 15.7,16.6 14.8,16.1 13.8,15.6 12.8,15 10,15L4,15 4,17 10,17C12.3,17 13,17.4 13.9,17.9 14.9,18.4 16,19 19,19L23,19 24,19 24,21 28,18z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            m_pathData.Add(Geometry.Parse("M28,25L24,28 24,26 23,26 19,26C16.5,26 15.7,26.4 14.8,26.9 13.8,27.4 12.8,28 10,28L4,28 4,26 10,26C12.3,26 13,25.6 13.9,25.1 14.9,24.6 16,24 19,24L23,24 24,24 24,22 28,25z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // Three figures: the lower arrow with its tip at 63,20, an arrowhead with its tip at
            // 62.9,13, and a curved tail. The tail runs from x 49 at y 9 to 11 and joins that head
            // at x 57.9.
            m_pathData.Add(Geometry.Parse("M59,23L59,21 58.9,21 58,21C55.5,21,55.5,23,51,23L49,23 49,21 51,21C55,21,55,19,58,19L58.9,19 59,19 59,17 63,20 59,23z M58.9,16L62.9,13 58.9,10 58.9,12 57.9,12 57.9,14 58.9,14 58.9,16z M54.1,11.8C54.9,12.5,55.7,14,57.9,14L57.9,12C56.2,12 55.8,10.7 55.3,10.3 54.5,9.6 53.6,9 51,9L49,9 49,11 51,11C53.1,11,53.6,11.4,54.1,11.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
           
            
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
