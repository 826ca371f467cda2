/*
 * Builds one icon by filling four parallel lists, with one entry per path, and passing them
 * together to AddPathsToCanvas at the end of the constructor. Each path has WPF path markup, a
 * fill key string, an opacity and a name, and index i in every list belongs to the same path.
 * Default paths lie in the 0 to 32 square and Compact paths in the 16 by 16 square from 48,8 to
 * 64,24, so both sizes share one coordinate space.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;
    using System.Globalization;

    /// <summary>
    /// Dynamically build the Action.EvvaRel icon on demand only.
    /// </summary>
    public class EvvaRel : IconPresenter
    {
        /// <summary>
        /// Markup after a Geometry.Parse round trip; Geometry.Parse throws on malformed markup, so
        /// a bad string fails as soon as the icon is constructed.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// Opacity per path, from 0 (invisible) to 1, kept at the same index as its markup.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        /// <summary>
        /// Fill as a key string such as UI.BrushesDefault, not as a Brush object.
        /// </summary>
        private List<string> m_pathFill = new List<string>();

        public EvvaRel()
        {
            // ToString with the invariant culture writes decimals with a dot, so 10.8 stays 10.8
            // under a culture that uses a comma. Default0 is a transparent rectangle over the
            // whole 32 by 32 square.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            m_pathData.Add(Geometry.Parse("M10.8,18L9.2,16.8 17,6.8 21,11.8 25,7.1 26.5,8.4 21,15 17,10 10.8,18z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            m_pathData.Add(Geometry.Parse("M11,26L9.4,24.8 16.8,15 20.8,20 24.8,15.3 26.3,16.6 20.8,23.2 16.8,18.2 11,26z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            m_pathData.Add(Geometry.Parse("M25.2,26L8,26 6,26 6,24 6,6 8,6 8,24 26,24 26,25.2 25.2,26z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            // Orange right triangle in the bottom-right corner: from 32,32 it runs 10 units left
            // to 22,32, then up to 32,22.
            m_pathData.Add(Geometry.Parse("M32,32L22,32 32,22 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default4");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            m_pathData.Add(Geometry.Parse("M52.6,16.8L51.3,15.3 58,9.7 62.6,13.2 61.4,14.8 58,12.3 52.6,16.8z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            // Compact counterpart of the orange corner: legs of 10 units from 64,24, now inside a
            // 16 unit square.
            m_pathData.Add(Geometry.Parse("M64,24L54,24 64,14 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact3");
            m_pathData.Add(Geometry.Parse("M51,23L49,23 49,21 49,9 51,9 51,21 51.6,21 57.9,15.7 58.7,16.3 52.5,22.5 52.2,23 51,23z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact4");

            // All four lists must have the same count here; each of the ten blocks above adds
            // exactly one entry to each list.
            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
