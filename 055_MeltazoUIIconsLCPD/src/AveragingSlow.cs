namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Drawings for slow averaging: half-opacity axes, a base tick, and a curve that rises
    /// gradually to the right edge at x 28 (x 64 in the compact drawing), unlike the fast icon's
    /// curve that stops at x 18. The four lists are parallel.
    /// </summary>
    public class AveragingSlow : IconPresenter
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
        /// The path order and names follow the other averaging icons: transparent bounds first,
        /// then axes, tick and curve, named Default0 to Default3 and Compact0 to Compact3. Entries
        /// must be added to all four lists together, or path i would take another path's colour,
        /// opacity or name.
        /// </summary>
        public AveragingSlow()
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
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M28,8L10,8 10,26 8,26 8,8 8,6 10,6 28,6 28,8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(0.500000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Default1");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M10,26L5,26 5,24 10,24 10,26z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(1.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Default2");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M10,26L8,26C8,15,17,6,28,6L28,8C18.1,8,10,16.1,10,26z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(1.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Default3");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(0.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Compact0");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,10L51,10 51,23 50,23 50,10 50,9 51,9 64,9 64,10z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(0.500000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Compact1");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M52,23L48,23 48,21 52,21 52,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(1.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Compact2");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M52,23L50,23C50,15.3,56.3,9,64,9L64,11C57.4,11,52,16.4,52,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(1.000000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Compact3");
			/// Loads the lists into the visual elements
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
			
		}
 
    }
}
