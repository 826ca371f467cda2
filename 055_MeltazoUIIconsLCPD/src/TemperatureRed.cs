/*
 * Adds the same paths as TemperatureOrange, point for point; only the fill key of the two corner
 * squares differs, "UI.BrushesRed" here. The four lists are filled in lockstep and passed to
 * AddPathsToCanvas after the last path.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
	public class TemperatureRed: IconPresenter
	{
		private List<string> m_pathData = new List<string>();
		private List<double> m_pathOpacity = new List<double>();
		private List<string> m_pathName = new List<string>();
		private List<string> m_pathFill = new List<string>();
		
		public TemperatureRed(): base()
		{
			m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default0");
			// The second subpath starts at (15.5,7) and traces the inner wall. Without it the
			// whole outline would fill solid, because even-odd filling is what makes it hollow.
			m_pathData.Add(Geometry.Parse("M15.7,26.8C12.8,26.8 10.4,24.4 10.4,21.5 10.4,19.6 11,17.9 13,17L13,8.2C13,6.4 14,5 15.5,5 17,5 18,6.4 18,8.2L18,17C20,18 20.8,19.7 20.8,21.5 20.8,24.4 18.6,26.8 15.7,26.8z M15.5,7C15.2,7,15,7.5,15,8.2L15,18.3 14.4,18.6C13.2,19.1 12.4,20.3 12.4,21.6 12.4,23.4 13.9,24.9 15.7,24.9 17.5,24.9 19,23.4 19,21.6 19,20.3 18,19.1 16.8,18.6L16,18.2 16,8.2C16,7.5,15.8,7,15.5,7z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default1");
			// A corner square spanning 23–32 on both axes. Its fill key is the only thing that
			// distinguishes this icon from the orange one.
			m_pathData.Add(Geometry.Parse("M23,23L32,23 32,32 23,32 23,23z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesRed");
			m_pathName.Add("Default2");
			m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact0");
			// The compact outline is a single contour: a stem at x 55–57 with a rounded top at y
			// 10, ending in a radius-2 disk around (56,20). It is solid, with no inner hole.
			m_pathData.Add(Geometry.Parse("M57,18.3L57,11C57,10.5 56.5,10 56,10 55.5,10 55,10.5 55,11L55,18.3C54.4,18.6 54,19.3 54,20 54,21.1 54.9,22 56,22 57.1,22 58,21.1 58,20 58,19.3 57.6,18.6 57,18.3z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact1");
			// A 4×4 corner square from (60,20) to (64,24) with the same red key.
			m_pathData.Add(Geometry.Parse("M60,20L64,20 64,24 60,24 60,20z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesRed");
			m_pathName.Add("Compact2");
			
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
