/*
 * Builds the reset icon from four index-aligned lists that are handed to AddPathsToCanvas once
 * complete. Besides full-strength parts, it uses opacity 0.1 for faint tints and 0.8 for one
 * outline, so the same fill key gives lighter shades. Default parts sit in the 0 to 32 square and
 * Compact parts in the square from 48,8 to 64,24.
 */
namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic; 
    using System.Windows.Media; 
    using System.Globalization;

    /// <summary>
    /// Dynamically build the Action.Reset icon on demand only.
    /// </summary>
    public class Reset : IconPresenter
    {
        /// <summary>
        /// Markup after a Geometry.Parse round trip with the invariant culture; a malformed string
        /// throws during construction.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        public Reset()
        {
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            // Fills exactly the 6 to 16 square that forms the hole in Default5, at 0.1 opacity,
            // giving the frame's interior a faint tint.
            m_pathData.Add(Geometry.Parse("M16,25L6,25 6,15 16,15 16,25z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            m_pathData.Add(Geometry.Parse("M14,7C12.4,7,10.9,7.8,10,9L12,11 7,11 7,6 8.6,7.6C9.9,6,11.8,5,14,5L14,7z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default2");
            // Outline at 0.8 opacity. Its outer corners are 19.1,6, 29,15.9 and 20,24.9, and its
            // inner edge runs through 19.1,8.8, 26.2,15.9 and 20,22.1.
            m_pathData.Add(Geometry.Parse("M14.1,11L19.1,6 29,15.9 20,24.9 20,22.1 26.2,15.9 19.1,8.8 16.9,11 14.1,11z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.8);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            // Tint for the inside of Default3: it reuses the inner corners 19.1,8.8, 26.2,15.9 and
            // 20,22.1 at 0.1 opacity.
            m_pathData.Add(Geometry.Parse("M16.9,11L19.1,8.8 26.2,15.9 20,22.1 20,11 16.9,11z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default4");
            // Two subfigures. Path markup defaults to the EvenOdd fill rule, so the inner 6 to 16
            // square is cut out of the outer 4 to 18 square, leaving a frame 2 units wide.
            m_pathData.Add(Geometry.Parse("M18,27L4,27 4,13 18,13 18,27z M6,25L16,25 16,15 6,15 6,25z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default5");
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            m_pathData.Add(Geometry.Parse("M57,9.2L64,16.2 56.2,24 48.4,16.2 48.6,16 51.4,16 51.2,16.2 56.1,21.1 61,16.2 56.9,12 57,12 57,9.2z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            // Plays the part of Default4 at the compact size: a 0.1 tint inside the outline drawn
            // by Compact1.
            m_pathData.Add(Geometry.Parse("M56.9,12L61.1,16.2 56.2,21.1 51.3,16.2 51.5,16 57.8,16 54.6,12.8 55.4,12 56.9,12z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            // Default2 shifted by +41 in x and +3 in y, so 14,7 becomes 55,10 and 7,11 becomes
            // 48,14. It keeps full size rather than being scaled down.
            m_pathData.Add(Geometry.Parse("M55,10C53.4,10,51.9,10.8,51,12L53,14 48,14 48,9 49.6,10.6C50.9,9,52.8,8,55,8L55,10z").ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact3");

            this.AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
