/*
 * Draws an icon of a square plate with four round markers, in a 32x32 default layout and a 16x16
 * compact layout placed at x 48 to 64, y 8 to 24. There are eighteen paths in all, nine per
 * layout. Each path adds one entry to each of the four parallel lists, so the lists stay the same
 * length and are matched by index. In each layout, a half-opacity backdrop, a plate outline, two
 * edge bars and four orange markers are stacked in list order. The constructor ends by passing the
 * four lists to the inherited AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// 64x64 Measurement 6DOF
    /// </summary>
    public class Measurement6DOF : IconPresenter
    {
        /// <summary>
        /// Unique list for 64x64 Measurement 6DOF  icon
        /// </summary>
        private List<string>        m_pathData = new List<string>();
        /// <summary>
        /// Opacities used here are 0 for the invisible frames, 0.5 for the backdrops and 1 for
        /// everything else.
        /// </summary>
        private List<double>        m_pathOpacity = new List<double>();
        /// <summary>
        /// Names are Default0 to Default8 and Compact0 to Compact8, and they follow the same order
        /// as the geometry entries.
        /// </summary>
        private List<string>        m_pathName = new List<string>();
        /// <summary>
        /// Fill keys choose between the default and orange brushes. They are strings, so a mistyped
        /// key is not caught at compile time.
        /// </summary>
        private List<string>        m_pathFill = new List<string>();
        /// <summary>
        /// Constructor
        /// Instaniate the Collections and Calls AddPathsToCanvas method to add every icon to canvas.
        /// </summary>
        public Measurement6DOF()
        {
            //Default0
            m_pathData.Add((Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z")).ToString(CultureInfo.InvariantCulture));
            // This transparent 32x32 square spans the full default area and draws nothing visible.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            //Default1
            m_pathData.Add((Geometry.Parse("M21.8,11L10.2,11C9.5,11,9,11.5,9,12.2L9,23.9C9,24.5,9.5,25.1,10.2,25.1L21.9,25.1C22.5,25.1,23.1,24.6,23.1,23.9L23.1,12.2C23,11.5,22.5,11,21.8,11z M13,23C11.9,23 11,22.1 11,21 11,19.9 11.9,19 13,19 14.1,19 15,19.9 15,21 15,22.1 14.1,23 13,23z M13,17C11.9,17 11,16.1 11,15 11,13.9 11.9,13 13,13 14.1,13 15,13.9 15,15 15,16.1 14.1,17 13,17z M19,23C17.9,23 17,22.1 17,21 17,19.9 17.9,19 19,19 20.1,19 21,19.9 21,21 21,22.1 20.1,23 19,23z M19,17C17.9,17 17,16.1 17,15 17,13.9 17.9,13 19,13 20.1,13 21,13.9 21,15 21,16.1 20.1,17 19,17z")).ToString(CultureInfo.InvariantCulture));
            // The plate is a rounded square from about 9,11 to 23,25. Its four circle subpaths
            // have exactly the same coordinates as the orange markers added after it.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            //Default2
            m_pathData.Add((Geometry.Parse("M5,5L5,27 27,27 27,5 5,5z")).ToString(CultureInfo.InvariantCulture));
            // At half opacity, the 22x22 square from 5,5 to 27,27 acts as a lighter backdrop
            // behind the plate.
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            //Default3
            m_pathData.Add((Geometry.Parse("M13,23C11.9,23 11,22.1 11,21 11,19.9 11.9,19 13,19 14.1,19 15,19.9 15,21 15,22.1 14.1,23 13,23z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The four orange markers are circles of radius 2. This one starts at 13,23 and curves
            // through 11,21, 13,19 and 15,21, so its centre is 13,21. The others are centred at
            // 13,15, 19,21 and 19,15.
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default3");
            //Default4
            m_pathData.Add((Geometry.Parse("M13,17C11.9,17 11,16.1 11,15 11,13.9 11.9,13 13,13 14.1,13 15,13.9 15,15 15,16.1 14.1,17 13,17z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // Upper-left marker, centred at 13,15, is the same circle as the lower one moved up by
            // 6.
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default4");
            //Default5
            m_pathData.Add((Geometry.Parse("M19,23C17.9,23 17,22.1 17,21 17,19.9 17.9,19 19,19 20.1,19 21,19.9 21,21 21,22.1 20.1,23 19,23z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // Lower-right marker, centred at 19,21, lies 6 to the right of the lower-left one.
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default5");
            //Default6
            m_pathData.Add((Geometry.Parse("M19,17C17.9,17 17,16.1 17,15 17,13.9 17.9,13 19,13 20.1,13 21,13.9 21,15 21,16.1 20.1,17 19,17z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // Upper-right marker, centred at 19,15, completes the 2x2 grid of markers spaced 6
            // apart.
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Default6");
            //Default7
            m_pathData.Add((Geometry.Parse("M7,27L5,27 5,5 7,5 7,27z")).ToString(CultureInfo.InvariantCulture));
            // A 2-wide bar from x 5 to 7 runs the full height of the backdrop on its left edge.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default7");
            //Default8
            m_pathData.Add((Geometry.Parse("M27,27L25,27 25,5 27,5 27,27z")).ToString(CultureInfo.InvariantCulture));
            // A matching bar from x 25 to 27 covers the right edge, mirroring Default7 about x 16.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default8");

            //Compact0
            m_pathData.Add((Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z")).ToString(CultureInfo.InvariantCulture));
            // This transparent frame from 48,8 to 64,24 spans the compact area.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            //Compact1
            m_pathData.Add((Geometry.Parse("M49,9L49,23 63,23 63,9 49,9z M55,21L53,21 53,19 55,19 55,21z M55,17L53,17 53,15 55,15 55,17z M59,21L57,21 57,19 59,19 59,21z M59,17L57,17 57,15 59,15 59,17z")).ToString(CultureInfo.InvariantCulture));
            // The half-opacity compact backdrop is a 14x14 square from 49,9 to 63,23, with four
            // 2x2 square subpaths where the markers sit.
            m_pathOpacity.Add(0.5);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            //Compact2
            m_pathData.Add((Geometry.Parse("M51,23L49,23 49,9 51,9 51,23z")).ToString(CultureInfo.InvariantCulture));
            // A left edge bar 2 wide, from x 49 to 51, spans y 9 to 23.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            //Compact3
            m_pathData.Add((Geometry.Parse("M63,23L61,23 61,9 63,9 63,23z")).ToString(CultureInfo.InvariantCulture));
            // A right edge bar from x 61 to 63 mirrors Compact2 about x 56.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");
            //Compact4
            m_pathData.Add((Geometry.Parse("M52,14L52,22 60,22 60,14 52,14z M55,21L53,21 53,19 55,19 55,21z M55,17L53,17 53,15 55,15 55,17z M59,21L57,21 57,19 59,19 59,21z M59,17L57,17 57,15 59,15 59,17z")).ToString(CultureInfo.InvariantCulture));
            // The compact plate is an 8x8 square from 52,14 to 60,22. It repeats the four 2x2
            // marker squares as subpaths, because circles would be too small at this size.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact4");
            //Compact5
            m_pathData.Add((Geometry.Parse("M55,17L53,17 53,15 55,15 55,17z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // Compact markers are 2x2 orange squares. This one runs from 53,15 to 55,17, and the
            // grid spacing is 4.
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact5");
            //Compact6
            m_pathData.Add((Geometry.Parse("M59,17L57,17 57,15 59,15 59,17z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // Upper-right compact marker, from 57,15 to 59,17.
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact6");
            //Compact7
            m_pathData.Add((Geometry.Parse("M55,21L53,21 53,19 55,19 55,21z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // Lower-left compact marker, from 53,19 to 55,21.
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact7");
            //Compact8
            m_pathData.Add((Geometry.Parse("M59,21L57,21 57,19 59,19 59,21z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // Lower-right compact marker, from 57,19 to 59,21. With it, each layout has nine
            // entries.
            m_pathFill.Add("UI.BrushesOrange");
            m_pathName.Add("Compact8");

            //Compose
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
