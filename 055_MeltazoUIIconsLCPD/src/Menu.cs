/*
 * Draws a three-bar menu icon. Each layout has one transparent frame and one path that contains
 * all three bars. Matching entries go into the four parallel lists in the same order, and the
 * constructor finishes by handing them to the inherited AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// 64x64 Menu
    /// </summary>
    public class Menu : IconPresenter
    {
        /// <summary>
        /// Unique list for 64x64 Menu  icon
        /// </summary>
        private List<string>        m_pathData = new List<string>();
        private List<double>        m_pathOpacity = new List<double>();
        private List<string>        m_pathName = new List<string>();
        private List<string>        m_pathFill = new List<string>();
        /// <summary>
        /// Constructor
        /// Instaniate the Collections and Calls AddPathsToCanvas method to add every icon to canvas.
        /// </summary>
        public Menu()
        {
            //Default0
            m_pathData.Add((Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z")).ToString(CultureInfo.InvariantCulture));
            // This transparent 32x32 square covers the default area and draws nothing visible.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            //Default1
            m_pathData.Add((Geometry.Parse("M24,12L8,12 8,10 24,10 24,12z M24,15L8,15 8,17 24,17 24,15z M24,20L8,20 8,22 24,22 24,20z")).ToString(CultureInfo.InvariantCulture));
            // Three bars, each 16 wide and 2 tall, span x 8 to 24 and start at y 10, 15 and 20, so
            // there are 3 units of space between them.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            //Compact0
            m_pathData.Add((Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z")).ToString(CultureInfo.InvariantCulture));
            // This transparent frame spans the compact area from 48,8 to 64,24.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            //Compact1
            m_pathData.Add((Geometry.Parse("M61,13L51,13 51,11 61,11 61,13z M61,15L51,15 51,17 61,17 61,15z M61,19L51,19 51,21 61,21 61,19z")).ToString(CultureInfo.InvariantCulture));
            // The compact bars are 10 wide, from x 51 to 61, start at y 11, 15 and 19, and have
            // 2-unit gaps.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            //Compose
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
