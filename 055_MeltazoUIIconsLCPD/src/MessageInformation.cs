/*
 * Draws an information-sign icon as a single blue disc path per layout, each preceded by a
 * transparent frame. The values for each path are appended at the same index in all four parallel
 * lists. The lists are passed to the inherited AddPathsToCanvas at the end of the constructor.
 */
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// 64x64 Message Information
    /// </summary>
    public class MessageInformation : IconPresenter
    {
        /// <summary>
        /// Unique list for 64x64 Message Information  icon
        /// </summary>
        private List<string>        m_pathData = new List<string>();
        private List<double>        m_pathOpacity = new List<double>();
        private List<string>        m_pathName = new List<string>();
        private List<string>        m_pathFill = new List<string>();
        /// <summary>
        /// Constructor
        /// Instaniate the Collections and Calls AddPathsToCanvas method to add every icon to canvas.
        /// </summary>
        public MessageInformation()
        {
            //Default0
            m_pathData.Add((Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z")).ToString(CultureInfo.InvariantCulture));
            // This transparent 32x32 square spans the default area and draws nothing visible.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            //Default1
            m_pathData.Add((Geometry.Parse("M16,5C9.9,5 5,9.9 5,16 5,22.1 9.9,27 16,27 22.1,27 27,22.1 27,16 27,9.9 22.1,5 16,5z M17.5,8.5C18.3,8.5 19,9.2 19,10 19,10.8 18.3,11.5 17.5,11.5 16.7,11.5 16,10.8 16,10 16,9.1 16.7,8.5 17.5,8.5z M15.2,23.7C14.5,23.7 14,23.5 13.7,23.2 13.5,23 13.4,22.7 13.5,22.4L15.4,14.1C14.8,14.2,14,14.9,13.1,16.1L12.7,16.6 12.7,16C12.7,13.9 15.2,12.7 16.9,12.7 17.3,12.7 17.9,12.8 18.1,13.1 18.2,13.2 18.3,13.4 18.2,13.8L16.3,22.4C17.3,22.1,18.4,21.3,18.6,20.8L19,20.9C19,22.7,16.8,23.7,15.2,23.7z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The disc starts at 16,5 and curves through 5,16, 16,27 and 27,16, so it has radius
            // 11 around 16,16. Subpaths for a dot near 17.5,10 and a slanted stem are added after
            // the outline. The whole path, marks included, uses the blue key.
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Default1");

            //Compact0
            m_pathData.Add((Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z")).ToString(CultureInfo.InvariantCulture));
            // This transparent frame spans the compact area from 48,8 to 64,24.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            //Compact1
            m_pathData.Add((Geometry.Parse("M56,9C52.1,9 49,12.1 49,16 49,19.9 52.1,23 56,23 59.9,23 63,19.9 63,16 63,12.1 59.9,9 56,9z M57,16L57,19 58,21 55,21 55,16 54,14 55,14 57,14 57,16z M57,13L55,13 55,11 57,11 57,13z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The compact disc has radius 7 around 56,16. Straight-edged subpaths replace the
            // curved stem: a 2x2 dot from 55,11 to 57,13 and a stem with a small foot.
            m_pathFill.Add("UI.BrushesBlue");
            m_pathName.Add("Compact1");

            //Compose
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
