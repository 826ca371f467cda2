namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Full-size and compact drawings of a small right-pointing arrow filled with UI.BrushesOrange
    /// rather than the default brush. The four lists are parallel, one entry per path.
    /// </summary>
    public class ArrowLittle : IconPresenter
    {
        /// <summary>
        /// Holds a list of the path data
        /// </summary>
        private System.Collections.Generic.List<string> m_pathData = new System.Collections.Generic.List<string>();
        /// <summary>
        /// Holds a list of the path opacity
        /// </summary>
        private System.Collections.Generic.List<double> m_pathOpacity = new System.Collections.Generic.List<double>();
        /// <summary>
        /// Holds a list of the path name
        /// </summary>
        private System.Collections.Generic.List<string> m_pathName = new System.Collections.Generic.List<string>();
        /// <summary>
        /// Holds a list of the path fill colours
        /// </summary>
        private System.Collections.Generic.List<string> m_pathFill= new System.Collections.Generic.List<string>();
 
 
        /// <summary>
        /// The arrow shape matches in both drawings, moved 40 units right in the compact one (23
        /// becomes 63, 9 becomes 49). Because the compact area is only 16 wide, that arrow stands
        /// at its right edge. Some points differ a little, 55.5 against 55.6 moved over, and 58.4
        /// beside 58.3.
        /// </summary>
        public ArrowLittle()
		{
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(0.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Default0");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M23,16L19,20 15.6,20 18.4,17 9,17 9,15 18.4,15 15.6,12 19,12 23,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(1.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesOrange");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Default1");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(0.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Compact0");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M63,16L59,20 55.5,20 58.3,17 49,17 49,15 58.4,15 55.5,12 59,12 63,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(1.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesOrange");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Compact1");
			/// Loads the lists into the visual elements
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
			
		}
 
    }
}
