/*
 * Defines a stop-variant icon in the same two-set pattern: a 32-unit Default set and a 16-unit
 * Compact set offset to x 48..64, y 8..24, each headed by a fully transparent frame. Every path
 * becomes one entry in each of four parallel per-instance lists (markup, opacity, brush name, path
 * name). The constructor ends by handing all four lists to the inherited AddPathsToCanvas. In each
 * set the square uses the red brush name and the other shapes use the default one.
 */
using System.Collections.Generic;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Represents the ambient light stop icon
    /// </summary>
    public class AmbientLightStop : IconPresenter
    {
        /// <summary>
        /// Kept index-aligned with the three lists below: each block adds exactly one entry to
        /// every list, and entry i in all four belongs to one path.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public AmbientLightStop()
        {
            // Geometry.Parse rejects bad markup at construction, and ToString with the invariant
            // culture keeps '.' decimals regardless of locale. The zero-opacity 32 by 32 rectangle
            // fixes the Default set's extent.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            // Red 8 by 8 square from (24,24) to (32,32), flush with the bottom-right corner of the
            // Default box.
            m_pathData.Add(Geometry.Parse("M24,24L32,24 32,32 24,32 24,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Default1");

            // Holds two figures in one string. The second, starting at the inner M, lies inside
            // the first, so under the markup's default even-odd fill rule it leaves a hollow
            // outline rather than a solid shape.
            m_pathData.Add(Geometry.Parse("M19.9,22.8L11.9,22.8C11.3,22.8,10.9,22.4,10.9,21.8L10.9,19.4C8.2,17.8 7.1,15.3 7.1,12.1 7.1,7.2 11.1,3.2 16,3.2 20.9,3.2 24.9,7.2 24.9,12.1 24.9,15.3 23.6,17.8 20.9,19.4L20.9,21.8C20.9,22.4,20.5,22.8,19.9,22.8z M12.9,20.8L18.9,20.8 18.9,18.8C18.9,18.4 19.1,18.1 19.5,17.9 21.9,16.7 22.9,14.8 22.9,12.1 22.9,8.3 19.8,5.2 16,5.2 12.2,5.2 9.1,8.3 9.1,12.1 9.1,14.7 10,16.7 12.4,17.9 12.7,18.1 13,18.4 13,18.8L13,20.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            m_pathData.Add(Geometry.Parse("M19.9,24.8L19.9,25.8C19.9,26.3,19.4,26.8,18.9,26.8L18.8,26.8C18.8,27 18.9,27.1 18.9,27.3 18.9,28.1 18.4,28.8 17.9,28.8L13.9,28.8C13.4,28.8 12.9,28.2 12.9,27.4 12.9,27.2 12.9,27 13,26.8L12.9,26.8C12.4,26.8,11.9,26.3,11.9,25.8L11.9,24.8C11.9,24.3,12.4,23.8,12.9,23.8L18.9,23.8C19.5,23.8,19.9,24.3,19.9,24.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            // Transparent 16 by 16 frame from (48,8) to (64,24) that opens the Compact set.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            m_pathData.Add(Geometry.Parse("M56,23L54.9,23C54.3,23 53.9,22.6 53.9,22 53.3,22 52.9,21.6 52.9,21 52.9,20.4 53.3,20 53.9,20L56,20 56,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // Compact counterpart of the red square: 6 by 6, from (58,18) to (64,24), again in the
            // box's bottom-right corner.
            m_pathData.Add(Geometry.Parse("M64,24L58,24 58,18 64,18 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Compact2");

            m_pathData.Add(Geometry.Parse("M56,19L53.5,19C53.2,19,53,18.8,53,18.5L53,17C51.5,16.1 51,14.7 51,13 51,10.3 53.4,8 56,8 58.6,8 61,10.3 61,13 61,14.2 60.8,15.2 60.1,16L59,16C59.7,15.2 60,14.1 60,13 60,10.9 58.1,9 56,9 53.9,9 52,10.9 52,13 52,14.4 52.4,15.9 53.7,16.5 53.9,16.6 54,16.8 54,17L54,18 56,18 56,19z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");


            // Called once all lists hold eight aligned entries.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
