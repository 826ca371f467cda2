namespace Meltazo.UI.Icons.LCPD
{
    using System.Collections.Generic;
    using System.Windows.Media;
    using System.Windows.Shapes;
    using System.Globalization;

    /// <summary>
    /// Crosshair icon with two shaded quarters laid under the outline.
    /// </summary>
    public class DatumCrossHair : IconPresenter
    {
        #region Member data

        // Data for the icon
        List<string> m_pathData = new List<string>();
        /// <summary>
        /// Same layout as the other icons: four parallel lists, one entry per path.
        /// </summary>
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();

        #endregion

        /// <summary>
        /// Constructor for the cross hair icon
        /// </summary>
        public DatumCrossHair()
        {
            #region Base structure paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            // An invisible frame, so the drawn shapes do not set the icon's bounds.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");

            #endregion

            #region Default position paths

            // Path for the shaded quarters of the crosshair
            m_pathData.Add(Geometry.Parse("M23.5,16.1L15.8,16.1 15.8,8.4C23.1,8.7,23.5,16.1,23.5,16.1z M15.9,23.7L15.9,16 8.1,16C8.4,23.3,15.9,23.7,15.9,23.7z").ToString(CultureInfo.InvariantCulture));
            // 0.4 opacity lets the two quarters read as a lighter shade of the same brush.
            m_pathOpacity.Add(0.4);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Crosshair full path
            m_pathData.Add(Geometry.Parse("M26.8,15.1L24.3,15.1C23.8,11.2,20.8,8.1,16.9,7.7L16.9,5.2C16.9,4.6 16.5,4.2 15.9,4.2 15.3,4.2 14.9,4.6 14.9,5.2L14.9,7.7C11,8.2,7.9,11.2,7.5,15.1L5,15.1C4.4,15.1 4,15.5 4,16.1 4,16.7 4.4,17.1 5,17.1L7.5,17.1C8,21,11,24.1,14.9,24.5L14.9,27C14.9,27.6 15.3,28 15.9,28 16.5,28 16.9,27.6 16.9,27L16.9,24.5C20.8,24,23.9,21,24.3,17.1L26.8,17.1C27.4,17.1 27.8,16.7 27.8,16.1 27.8,15.6 27.3,15.1 26.8,15.1z M22.3,15.1L16.9,15.1 16.9,9.7C19.7,10.1,21.9,12.3,22.3,15.1z M14.9,9.7L14.9,15.1 9.5,15.1C9.9,12.3,12.1,10.1,14.9,9.7z M9.5,17.1L14.9,17.1 14.9,22.5C12.1,22.1,9.9,19.9,9.5,17.1z M16.9,22.5L16.9,17.1 22.3,17.1C21.9,19.9,19.7,22.1,16.9,22.5z").ToString(CultureInfo.InvariantCulture));
            // The shaded quarters are added before this path, which places them under the outline.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            #endregion

            #region Compact position paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            // The compact frame occupies x 48 to 64, which keeps it apart from the default drawing
            // in the 0 to 32 range.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Shaded quarters path
            m_pathData.Add(Geometry.Parse("M55.5,20.3L55.5,16.5 51.7,16.5C51.8,20.1,55.5,20.3,55.5,20.3z M56.6,11.9L56.6,15.4 60.2,15.4C60.1,12.1,56.6,11.9,56.6,11.9z").ToString(CultureInfo.InvariantCulture));
            // These compact quarters sit top-right and bottom-left, as in the default drawing,
            // using the same 0.4 shading.
            m_pathOpacity.Add(0.4);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // Crosshair path
            m_pathData.Add(Geometry.Parse("M63,15L61.5,15C61.1,12.7,59.3,10.9,57,10.5L57,9 55.2,9 55.2,10.4C52.8,10.8,50.9,12.6,50.5,15L49,15 49,17 50.5,17C50.9,19.4,52.8,21.2,55.2,21.6L55.2,23 57,23 57,21.5C59.3,21.1,61.1,19.3,61.5,17L63,17 63,15z M60,15L57,15 57,12C58.5,12.4,59.6,13.5,60,15z M55.2,12L55.2,15 52,15C52.4,13.5,53.6,12.3,55.2,12z M52,17L55.2,17 55.2,20C53.6,19.7,52.4,18.5,52,17z M57,20L57,17 60,17C59.6,18.5,58.5,19.6,57,20z").ToString(CultureInfo.InvariantCulture));
            // Compact outline with square line ends, unlike the rounded ends of the default
            // outline.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            #endregion

            // run throught the lists and add all the paths to the canvas
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
