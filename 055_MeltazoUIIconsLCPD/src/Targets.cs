/*
 * Builds one icon from fixed vector paths. The constructor parses each path string and records its
 * markup, opacity, fill key and name at the same index of four parallel lists, then passes all
 * four lists to the inherited AddPathsToCanvas. The paths form two groups: the "Default" paths lie
 * inside the 0–32 square, and the "Compact" paths lie inside a 16-unit square at x 48–64, y 8–24.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
	public class Targets: IconPresenter
	{
		/// <summary>
		/// Index i of this list and of the three lists below describes the same path, so each path
		/// adds exactly one entry to every list, in the same order.
		/// </summary>
		private List<string> m_pathData = new List<string>();
		private List<double> m_pathOpacity = new List<double>();
		private List<string> m_pathName = new List<string>();
		private List<string> m_pathFill = new List<string>();
		
		public Targets(): base()
		{
			// Parsing the markup and printing it again with InvariantCulture normalizes the text
			// and keeps '.' as the decimal separator in any current culture. A malformed string
			// makes Geometry.Parse throw here, during construction. This first entry covers the
			// whole 32×32 square at opacity 0, so it adds no visible ink.
			m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default0");
			// Two concentric circles around (13,19), with radius 6 (x 7–19) and radius 4 (x 9–17).
			// Path markup without an F1 prefix fills even-odd, so the inner circle becomes a hole
			// and a ring 2 units wide remains.
			m_pathData.Add(Geometry.Parse("M13,13C9.7,13 7,15.7 7,19 7,22.3 9.7,25 13,25 16.3,25 19,22.3 19,19 19,15.7 16.3,13 13,13z M13,23C10.8,23 9,21.2 9,19 9,16.8 10.8,15 13,15 15.2,15 17,16.8 17,19 17,21.2 15.2,23 13,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0.7);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default1");
			m_pathData.Add(Geometry.Parse("M15,19C15,20.1 14.1,21 13,21 11.9,21 11,20.1 11,19 11,17.9 11.9,17 13,17 14.1,17 15,17.9 15,19z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default2");
			// Uses the same centre with radii 10 and 8, which gives a wider ring outside the solid
			// radius-2 disk added above.
			m_pathData.Add(Geometry.Parse("M13,9C7.5,9 3,13.5 3,19 3,24.5 7.5,29 13,29 18.5,29 23,24.5 23,19 23,13.5 18.5,9 13,9z M13,27C8.6,27 5,23.4 5,19 5,14.6 8.6,11 13,11 17.4,11 21,14.6 21,19 21,23.4 17.4,27 13,27z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default3");
			m_pathData.Add(Geometry.Parse("M20,9.3C20.3,9.1 20.6,9 21,9 22.1,9 23,9.9 23,11 23,11.4 22.9,11.7 22.7,12 22,11 21,10 20,9.3z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default4");
			m_pathData.Add(Geometry.Parse("M27,11C27,13 26,14.7 24.6,15.8 24.4,15.1 24.2,14.5 23.9,13.8 24.6,13.1 25.1,12.1 25.1,11 25.1,8.8 23.3,7 21.1,7 20,7 19,7.5 18.3,8.2 17.7,7.9 17,7.6 16.3,7.5 17.3,6 19,5 21,5 24.3,5 27,7.7 27,11z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0.7);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default5");
			m_pathData.Add(Geometry.Parse("M25.2,4.2C25.5,3.5 26.2,3 27,3 28.1,3 29,3.9 29,5 29,5.8 28.5,6.5 27.8,6.8 27.2,5.8 26.2,4.8 25.2,4.2z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default6");
			m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact0");
			// This is the Default1 ring shifted by (+42, −2.2): centre (13,19) becomes (55,16.8),
			// and the radii stay 6 and 4.
			m_pathData.Add(Geometry.Parse("M55,10.8C51.7,10.8 49,13.5 49,16.8 49,20.1 51.7,22.8 55,22.8 58.3,22.8 61,20.1 61,16.8 61,13.5 58.3,10.8 55,10.8z M55,20.8C52.8,20.8 51,19 51,16.8 51,14.6 52.8,12.8 55,12.8 57.2,12.8 59,14.6 59,16.8 59,19 57.2,20.8 55,20.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0.7);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact1");
			m_pathData.Add(Geometry.Parse("M57,16.8C57,17.9 56.1,18.8 55,18.8 53.9,18.8 53,17.9 53,16.8 53,15.7 53.9,14.8 55,14.8 56.1,14.8 57,15.7 57,16.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact2");
			m_pathData.Add(Geometry.Parse("M59.2,10C59.5,9.3 60.2,8.8 61,8.8 62.1,8.8 63,9.7 63,10.8 63,11.6 62.5,12.3 61.8,12.6 61.2,11.6 60.2,10.7 59.2,10z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact3");
			
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
