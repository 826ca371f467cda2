namespace Meltazo.UI.Icons.LCPD
{
    /// <summary>
    /// Drawings for no averaging. Unlike the fast and slow icons, the axes path in the full-size
    /// drawing is at full opacity and the curve area is at 0.3. The compact drawing adds a separate
    /// full-opacity outline of the axes and tick. Entry i of each of the four lists describes the
    /// same path.
    /// </summary>
    public class AveragingNone : IconPresenter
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
        /// The order is bounds, axes, tick, faint curve region in the full-size drawing; then
        /// bounds, half-opacity axes, faint curve and solid axes outline in the compact one. The
        /// compact curve runs from 52,23 to 64,9, the same shape as the slow icon's compact curve.
        /// The invariant culture keeps decimals such as 18.6 locale-independent.
        /// </summary>
        public AveragingNone()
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
            m_pathOpacity.Add(1.000000d);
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
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M28,7L28,9C18.6,9,11,16.6,11,26L10,26 9,26 8,26C8,20.4,9.8,6,18,6L18,8C14.2,8 12.1,12.7 11,17.7 14,11.4 20.5,7 28,7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(0.300000d);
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
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M52,23L50,23C50,15.3,56.3,9,64,9L64,11C57.4,11,52,16.4,52,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			/// Loads the path opacity value and saves it in a list
            m_pathOpacity.Add(0.300000d);
			/// Loads the path fill colour and saves it in a list
            m_pathFill.Add("UI.BrushesDefault");
			/// Loads the path name and saves it in a list
            m_pathName.Add("Compact2");
			/// Loads the path data and saves it in a list
			m_pathData.Add(System.Windows.Media.Geometry.Parse("M64,9L64,11 52,11 52,21 52,23 50,23 48,23 48,21 50,21 50,11 50,9 52,9 64,9z").ToString(System.Globalization.CultureInfo.InvariantCulture));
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
