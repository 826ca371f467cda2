/*
 * Draws a right-triangle ruler icon, with one visible path in each layout and a transparent frame
 * ahead of each. Each entry goes into all four parallel lists at the same index. The lists are
 * then passed to the inherited AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// 64x64 Measurements
    /// </summary>
    public class Measurements : IconPresenter
    {
        /// <summary>
        /// Unique list for 64x64 Measurements  icon
        /// </summary>
        private List<string>        m_pathData = new List<string>();
        private List<double>        m_pathOpacity = new List<double>();
        private List<string>        m_pathName = new List<string>();
        private List<string>        m_pathFill = new List<string>();
        /// <summary>
        /// Constructor
        /// Instaniate the Collections and Calls AddPathsToCanvas method to add every icon to canvas.
        /// </summary>
        public Measurements()
        {
            //Default0
            m_pathData.Add((Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z")).ToString(CultureInfo.InvariantCulture));
            // This transparent 32x32 square spans the default area and adds no visible ink.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            //Default1
            m_pathData.Add((Geometry.Parse("M5,27L10,27 10,25 11,25 11,27 14,27 14,25 15,25 15,27 18,27 18,25 19,25 19,27 22,27 22,25 23,25 23,27 27,27 27,5 5,27z M23,23L14.7,23 23,14.7 23,23z")).ToString(CultureInfo.InvariantCulture));
            // The triangle runs from 5,27 to 27,5 with its right angle at 27,27. Notches 1 wide
            // cut into its bottom edge from y 25 to 27 at x 10, 14, 18 and 22, and an inner
            // triangle subpath with corners 14.7,23, 23,23 and 23,14.7 forms the cutout.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            //Compact0
            m_pathData.Add((Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            //Compact1
            m_pathData.Add((Geometry.Parse("M49,23L63,23 63,9 49,23z M60,20L56.2,20 60,16.2 60,20z")).ToString(CultureInfo.InvariantCulture));
            // The compact triangle, 49,23 to 63,9, has no notches. Its inner cutout runs from
            // 56.2,20 to 60,16.2.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            //Compose
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
