/*
 * Builds a two-size icon from diagonal shapes. Each path's markup, opacity, fill key and name go
 * to matching positions of four lists, and AddPathsToCanvas receives the lists after the last
 * entry.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
	public class TestEquipment: IconPresenter
	{
		private List<string> m_pathData = new List<string>();
		private List<double> m_pathOpacity = new List<double>();
		private List<string> m_pathName = new List<string>();
		private List<string> m_pathFill = new List<string>();
		
		public TestEquipment(): base()
		{
			m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default0");
			// Drawn at opacity 0.7: a shaft running at 45° from about (16.8,16.6) down to a tip
			// near (5,25.5).
			m_pathData.Add(Geometry.Parse("M16.8,16.6L10,23.4 9.3,25.5 6.4,27 5,25.5 6.4,22.7 8.5,22 15.3,15.2 16.8,16.6z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0.7);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default1");
			// A full-opacity head whose long edge runs from (23.8,3.9) to (28,8.1). That is +4.2
			// on both axes, so this edge also lies at 45° and is about 5.9 units long.
			m_pathData.Add(Geometry.Parse("M13.9,13.8L15.3,12.4C15.6,12.7,16,13.1,16,13.1L17.4,11.7C17.4,11.7,17.1,11.4,16.7,11L23.8,3.9 28,8.1 21,15.2 20.3,14.5 18.9,15.9 19.6,16.6 18.2,18 13.9,13.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default2");
			m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact0");
			// The compact form merges shaft and head into one contour at full opacity, spanning x
			// 50.4–61.9 inside the 48–64 box.
			m_pathData.Add(Geometry.Parse("M59.9,10.5L56.3,14C56.5,14.2,56.7,14.4,56.7,14.4L56,15.1C56,15.1,55.8,14.9,55.6,14.7L54.9,15.4 55.6,16.1 52.2,19.5 51.1,19.9 50.4,21.3 51.1,22 52.5,21.3 52.9,20.2 56.3,16.8 57,17.5 57.7,16.8 57.3,16.4 58,15.7 58.4,16.1 61.9,12.6 59.9,10.5z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact1");
			
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
