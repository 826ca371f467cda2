/*
 * Builds an icon from two visible paths and two transparent bounding squares. Each path's markup,
 * opacity, fill key and name go to the same index of four lists, and the lists are then passed to
 * AddPathsToCanvas.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
	public class Temperature: IconPresenter
	{
		private List<string> m_pathData = new List<string>();
		private List<double> m_pathOpacity = new List<double>();
		private List<string> m_pathName = new List<string>();
		private List<string> m_pathFill = new List<string>();
		
		public Temperature(): base()
		{
			m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default0");
			// One figure with two subpaths. The outer one is a stem at x 13–19 ending in a
			// radius-5 bulb centred on (16,22). The inner one is a radius-3 bulb with a channel at
			// x 15–17 up to y 7. Even-odd filling hollows out the inner part.
			m_pathData.Add(Geometry.Parse("M19,18C19,18,19,18,19,18L19,8C19,6.3 17.7,5 16,5 14.3,5 13,6.3 13,8L13,18C13,18 13,18 13,18 11.8,18.9 11,20.3 11,22 11,24.8 13.2,27 16,27 18.8,27 21,24.8 21,22 21,20.4 20.2,18.9 19,18z M16,25C14.3,25 13,23.7 13,22 13,20.7 13.8,19.6 15,19.2L15,19 15,17.1 15,7 17,7 17,17.1 17,19 17,19.2C18.2,19.6 19,20.7 19,22 19,23.7 17.7,25 16,25z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default1");
			m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact0");
			// A solid single contour: a stem at x 55–57 from y 10 to 18.3, plus a radius-2 disk
			// centred on (56,20).
			m_pathData.Add(Geometry.Parse("M58,20C58,21.1 57.1,22 56,22 54.9,22 54,21.1 54,20 54,19.3 54.4,18.6 55,18.3L55,10 57,10 57,18.3C57.6,18.6,58,19.3,58,20z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact1");
			
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
