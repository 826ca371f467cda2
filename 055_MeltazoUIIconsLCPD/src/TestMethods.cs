/*
 * Builds an icon of curved bands and arrowheads. Each path adds one entry to four parallel lists
 * (markup, opacity, fill key, name), and the constructor ends by passing the lists to
 * AddPathsToCanvas. Default paths lie in the 32-unit square and Compact paths lie in x 48–64, y
 * 8–24.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
	public class TestMethods: IconPresenter
	{
		private List<string> m_pathData = new List<string>();
		private List<double> m_pathOpacity = new List<double>();
		private List<string> m_pathName = new List<string>();
		private List<string> m_pathFill = new List<string>();
		
		public TestMethods(): base()
		{
			m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default0");
			// This markup has no closing z. Filling still closes the figure back to (11.7,21), so
			// the band between the radius-8 and radius-6 arcs around (15,16) is covered.
			m_pathData.Add(Geometry.Parse("M11.7,21C10.1,19.9 9,18.1 9,16 9,12.7 11.7,10 15,10L15,8C10.6,8 7,11.6 7,16 7,17.9 7.7,19.6 8.8,21").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default1");
			// An arrowhead whose base lies on x 24 from y 18.9 to 26.9, with its tip at
			// (29.9,22.9), midway along the base.
			m_pathData.Add(Geometry.Parse("M19.4,23.9L24,23.9 24,26.9 29.9,22.9 24,18.9 24,21.9 22,21.9C21,23.2,19.4,23.9,19.4,23.9z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default2");
			// The right half of the same band (radii 8 and 6 around (15,16)), which continues into
			// a bar along y 22–23.9 that reaches left to x 4.
			m_pathData.Add(Geometry.Parse("M23,16C23,11.6,19.4,8,15,8L15,10C18.3,10 21,12.7 21,16 21,19.3 18.3,22 15,22L4,22 4,23.9 16,23.9C19.9,23.4,23,20.1,23,16z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default3");
			m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact0");
			// A loop around (54.7,15.7) with inner radius 2.3 and outer radius 4.3, drawn at 0.4
			// opacity with a tail out to x 60.4. Compact2 repeats the loop at full opacity with
			// its tail toward x 49, so the two shapes overlap.
			m_pathData.Add(Geometry.Parse("M57,15.7C57,14.4 56,13.4 54.7,13.4 53.4,13.4 52.4,14.4 52.4,15.7 52.4,17 53.4,18 54.7,18L55.4,18 56.4,18 60.4,18 60.4,20 56.4,20 55.4,20 54.7,20C52.3,20 50.4,18.1 50.4,15.7 50.4,13.3 52.3,11.4 54.7,11.4 57.1,11.4 59,13.3 59,15.7L57,15.7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0.4);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact1");
			m_pathData.Add(Geometry.Parse("M50.3,15.7C50.3,13.3 52.2,11.4 54.6,11.4 57,11.4 58.9,13.3 58.9,15.7 58.9,18.1 57.1,20 54.7,20L54,20 53,20 49,20 49,18 53,18 54,18 54.7,18C56,18 57,17 57,15.7 57,14.4 56,13.4 54.7,13.4 53.4,13.4 52.4,14.4 52.4,15.7L50.3,15.7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact2");
			// A small arrowhead with its tip at (64,19), on the right edge of the compact box.
			m_pathData.Add(Geometry.Parse("M58,20L61.1,20 61,21 64,19 61,17 61,18 60,18C58.7,20,58,20,58,20z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact3");
			
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
