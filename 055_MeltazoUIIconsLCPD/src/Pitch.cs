/*
 * Builds a pitch glyph from eight filled paths and passes them to the inherited AddPathsToCanvas
 * once all are queued. Five paths make the 32-unit Default drawing and three make the 16-unit
 * Compact drawing at x 48 to 64, y 8 to 24. In each group, the entry ending in 0 is a backing
 * square at opacity 0. All paths share one fill key, so only opacity changes the shading.
 */
using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    public class Pitch : IconPresenter
    {
        /// <summary>
        /// Field initializers run before the base constructor, so these lists exist before the
        /// constructor body adds to them. Each list is private to this icon.
        /// </summary>
        private List<string>   m_pathData    = new List<string>();
        private List<double>   m_pathOpacity = new List<double>();
        private List<string>   m_pathName    = new List<string>();
        private List<string>   m_pathFill    = new List<string>();
        
        public Pitch() : base()
        {
            

            // Traces the full box from 0,0 to 32,32 at opacity 0, so it covers the Default area
            // with no visible fill.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            m_pathData.Add(Geometry.Parse("M19,17.9L7.4,12.6C6.9,12.4 6.7,11.8 6.9,11.3 7.1,10.8 7.7,10.6 8.2,10.8L17.6,15.2 16.8,15.8 18,15.9 19.6,16.1 19.8,16.2C19.5,16.7,19.2,17.3,19,17.9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            m_pathData.Add(Geometry.Parse("M24.1,18.2C24.6,18.4 24.8,19 24.6,19.5 24.4,19.9 24.1,20.1 23.7,20.1 23.6,20.1 23.4,20.1 23.3,20L22.5,19.6 23.8,18.6 24,18.5 24,18.3 24,18.1 24.1,18.2z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            m_pathData.Add(Geometry.Parse("M28.8,16.7C28.8,19.6 26.8,23.1 24.2,24.6 23.4,25.1 22.6,25.3 21.9,25.3 21.3,25.3 20.8,25.2 20.3,24.9 19.2,24.3 18.6,23 18.6,21.4 18.6,19.6 19.4,17.5 20.7,15.7L18,15.4 20,14 23.8,14.4 23.4,18.2 21.6,19.7 21.8,17.9C21.1,19.1 20.7,20.3 20.7,21.4 20.7,22.3 20.9,22.9 21.4,23.1 21.8,23.4 22.5,23.2 23.3,22.8 25.2,21.7 26.9,18.9 26.9,16.7 26.9,15.7 26.6,15.1 26.1,14.9 25.6,14.7 25.3,14.1 25.5,13.6 25.7,13.1 26.3,12.8 26.8,13 28,13.5 28.8,14.8 28.8,16.7z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            // Drawn at half opacity, unlike the other visible Default paths at 1, so this shape
            // reads lighter than the rest.
            m_pathData.Add(Geometry.Parse("M17.1,15.8L16.8,16 16.8,24.6C16.8,25.2 16.4,25.6 15.8,25.6 15.2,25.6 14.8,25.2 14.8,24.6L14.8,16.9 8.3,20C8.2,20.1 8,20.1 7.9,20.1 7.5,20.1 7.2,19.9 7,19.5 6.8,19 7,18.4 7.5,18.2L14.8,14.7 14.8,6C14.8,5.4 15.2,5 15.8,5 16.4,5 16.8,5.4 16.8,6L16.8,13.8 23.3,10.7C23.8,10.5 24.4,10.7 24.6,11.2 24.8,11.7 24.6,12.3 24.1,12.5L21.7,13.7 20,13.5 19.8,13.5 19.6,13.6 17.9,15 17,15.8 17.1,15.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default4");
            // The Compact backing square spans 48 to 64 by 8 to 24, 16 units each way, which is
            // half the Default size.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // A second M in the markup starts a second closed figure. This one entry therefore
            // holds two separate shapes that share one name, fill and opacity.
            m_pathData.Add(Geometry.Parse("M51.5,16L50.5,15.5C50,15.3 49.8,14.7 50,14.2 50.2,13.7 50.8,13.5 51.3,13.7L52.2,14.1C51.9,14.8,51.7,15.4,51.5,16z M62.1,19.8C62.3,19.3,62.1,18.7,61.6,18.5L56,16 55.3,17.8 54.6,16.3 54.2,17.4 60.8,20.4C60.9,20.5 61.1,20.5 61.2,20.5 61.6,20.3 62,20.1 62.1,19.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            m_pathData.Add(Geometry.Parse("M58.3,10.7C58.5,10.2 59.1,9.9 59.6,10.1 60.9,10.6 61.7,12 61.7,13.8 61.7,15 61.3,16.4 60.7,17.6L58.9,16.8C59.4,15.8 59.7,14.8 59.7,13.8 59.7,12.8 59.4,12.2 58.9,12 58.4,11.7 58.1,11.2 58.3,10.7z M57.1,19.2C56.8,19.5 56.5,19.7 56.2,19.9 55.4,20.3 54.8,20.4 54.3,20.2 53.9,20 53.6,19.3 53.6,18.5 53.6,17.7 53.8,16.9 54.2,16 54.3,15.6 54.5,15.3 54.7,15L55.3,16.6 56.6,11.5 52.8,11.1 53.7,12.8C53.4,13.2 53.1,13.7 52.8,14.1 52,15.5 51.6,17 51.6,18.4 51.6,20 52.2,21.2 53.3,21.9 53.8,22.2 54.3,22.3 54.9,22.3 55.6,22.3 56.4,22.1 57.2,21.6 57.9,21.2 58.5,20.7 59.1,20L57.1,19.2z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
           
            
            // Called only after all eight entries are in place. The lists are passed in name,
            // data, fill, opacity order, which differs from the order they are declared in.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
