/*
 * Draws a red square at full size and in the compact box, through four parallel lists handed to
 * AddPathsToCanvas once every entry is added.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;

    public class Stop : IconPresenter
    {
        List<string> m_pathData = new List<string>();
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();

        public Stop()
        {
            // Opacity 0 makes this square invisible, while its corners still reach (0,0) and
            // (32,32).
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // A 16-unit square from 8 to 24 on both axes, leaving an 8-unit margin on each side of
            // the 32 box.
            m_pathData.Add(Geometry.Parse("M24,24L8,24 8,8 24,8 24,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The compact square, x 51–61 by y 11–21, is 10 units wide and centred on (56,16), the
            // middle of the 48–64 by 8–24 box.
            m_pathData.Add(Geometry.Parse("M61,21L51,21 51,11 61,11 61,21z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Compact1");

            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
