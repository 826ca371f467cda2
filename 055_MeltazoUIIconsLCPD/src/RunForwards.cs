/*
 * Builds a right-pointing arrow icon in a Default 32 by 32 box and a Compact 16 by 16 box at x 48
 * to 64. The visible arrows are filled from the UI.BrushesBlue key, while the opacity-0 bounding
 * squares keep UI.BrushesDefault.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    /// <summary>
    ///     Auto-generated class to create an SVG icon.
    /// </summary>
    public class RunForwards : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="RunForwards"/> class.
        /// </summary>
        public RunForwards()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // The tip is at 28,16 and the shaft runs left to x 4 between y 15 and 17, so this is
            // the backward arrow flipped about x 16.
            m_pathData.Add(Geometry.Parse("M28,16L24.6,19.4 21.7,19.4 24.1,17 4,17 4,15 24.1,15 21.7,12.6 24.6,12.6 28,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M62,16L58.6,19.4 55.7,19.4 58.1,17 50,17 50,15 58.1,15 55.7,12.6 58.6,12.6 62,16z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact1");
            // The lists are passed in name, data, fill, opacity order, which is not the order the
            // fields are declared in.
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
