/*
 * Builds an icon of green check marks beside rows of bars. Each path's markup, opacity, fill key
 * and name are recorded at the same index of four lists, and all four lists are passed to
 * AddPathsToCanvas at the end.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
	public class TestParameters: IconPresenter
	{
		private List<string> m_pathData = new List<string>();
		private List<double> m_pathOpacity = new List<double>();
		private List<string> m_pathName = new List<string>();
		private List<string> m_pathFill = new List<string>();
		
		public TestParameters(): base()
		{
			m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default0");
			// A check mark with fill key "UI.BrushesGreen". Default2 is the same shape shifted 9
			// units down, so the joint moves from y 12 to y 21.
			m_pathData.Add(Geometry.Parse("M8,12L12.5,7.5 14,9 8,15 5,12 6.5,10.5 8,12z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesGreen");
			m_pathName.Add("Default1");
			m_pathData.Add(Geometry.Parse("M8,21L12.5,16.5 14,18 8,24 5,21 6.5,19.5 8,21z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesGreen");
			m_pathName.Add("Default2");
			// Four separate 2-unit-high rectangles in one path: two 9 wide (x 18–27) at y 8 and
			// 17, and two 5 wide (x 18–23) at y 12 and 21. They don't overlap, so even-odd filling
			// draws all four.
			m_pathData.Add(Geometry.Parse("M27,10L18,10 18,8 27,8 27,10z M23,12L18,12 18,14 23,14 23,12z M27,17L18,17 18,19 27,19 27,17z M23,21L18,21 18,23 23,23 23,21z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default3");
			m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact0");
			// The compact bars keep the 2-unit height but shrink to 7 wide (x 56–63) and 3 wide (x
			// 56–59).
			m_pathData.Add(Geometry.Parse("M63,11L56,11 56,9 63,9 63,11z M59,13L56,13 56,15 59,15 59,13z M63,17L56,17 56,19 63,19 63,17z M59,21L56,21 56,23 59,23 59,21z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact1");
			// The lower compact check mark. Compact3 is the same shape 7.8 units higher (joint y
			// 23.4 → 15.6), although it is added after this one.
			m_pathData.Add(Geometry.Parse("M51,23.4L48,20.8 49.4,19.4 50.9,20.6 54,17 55.4,18.4 51,23.4z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesGreen");
			m_pathName.Add("Compact2");
			m_pathData.Add(Geometry.Parse("M51,15.6L48,13 49.4,11.6 50.9,12.8 54,9.2 55.4,10.6 51,15.6z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesGreen");
			m_pathName.Add("Compact3");
			
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
