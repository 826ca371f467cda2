/*
 * Builds the same eight-path thermometer icon as the orange variant, with identical geometry, but
 * uses the red brush key for the corner marker in both layouts. The four parallel lists receive
 * one entry per path, in the same order, so index i of data, opacity, fill and name always refers
 * to one shape. Once the last compact entry is added, the constructor hands the lists to the
 * inherited AddPathsToCanvas; any later additions would come after that call.
 */
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// 64x64 Material Temperature Red
    /// </summary>
    public class MaterialTempRed : IconPresenter
    {
        /// <summary>
        /// Unique list for 64x64 Material Temperature Red  icon
        /// </summary>
        private List<string>        m_pathData = new List<string>();
        private List<double>        m_pathOpacity = new List<double>();
        private List<string>        m_pathName = new List<string>();
        /// <summary>
        /// Brush keys are kept as strings such as "UI.BrushesRed" rather than Brush objects, and
        /// index i pairs with m_pathData[i].
        /// </summary>
        private List<string>        m_pathFill = new List<string>();
        /// <summary>
        /// Constructor
        /// Instaniate the Collections and Calls AddPathsToCanvas method to add every icon to canvas.
        /// </summary>
        public MaterialTempRed()
        {
            //Default0
            m_pathData.Add((Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z")).ToString(CultureInfo.InvariantCulture));
            // This full 32x32 square is transparent; it only spans the default area and adds
            // nothing visible.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            // Names combine a Default or Compact prefix with a zero-based counter inside each
            // layout. The names list is the first argument to AddPathsToCanvas.
            m_pathName.Add("Default0");
            //Default1
            m_pathData.Add((Geometry.Parse("M23,12L18,12 18,11 24,11 24,21 23,21 23,12z M21,27L9,27 9,12 14,12 14,11 8,11 8,28 21,28 21,27z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            //Default2
            m_pathData.Add((Geometry.Parse("M23,23L32,23 32,32 23,32 23,23z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The red key goes to the 9x9 corner square from 23,23 to 32,32. This key is the only
            // thing that sets this class apart from the orange variant.
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Default2");
            //Default3
            m_pathData.Add((Geometry.Parse("M21,21L21.4,21C21.4,20.8 21.5,20.5 21.5,20.3 21.5,18.4 20.1,16.7 19.1,15.8L19.1,6.9C19.1,5.2 17.6,3.7 16.1,3.7 14.6,3.7 13.1,5.1 13.1,6.9L13.1,15.7C12.1,16.7 10.7,18.4 10.7,20.2 10.7,23.1 13.2,25.5 16.1,25.5 18.3,25.5 20.3,24.2 21.1,22.2L21.1,21z M16,23.6C14.2,23.6 12.7,22.1 12.7,20.3 12.7,19 13.4,17.8 14.6,17.3L15,17 15,6.9C15,6.2 15.7,5.7 16,5.7 16.3,5.7 17,6.2 17,6.9L17,17 17.5,17.3C18.7,17.8 19.3,19 19.3,20.3 19.3,22.1 17.8,23.6 16,23.6z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // This is the thermometer body with an inner outline subpath. It stays on the default
            // key so only the corner square carries colour.
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");

            //Compact0
            m_pathData.Add((Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z")).ToString(CultureInfo.InvariantCulture));
            // A transparent 16x16 frame from 48,8 to 64,24 spans the compact area.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            //Compact1
            m_pathData.Add((Geometry.Parse("M60,20L64,20 64,24 60,24 60,20z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            // The red corner in the compact layout is a 4x4 square at 60,20 to 64,24, the 9x9
            // default square scaled down.
            m_pathFill.Add("UI.BrushesRed");
            m_pathName.Add("Compact1");
            //Compact2
            m_pathData.Add((Geometry.Parse("M59,16L58,16 58,15 60,15 60,17 59,17 59,16z M57,22L53,22 53,16 54,16 54,15 52,15 52,23 57,23 57,22z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            //Compact3
            m_pathData.Add((Geometry.Parse("M57,17.3L57,17 57,10C57,9.5 56.5,9 56,9 55.5,9 55,9.5 55,10L55,17.3C54.4,17.6 54,18.3 54,19 54,20.1 54.9,21 56,21 56.4,21 56.7,20.9 57,20.7L57,17.3z")).ToString(CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            // Compact3 is the last entry; all four lists now hold eight items each, which is the
            // count AddPathsToCanvas receives.
            m_pathName.Add("Compact3");
            //Compose
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
