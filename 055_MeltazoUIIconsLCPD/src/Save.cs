/*
 * Builds a save icon in a Default 32 by 32 box and a Compact 16 by 16 box at x 48 to 64, y 8 to
 * 24. Each set is a bounding square at opacity 0, a body outline with a notch cut into its top,
 * and a small bar inside that notch. Every path goes into four index-aligned lists, which are
 * passed to the inherited AddPathsToCanvas in one call.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    /// <summary>
    ///     Auto-generated class to create an SVG icon.
    /// </summary>
    public class Save : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="Save"/> class.
        /// </summary>
        public Save()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // The body spans x 6 to 26 and y 6 to 27, and its top edge drops to y 13 between x 10
            // and 22 to form the notch.
            m_pathData.Add(Geometry.Parse("M26,6L26,27 6,27 6,6 10,6 10,13 22,13 22,6 26,6z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // The bar is 3 wide and 5 tall, at x 17 to 20; it sits inside the notch and stops 2
            // units short of the notch floor at y 13.
            m_pathData.Add(Geometry.Parse("M20,11L17,11 17,6 20,6 20,11z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M62,11L62,23 50,23 50,11 52,11 52,16 60,16 60,11 62,11z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M58,15L56,15 56,11 58,11 58,15z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
