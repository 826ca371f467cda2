/*
 * Builds an icon with a circular badge in the same way as Machine: each block appends one markup
 * string, opacity, fill key and name to four parallel lists, and the filled lists go to
 * AddPathsToCanvas once, at the end. Default paths lie in the 0–32 square and Compact paths in x
 * 48–64, y 8–24. Each badge sits in the lower-right corner of its area, and the outline shapes
 * curve back so they stop short of it.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Icon to be to use for Machine Information, list of possible locations
    /// </summary>
    public class MachineInformation : IconPresenter
    {        
        // Holders required for paths
        private List<string> m_pathData = new List<string>();
        /// <summary>
        /// Index i in this list and in m_pathData, m_pathName and m_pathFill belongs to one path,
        /// so the four lists must grow together, one Add each per block.
        /// </summary>
        private List<double> m_pathOpacity = new List<double>();
        private List<string> m_pathName = new List<string>();
        private List<string> m_pathFill = new List<string>();
        /// <summary>
        /// Constructor for this presenter
        /// Builds the icon at runtime from paths and stores them in lists of same size
        /// The lists can then be fed in to the IconPresenter AddPathsToCanvas method
        /// </summary>
        public MachineInformation()
        {
            // Path Background 
            m_pathData.Add(Geometry.Parse(@"M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default0");
            
            // Same markup and 0.7 opacity as Machine's Default1, so both icons share this lighter
            // shape.
            m_pathData.Add(Geometry.Parse(@"M14,8L14,6.8C14,5.4,15.1,4,16.4,4L18.2,4C19.5,4,21,5.4,21,6.8L21,10 19.1,10 19.1,6.7C19.1,6,18.3,6,18.3,6L16.4,6C16.4,6,15.6,6.2,15.5,7.1L15.5,8 14,8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.7);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default1");
            
            m_pathData.Add(Geometry.Parse(@"M14,17L13,17 13,8 13.9,8 15.4,8 15.4,8 16,8 16,17 15,17 15,18 14,18 14,17z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default2");
            
            // Circle of radius 6 centred on (26,26), touching the corner (32,32). Under the
            // even-odd fill rule that parsed markup uses by default, the two inner rectangles at x
            // 25–27 (y 22–24 and 25–30) are cut out as holes.
            m_pathData.Add(Geometry.Parse(@"M26,20C22.7,20 20,22.7 20,26 20,29.3 22.7,32 26,32 29.3,32 32,29.3 32,26 32,22.7 29.3,20 26,20z M27,30L25,30 25,25 27,25 27,30z M27,24L25,24 25,22 27,22 27,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default3");
            
            // Version of Machine's Default2 outline whose edges curve away near (26,18) and
            // (18,26). Those points are 8 units from the badge centre (26,26), which leaves a gap
            // of about 2 beyond the badge's radius of 6.
            m_pathData.Add(Geometry.Parse(@"M18,13.9L18,10.4C18,10.3,17.8,10,18,10L25.8,10C25.9,10,26.1,10.2,26.1,10.4L26.1,18C24.6,18,23.3,18.4,22.1,19.1L22.1,14.4C22.1,14.3,22,14,21.8,14L18,14C17.8,14,18,14,18,13.9z M18,26C18,23.6,19.1,21.5,20.7,20L10.3,20C10.2,20,10,20,10,19.9L10,14.4C10,14.3,10.1,14,10.3,14L11.5,14C11.6,14,12.1,14,12.1,13.9L12.1,10.4C12.1,10.3,11.7,10,11.5,10L6.3,10C6.1,10,6,10.2,6,10.4L6,23.9C6,24,6.1,24,6.3,24L8.9,24C9,24,9,24.2,9,24.4L9,26.7C9,26.9,9.3,27,9.4,27L18,27C18,26.7,18,26.3,18,26z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Default4");

            // Path Background for compact icon (needed for Custom Controls toolbox)
            m_pathData.Add(Geometry.Parse(@"M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact0");
            
            m_pathData.Add(Geometry.Parse(@"M59.5,13.1L58.5,13C58.7,11.7 58.4,10.8 57.7,10.3 57.2,10 56.6,10 56.2,10.3 55.7,10.6 55.5,11.3 55.6,12L54.6,12.1C54.5,10.9 54.9,9.9 55.7,9.4 56.5,8.9 57.5,8.9 58.3,9.4 59.3,10.1 59.7,11.4 59.5,13.1z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(0.6);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact1");
            
            // Path i
            m_pathData.Add(Geometry.Parse(@"M59.5,15C57,15 55,17 55,19.5 55,22 57,24 59.5,24 62,24 64,22 64,19.5 64,17 62,15 59.5,15z M60,23L59,23 59,19 60,19 60,23z M59.5,18C58.9,18 58.5,17.6 58.5,17 58.5,16.4 58.9,16 59.5,16 60.1,16 60.5,16.4 60.5,17 60.5,17.6 60.1,18 59.5,18z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            // Badge circle of radius 4.5 centred on (59.5,19.5), reaching x 64 and y 24, the
            // compact area's right and bottom edges; its inner rectangle and small circle become
            // holes under the even-odd fill rule.
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact2");
            
            m_pathData.Add(Geometry.Parse(@"M54,16.1L54,11 56,11 56,14C55.2,14.5,54.5,15.2,54,16.1z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact3");
            
            // The compact outline is cut short around the badge: the curve from (53,19) to (54,23)
            // and the arc from (57,13.5) bend around it, where Machine's Compact1 closes a full
            // rectangle.
            m_pathData.Add(Geometry.Parse(@"M52,23L52,21 50,21 50,12 53,12 53,14 52,14 52,19 53,19C53,19.2 53,19.3 53,19.5 53,20.8 53.4,22 54,23L52,23z M59.5,13C60.4,13,61.2,13.2,62,13.5L62,12 57,12 57,13.5C57.8,13.2,58.6,13,59.5,13z").ToString(System.Globalization.CultureInfo.InvariantCulture));
            m_pathOpacity.Add(1);
            m_pathFill.Add("UI.BrushesDefault");
            m_pathName.Add("Compact4");


            // Use the lists to add paths onto the canvas
            AddPathsToCanvas(m_pathName, m_pathData,m_pathFill,m_pathOpacity);
        }
    }
}
