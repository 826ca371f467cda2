/*
 * Builds the restore icon: a circular arrow plus a bent stroke inside it, in a 32 unit Default
 * size and a 16 unit Compact size starting at 48,8. The constructor fills four index-aligned lists
 * (markup, opacity, fill key and name) and passes them to AddPathsToCanvas after the last entry.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media; 
    using System.Globalization;

    /// <summary>
    /// Dynamically build the Action.Restore icon on demand only.
    /// </summary>
    public class Restore : IconPresenter
    {
        /// <summary>
        /// Markup entries; index i here matches index i in the opacity, name and fill lists.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        public Restore()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Arc centered on 16,16 with outer radius 10 and inner radius 8. Its left end becomes
            // an arrowhead through 11,15, 7,21 and 3,15, pointing down.
            m_pathData.Add(Geometry.Parse("M16,6C21.5,6 26,10.5 26,16 26,21.5 21.5,26 16,26L16,24C20.4,24 24,20.4 24,16 24,11.6 20.4,8 16,8 12.8,8 10.1,9.8 8.8,12.5 8.4,13.3 8.2,14.1 8,15L11,15 8.5,18.8 7.2,20.8 7,21 3,15 6,15C6.1,14.1 6.3,13.3 6.6,12.5 8,8.7 11.7,6 16,6z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            // Bent stroke two units wide: up the column x 15 to 17 from y 10, then diagonally down
            // and left to 11.3,19.3.
            m_pathData.Add(Geometry.Parse("M12.7,20.7L11.3,19.3 15,15.6 15,10 17,10 17,16.4 12.7,20.7z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // Shorter compact counterpart of Default2: a column from 56 to 58 starting at y 13,
            // with a diagonal to 53.8,18.6.
            m_pathData.Add(Geometry.Parse("M58,17.2L55.2,20 53.8,18.6 56,16.4 56,13 58,13 58,17.2z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            // Compact arc centered on 56.7,16 with radii 6.5 (to 63.2) and 5 (to 61.7). Its
            // arrowhead through 48.8,15.4, 50.9,19 and 53,15.4 points down.
            m_pathData.Add(Geometry.Parse("M56.7,9.5C53.3,9.5,50.5,12.1,50.2,15.4L48.8,15.4 50.9,19 53,15.4 51.7,15.4C52,12.9 54.1,11 56.7,11 59.5,11 61.7,13.3 61.7,16 61.7,18.8 59.4,21 56.7,21L56.7,22.5C60.3,22.5 63.2,19.6 63.2,16 63.2,12.4 60.3,9.5 56.7,9.5z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            // Passes six entries, three per size, in the order they were added.
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
