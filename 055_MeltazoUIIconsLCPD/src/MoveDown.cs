/*
 * Draws a move-down icon: a blue downward arrow next to a stack of list rows. The default layout
 * has three paths and the compact layout has four. Each path appends one value to each of the four
 * parallel lists, which keeps them index-aligned. The constructor then passes them to the
 * inherited AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// 64x64 Move Down
    /// </summary>
    public class MoveDown : IconPresenter
    {
        /// <summary>
        /// Unique list for 64x64 Move Down  icon
        /// </summary>
        private List<string>        m_pathData = new List<string>();
        private List<double>        m_pathOpacity = new List<double>();
        private List<string>        m_pathName = new List<string>();
        private List<string>        m_pathFill = new List<string>();
        /// <summary>
        /// Constructor
        /// Instaniate the Collections and Calls AddPathsToCanvas method to add every icon to canvas.
        /// </summary>
        public MoveDown()
        {
            //Default0
            m_pathData.Add((Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z")).ToString(CultureInfo.InvariantCulture));
            // This transparent 32x32 square covers the default area and adds no visible ink.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            //Default1
            m_pathData.Add((Geometry.Parse("M14,16.1L10,22 6,16.1 9,16.1 9,6 11,6 11,16.1 14,16.1z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The arrow's shaft is 2 wide, from x 9 to 11, and runs from y 6 to 16.1. There its
            // head widens to x 6 to 14 and narrows to the tip at 10,22.
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default1");
            //Default2
            m_pathData.Add((Geometry.Parse("M11,26L9,26 9,24 11,24 11,26z M26,24L16,24 16,26 26,26 26,24z M26,18L16,18 16,20 26,20 26,18z M26,12L16,12 16,14 26,14 26,12z M26,6L16,6 16,8 26,8 26,6z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // A 2x2 square from 9,24 to 11,26 sits under the arrow tip. Four rows 10 wide, from x
            // 16 to 26, start at y 6, 12, 18 and 24.
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");

            //Compact0
            m_pathData.Add((Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z")).ToString(CultureInfo.InvariantCulture));
            // This transparent frame spans the compact area from 48,8 to 64,24.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            //Compact1
            m_pathData.Add((Geometry.Parse("M63,9L57,9 57,11 63,11 63,9z M63,13L57,13 57,15 63,15 63,13z M63,17L57,17 57,19 63,19 63,17z M63,21L57,21 57,23 63,23 63,21z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The compact rows are four bars 6 wide, from x 57 to 63, starting at y 9, 13, 17 and
            // 21 with a spacing of 4.
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            //Compact2
            m_pathData.Add((Geometry.Parse("M56,16L53,20 50,16 52,16 52,9 54,9 54,16 56,16z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The compact arrow's shaft runs from x 52 to 54 between y 9 and 16. Its head spans x
            // 50 to 56 and ends in a tip at 53,20.
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact2");
            //Compact3
            m_pathData.Add((Geometry.Parse("M54,23L52,23 52,21 54,21 54,23z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // Below the compact tip sits a 2x2 square from 52,21 to 54,23, drawn with the default
            // key.
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");

            //Compose
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
