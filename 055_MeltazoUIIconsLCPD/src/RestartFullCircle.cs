/*
 * Builds the restart icon. For each size there is a transparent rectangle spanning the area and
 * one blue circular arrow, passed as four index-aligned lists to AddPathsToCanvas.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;
    using System.Globalization;

    /// <summary>
    /// Dynamically build the Action.RestartFullCircle icon on demand only.
    /// </summary>
    public class RestartFullCircle : IconPresenter
    {
        /// <summary>
        /// Markup normalized by Geometry.Parse and printed with the invariant culture; a malformed
        /// string throws during construction.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        public RestartFullCircle()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Single band two units wide: an open circle centered on 16,17 with outer radius 10 (6
            // to 26) and inner radius 8 (8 to 24). An arrowhead at the top has its tip at 11,8.
            m_pathData.Add(Geometry.Parse("M26,17C26,22.5 21.5,27 16,27 10.5,27 6,22.5 6,17 6,14.1 7.2,11.6 9.1,9.7L10.8,10.8C9.1,12.4 8,14.6 8,17 8,21.4 11.6,25 16,25 20.4,25 24,21.4 24,17 24,13.8 22.2,11.1 19.5,9.8 18.7,9.4 17.9,9.2 17,9L17,12 13.2,9.5 11.2,8.2 11,8 17,4 17,7C17.9,7.1 18.7,7.3 19.5,7.6 23.3,9 26,12.7 26,17z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default1");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            // Compact version centered on 56,17, with outer radius 6 (50 to 62), inner radius 4
            // (52 to 60) and the arrow tip at 52,12.
            m_pathData.Add(Geometry.Parse("M62,17C62,20.3 59.3,23 56,23 52.7,23 50,20.3 50,17 50,15.8 50.3,14.7 51,13.7L52.6,14.9C52.2,15.5 52,16.2 52,17 52,19.2 53.8,21 56,21 58.2,21 60,19.2 60,17 60,15.5 59.2,14.2 58,13.5 57.4,13.2 56.7,13 56,13L56,15 54,13.5 52.3,12.2 52,12 56,9 56,11C56.7,11 57.4,11.1 58,11.3 60.3,12.2 62,14.4 62,17z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact1");

            // Requires the four lists to be equal in length; each of the four blocks above adds
            // one entry to each.
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
