/*
 * Builds a single green check mark in two sizes. Each path's markup, opacity, fill key and name go
 * to the same index of four lists, which are then passed to AddPathsToCanvas.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections.Generic;

namespace Meltazo.UI.Icons.LCPD
{
	public class Tick: IconPresenter
	{
		private List<string> m_pathData = new List<string>();
		private List<double> m_pathOpacity = new List<double>();
		private List<string> m_pathName = new List<string>();
		private List<string> m_pathFill = new List<string>();
		
		public Tick(): base()
		{
			m_pathData.Add(Geometry.Parse("M32,32L0,32 0,0 32,0 32,32z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Default0");
			// The short arm runs from (6.4,17.7) to the bottom joint at (12.5,23.8). The long arm
			// runs from there up to the edge between (23,8.1) and (25.6,10.8).
			m_pathData.Add(Geometry.Parse("M25.6,10.8L15.1,21.2 12.5,23.8 9.9,21.2 6.4,17.7 9,15.1 12.5,18.6 23,8.1 25.6,10.8z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesGreen");
			m_pathName.Add("Default1");
			m_pathData.Add(Geometry.Parse("M64,24L48,24 48,8 64,8 64,24z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(0);
			m_pathFill.Add("UI.BrushesDefault");
			m_pathName.Add("Compact0");
			// The compact version has its joint near (53.6,20.9) and a long arm reaching
			// (62,12.4). It fills x 50–62 of the 48–64 box.
			m_pathData.Add(Geometry.Parse("M53.6,20.9L52.9,20.2 52.9,20.2 50,17.4 51.4,16 53.5,18.1 60.6,11 62,12.4 53.6,20.9z").ToString(System.Globalization.CultureInfo.InvariantCulture));
			m_pathOpacity.Add(1);
			m_pathFill.Add("UI.BrushesGreen");
			m_pathName.Add("Compact1");
			
			AddPathsToCanvas(m_pathName, m_pathData, m_pathFill, m_pathOpacity);
		}
	}
}
