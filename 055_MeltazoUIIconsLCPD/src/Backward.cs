namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Full-size and compact drawings of a backward arrow: a bar with a left-pointing head. The
    /// four lists are parallel, so every path adds one entry to each.
    /// </summary>
    public class Backward : IconPresenter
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
        /// The full-size arrow spans x 4 to 27.8 inside the 32 by 32 transparent bounds. The
        /// compact arrow spans x 49 to 63 inside the 16 by 16 bounds at x 48 to 64. The invariant
        /// culture keeps decimals such as 12.8 locale-independent.
        /// </summary>
        public Backward()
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
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M12.8,13L27.8,13 27.8,19 12.8,19 12.8,24 4,15.6 12.8,8 12.8,13z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(1.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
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
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M55,14L63,14 63,18 55,18 55,21 49,16 55,11 55,14z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(1.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Compact1");
			/// Loads the lists into the visual elements
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
			
		}
 
    }
}
