/*
 * Draws a double-headed vertical arrow over a faint horizontal line broken in the middle, in both
 * the Default 0–32 and Compact 48–64 sets. The entries go into four parallel lists, which are
 * passed to AddPathsToCanvas after the last one.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;

    public class Straightness : IconPresenter
    {
        List<string> m_pathData = new List<string>();
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();

        public Straightness()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // Two bars, x 6–14 and x 18–26 at y 15–17, leave a 4-unit gap at x 14–18 that holds
            // the arrow stem (x 15–17); opacity 0.4 draws them fainter than the arrow.
            m_pathData.Add(Geometry.Parse("M14,17L6,17 6,15 14,15 14,17z M26,15L18,15 18,17 26,17 26,15z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.4);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // The stem runs along x 15–17 from y 10 to 22, with heads reaching y 4 and y 28.
            m_pathData.Add(Geometry.Parse("M17,22L20,22 16,28 12,22 15,22 15,10 12,10 16,4 20,10 17,10 17,22z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact bars at x 49–54 and 58–63 leave a gap at 54–58 around the compact stem at x
            // 55–57.
            m_pathData.Add(Geometry.Parse("M54,17L49,17 49,15 54,15 54,17z M63,15L58,15 58,17 63,17 63,15z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.4);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M57,20L59,20 56,24 53,20 55,20 55,12 53,12 56,8 59,12 57,12 57,20z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
