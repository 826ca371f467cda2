using System.Collections.Generic;
using System.Windows.Media;
using System.Globalization;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Bin icon, each size drawn as a body path plus a lid path.
    /// </summary>
    public class Delete : IconPresenter
    {
        #region Member data

        // Data for the icon
        List<string> m_pathData = new List<string>();
        /// <summary>
        /// Every path needs an entry in each of the four lists, added in the same order.
        /// </summary>
        List<double> m_pathOpacity = new List<double>();
        List<string> m_pathName = new List<string>();
        List<string> m_pathFill = new List<string>();
        #endregion

        /// <summary>
        /// Constructor for the delete icon
        /// </summary>
        public Delete()
        {
            #region Base structure paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(CultureInfo.InvariantCulture));
            // Invisible frame that holds the default drawing to the full 32 by 32 area.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            #endregion

            #region Default paths

            // Path for the bin outline
            m_pathData.Add(Geometry.Parse("M10,10L10,11.9C10,12.5,10.5,13,11.1,13L11,13 11,22.3C11,23.8,12.2,25,13.7,25L19.7,25C21,25,22,23.9,22,22.7L22,13 21.9,13C22.5,13,23,12.5,23,11.9L23,10 10,10z M14,22L13,22 13,13 14,13 14,22z M17,22L16,22 16,13 17,13 17,22z M20,22L19,22 19,13 20,13 20,22z").ToString(CultureInfo.InvariantCulture));
            // The three slots cut out of the body show up as holes in the fill.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");

            // Path for the bin lid
            m_pathData.Add(Geometry.Parse("M20,8L20,7.1C20,6.5,19.5,6,18.9,6L14,6C13.5,6,13,6.5,13,7.1L13,8 9,8 9,9 24,9 24,8 20,8z M14,8L14,7 19,7 19,8 14,8z").ToString(CultureInfo.InvariantCulture));
            // The lid has its own path, so it can take its own fill or opacity.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            #endregion

            #region Compact paths

            // Transparent structure to define the canvas. This should only need to be drawn on the default icon.
            m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(CultureInfo.InvariantCulture));
            // The compact frame's 16 by 16 bounds start at x 48.
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");

            // Path for the bin outline
            m_pathData.Add(Geometry.Parse("M51,13L51,14.9C51,15.5,51.5,16,52.1,16L52,16 52,21.3C52,22.8,53.2,24,54.7,24L57.7,24C59,24,60,22.9,60,21.7L60,16 59.9,16C60.5,16,61,15.5,61,14.9L61,13 51,13z M55,21L54,21 54,16 55,16 55,21z M58,21L57,21 57,16 58,16 58,21z").ToString(CultureInfo.InvariantCulture));
            // The compact body has two slots where the default one has three.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");

            // Path for the bin lid
            m_pathData.Add(Geometry.Parse("M59,11L59,10.1C59,9.5,58.5,9,57.9,9L54,9C53.5,9,53,9.5,53,10.1L53,11 50,11 50,12 62,12 62,11 59,11z M54,11L54,10 58,10 58,11 54,11z").ToString(CultureInfo.InvariantCulture));
            // Compact lid, sitting just above the body at y 13.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");

            #endregion

            // run throught the lists and add all the paths to the canvas
            AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
        }
    }
}
