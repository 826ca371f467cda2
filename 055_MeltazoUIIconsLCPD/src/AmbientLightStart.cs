/*
 * Builds one icon as two sets of vector paths and passes them to the inherited AddPathsToCanvas.
 * The "Default" set is drawn in a 32-unit box at the origin. The "Compact" set is drawn in a
 * 16-unit box from (48,8) to (64,24). The constructor fills four parallel per-instance lists in
 * lockstep, adding one entry per path to each: normalized path markup, opacity, a fill brush name
 * and a path name. All of this happens once, when the object is constructed.
 */
using System.Collections.Generic;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Represents the ambient light start icon
    /// </summary>
    public class AmbientLightStart : IconPresenter
    {
        /// <summary>
        /// Index i of this list and of the three lists below describes the same path. This holds
        /// only because every block below adds exactly one entry to each list, so adding to one
        /// list alone shifts every later pairing.
        /// </summary>
        private List<string> m_pathData = new List<string>();
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public AmbientLightStart()
        {
            // Parsing first makes a malformed markup string fail here, in the constructor.
            // Re-serializing with the invariant culture writes '.' as the decimal point whatever
            // the thread culture. This fully transparent rectangle spans 0 to 32 on both axes, so
            // the Default set's bounds cover the whole box.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            m_pathData.Add(Geometry.Parse("M20,25L20,26C20,26.5,19.5,27,19,27L18.9,27C18.9,27.2 19,27.3 19,27.5 19,28.3 18.5,29 18,29L14,29C13.5,29 13,28.4 13,27.6 13,27.4 13,27.2 13.1,27L13,27C12.5,27,12,26.5,12,26L12,25C12,24.5,12.5,24,13,24L19,24C19.5,24,20,24.5,20,25z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            m_pathData.Add(Geometry.Parse("M32,26L23,32 23,20 32,26z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            // Fill is given as a brush name string rather than a Brush object. This is the set's
            // only green shape, the triangle (32,26), (23,32), (23,20) at the right edge.
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Default2");

            m_pathData.Add(Geometry.Parse("M21,22C21,22.6,20.6,23,20,23L12,23C11.4,23,11,22.6,11,22L11,19.6C8.3,18 7.2,15.5 7.2,12.3 7.2,7.4 11.2,3.4 16.1,3.4 21,3.4 25,7.4 25,12.3 25,14.5 24.4,16.3 23.2,17.7L21.5,16.6C22.5,15.5 23,14 23,12.3 23,8.5 19.9,5.4 16.1,5.4 12.3,5.4 9.2,8.5 9.2,12.3 9.2,14.9 10.1,16.9 12.5,18.1 12.8,18.3 13.1,18.6 13.1,19L13.1,21 19.1,21 19.1,19C19.1,18.6 19.3,18.3 19.7,18.1 20.3,17.8 20.7,17.5 21.1,17.1L21.1,19.5 21.1,20 21.1,22z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            // The Compact set starts here. Its transparent frame runs from x 48 to 64 and y 8 to
            // 24, a 16 by 16 box, and does for this set what Default0 does for the 32 by 32 one.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Compact counterpart of the green triangle: (64,20), (58,24), (58,16), again touching
            // the box's right edge.
            m_pathData.Add(Geometry.Parse("M64,20L58,24 58,16 64,20z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesGreen");
            m_pathName.Add("Compact1");

            m_pathData.Add(Geometry.Parse("M56,23L55,23C54.4,23 54,22.6 54,22 53.4,22 53,21.6 53,21 53,20.4 53.4,20 54,20L56,20 56,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            m_pathData.Add(Geometry.Parse("M56,19L53.5,19C53.2,19,53,18.8,53,18.5L53,17C51.5,16.1 51,14.7 51,13 51,10.3 53.4,8 56,8 58.6,8 61,10.3 61,13 61,13.9 60.9,14.6 60.6,15.3L59.8,14.8C60,14.2 60.1,13.6 60.1,13 60.1,10.9 58.2,9 56.1,9 54,9 52.1,10.9 52.1,13 52.1,14.4 52.5,15.9 53.8,16.5 54,16.6 54.1,16.8 54.1,17L54.1,18 56.1,18 56.1,19z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1.000000);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");


            // Runs only after all four lists hold their eight entries, so the inherited method
            // receives complete, index-aligned sets.
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
