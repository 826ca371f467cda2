/*
 * Draws a red minus sign as one horizontal bar in each layout, each after a transparent frame.
 * Entries go into the four parallel lists in step, and the constructor passes the lists to the
 * inherited AddPathsToCanvas.
 */
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// 64x64 Minus
    /// </summary>
    public class Minus : IconPresenter
    {
        /// <summary>
        /// Unique list for 64x64 Minus  icon
        /// </summary>
        private List<string>        m_pathData = new List<string>();
        private List<double>        m_pathOpacity = new List<double>();
        private List<string>        m_pathName = new List<string>();
        private List<string>        m_pathFill = new List<string>();
        /// <summary>
        /// Constructor
        /// Instaniate the Collections and Calls AddPathsToCanvas method to add every icon to canvas.
        /// </summary>
        public Minus()
        {
            //Default0
            m_pathData.Add((Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z")).ToString(CultureInfo.InvariantCulture));
            // This transparent 32x32 square spans the default area and draws nothing visible.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            //Default1
            m_pathData.Add((Geometry.Parse("M24,18L8,18 8,14 24,14 24,18z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The default bar is 16x4, from 8,14 to 24,18, so it is centred on 16,16 in the 32x32
            // area.
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Default1");

            //Compact0
            m_pathData.Add((Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z")).ToString(CultureInfo.InvariantCulture));
            // This transparent frame spans the compact area from 48,8 to 64,24.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            //Compact1
            m_pathData.Add((Geometry.Parse("M61,17L51,17 51,15 61,15 61,17z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The compact bar is 10x2, from 51,15 to 61,17, centred on 56,16, the middle of the
            // compact frame.
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Compact1");

            //Compose
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
