namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Full-size and compact drawings of a left-pointing arrow. Entry i of each of the four lists
    /// describes the same path, so the lists must stay the same length and in step.
    /// </summary>
    public class ArrowLeft : IconPresenter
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
        /// Each drawing starts with a square of opacity 0, 32 by 32 for the full size and 16 by 16
        /// at x 48 to 64 for the compact one. The squares fix the bounds of each drawing without
        /// being seen. The invariant culture keeps the decimal point in values such as 11.8 on any
        /// locale.
        /// </summary>
        public ArrowLeft()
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
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M11.8,16L22,9.6 22,22.4 11.8,16 M8,16L24,26 24,6 8,16 8,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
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
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M54.5,16L60,13.2 60,18.7 54.5,16 M50,16L62,22 62,10 50,16 50,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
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
