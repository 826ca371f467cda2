/*
 * Builds a magnifier icon in a Default 32 by 32 box and a Compact 16 by 16 box at x 48 to 64, y 8
 * to 24. Each set is a bounding square at opacity 0 and one filled path that joins the handle and
 * the lens ring. The paths are stored in four index-aligned lists and passed to the inherited
 * AddPathsToCanvas.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Globalization;
    using System.Windows.Media;

    /// <summary>
    ///     Auto-generated class to create an SVG icon.
    /// </summary>
    public class Search : IconPresenter
    {
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        ///     Initializes a new instance of the <see cref="Search"/> class.
        /// </summary>
        public Search()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // The first figure traces the handle from the lower left into the lens outline, and
            // the second traces the lens opening inside it. With the even-odd fill rule that path
            // markup uses by default, the opening is left unfilled.
            m_pathData.Add(Geometry.Parse("M13.6,17.5L7,24.6 8.3,25.8 14.8,18.7C17.5,20.6 21.2,20.3 23.5,17.8 26,15.1 25.8,10.9 23.1,8.4 20.4,5.9 16.3,6 13.8,8.7 11.5,11.2 11.5,15 13.6,17.5z M15.1,9.9C16.9,7.9 20,7.8 22,9.6 24,11.4 24.1,14.5 22.3,16.5 20.5,18.5 17.4,18.6 15.4,16.8 13.4,15 13.2,11.9 15.1,9.9z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // The same handle and lens, scaled down: the handle starts at 49.1,21.3 and the lens
            // lies between about x 52.5 and 63.5.
            m_pathData.Add(Geometry.Parse("M53.8,16.7L49.1,21.3 50.5,22.7 55.2,18.1C57.1,19.4 59.8,19.2 61.5,17.5 63.4,15.5 63.5,12.3 61.5,10.4 59.5,8.49999999999999 56.3,8.49999999999999 54.4,10.4 52.7,12.1 52.5,14.7 53.8,16.7z M55.9,11.8C57,10.6 58.9,10.7 60.1,11.8 61.3,12.9 61.2,14.8 60.1,16 59,17.2 57.1,17.2 55.9,16 54.7,14.8 54.8,13 55.9,11.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1d);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
